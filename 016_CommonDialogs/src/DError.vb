' A user control for an error dialog that shows an image box and a prompt label, hosted inside a
' WidgetDialog form. Most dialog attributes are forwarded to that hosting form, which is looked up
' afresh on each access. When there is no such form, getters return defaults and setters do
' nothing. FinalizeLayout runs one of two layouts, chosen by the form's AutoSize flag:
' AutoSizeAdjust resizes the form around the label, and FixedSizeAdjust only widens it. Both
' layouts then centre the label vertically and place it horizontally according to Justification.
' The ICustomTypeDescriptor members pass through to TypeDescriptor, except that property lists are
' cut down to the names in VisibleProperties, so a property grid shows only those.
Imports System.ComponentModel
Imports WidgetControl

Public Class DError
    Implements IDialog
    Implements IDialogAttributes
    Implements ICustomTypeDescriptor


    ''' <summary>
    ''' The label's designer position, captured once in the constructor. Both layout routines move
    ''' the label back here before measuring, so repeated FinalizeLayout calls start from the same
    ''' point and offsets do not pile up. LeftJustPrompt reuses its X.
    ''' </summary>
    Private m_LabelAnchor As Point

    'This array defines the visible properties for this dialog.
    'It should be defined in the same order as the constructors
    'documentation for the topic dialogs describes.
    Private VisibleProperties() As String = {"Background", _
                                              "DefaultButton", _
                                              "DialogButtons", _
                                              "InsideHeight", _
                                              "InsideWidth", _
                                              "Justification", _
                                              "Maximizable", _
                                              "Minimizable", _
                                              "Movable", _
                                              "Resizable", _
                                              "RestoreScreen", _
                                              "SystemMenu", _
                                              "SystemMenuCount", _
                                              "SystemMenuEvent", _
                                              "Title", _
                                              "UserData", _
                                              "Version", _
                                              "Width", _
                                              "X", _
                                              "Y", _
                                              "Location", _
                                              "Size"}

#Region " Local Variables "

    ''' <summary>
    ''' Font handle saved by the FONTS setter from WidgetCreateFont; the FONTS getter hands it back
    ''' to WidgetGetFontSpec to rebuild the font spec string.
    ''' </summary>
    Private m_hFont As IntPtr
    ''' <summary>
    ''' Free-form string held only for the UserData property; no other member of the class reads it.
    ''' </summary>
    Private m_userData As String

#End Region

#Region " Class Procedures"

    ''' <summary>
    ''' The anchor can only be read after InitializeComponent has created and positioned m_Label.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        m_LabelAnchor = m_Label.Location
    End Sub

    Private Sub DError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'add any additional initialization you need
    End Sub

#End Region

