' Hosts a prompt label, an image box and a combo widget, and places them inside the WidgetDialog
' form that contains this control. Combo settings such as Items, Selection and colours are passed
' to the inner combo. Dialog settings such as Title, system menu and size are passed to the form
' found through FindForm. After the properties are set, FinalizeLayout must run. It resets the
' label and combo to their designer positions, then either grows the dialog to fit them (form
' AutoSize on) or fits the combo into the size already given. Through ICustomTypeDescriptor,
' reflection-based callers see only the property names listed in VisibleProperties.
Imports System.ComponentModel
Imports WCombo

Imports WidgetControl
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl.WidgetManagement

''' <summary>
''' Combo widget
''' </summary>
Public Class DCombo
    Implements IDialog, IDialogAttributes, ICustomTypeDescriptor


#Region "member variables"

    ''' <summary>
    ''' Designer positions of the label and the combo, captured once in the constructor. Both layout
    ''' routines reset to these before measuring, so repeated FinalizeLayout calls start from the
    ''' same place and offsets from earlier runs are not added up.
    ''' </summary>
    Private m_LabelAnchor As Point      ' helps us get out of fixed size woes
    Private m_cWidgAnchor As Point      ' and out of trouble with autosize
    ''' <summary>
    ''' Whitelist used by FilterProperties. Only properties whose names appear here exactly, with
    ''' case-sensitive matching, are returned from GetProperties. A new public property stays hidden
    ''' from descriptor-based callers until its name is added here.
    ''' </summary>
    Private VisibleProperties() As String = _
        { _
        "Background", _
        "Border", _
        "Closeable", _
        "Columns", _
        "DropDownButton", _
        "Editable", _
        "Font", _
        "Height", _
        "HelpFile", _
        "HelpTopic", _
        "InsideHeight", _
        "InsideWidth", _
        "ItemCount", _
        "Items", _
        "ListBackground", _
        "ListPen", _
        "Maximizable", _
        "Minimizable", _
        "Movable", _
        "Pen", _
        "Resizable", _
        "RestoreScreen", _
        "Rows", _
        "Scrollbar", _
        "Selection", _
        "Sensitive", _
        "ShowList", _
        "StackingOrder", _
        "SystemMenu", _
        "SystemMenuCount", _
        "SystemMenuEvent", _
        "TabStop", _
        "Text", _
        "Title", _
        "UserData", _
        "Version", _
        "Visible", _
        "Width", _
        "X", _
        "Y", _
        "Location", _
        "Size" _
        }
    Private m_ColumsSet As Boolean      ' fix for MSG bug
    ''' <summary>
    ''' Font handle produced by WidgetCreateFont in the FONTS setter. The FONTS getter reads its
    ''' font spec back from this handle.
    ''' </summary>
    Private m_hFont As IntPtr
    Private m_listBackground As Color = MyBase.BackColor
    Private m_listPen As Color = MyBase.ForeColor
    Private m_scrollbar As Boolean = True

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' remember where the designer put things
        m_LabelAnchor = m_Label.Location
        ' Both anchors must be read after InitializeComponent, because only then do the child
        ' controls exist at their designed locations.
        m_cWidgAnchor = m_ComboBox.Location
    End Sub

#Region "local functions"

    ''' <summary>
    ''' Focus is not set here directly. The timer started here moves it to the combo on a later
    ''' tick, after loading has finished.
    ''' </summary>
    Private Sub DCombo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFocusTimer.Start()
    End Sub
    ''' <summary>
    ''' Selects the combo, then stops the timer, so focus is moved only once per load.
    ''' </summary>
    Private Sub SetFocusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetFocusTimer.Tick
        m_ComboBox.Select()
        SetFocusTimer.Stop()
    End Sub

    ''' <summary>
    ''' Centers the prompt if that's the way the app programmer wants it.
    ''' </summary>
    Private Sub CenterPrompt()
        ' assume prompt and form are already repositioned.
        ' in the center of the parentform.
        Dim formRect As Rectangle = ImmediateParentForm.ClientRectangle
        ' Works in this control's coordinates. The target X is the point where the prompt's centre
        ' lines up with the centre of this widget, plus a 6-pixel bump.
        Dim promptRect As Rectangle = m_Label.Bounds
        Dim widgetRect As Rectangle = Me.Bounds
        Dim promptX As Integer ' our final answer
        Dim centerX As Integer
        Dim widgetCenterX As Integer
        Dim promptCenterX As Integer
        Dim nudge As Integer   ' a little fudge ...

        centerX = formRect.Size.Width / 2
        ' Using `/` gives Doubles, which are rounded back to Integer with round-half-to-even. A
        ' width of 101 halves to 50, and 103 halves to 52.
        widgetCenterX = widgetRect.Size.Width / 2
        promptCenterX = promptRect.Size.Width / 2

        ' This puts them both at the center
        promptX = widgetCenterX - promptCenterX

        ' Give it a little bump so it doesn't run off the left edge
        nudge = 6
        promptX += nudge

        ' always go for the prompt
        If promptX > promptRect.X Then
            ' The prompt is only ever moved to the right of its current X. Example: a 300-wide
            ' widget and a 100-wide prompt give 150 - 50 + 6 = 106. A label already at X 120 stays
            ' where it is.
            m_Label.Location = New Point(promptX, promptRect.Y)
        End If
    End Sub

    ''' <summary>
    ''' Center the combobox relative to the form
    ''' </summary>
    Private Sub CenterWidget()
        ' Need to center relative to widget dialog, not parent form.
        Dim formRect As Rectangle = ImmediateParentForm.ClientRectangle
        Dim widgetRect As Rectangle = Me.Bounds
        Dim promptRect As Rectangle = m_Label.Bounds
        Dim comboRect As Rectangle = m_ComboBox.Bounds
        Dim widgCtrX As Integer
        Dim centerX As Integer
        Dim widgetCenterX As Integer
        Dim comboCenterX As Integer
        Dim centerComboX As Integer
        Dim centerComboY As Integer

        centerX = formRect.Size.Width / 2
        widgetCenterX = widgetRect.Size.Width / 2
        comboCenterX = comboRect.Size.Width / 2
        ' This is the combo X that would centre it within this widget. The next lines shift it by
        ' half the difference between the form's client width and the widget's width.
        centerComboX = widgetCenterX - comboCenterX
        widgCtrX = ((formRect.Width - widgetRect.Width) / 2)
        ' Example: form client width 400, widget width 380, combo width 200 give 190 - 100 + 10 =
        ' 100.
        centerComboX += widgCtrX
        ' The combo is always placed directly under the prompt, so the prompt must already be at
        ' its final vertical position when this runs.
        centerComboY = promptRect.Bottom
        m_ComboBox.Location = New Point(centerComboX, centerComboY)
    End Sub

    ''' <summary>
    ''' Makes the prompt left justified with the widget. It's o.k. to make the
    ''' prompt bigger/taller than widgets in the dialog.
    ''' </summary>
    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Make dialog fit tightly around this widget.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        ' sweep any left/center/right prompt functions
        ' that have been done.
        m_Label.Location = m_LabelAnchor
        ' Undoes any centring or justification from an earlier layout pass, so the size
        ' calculations below measure the designer layout.
        m_ComboBox.Location = m_cWidgAnchor

        ' Auto size
        Dim formRect As Rectangle = ImmediateParentForm.Bounds
        Dim widgRect As Rectangle = Me.Bounds
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim promptRect As Rectangle = m_Label.Bounds
        Dim widgCombo As Rectangle = m_ComboBox.Bounds
        Dim maxwidth As Integer = Math.Max(widgCombo.Width, promptRect.Width)
        Dim widgmarginX As Integer
        Dim captionHeight As Integer
        Dim widthinflate As Integer
        Dim heightinflate As Integer
        Dim finalheight As Integer = 0
        Dim finalwidth As Integer = 0
        Dim vergap As Integer

        ' Calculate margins between dialog and widget
        widgmarginX = formRect.Width - widgRect.Width
        ' The part of the form's height outside its client area, such as the title bar and
        ' borders.
        captionHeight = formRect.Height - ImmediateParentForm.ClientRectangle.Height

        ' calculate final size and things relative 
        ' to edge of ImageBox for height and edge of dialog
        ' for width.  No point in worrying about label/widget
        ' left alignment unless BOTH label and widget are wider
        ' than namebox.  Then, don't worry about relationship
        ' between namebox and either label or widget.  The
        ' dialog just gets a little wider without showing any
        ' more of the namebox.  However, right drift of the
        ' widget will put space between it and the prompt (even
        ' if the prompt is wider) since both are centered in the
        ' allotted space.

        ' calculate final height to fit
        finalheight += promptRect.Y                          ' prompt above widget

        ' Height needed is the prompt's top offset, plus the prompt, plus the combo, plus a fixed
        ' 10 pixels.
        finalheight += promptRect.Height                        ' prompt
        finalheight += widgCombo.Height                       ' widget

        finalheight += 10                   ' and something for decoration

        ' trim off extra pixels between widget and imagebox, if necessary
        If widgCombo.Top < (imageRect.Bottom + 4) Then

            ' This runs only when the combo's top is less than 4 pixels below the image box's
            ' bottom. The gap up to that 4-pixel line is added twice, once above and once below
            ' the content. Example: image bottom 50 and combo top 40 give 14, so 28 pixels are
            ' added.
            vergap = imageRect.Bottom - widgCombo.Top + 4
            finalheight += (vergap * 2)
        End If

        ' calculate the final width to fit
        finalwidth += Math.Max(promptRect.Width, widgCombo.Width)

        ' Width is the wider of the prompt and combo, plus the form-to-widget width difference on
        ' each side. Example: 200 + 2 × 20 = 240.
        finalwidth += (widgmarginX * 2)

        ' The height difference is measured against this widget, while the width difference is
        ' measured against the whole form. That is because finalwidth already includes the form's
        ' margins.
        heightinflate = finalheight - widgRect.Height
        widthinflate = finalwidth - formRect.Width

        ' The form is handed both differences. The rectangles are read again afterwards because
        ' the sizes from before this call no longer apply.
        ImmediateParentForm.AutoSizeInflate(widthinflate, heightinflate)

        ' now get recalculated rectangles 
        formRect = ImmediateParentForm.Bounds
        widgRect = Me.Bounds
        ' Uses the prompt and combo heights from before the inflate. Only the widget's height is
        ' taken from the refreshed bounds.
        Dim myheight As Integer = promptRect.Height + widgCombo.Height
        Dim spareheight As Integer = widgRect.Height
        ' Centres the prompt-plus-combo block vertically. Example: widget height 120 and content
        ' height 41 give 60 - 20.5 = 39.5, which rounds to 40.
        Dim ytopoffset As Integer = (spareheight / 2) - (myheight / 2)

        ' move prompt down 
        m_Label.Location = New Point(promptRect.X, ytopoffset)

        ' move widget up to bottom edge 
        promptRect = m_Label.Bounds

        ' The combo keeps its anchor X and sits right under the moved prompt. CenterWidget then
        ' sets its final X.
        m_ComboBox.Location = New Point(widgCombo.X, promptRect.Bottom)
        widgCombo = m_ComboBox.Bounds

        ' center and left justify are the only choices here
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        ' horizontal centering always centers the widget
        CenterWidget()
    End Sub

    ''' <summary>
    ''' The dialog has been sized by the coder.   Get the widget to fit snug
    ''' into the available space.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        ' adjust our stuff to fit in
        m_Label.Location = m_LabelAnchor
        ' Same reset as in AutoSizeAdjust, so the fixed-size calculations start from the designer
        ' layout.
        m_ComboBox.Location = m_cWidgAnchor
        Dim formRect As Rectangle = ImmediateParentForm.Bounds
        Dim widgRect As Rectangle = Me.Bounds
        Dim promptRect As Rectangle = m_Label.Bounds
        Dim widgCombo As Rectangle = m_ComboBox.Bounds
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim horinflate As Integer
        Dim finalheight As Integer
        Dim finalwidth As Integer
        Dim availableHeight As Integer

        ' make sure we have enough horizontal space
        If promptRect.Right > widgRect.Width Then
            ' don't resize the widget, just the dialog
            horinflate = promptRect.Right - widgRect.Width
            ' Only the dialog is widened, by however far the prompt sticks out. Example: a prompt
            ' ending at 320 in a 300-wide widget widens the dialog by 20 and leaves the height
            ' unchanged.
            ImmediateParentForm.AutoSizeInflate(horinflate, 0)

            ' refresh the rectangles on the layout
            formRect = ImmediateParentForm.Bounds
            widgRect = Me.Bounds
        End If

        ' The combo's height is whatever the widget height leaves after the prompt's top offset
        ' and the prompt's own height.
        finalheight = widgRect.Height

        finalheight -= promptRect.Y

        finalheight -= promptRect.Height

        ' make sure the prompt doesn't run into the image edge
        If promptRect.Bottom < (imageRect.Bottom + 5) Then

            ' If the prompt ends less than 5 pixels below the image box, twice that shortfall is
            ' also taken from the combo height. Example: prompt bottom 95 and image bottom 100
            ' give (105 - 95) × 2 = 20.
            Dim delta As Integer = ((imageRect.Bottom + 5) - promptRect.Bottom) * 2
            finalheight -= delta
        End If

        ' The same widen-only check, done for the combo's right edge. Bounds are refreshed
        ' afterwards, so the combo width below uses the widened widget.
        If widgCombo.Right > widgRect.Width Then
            ' don't resize the widget, just the dialog
            horinflate = widgCombo.Right - widgRect.Width
            ImmediateParentForm.AutoSizeInflate(horinflate, 0)

            ' refresh the rectangles on the layout
            formRect = ImmediateParentForm.Bounds
            widgRect = Me.Bounds
        End If

        finalwidth = widgRect.Width

        ' The combo is made 20 pixels narrower than the widget. It is then centred horizontally by
        ' CenterWidget.
        finalwidth -= 20       ' so they won't run together

        ' Both combo dimensions are set here. Its height is the space left below the prompt, so
        ' the list portion grows with the fixed dialog height.
        Me.m_ComboBox.Size = New Size(finalwidth, finalheight)
        ' immediately update for center aims
        widgCombo = m_ComboBox.Bounds
        availableHeight = promptRect.Height + widgCombo.Height

        Dim heightcenter As Integer = widgRect.Height

        ' Vertical start of the prompt that centres prompt and combo together. Example: widget
        ' height 200 and content height 60 give 100 - 30 = 70.
        Dim myverticaloriginoffset As Integer = (heightcenter / 2) - (availableHeight / 2)

        If (myverticaloriginoffset + promptRect.Height) < (imageRect.Bottom + 5) Then
            ' Pushes the block down until the prompt's bottom is at least 5 pixels below the image
            ' box. Example: offset 70 and prompt height 20 give 90. With an image bottom of 100,
            ' the offset grows by 15 to 85.
            myverticaloriginoffset += (((imageRect.Bottom + 5) - (myverticaloriginoffset + promptRect.Height)))
        End If

        m_Label.Location = New Point(promptRect.X, myverticaloriginoffset)

        ' promptrect is stale now
        promptRect = m_Label.Bounds
        ' The combo follows the prompt directly, using the label's refreshed bounds rather than
        ' the stale rectangle.
        m_ComboBox.Location = New Point(widgCombo.X, promptRect.Bottom)

        widgCombo = m_ComboBox.Bounds

        ' center and left justify are the only choices here
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        ' Horizontal centering always centers the widget
        CenterWidget()
    End Sub

    ''' <summary>
    ''' Builds a new collection holding only the descriptors whose Name is in VisibleProperties. The
    ''' output keeps the order of the input collection, not the order of the whitelist. Names that
    ''' are not found are skipped without error.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim FilteredPds As PropertyDescriptorCollection

        Dim FilteredList As New List(Of String)
        For Each str As String In VisibleProperties
            FilteredList.Add(str)
        Next

        FilteredPds = New PropertyDescriptorCollection(New PropertyDescriptor() {})

        For Each pd As PropertyDescriptor In pdc
            ' List.Contains compares strings ordinally, so "text" would not match "Text".
            If FilteredList.Contains(pd.Name) Then
                FilteredPds.Add(pd)
            End If
        Next

        Return FilteredPds
    End Function
#End Region

#Region "Magic Property Control"
    Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Each descriptor method passes True for noCustomTypeDesc. That makes TypeDescriptor use
        ' reflection instead of calling back into this ICustomTypeDescriptor, which would
        ' otherwise recurse.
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

    Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim pds As PropertyDescriptorCollection
        ' Both GetProperties overloads first take the full reflected set, with the attribute
        ' filter applied when one is given. They then narrow it to the whitelist.
        pds = TypeDescriptor.GetProperties(Me, attributes, True)
        Return FilterProperties(pds)
    End Function

    Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim pds As PropertyDescriptorCollection
        pds = TypeDescriptor.GetProperties(Me, True)
        Return FilterProperties(pds)
    End Function

    Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Descriptor reads and writes are applied to this control itself, never to the inner combo
        ' or the form.
        Return Me
    End Function
#End Region

#Region "Title, system menu handlers"

    ''' <summary>
    ''' Try to work no matter where we are.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetDialog
        Get
            ' Returns Nothing when the control is not on a form, or when its form is not a
            ' WidgetDialog. Callers below either check for that or require a hosting WidgetDialog.
            Return TryCast(Me.FindForm(), WidgetDialog)
        End Get
    End Property

    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            ' Reports False when there is no hosting WidgetDialog. The setter then does nothing.
            ' The three properties that follow behave the same way.
            Return Not (ImmediateParentForm Is Nothing) AndAlso ImmediateParentForm.Maximizable
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return Not (ImmediateParentForm Is Nothing) AndAlso ImmediateParentForm.Minimizable
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return Not (ImmediateParentForm Is Nothing) AndAlso ImmediateParentForm.Movable
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return Not (ImmediateParentForm Is Nothing) AndAlso ImmediateParentForm.Resizable
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property


    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenu
            End If
            Return Nothing
        End Get
        Set(ByVal value As String())
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.SystemMenu = value
            End If
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' shortcut
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then
                Return String.Empty
            End If
            ' Single-string view of the system menu: the first entry, or an empty string when the
            ' menu is Nothing or empty.
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' shortcut
            Dim strings As New List(Of String)
            ' Setting the single string replaces the whole menu with a one-entry array. Example:
            ' setting "Close" leaves SystemMenu as {"Close"}, and SystemMenuCount is then read
            ' from the form.
            strings.Add(value)
            SystemMenu = strings.ToArray
        End Set
    End Property
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            ' shortcut
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            ' shortcut
            SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuCount
            End If
            ' Without a hosting WidgetDialog both the count and the event read as 0.
            Return 0
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            End If
            Return 0
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            End If
            Return CStr(0)
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property

    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IDialog.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            ' Layout of the parent is suspended while the attribute is applied, so a change that
            ' affects size is laid out once on ResumeLayout. The parent must not be Nothing here.
            Parent.SuspendLayout()
            ' The name match is case-insensitive for FONT only. Every other name goes to the
            ' shared library, which resolves it against this control.
            If name.ToUpper = "FONT" Then
                SetFont(DirectCast(value, Font))
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
            Parent.ResumeLayout()
        End Set
    End Property

    ''' <summary>
    ''' This handles the entire widget
    ''' </summary>
    ''' <param name="value"></param>
    Private Sub SetFont(ByVal value As Font)
        ' Title, border, menu, etc.
        Dim imageSize As Size = m_ImageBox.Image.Size
        ' The image size and the label padding are saved before the font changes and put back
        ' afterwards, so the new font cannot alter them.
        Dim labelPadding As Padding = m_Label.Padding
        MyBase.Font = value
        ImmediateParentForm.Font = value
        m_ImageBox.Size = imageSize
        m_Label.Padding = labelPadding
        ' Runs after the form's font has changed, so the form sizes its own parts against the new
        ' font. This path requires a hosting WidgetDialog.
        ImmediateParentForm.AdjustBPSize()
    End Sub

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IDialog.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property


    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IDialog.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
#End Region

#Region "widget interface functions"
    ''' <summary>
    ''' Indicates the name of the widget.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Shared, so the widget kind can be read without creating an instance.
            Return "Combo"
        End Get
    End Property

    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DefaultButton
            End If
            Return 0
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
        Set(ByVal value As String())
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DialogButtons = value
            End If
        End Set
    End Property

    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            ' A new array is built on each read, so a caller that changes it does not change later
            ' results.
            Return New String() {"OK", "Cancel"}
        End Get
    End Property

    Public Sub FinalizeLayout() Implements WidgetControl.IDialog.FinalizeLayout
        Me.SuspendLayout()
        ' The form's AutoSize chooses the path. Setting Width or Height through this control
        ' clears AutoSize, which switches later calls to the fixed-size path.
        If ImmediateParentForm.AutoSize Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If

        Me.ResumeLayout()
        ' Layout stays suspended while the adjust routines move children. PerformLayout then
        ' forces one pass with the final positions.
        Me.PerformLayout()
    End Sub
#End Region

#Region "f_ control functions"

    Public Property Background() As System.Drawing.Color
        Get
            Return m_ComboBox.Background
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_ComboBox.Background = value
            ' The form's back colour follows the combo background, so the dialog area around the
            ' widget matches it.
            ImmediateParentForm.BackColor = value
        End Set
    End Property

    Public Property Border() As Boolean
        Get
            Return m_ComboBox.Border
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.Border = value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            ' Unlike Maximizable and the related properties, this one and Background, X and Y read
            ' and write the form without checking for it. A hosting WidgetDialog is required
            ' before using them.
            Return ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return m_ComboBox.Columns
        End Get
        Set(ByVal value As Integer)
            ' The flag is set whenever Columns is assigned, even if the value is unchanged.
            m_ComboBox.Columns = value
            m_ColumsSet = True ' fix for msg bug
        End Set
    End Property

    Public Property DropDownButton() As Boolean
        Get
            Return m_ComboBox.DropDownButton
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.DropDownButton = value
        End Set
    End Property

    Public Property Editable() As Boolean
        Get
            Return m_ComboBox.Editable
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.Editable = value
        End Set
    End Property

    Public Property Focus() As Boolean
        Get
            Return m_ComboBox.Focus
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.Focus = value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            ' The spec comes from the stored handle, not from the Font property. It therefore
            ' describes the most recent FONTS assignment.
            Return WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim fnt As Font
            Dim hFont As IntPtr

            ' WidgetCreateFont returns the Font and hands back its handle through the second
            ' argument. Both are kept: the handle for the getter, and the Font applied through
            ' SetFont.
            fnt = WidgetCreateFont(value, hFont)
            m_hFont = hFont
            SetFont(fnt)
        End Set
    End Property

    Public Property Justification() As DialogJustification
        Get
            ' should be either left or center
            If m_Label.TextAlign = ContentAlignment.TopLeft Then Return DialogJustification.Left
            ' Only TopLeft alignment reads as Left. Every other label alignment reports Center,
            ' which matches the two choices used by the layout routines.
            Return DialogJustification.Center
        End Get
        Set(ByVal value As DialogJustification)
            ' set up horizontal based on justification
            Select Case value
                ' Enum values other than Center and Left are ignored, leaving the alignment as it
                ' was.
                Case DialogJustification.Center
                    m_Label.TextAlign = ContentAlignment.TopCenter

                Case DialogJustification.Left
                    m_Label.TextAlign = ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return m_ComboBox.ItemCount
        End Get
    End Property

    Public Property Items() As String()
        Get
            Return m_ComboBox.Items
        End Get
        Set(ByVal value As String())
            m_ComboBox.Items = value
        End Set
    End Property

    Public Property ListBackground() As System.Drawing.Color
        Get
            Return m_ComboBox.ListBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_ComboBox.ListBackground = value
        End Set
    End Property

    Public Property ListPen() As System.Drawing.Color
        Get
            Return m_ComboBox.ListPen
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_ComboBox.ListPen = value
        End Set
    End Property

    Public Property Pen() As System.Drawing.Color
        Get
            Return m_ComboBox.Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The label text colour follows Pen, but the getter reads it back from the combo only.
            m_Label.ForeColor = value
            m_ComboBox.Pen = value
        End Set
    End Property

    Public Property Rows() As Integer
        Get
            Return m_ComboBox.Rows
        End Get
        Set(ByVal value As Integer)
            m_ComboBox.Rows = value
        End Set
    End Property

    Public Property Scrollbar() As Boolean
        Get
            Return m_ComboBox.Scrollbar
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.Scrollbar = value
        End Set
    End Property

    Public Property Selection() As Integer
        Get
            Return m_ComboBox.Selection
        End Get
        Set(ByVal value As Integer)
            m_ComboBox.Selection = value
        End Set
    End Property

    Public Property Sensitive() As Boolean
        Get
            Return m_ComboBox.Sensitive
        End Get
        Set(ByVal value As Boolean)
            m_ComboBox.Sensitive = value
        End Set
    End Property

    Public WriteOnly Property ShowList() As Boolean
        Set(ByVal value As Boolean)
            ' Write-only, so there is no way here to read whether the list is shown.
            m_ComboBox.ShowList = value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return m_ComboBox.Text
        End Get
        Set(ByVal value As String)
            m_ComboBox.Text = value
        End Set
    End Property

    Public Shadows Property Width() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Width
            End If
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ' Giving an explicit size turns off the form's AutoSize. Otherwise FinalizeLayout
                ' would size the dialog to fit and override the value.
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            ElseIf ParentForm IsNot Nothing Then
                ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    Public Shadows Property Height() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Height
            End If
            Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            ElseIf ParentForm IsNot Nothing Then
                ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Property X() As Integer
        Get
            Return ImmediateParentForm.Location.X
        End Get
        Set(ByVal value As Integer)
            ' Manual start position makes the form keep the assigned location instead of having
            ' its position chosen when it is shown.
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return ImmediateParentForm.Location.Y
        End Get
        Set(ByVal value As Integer)
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
        End Set
    End Property
    Public Property PromptString() As String
        Get
            ' Prompt text is the label's text. Changing it alters the label bounds that the next
            ' FinalizeLayout measures.
            Return m_Label.Text
        End Get
        Set(ByVal value As String)
            m_Label.Text = value
        End Set
    End Property
#End Region

End Class
