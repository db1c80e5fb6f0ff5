' WLabel is a Windows Forms label that takes part in a widget framework. It exposes its state both
' through string-named attributes and through typed properties for colours, geometry, dialog
' settings, menus, text values and justification. Most geometry and dialog properties hold no
' state here and forward to WidgetSharedLibrary with the label as argument, while colours, text
' and alignment map onto the inherited Label properties. The ICustomTypeDescriptor members narrow
' what property browsers see to the names in VisibleProperties. The constructor sets nothing, so
' Initialize must be called to apply the default look and size. Right-click and F1 can raise
' context help, and the Paint handler draws the border itself when Border is on.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports WidgetControl

<ToolboxBitmap(GetType(System.Windows.Forms.Label))> _
Public Class WLabel
    Inherits Label
    Implements ICustomTypeDescriptor, IWidget, IGenericAttributes, IDialogAttributes

    ''' <summary>
    ''' Gives the label its default appearance and widget attributes; until this runs, the control
    ''' keeps the plain Label defaults because New sets nothing. AutoSize is turned off so the label
    ''' does not resize itself to its text, and turning AutoEllipsis on means WordWrap reads False
    ''' afterwards.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize
        Me.AutoSize = False
        Me.AutoEllipsis = True
        Me.TextAlign = ContentAlignment.MiddleCenter
        Me.BackColor = SystemColors.Control
        Me.ForeColor = SystemColors.ControlText

        ' Title, Columns and Rows are set through their properties, so each value goes to
        ' WidgetSharedLibrary rather than into a field of this class.
        Me.Title = "Label"
        Me.Columns = 20
        Me.Rows = 1

        ' Border is set through its property rather than its field so that BorderStyle actually
        ' becomes FixedSingle; the field starts True but leaves BorderStyle at the Label default.
        Me.Border = True
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Nothing when the label is not on any form; the Focus setter checks for that case before
    ''' using it.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm
        End Get
    End Property

    '======================= IWidget attributes ==========================

    Private m_ID As Short = 0
    ''' <summary>
    ''' Identifier kept only in this field, 0 until assigned; nothing else in this class reads it or
    ''' SysId.
    ''' </summary>
    Property ID() As Short Implements IWidget.ID
        Get
            Return Me.m_ID
        End Get
        Set(ByVal value As Short)
            Me.m_ID = value
        End Set
    End Property

    Private m_SysID As Short = 0
    Property SysId() As Short Implements IWidget.SysID
        Get
            Return Me.m_SysID
        End Get
        Set(ByVal value As Short)
            Me.m_SysID = value
        End Set
    End Property

    ''' <summary>
    ''' Name-based attribute access; the lookup and any conversion happen in WidgetSharedLibrary,
    ''' which receives this label as the target for both reads and writes.
    ''' </summary>
    Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' Names that property browsers may see, matched case-sensitively against property names in
    ''' FilterProperties. Properties left out of this array, such as FONTS, RVALUE, IVALUE, SVALUE,
    ''' CVALUE and the SYS_MENU aliases, stay hidden from browsers but are still callable.
    ''' PropertyNames hands out this same array object, so a caller that changes its elements also
    ''' changes the filter.
    ''' </summary>
    Private VisibleProperties() As String = New String() {"Background", "Border", _
                 "Closeable", "Columns", "Font", "Height", "HelpFile", _
                 "HelpTopic", "InsideHeight", "InsideWidth", "Justification", _
                 "Maximizable", "Minimizable", "Movable", "Pen", "Resizable", _
                 "RestoreScreen", "Rows", "StackingOrder", "SystemMenu", _
                 "SystemMenuCount", "SystemMenuEvent", "Title", "UserData", "Value", _
                                 "Version", "Visible", "Width", "WordWrap", "X", "Y", _
                  "Location", "Size"}

    ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return Me.VisibleProperties
        End Get
    End Property

    Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Always refuses, whatever parent is passed, and never attaches the label anywhere.
    ''' </summary>
    Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild
    End Function

    ''' <summary>
    ''' Passed with the label to ShowContextHelp when help is requested by right-click or F1.
    ''' </summary>
    Shared ReadOnly Property WidgetName() As String
        Get
            Return "Label"
        End Get
    End Property

#Region "ICustomTypeDescriptor interface"

    ''' <summary>
    ''' Keeps only the descriptors whose Name appears in VisibleProperties, in the order pdc lists
    ''' them. Names in the array with no matching property are simply absent, and an empty pdc gives
    ''' an empty collection.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim visiblePropertiesCollection As PropertyDescriptorCollection

        'Build the proper list of visible properties
        Dim visibleProps As List(Of String) = New List(Of String)
        For Each p As String In Me.VisibleProperties
            visibleProps.Add(p)
        Next

        'Build the collection of property descriptors
        visiblePropertiesCollection = New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each p As PropertyDescriptor In pdc
            If visibleProps.Contains(p.Name) Then
                visiblePropertiesCollection.Add(p)
            End If
        Next

        Return visiblePropertiesCollection
    End Function

    ''' <summary>
    ''' Each of these calls passes True for noCustomTypeDesc, which makes TypeDescriptor read the
    ''' class metadata directly instead of calling back into this ICustomTypeDescriptor
    ''' implementation; passing False would recurse without end.
    ''' </summary>
    Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary>
    ''' Both GetProperties overloads run the standard result through FilterProperties, so any
    ''' attribute filter is applied first and the name filter second.
    ''' </summary>
    Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor, whichever property it describes, acts on this instance.
    ''' </summary>
    Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

    '======================= Genereric Attributes =======================
    ' Attributes that relate primarily to visual presentation

    Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.BackColor = value
        End Set
    End Property

    Private m_border As Boolean = True
    ''' <summary>
    ''' The field alone is what Paint tests; the setter also switches BorderStyle, so assigning
    ''' m_border directly would change the drawn border without changing the border style.
    ''' </summary>
    Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
            If (m_border) Then
                Me.BorderStyle = BorderStyle.FixedSingle
            Else
                Me.BorderStyle = BorderStyle.None
            End If
        End Set
    End Property

    Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            ' Reports real keyboard focus on the label, which can differ from what was last
            ' assigned, since the setter works on the form or on ApplicationFocus rather than
            ' focusing the label.
            Return Me.Focused
        End Get
        Set(ByVal value As Boolean)
            Dim cf As ContainedForm

            ' Only a ContainedForm takes both True and False. On any other form, False does
            ' nothing and True focuses the form, not the label. If the label is not on a form,
            ' setting True does nothing.
            cf = TryCast(Me.ImmediateParentForm, ContainedForm)
            If (Not cf Is Nothing) Then
                cf.ApplicationFocus = value
            Else
                If (value AndAlso Me.ImmediateParentForm IsNot Nothing) Then
                    Me.ImmediateParentForm.Focus()
                End If
            End If
        End Set
    End Property

    '========================   IDialogAttributes  ===========================

    Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            ' Height, Width, X and Y keep no state here; WidgetSharedLibrary reads and writes them
            ' for this label.
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' HelpFile, HelpTopic and UserData are stored only in their fields and stay Nothing until
    ''' assigned.
    ''' </summary>
    Private m_helpFile As String
    Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return Me.m_helpFile
        End Get
        Set(ByVal value As String)
            Me.m_helpFile = value
        End Set
    End Property

    Private m_helpTopic As String
    Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return Me.m_helpTopic
        End Get
        Set(ByVal value As String)
            Me.m_helpTopic = value
        End Set
    End Property

    ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            Dim height As Integer

            ' Normally the label's own client height; when WidgetSharedLibrary reports a level-0
            ' widget, the client height of the containing form is returned instead. InsideWidth
            ' follows the same rule for width.
            height = Me.ClientSize.Height
            If (WidgetSharedLibrary.IsLevel0Widget(Me)) Then
                height = Me.ImmediateParentForm.ClientSize.Height
            End If

            Return height
        End Get
    End Property

    ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            Dim width As Integer

            width = Me.ClientSize.Width
            If (WidgetSharedLibrary.IsLevel0Widget(Me)) Then
                width = Me.ImmediateParentForm.ClientSize.Width
            End If

            Return width
        End Get
    End Property

    ''' <summary>
    ''' Fixed at False; values assigned are discarded.
    ''' </summary>
    Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            ' Position in the parent's Controls collection, where index 0 is the front of the
            ' z-order in Windows Forms. Both directions need a parent; setting moves the label to
            ' that index and shifts the other controls.
            Return Me.Parent.Controls.IndexOf(Me)
        End Get
        Set(ByVal value As Integer)
            Me.Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property

    Private m_userData As String
    Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return Me.m_userData
        End Get
        Set(ByVal value As String)
            Me.m_userData = value
        End Set
    End Property

    ''' <summary>
    ''' Constant reported by Version, which has no setter.
    ''' </summary>
    Private Const m_Version As String = "10.0"
    ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            ' Reads the inherited Visible, which in Windows Forms is also False while any parent
            ' is hidden, so it can read False right after True was set through the shared library.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property

    ' ======================  WidgetDialog Interface =========================

    Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    ' ============ Widget Management Attribute Mutators ============

    ' System Menu attributes

    Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value() As String)
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' First entry of the system menu, or an empty string when the menu has none;
            ' SystemMenu is fetched from WidgetSharedLibrary on each of the two reads here.
            If (SystemMenu.Length = 0) Then
                Return String.Empty
            End If

            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Setting replaces the whole menu with a one-entry array, so a menu of
            ' {"Open","Close"} set to "Quit" becomes {"Quit"}.
            Dim sysmenu As List(Of String) = New List(Of String)

            sysmenu.Add(value)

            SystemMenu = sysmenu.ToArray
        End Set
    End Property

    Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            ' Another name for SystemMenu in both directions.
            Return SystemMenu
        End Get
        Set(ByVal value() As String)
            SystemMenu = value
        End Set
    End Property

    ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

    '=========================  IDialogAttributes  ===============================

    Property Closeable() As Boolean
        Get
            ' Closeable, Columns and Rows do not implement any interface member, yet browsers
            ' still show them because their names are in VisibleProperties.
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    Property Columns() As Integer
        Get
            Return WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogColumns(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Handle from the last FONTS assignment; only FONTS reads and writes it, so setting Font
    ''' directly leaves the FONTS getter reporting the earlier spec.
    ''' </summary>
    Private m_hFont As IntPtr
    Property FONTS() As String
        Get
            Dim s As String

            s = WidgetManagement.WidgetGetFontSpec(m_hFont)

            Return s
        End Get
        Set(ByVal value As String)
            Dim hFont As IntPtr
            Dim fnt As Font

            ' WidgetCreateFont returns the Font to show and leaves a handle in hFont, which is
            ' kept so the getter can turn it back into a spec.
            fnt = WidgetManagement.WidgetCreateFont(value, hFont)
            Me.Font = fnt
            Me.m_hFont = hFont

        End Set
    End Property

    Public Overrides Property Font() As System.Drawing.Font
        Get
            ' Passes straight through to the base Font in both directions.
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
        End Set
    End Property

    Property Justification() As String
        Get
            ' The default only survives for a TextAlign outside the nine cases, since every
            ' ContentAlignment value is listed below.
            Dim sJust As String = "MIDDLE,CENTER"

            Select Case (TextAlign)
                Case ContentAlignment.BottomCenter
                    sJust = "BOTTOM,CENTER"
                Case ContentAlignment.BottomLeft
                    sJust = "BOTTOM,LEFT"
                Case ContentAlignment.BottomRight
                    sJust = "BOTTOM,RIGHT"
                Case ContentAlignment.MiddleCenter
                    sJust = "MIDDLE,CENTER"
                Case ContentAlignment.MiddleLeft
                    sJust = "MIDDLE,LEFT"
                Case ContentAlignment.MiddleRight
                    sJust = "MIDDLE,RIGHT"
                Case ContentAlignment.TopCenter
                    sJust = "TOP,CENTER"
                Case ContentAlignment.TopLeft
                    sJust = "TOP,LEFT"
                Case ContentAlignment.TopRight

                    sJust = "TOP,RIGHT"

            End Select

            Return sJust
        End Get
        Set(ByVal Value As String)

            ' Each comma-separated token is tested on its own, case-sensitively and without
            ' trimming; a vertical word sets sVert, a horizontal word sets sHoriz, and later
            ' tokens override earlier ones. Missing parts keep MIDDLE or CENTER, so "LEFT,TOP"
            ' gives TopLeft, "TOP, LEFT" gives TopCenter because " LEFT" matches nothing, and an
            ' empty string gives MiddleCenter. Value must not be Nothing, since Split is called on
            ' it.
            Dim sHoriz As String = "CENTER", sVert As String = "MIDDLE"

            For Each s As String In Value.Split(","c)
                Select Case s
                    Case "BOTTOM", "MIDDLE", "TOP"
                        sVert = s
                    Case "LEFT", "CENTER", "RIGHT"
                        sHoriz = s
                End Select
            Next
            Dim sT As String

            sT = sVert & "," & sHoriz
            ' sVert and sHoriz can only hold the words accepted above, so exactly one of the nine
            ' cases always matches.
            Select Case sT
                Case "BOTTOM,CENTER"
                    TextAlign = ContentAlignment.BottomCenter
                Case "BOTTOM,LEFT"
                    TextAlign = ContentAlignment.BottomLeft
                Case "BOTTOM,RIGHT"
                    TextAlign = ContentAlignment.BottomRight
                Case "MIDDLE,CENTER"
                    TextAlign = ContentAlignment.MiddleCenter
                Case "MIDDLE,LEFT"
                    TextAlign = ContentAlignment.MiddleLeft
                Case "MIDDLE,RIGHT"
                    TextAlign = ContentAlignment.MiddleRight
                Case "TOP,CENTER"
                    TextAlign = ContentAlignment.TopCenter
                Case "TOP,LEFT"
                    TextAlign = ContentAlignment.TopLeft
                Case "TOP,RIGHT"
                    TextAlign = ContentAlignment.TopRight
            End Select
        End Set
    End Property

    Property Pen() As System.Drawing.Color
        Get
            ' Pen is the text colour, mapped to ForeColor, just as Background maps to BackColor.
            Return Me.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ForeColor = value
        End Set
    End Property

    Property Rows() As Integer
        Get
            Return WidgetSharedLibrary.DialogRows(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogRows(Me) = value
        End Set
    End Property

    Property Value() As String
        Get
            ' Value, SVALUE and the numeric forms below all read and write the label's Text.
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    'ONLY VALID FOR NON-EDIT CONTROLS   
    Property RVALUE() As Double
        Get
            Dim str As String, v As Double = 0

            str = Me.Value()
            ' TryParse uses the current culture and leaves v at 0 when the text is not a number,
            ' so "abc" reads as 0.
            Double.TryParse(str, v)

            Return v
        End Get
        Set(ByVal value As Double)
            Dim s As String = ""

            ' FormatDouble writes the text into s, which then becomes the label text.
            Call WidgetSharedLibrary.FormatDouble(value, s)
            Me.Value() = s
        End Set
    End Property

    Property IVALUE() As Integer
        Get
            Dim str As String, v As Double = 0, vi As Integer = 0

            str = Me.Value()
            ' Text is parsed as a Double first so decimal text is accepted; unparsable text gives
            ' 0.
            Double.TryParse(str, v)

            ' CInt rounds to nearest with halves to even, so "3.7" gives 4 and "2.5" gives 2; a
            ' number outside the Integer range makes CInt throw OverflowException.
            vi = CInt(v)

            Return vi
        End Get
        Set(ByVal value As Integer)
            Me.Value() = value.ToString
        End Set
    End Property

    Property SVALUE() As String
        Get
            Return Me.Value
        End Get
        Set(ByVal value As String)
            Me.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns this stored value, not a parse of the text, so a later change to Value or
    ''' Text leaves CVALUE unchanged.
    ''' </summary>
    Private m_cvalue As Complex_Number
    Property CVALUE() As Complex_Number
        Get
            Return Me.m_cvalue
        End Get
        Set(ByVal value As Complex_Number)
            Dim s As String = ""

            Me.m_cvalue = value
            Call WidgetSharedLibrary.FormatComplex(value, s)
            Me.Value = s
        End Set
    End Property

    Property WordWrap() As Boolean
        Get
            ' WordWrap is the inverse of AutoEllipsis; after Initialize it reads False.
            Return Not (Me.AutoEllipsis)
        End Get
        Set(ByVal value As Boolean)
            Me.AutoEllipsis = Not (value)
        End Set
    End Property

    '==================== Events =======================
    Private Sub WLabel_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseClick

        ' Help on right-click appears only when WidgetManagement allows it. Whatever the button,
        ' the click then assigns the Focus property of this class, so the focus change goes
        ' through its setter and the containing form.
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            If (WidgetManagement.ShowContextHelpOnRightClick()) Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If

        ' Focus immediately (just in case)
        Me.Focus = True

    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Assume in this class that we will listen for the F1 key.  Therefore,
        ' (having read that we need to override this method on page 582 of
        '  _Visual Basic 2005 Design and Development_), we direct that the
        ' F1 key have ``input key'' status, i.e., that we want this object
        ' to see it and -- otherwise -- perform its normal IsInputKey
        ' processing.  We will provide the custom handling of the F1 key
        ' in the OnKeyDown event.
        '
        If (keyData = Keys.F1) Then
            Return True
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' And -- when the F1 key is pressed in my object -- put up a context
        ' sensitive help window instead.
        '
        If (e.KeyData = Keys.F1) Then
            ' Help on F1 appears only when WidgetManagement allows it for that key.
            If (WidgetManagement.ShowContextHelpOnF1()) Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If

        ' The base call always runs, so KeyDown handlers attached to the label still fire,
        ' including for F1 after help is shown.
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub WLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' Tests the field kept by the Border property.
        If (Me.m_border) Then
            ' The rectangle runs from the display origin to one pixel short of its width and
            ' height: a 100 by 20 display area gives 0,0,99,19, so its right and bottom edges fall
            ' on the last visible pixel column and row.
            CustomDrawing.RenderBorder(e.Graphics, New Rectangle(Me.DisplayRectangle.X, _
                                                                 Me.DisplayRectangle.Y, _
                                                                 Me.DisplayRectangle.Width - 1, _
                                                                 Me.DisplayRectangle.Height - 1), _
                                       Color.Empty)
        End If
    End Sub
End Class