#Region " Private Procedures"

    ''' <summary>
    ''' Computes an X that centres the label within this control, then shifts it by the gap between
    ''' this control and the parent's client area. Example: client width 400, control width 380,
    ''' label width 200 gives 190 - 100 = 90, plus (400 - 380) / 2 = 10, so LabelX is 100. Y is
    ''' never changed here.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim Pixels_To_Left As Integer
        Dim Pixels_To_Center As Integer

        Dim iParentCenter As Integer
        Dim ParentRect As Rectangle = ImmediateParentForm.ClientRectangle
        Dim ImageSize As Rectangle = m_ImageBox.Bounds
        Dim iPrompt As Integer
        Dim LabelSize As Rectangle = m_Label.Bounds
        Dim iRightIndent As Integer
        Dim MyRect As Rectangle = Bounds

        ' "/" gives a Double that is rounded back to Integer with banker's rounding, so 301 / 2
        ' becomes 150 and 303 / 2 becomes 152.
        iParentCenter = ParentRect.Size.Width / 2
        iRightIndent = MyRect.Size.Width / 2
        iPrompt = LabelSize.Size.Width / 2
        Pixels_To_Center = iRightIndent - iPrompt
        Pixels_To_Left = (ParentRect.Width - MyRect.Width) / 2
        Dim LabelX As Integer = Pixels_To_Center + Pixels_To_Left
        Dim LabelY As Integer = LabelSize.Y
        ' A label level with the image keeps its X unless the centred X lies further right; once
        ' the label is lower than the image's bottom edge, any centred X is accepted, including a
        ' move to the left.
        If (LabelX > LabelSize.X) Or (LabelY > ImageSize.Bottom) Then
            m_Label.Location = New Point(LabelX, LabelSize.Y)
        End If
    End Sub

    ''' <summary>
    ''' Restores the anchor X but keeps the Y the calling layout just computed, so left
    ''' justification only undoes horizontal movement.
    ''' </summary>
    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Sizes the hosting form so the label fits, then centres the label vertically in the resized
    ''' control. The needed height is the label's top plus its height plus a 10 pixel margin. The
    ''' needed width is the label width plus twice the difference between the form's outer width and
    ''' this control's width. Both deltas can be negative. Example: label at Y 15 with height 40
    ''' needs 65; with a control height of 100, iInflateY is -35.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        ' Resetting first makes the bounds read below reflect the designer position rather than
        ' the previous layout's result.
        m_Label.Location = m_LabelAnchor
        'First figure out the width based on the width of the text
        Dim iInflateY As Integer
        Dim iInflateX As Integer
        Dim hPad As Integer
        Dim ParentRect As Rectangle = ImmediateParentForm.Bounds
        Dim ImageSize As Rectangle
        Dim LabelSize As Rectangle
        Dim iWidth As Integer
        Dim iDialogHeight As Integer

        Dim MyRect As Rectangle = Bounds
        ImageSize = m_ImageBox.Bounds
        LabelSize = m_Label.Bounds
        iWidth = LabelSize.Width

        ' Difference between the form's outer width and this control's width, used as the
        ' horizontal margin allowance on each side.
        hPad = ParentRect.Width - MyRect.Width

        Dim vPad As Integer = ParentRect.Height - ImmediateParentForm.ClientRectangle.Height

        Dim iCenterY As Integer
        Dim iNeededHeight As Integer = 0
        Dim iNeededWidth As Integer = 0
        iNeededHeight += LabelSize.Y
        iNeededHeight += LabelSize.Height
        iNeededHeight += 10
        iNeededWidth += LabelSize.Width
        iNeededWidth += hPad * 2
        iInflateY = iNeededHeight - MyRect.Height
        ' The width delta is measured against the form's outer width, but the height delta against
        ' this control's height. Example: label width 300 and hPad 16 need 332; with a form width
        ' of 400, iInflateX is -68.
        iInflateX = iNeededWidth - ParentRect.Width

        ImmediateParentForm.AutoSizeInflate(iInflateX, iInflateY)

        ' Bounds are re-read because AutoSizeInflate may have changed both the form's size and
        ' this control's size; the vertical centring must use the new height.
        ParentRect = ImmediateParentForm.Bounds
        MyRect = Bounds
        Dim iHeight As Integer = LabelSize.Height
        iDialogHeight = MyRect.Height
        ' Example: dialog height 120 and label height 40 give 60 - 20 = 40. X stays at the anchor
        ' X taken from LabelSize.
        iCenterY = (iDialogHeight / 2) - (iHeight / 2)
        m_Label.Location = New Point(LabelSize.X, iCenterY)
        LabelSize = m_Label.Bounds

        ' Horizontal placement comes last because CenterPrompt reads the label's final Y and
        ' bounds to decide whether it may move.
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

    End Sub

    Private Sub FixedSizeAdjust()

        'reset back to a default condition then re-layout
        m_Label.Location = m_LabelAnchor
        Dim ParentRect As Rectangle = ImmediateParentForm.Bounds

        Dim MyRect As Rectangle = Bounds
        Dim LabelSize As Rectangle = m_Label.Bounds
        Dim ImageSize As Rectangle = m_ImageBox.Bounds

        'Theoretically, you would want to shrink the base size of the 
        'dialog here if the text still fits on a line and just needs 
        'to be wrapped, but... since wrapping changes might change 
        'the amount of text that goes in the box we are going to leave 
        'the size as is.

        'First, consider the case of exceeding the right side, just at
        'most MAX_TRACK
        If LabelSize.Right > MyRect.Width Then
            ' Example: label right edge 420 and control width 400 widen the form by 20 and leave
            ' the height alone. Bounds are then re-read for the centring below.
            Dim BigExtra As Integer = LabelSize.Right - MyRect.Width
            ImmediateParentForm.AutoSizeInflate(BigExtra, 0)
            ParentRect = ImmediateParentForm.Bounds
            MyRect = Bounds
        End If

        Dim iHeight As Integer = MyRect.Height
        iHeight -= LabelSize.Y
        iHeight -= LabelSize.Height

        'Next, consider the case of exceeding the bottom
        If LabelSize.Bottom < ImageSize.Bottom + 5 Then
            Dim BigExtra As Integer = ((ImageSize.Bottom + 5) - LabelSize.Bottom) * 2
            iHeight -= BigExtra
        End If
        Dim iWidth As Integer = MyRect.Width
        iWidth -= 20 '10 pixels on the left and right

        'Now keep the dialog centered vertically

        Dim iLabelHeight As Integer = LabelSize.Height
        Dim iDialogHeight As Integer = MyRect.Height
        ' Example: dialog height 150 and label height 30 give 75 - 15 = 60.
        Dim iCenterY As Integer = (iDialogHeight / 2) - (iLabelHeight / 2)

        'Oops.  Not so fast.  If the label starts to overlap the image,
        'move it down below the image

        If (iCenterY + LabelSize.Height) < (ImageSize.Bottom + 5) Then
            ' The shift makes the label's bottom edge land exactly 5 pixels under the image's
            ' bottom. Example: image bottom 48, centred Y 10 and label height 30 give a bottom of
            ' 40, below the limit of 53, so Y becomes 23.
            iCenterY += (ImageSize.Bottom + 5) - (iCenterY + LabelSize.Height)
        End If
        ' X is the anchor X, because the label was reset to the anchor at the start of this
        ' routine.
        m_Label.Location = New Point(LabelSize.X, iCenterY)
        LabelSize = m_Label.Bounds

        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the descriptors whose Name exactly matches (case-sensitive) an entry in
    ''' VisibleProperties. The result keeps the order of pdc, not of the list. Listed names with no
    ''' matching descriptor are simply absent, and an empty pdc yields an empty collection. Public
    ''' members not on the list, such as Pen, FONTS, PromptString, Closeable and Height, are hidden
    ''' from the grid.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection

        'First iterate through the array of property names to make
        'a list for the filter.
        Dim filter As New List(Of String)
        For Each propName As String In VisibleProperties
            filter.Add(propName)
        Next
        Dim pd As PropertyDescriptor
        ' Built from an empty array rather than taken from pdc, so the new collection is writable
        ' and Add can be called on it.
        Dim filteredpdc As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd In pdc
            'Add each property if it is in our filter list
            If filter.Contains(pd.Name) Then
                filteredpdc.Add(pd)
            End If
        Next
        Return filteredpdc
    End Function

#End Region

#Region " ICustomTypeDescriptor Implementation "

    ' The remainder of the class is devoted to implementing the
    ' icustomtypedescriptor interface.  Most of the methods get called back
    ' to the standard type descriptors.  
    '
    ' Only the two getproperties() calls get filtered to take away
    ' certain object properties we aren't going to use.
    '
    ' getpropertyowner() is implemented to make sure that the actual
    ' instance of this widget gets passed in to the property grid when
    ' it is discovering properties.  The default is to pass a type
    ' TypeDescriptor, which gets you all the type properties because it
    ' assumes you don't have instance data available to give it more.
    '

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    ''' <summary>
    ''' Passing True as noCustomTypeDesc makes TypeDescriptor skip this object's own
    ''' ICustomTypeDescriptor implementation; without it, each of these calls would call back into
    ''' itself.
    ''' </summary>
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary>
    ''' Both GetProperties overloads go through FilterProperties, so queries filtered by attributes
    ''' are also limited to the visible list.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        'Simply call the implementations from TypeDescriptor to see if changing defauts help us
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

