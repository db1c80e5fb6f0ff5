' Draws a radio-style button on top of CheckBox and exposes the widget set's attributes, most of
' which pass straight to WidgetSharedLibrary with Me as the key. Checking is driven only by the
' Click handler, since AutoCheck is off. A click sets Checked and logs a CHANGED event, and the
' CheckedChanged handler then clears the other WRadioButtons in the same TabStop-delimited run of
' Parent.Controls. The ICustomTypeDescriptor members pass every property query through
' FilterProperties, so property browsing shows only the names in VisibleProperties, the same array
' PropertyNames returns. Initialize is separate from the constructor and sets the Title and
' Columns defaults.
Imports System.Drawing
Imports System.Windows.Forms
Imports WidgetControl
Imports System.ComponentModel

''' <summary>
''' The check state and the CheckedChanged event come from CheckBox, while the round look comes only
''' from OnPaint and CustomDrawing.
''' </summary>
<ToolboxBitmap(GetType(System.Windows.Forms.RadioButton))> _
Public Class WRadioButton
    Inherits CheckBox
    Implements ICustomTypeDescriptor

    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes
    ''' <summary>
    ''' ID and SysID are plain stored values with no range checks, and both start at 0.
    ''' </summary>
    Private m_ID As Int16 = 0

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Private m_SysID As Int16 = 0
    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    Public Sub New()
        ' With AutoSize off, the size stays whatever the host or the Width and Height attributes
        ' give it, rather than growing to fit the label.
        MyBase.AutoSize = False
        ' Checking is done in the Click handler, so a checked button stays checked when clicked.
        AutoCheck = False
        ' UserPaint with AllPaintingInWmPaint sends all drawing, background included, through
        ' OnPaint, and DoubleBuffered renders each frame off-screen first, so the hand-drawn glyph
        ' does not flicker.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        DoubleBuffered = True
        BackColor = SystemColors.Control
        ForeColor = SystemColors.ControlText
        Border = True
        ' Text and Label share the same storage, so the widget name is the caption until Label is
        ' set.
        MyBase.Text = WidgetName
    End Sub

    Public Sub Initialize() Implements IWidget.Initialize
        ' Both values are stored through WidgetSharedLibrary's dialog setters, not in fields of
        ' this control.
        Title = "Radio"
        Columns = 10
    End Sub

    Public Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            ' Named attribute reads and writes are resolved by WidgetSharedLibrary against this
            ' instance, so the typed properties below and this indexer can reach the same values.
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property
    Public ReadOnly Property AttributeType(ByVal name As String) As Type Implements IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            ' A shared constant; it does not depend on any instance state.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' This widget does not attach itself, so the host embeds it in the parent as a plain control.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "RadioButton"
        End Get
    End Property
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            ' Returns the field's array itself, the same instance FilterProperties reads its names
            ' from.
            Return VisibleProperties
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        ' !!IMPORTANT!!: DO NOT CALL base.OnPaint(pe) since this will paint all 
        ' the visual styles in the GUI rather than those of the widget set 

        ' paint background
        Using backgroundBrush As New SolidBrush(BackColor)
            ' The whole client area is filled first, because UserPaint means nothing else erases
            ' the previous frame.
            pevent.Graphics.FillRectangle(backgroundBrush, Me.ClientRectangle)
        End Using

        ' paint border
        If Border Then
            ' The outline is one pixel smaller on each axis because DrawRectangle covers both end
            ' pixels; for a 100 by 20 client area it draws columns 0 to 99 and rows 0 to 19.
            pevent.Graphics.DrawRectangle(CustomDrawing.SystemBorderPen, New Rectangle(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1))
        End If


        Dim buttonRectangle As Rectangle = Me.ClientRectangle
        ' A 12 by 12 glyph sits 2 pixels from the left edge and is centred vertically. For a
        ' height of 21, 21/2 - 6 = 4.5, CInt rounds that to even, giving 4, so the glyph covers
        ' rows 4 to 15. Heights below 12 give a negative top, and the glyph is clipped.
        buttonRectangle = New Rectangle(buttonRectangle.X + 2, ClientRectangle.Y + CInt((ClientRectangle.Height / 2) - 6), 12, 12)
        ' Enabled and Checked combine into four ButtonState values, with Inactive added whenever
        ' the control is disabled, for example through Sensitive.
        If Enabled Then
            ' see if checkbox is checked or not
            If Checked Then
                CustomDrawing.RenderRadioButton(pevent.Graphics, buttonRectangle, System.Windows.Forms.ButtonState.Checked)
            Else
                CustomDrawing.RenderRadioButton(pevent.Graphics, buttonRectangle, System.Windows.Forms.ButtonState.Normal)
            End If
        Else
            If Checked Then
                CustomDrawing.RenderRadioButton(pevent.Graphics, buttonRectangle, System.Windows.Forms.ButtonState.Checked Or System.Windows.Forms.ButtonState.Inactive)
            Else
                CustomDrawing.RenderRadioButton(pevent.Graphics, buttonRectangle, System.Windows.Forms.ButtonState.Inactive)
            End If
        End If
        ' draw text
        Using textBrush As New SolidBrush(Pen)
            ' NoWrap keeps the label on one line, and the Center line alignment centres it
            ' vertically to match the glyph.
            Using stringFormat As New StringFormat(StringFormatFlags.NoWrap)
                stringFormat.Alignment = System.Drawing.StringAlignment.Near
                stringFormat.LineAlignment = System.Drawing.StringAlignment.Center

                ' The text box starts 16 pixels in, just right of the glyph, which ends at 2 + 12
                ' = 14. Its colour is Pen, which is ForeColor.
                pevent.Graphics.DrawString(Label, Font, textBrush, New Rectangle(ClientRectangle.X + 16, ClientRectangle.Y, ClientRectangle.Width - 16, ClientRectangle.Height), stringFormat)
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Keeps only the descriptors whose Name matches an entry in VisibleProperties exactly,
    ''' comparing case by case. The result follows the order of the incoming collection, not the
    ''' list. Properties outside the list, such as ID, SysID, Focus and FONTS, never appear.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim visiblePropertiesList As New List(Of String)()

        Dim propertyName As String
        For Each propertyName In VisibleProperties
            visiblePropertiesList.Add(propertyName)
        Next propertyName

        ' Starts from an empty, writable collection so matches can be added one at a time.
        Dim pds As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        Dim pd As PropertyDescriptor
        For Each pd In pdc
            If visiblePropertiesList.Contains(pd.Name) Then
                pds.Add(pd)
            End If
        Next pd
        Return pds
    End Function

    '
    ' System.ComponentModel.ICustomTypeDescriptor 
    '

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Passing True makes TypeDescriptor use the reflected defaults instead of calling back
        ' into this descriptor, which would otherwise recurse into these same methods.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Both GetProperties overloads filter, so a query narrowed by attributes is also limited
        ' to the visible names.
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
        Return FilterProperties(pdc)
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, True)
        Return FilterProperties(pdc)
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor kept by FilterProperties was read from this instance, so this instance
        ' owns all of them.
        Return Me
    End Function

    ''' <summary>
    ''' Each entry has to match a public property name exactly to survive filtering. Location, Size,
    ''' Font and TabStop come from the Control base rather than from this class.
    ''' </summary>
    Private VisibleProperties As String() = {"Background", "Border", "Closeable", "Columns", "Font", "Height", "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", "Label", _
      "Maximizable", "Minimizable", "Movable", "Pen", "Resizable", "RestoreScreen", "Sensitive", "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", _
      "Title", "UserData", "Value", "Version", "Visible", "Width", "X", "Y", "Location", "Size"}

    '****************
    '** Background **
    '****************
    Public Property Background() As Color Implements IGenericAttributes.Background
        Get
            ' An alias for BackColor, so the constructor's SystemColors.Control is the initial
            ' Background.
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    '************
    '** Border **
    '************
    Private m_border As Boolean
    ''' <summary>
    ''' Only OnPaint reads this flag, and the new value shows at the next repaint.
    ''' </summary>
    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
        End Set
    End Property

    '************
    '** Focus **
    '************
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            ' FindForm gives Nothing when the control is not on a form, which the Focus setter
            ' checks for.
            Return FindForm()
        End Get
    End Property
    ''' <summary>
    ''' Inside a ContainedForm, both True and False go to ApplicationFocus. Otherwise only True
    ''' acts, focusing the whole form, and False is ignored. This path acts only when the control is on
    ''' a form.
    ''' </summary>
    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            Dim containedForm As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If containedForm IsNot Nothing Then
                containedForm.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property
    '**************
    '** FONT     **
    '************** 
    Private m_hFont As IntPtr

    Public Property FONTS() As String
        Get
            ' The spec is read back from the stored handle, not from Font, so a font assigned
            ' directly through Font is not reflected here.
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim newFont As Font
            Dim hFont As IntPtr
            ' WidgetCreateFont fills hFont by reference. The control keeps the handle and uses the
            ' returned Font for drawing.
            newFont = WidgetManagement.WidgetCreateFont(value, hFont)
            Me.Font = newFont
            m_hFont = hFont
        End Set
    End Property

    '*************
    '** Height **
    '*************
    Public Property Height As Integer Implements IGenericAttributes.Height
        Get
            ' This declaration hides Control.Height. Code holding a WRadioButton reference gets
            ' the library's dialog value, while code holding a Control reference reaches the base
            ' property. Width, Visible and the interface members follow the same pattern.
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

    '*****************
    '** HelpFile    **
    '*****************
    Private m_helpFile As String
    Public Property [HelpFile]() As String Implements IGenericAttributes.HelpFile
        Get
            ' The help file and help topic are plain stored strings with no checks applied.
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    '*****************
    '** HelpTopic   **
    '*****************

    Private m_helpTopic As String
    Public Property [HelpTopic]() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    '*********************
    '** InsideHeight    **
    '*********************
    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim ret As Integer = ClientSize.Height
            ' For a widget that WidgetSharedLibrary reports as level 0, the parent form's client
            ' height is returned instead of the control's own.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                ret = ImmediateParentForm.ClientSize.Height
            End If
            Return ret
        End Get
    End Property

    '*********************
    '** InsideWidth    **
    '*********************
    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim ret As Integer = ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                ' Uses the same level 0 rule as InsideHeight, applied to the width.
                ret = ImmediateParentForm.ClientSize.Width
            End If
            Return ret
        End Get
    End Property

    '********************
    '** Label          **
    '********************
    Public Property Label() As String
        Get
            ' OnPaint draws this value, so setting it changes the caption the user sees.
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    '**********************
    '** Pen              **
    '********************** 
    Public Property Pen() As Color
        Get
            ' Pen colours only the label text; the glyph colours come from CustomDrawing.
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    '*********************
    '** RestoreScreen   **
    '*********************
    Public Property RestoreScreen As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            ' The getter always returns False and the setter discards its value.
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' nothing :)
        End Set
    End Property

    '**********************
    '** Sensitive        **
    '********************** 
    Public Property Sensitive() As Boolean
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Disabling through Sensitive makes OnPaint draw the Inactive glyph states.
            Me.Enabled = value
        End Set
    End Property

    '*************************
    '** StackingOrder       **
    '*************************
    Public Property [StackingOrder]() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' This is the index in Parent.Controls, where 0 is the front. Changing it also moves
            ' the button between radio groups, because CheckedChanged walks that same order. It
            ' needs Parent to be set.
            Return [Parent].Controls.IndexOf(Me)
        End Get
        Set(ByVal value As Integer)
            [Parent].Controls.SetChildIndex(Me, value)
        End Set
    End Property

    '*****************
    '** UserData    **
    '*****************
    Private m_userData As String
    Public Property [UserData]() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    '***********
    '** Value **
    '***********
    Public Property Value() As Boolean
        Get
            ' Setting Value to True runs the CheckedChanged grouping but not Click, so no CHANGED
            ' event is logged.
            Return Checked
        End Get
        Set(ByVal value As Boolean)
            Checked = value
        End Set
    End Property

    '***************
    '** Version   **
    '***************
    Private Const m_Version As String = "10.0"

    Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    '*************
    '** Visible **
    '*************
    Public Property [Visible] As Boolean Implements IGenericAttributes.[Visible]
        Get
            ' The getter reads the base Visible directly, while the setter goes through
            ' WidgetSharedLibrary.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property
    '***********
    '** Width **
    '***********
    Public Property Width As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            ' The width is held by WidgetSharedLibrary in its dialog terms, like Height, X and Y.
            WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property
    '*********
    '** X   **
    '*********
    Public Property X As Integer Implements IGenericAttributes.X
        Get
            ' The position comes from WidgetSharedLibrary, not from Control.Left.
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property
    '*********
    '** Y   **
    '*********
    Public Property Y As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property
#Region "IDialogAttributes"
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            ' Every dialog attribute in this region is stored and read by WidgetSharedLibrary,
            ' keyed by this instance.
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Returns only the first menu entry, and an empty string when the menu has no entries.
            If SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Replaces the whole menu with a single entry, so setting it to "Close" leaves exactly
            ' {"Close"} and drops any other entries.
            Dim list As New List(Of String)()
            list.Add(value)
            SystemMenu = list.ToArray()
        End Set
    End Property

    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            ' Another name for SystemMenu; both read and write the same library value.
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            ' Not an interface member. The property name Closeable maps to the library's Closable.
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    Public Property [Columns]() As Integer
        Get
            Return WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogColumns(Me) = value
        End Set
    End Property
#End Region

    Private Sub WRadioButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ' Because AutoCheck is off, this is the only user path to checking. Clicking an already
        ' checked button raises no CheckedChanged, yet the CHANGED event is still logged on every
        ' click.
        Checked = True
        WidgetManagement.BPW_log_event(Me, 0S, "CHANGED")
    End Sub

    ''' <summary>
    ''' CheckBox does not clear its siblings, so grouping is done here. A group is a run of
    ''' WRadioButton controls in creation order, which is the reverse of Parent.Controls order
    ''' because the host brings each new child to the front. It begins at one with TabStop set and
    ''' ends before the next one with TabStop set. Other control types inside the run neither end
    ''' the group nor get changed. Only the exact type counts, so subclasses are ignored. Requires
    ''' Parent to be set.
    ''' </summary>
    Private Sub WRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.CheckedChanged
        ' Only a change to checked does any work. Each sibling that is set to False raises its own
        ' CheckedChanged, which stops right here, so the handlers never recurse.
        If Checked Then
            Dim sibling As Control
            ' Walks from this control, inclusive, toward the earlier-created buttons (higher
            ' indexes), clearing checked siblings until it passes the group's first button (the
            ' one with TabStop). If this button has TabStop, it leads the group and the walk stops
            ' at once.
            For index As Integer = [Parent].Controls.IndexOf(Me) To [Parent].Controls.Count - 1
                ' For example, with buttons A (TabStop), B and C created in that order, Controls
                ' holds C at 0, B at 1 and A at 2. Checking B clears A in this loop, then C in the
                ' next one.
                sibling = [Parent].Controls(index)
                If sibling.GetType() Is GetType(WRadioButton) Then
                    If sibling IsNot Me AndAlso CType(sibling, WRadioButton).Checked Then
                        CType(sibling, WRadioButton).Checked = False
                    End If
                    ' TabStop is tested after clearing, so the group's leading button is itself
                    ' unchecked before the walk stops.
                    If sibling.TabStop Then
                        Exit For
                    End If
                End If
            Next
            ' Walks toward the later-created buttons (lower indexes), skipping this control, and
            ' stops before touching the next button with TabStop, since that one leads the
            ' following group.
            For index As Integer = [Parent].Controls.IndexOf(Me) To 0 Step -1
                sibling = [Parent].Controls(index)
                If sibling IsNot Me AndAlso sibling.GetType() Is GetType(WRadioButton) Then
                    ' TabStop is tested before clearing, so the leader of the next group is left
                    ' as it is.
                    If sibling.TabStop Then
                        Exit For
                    End If
                    If CType(sibling, WRadioButton).Checked Then
                        CType(sibling, WRadioButton).Checked = False
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub WRadioButton_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes modifier keys, so only a plain F1 matches; Shift+F1 does not.
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WRadioButton_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseClick
        ' Only a right-button click opens help, and only when WidgetManagement allows it.
        If e.Button = MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

End Class