#Region " IDialogAttributes Implementation "

    ''' <summary>
    ''' Runs FindForm on every access and gives Nothing when the control is not on a form or the
    ''' form is not a WidgetDialog. Members that touch it several times therefore walk to the form
    ''' each time.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetDialog
        Get
            Dim frm As Form = FindForm()

            ImmediateParentForm = TryCast(frm, WidgetDialog)
        End Get
    End Property

    ''' <summary>
    ''' Like the other forwarding attributes below, the getter reports False with no hosting form,
    ''' and the setter discards the value.
    ''' </summary>
    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            If ImmediateParentForm Is Nothing Then
                Return False
            Else
                Return ImmediateParentForm.Maximizable
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            If ImmediateParentForm Is Nothing Then
                Return False
            Else
                Return ImmediateParentForm.Minimizable
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            If ImmediateParentForm Is Nothing Then
                Return False
            Else
                Return ImmediateParentForm.Movable
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            If ImmediateParentForm Is Nothing Then
                Return False
            Else
                Return ImmediateParentForm.Resizable
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives Nothing when there is no hosting form, which S_SYS_MENU treats the same as an empty
    ''' menu.
    ''' </summary>
    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenu
            End If

            Return Nothing
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.SystemMenu = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter yields the first menu entry, or an empty string when there is no menu. The setter
    ''' replaces the whole menu with a one-item array, so assigning "Restore" leaves {"Restore"}.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then
                Return String.Empty
            Else
                Return SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            Dim list As New List(Of String)
            list.Add(value)
            SystemMenu = list.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Plain alias of SystemMenu in both directions.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value() As String)
            SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuCount
            End If

            ' Nothing in an Integer property reads as 0, so the count is 0 without a hosting form;
            ' SystemMenuEvent and DefaultButton behave the same way.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            End If

            Return Nothing
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            End If

            ' Without a hosting form the title reads as the string "0", not as empty or Nothing.
            Return CStr(0)
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property

#End Region

#Region " IDialog And IDialogNullOptional Implementation "

    ''' <summary>
    ''' Only the name FONT, in any letter case, is handled here; its value must be a Font or CType
    ''' throws. Every other name, and every read, goes to WidgetSharedLibrary.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IDialog.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            If name.ToUpper = "FONT" Then
                SetFont(CType(value, System.Drawing.Font))
            Else
                WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Needs a hosting form and an image in m_ImageBox. The form size and image size are captured
    ''' before the font is set and written back afterwards, so the font change leaves the form size
    ''' as it was. The image box is sized to the image's own size, not to its previous size.
    ''' </summary>
    Private Sub SetFont(ByVal Value As Font)
        Dim FormSize As Size = ImmediateParentForm.Size
        Dim ImageSize As Size = m_ImageBox.Image.Size

        Font = Value
        ImmediateParentForm.Font = Value
        m_ImageBox.Size = ImageSize
        ImmediateParentForm.Size = FormSize
        ' Puts the label at a fixed point without updating m_LabelAnchor, so the next
        ' FinalizeLayout still starts from the anchor captured in the constructor.
        m_Label.Location = New Point(68, 15)
        ImmediateParentForm.AdjustBPSize()
    End Sub


    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IDialog.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IDialog.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' Shared, so it can be read without an instance; it always returns the fixed text ERROR.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "ERROR"
        End Get
    End Property

    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DefaultButton
            End If

            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DefaultButton = value
            End If
        End Set
    End Property

    Public Property DialogButtons() As String() Implements WidgetControl.IDialog.DialogButtons
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DialogButtons
            End If

            Return Nothing
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DialogButtons = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a new one-element array {"OK"} on each call, so a caller that changes the returned
    ''' array does not affect later calls.
    ''' </summary>
    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            Dim buttons(0) As String

            buttons(0) = "OK"

            Return buttons
        End Get
    End Property
    ''' <summary>
    ''' Needs a hosting form, since AutoSize is read without a check. The Width and Height setters
    ''' turn AutoSize off, so after an explicit size the fixed-size path runs. SuspendLayout holds
    ''' back layout while the label is moved; ResumeLayout and PerformLayout then apply it once.
    ''' </summary>
    Public Sub FinalizeLayout() Implements WidgetControl.IDialog.FinalizeLayout
        'this procedure is supposed to do the layout work after I'm all adjust and stuff in place
        SuspendLayout()
        If ImmediateParentForm.AutoSize = True Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If

        ResumeLayout()
        PerformLayout()

    End Sub

    ''' <summary>
    ''' Reads and writes the hosting form's BackColor directly with no Nothing check, so it needs a
    ''' WidgetDialog parent.
    ''' </summary>
    Public Property Background() As System.Drawing.Color
        ' ****************************************************************************
        '  
        '   Description:    Set/Get backcolor value
        '
        ' ****************************************************************************
        Get
            Return ImmediateParentForm.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ImmediateParentForm.BackColor = value
        End Set
    End Property


    ''' <summary>
    ''' Same form-only forwarding as Background; it is not in VisibleProperties, so it never shows
    ''' in the grid.
    ''' </summary>
    Public Property Closeable() As Boolean
        ' ****************************************************************************
        '  
        '   Description:    Set/Get boolean value
        '
        ' ****************************************************************************
        Get
            Return ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property FONTS() As String
        ' ****************************************************************************
        '  
        '   Description:    Set/Get FONT value
        '
        ' ****************************************************************************
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)

            Dim hFont As IntPtr
            Dim newFont As Font

            ' The handle variable given to WidgetCreateFont is kept in m_hFont so the getter can
            ' describe the same font later. The Font itself is applied through SetFont, which also
            ' relays out the label.
            newFont = WidgetManagement.WidgetCreateFont(value, hFont)

            m_hFont = hFont

            SetFont(newFont)

        End Set
    End Property

    Public Property Justification() As WidgetControl.DialogJustification
        Get
            ' Only TopLeft reads as Left; any other alignment reads as Center.
            If m_Label.TextAlign = ContentAlignment.TopLeft Then
                Return DialogJustification.Left
            End If
            Return DialogJustification.Center
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            Select Case value
                Case DialogJustification.Center
                    m_Label.TextAlign = ContentAlignment.TopCenter
                Case DialogJustification.Left
                    m_Label.TextAlign = ContentAlignment.TopLeft
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Unlike Background, this colours this control itself through its own ForeColor, not the
    ''' hosting form.
    ''' </summary>
    Public Property Pen() As System.Drawing.Color
        ' ****************************************************************************
        '  
        '   Description:    Set/Get color value
        '
        ' ****************************************************************************
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.ForeColor = value
        End Set
    End Property

    Public ReadOnly Property InsideHeight() As Integer
        Get
            ' Height here is this class's own Height, which is the hosting form's height when
            ' there is one. Example: form height 200 and vertical padding 10 give 190.
            Return Height - Padding.Vertical
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer
        Get
            Return Width - Padding.Horizontal
        End Get
    End Property

    Public Property UserData() As String
        ' ****************************************************************************
        '  
        '   Description:    Set/Get String value
        '
        ' ****************************************************************************
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    Public Overloads Property Width() As Integer
        ' ****************************************************************************
        '  
        '   Description:    Set/Get Integer value
        '
        ' ****************************************************************************
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Width
            Else
                Return MyBase.Width
            End If

        End Get
        Set(ByVal value As Integer)
            ' Setting a width turns the form's AutoSize off, so FinalizeLayout afterwards uses
            ' FixedSizeAdjust and keeps this width.
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    Public Overloads Property Height() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Height
            Else
                Return MyBase.Height
            End If
        End Get
        Set(ByVal value As Integer)
            ' Turns AutoSize off just as the Width setter does; this property is not in
            ' VisibleProperties, so it is hidden from the grid.
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Property X() As Integer
        ' ****************************************************************************
        '  
        '   Description:    Set/Get Integer value
        '
        ' ****************************************************************************
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Location.X
            Else
                Return MyBase.Location.X
            End If
        End Get
        Set(ByVal value As Integer)

            ' When hosted, this moves the whole form on screen; otherwise it moves this control
            ' within its container. Y behaves the same way.
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
            Else
                MyBase.Location = New Point(value, MyBase.Location.Y)
            End If

        End Set
    End Property

    Public Property Y() As Integer
        ' ****************************************************************************
        '  
        '   Description:    Set/Get Integer value
        '
        ' ****************************************************************************
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Location.Y
            Else
                Return MyBase.Location.Y
            End If

        End Get
        Set(ByVal value As Integer)

            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
            Else
                MyBase.Location = New Point(MyBase.Location.X, value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' The layouts read the label's bounds, so new text affects placement only when FinalizeLayout
    ''' next runs.
    ''' </summary>
    Public Property PromptString() As String
        Get
            Return m_Label.Text
        End Get
        Set(ByVal value As String)
            m_Label.Text = value
        End Set
    End Property

#End Region


End Class
