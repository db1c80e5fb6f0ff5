''' <summary>
''' A user control that shows a prompt label, an image box and a list box inside a WidgetDialog
''' form, and exposes the list and dialog settings as properties. Most dialog-level properties
''' forward to the hosting WidgetDialog, found through FindForm, while list-level properties forward
''' to m_ListBox. FinalizeLayout drives the geometry: it resets the label and list to their designer
''' positions, then either grows the form around the content when the parent auto-sizes or fits the
''' list into the fixed form, and finally places the prompt and centers the list. The
''' ICustomTypeDescriptor members pass through to TypeDescriptor, except that the property set is
''' cut down to the names in VisibleProperties. Attribute access by name goes through
''' WidgetSharedLibrary, with font changes routed to SetFont.
''' </summary>
Public Class DList
    Implements System.ComponentModel.ICustomTypeDescriptor
    Implements WidgetControl.IDialog
    Implements WidgetControl.IDialogAttributes

    ''' <summary>
    ''' Designer position of m_Label, captured once in the constructor; both layout paths reset to
    ''' it before measuring, so repeated FinalizeLayout calls do not compound earlier moves, and
    ''' LeftJustPrompt reuses its X.
    ''' </summary>
    Private m_LabelAnchor As Point
    ''' <summary>
    ''' Designer position of m_ListBox, captured with m_LabelAnchor and reset to before each layout
    ''' pass for the same reason.
    ''' </summary>
    Private m_lWidgAnchor As Point
    ''' <summary>
    ''' Whitelist applied by FilterProperties: only properties whose Name matches one of these
    ''' strings exactly (case-sensitive) are reported through GetProperties. Properties of this
    ''' class not listed here, such as Justification, FONTS or PromptString, stay callable but are
    ''' not reported.
    ''' </summary>
    Private VisibleProperties() As String = {"Background", "Border", "Closeable", "Columns", "Height", "HelpFile", "HelpTopic", _
        "InsideHeight", "InsideWidth", "ItemCount", "Items", "Maximizable", "Minimizable", _
        "Movable", "MultiSelect", "Pen", "Resizable", "RestoreScreen", "Rows", "Selection", _
        "Sensitive", "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", _
        "TabStop", "Title", "TopItem", "UserData", "Version", "Visible", "Width", _
        "X", "Y", "Location", "Size"}
    ''' <summary>
    ''' Font handle produced by WidgetCreateFont in the FONTS setter and read back by the FONTS
    ''' getter to rebuild the font spec.
    ''' </summary>
    Private m_hFont As IntPtr
    ''' <summary>
    ''' Set once Rows is assigned and never cleared; FixedSizeAdjust then caps the list height at
    ''' the list box's current height instead of stretching it to fill the form.
    ''' </summary>
    Private m_RowsSet As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_LabelAnchor = m_Label.Location
        ' Captured after InitializeComponent so the anchors hold the designer-placed locations,
        ' before any layout code has moved the controls.
        m_lWidgAnchor = m_ListBox.Location
    End Sub

    ''' <summary>
    ''' Focus is handed to the list box from SetFocusTimer rather than set directly here.
    ''' </summary>
    Private Sub DList_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' 11/16/10: SendKeys.Send works alright the first time
        ' but not after "script loop."  Some type of internal
        ' problem with user events, I can't figure it out.
        ' Use a timer and all of a sudden it works.
        SetFocusTimer.Start()
    End Sub

    Private Sub SetFocusTimer_Tick(sender As Object, e As System.EventArgs) Handles SetFocusTimer.Tick
        ' Weird: this makes it work the first time after the form displays,
        ' but not subsequently.
        m_ListBox.Select()
        ' Stopping on the first tick makes the timer a one-shot, so focus is not pulled back to
        ' the list on later ticks.
        SetFocusTimer.Stop()
    End Sub

    ''' <summary>
    ''' Horizontally centers the prompt over the form's client area by adding the label's offset
    ''' within this control to the offset of this control within the client area. Example: client
    ''' width 400, control width 300, label width 100 gives 150 - 50 = 100, plus (400 - 300) / 2 =
    ''' 50, so X = 150. Each / produces a Double that is rounded when stored in an Integer.
    ''' </summary>
    Private Sub CenterPrompt()
        ' Autosize form
        Dim ParentLocation = ImmediateParentForm.ClientRectangle
        Dim imageBounds = m_ImageBox.Bounds
        Dim promptBounds = m_Label.Bounds
        Dim CtlBounds As Rectangle = Me.Bounds
        Dim textWidth As Integer
        Dim dialogWidth As Integer
        Dim labelX As Integer

        Dim Xloc As Integer
        Dim Yloc As Integer
        Dim XCenter As Integer
        XCenter = ParentLocation.Size.Width / 2
        dialogWidth = CtlBounds.Size.Width / 2
        textWidth = promptBounds.Size.Width / 2
        labelX = dialogWidth - textWidth
        Xloc = CInt((ParentLocation.Width - CtlBounds.Width) / 2)
        Xloc = labelX + Xloc
        Yloc = promptBounds.Y
        ' The label is moved only if the centered X lies right of its current X, or if its top
        ' lies below the image; otherwise it keeps its position and is not pulled left over the
        ' image.
        If Xloc > promptBounds.X Or Yloc > imageBounds.Bottom Then
            m_Label.Location = New Point(Xloc, promptBounds.Y)
        End If
    End Sub

    ''' <summary>
    ''' Same centering arithmetic as CenterPrompt but for the list width, and the list's top is
    ''' always set to the label's bottom, so the list sits directly under the prompt.
    ''' </summary>
    Private Sub CenterWidget()
        ' Autosize form
        Dim ParentLocation As Rectangle = ImmediateParentForm.ClientRectangle
        Dim CtlBounds As Rectangle = Me.Bounds
        Dim labelBounds As Rectangle = m_Label.Bounds
        Dim dialogWidth As Integer
        Dim textWidth As Integer
        Dim listWidth As Integer
        Dim listX As Integer

        Dim Xloc As Integer
        Dim Yloc As Integer
        Dim XCenter As Integer
        Dim listBounds As Rectangle = m_ListBox.Bounds
        XCenter = ParentLocation.Size.Width / 2
        dialogWidth = CtlBounds.Size.Width / 2
        listWidth = listBounds.Size.Width / 2
        listX = dialogWidth - listWidth
        Xloc = CInt((ParentLocation.Width - CtlBounds.Width) / 2)
        Xloc = listX + Xloc
        Yloc = labelBounds.Bottom
        m_ListBox.Location = New Point(Xloc, Yloc)
    End Sub

    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Layout for an auto-sizing parent: computes the height and width the content needs, asks the
    ''' form to grow or shrink by the difference, then vertically centers the label-plus-list block
    ''' in the resized control.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        m_Label.Location = m_LabelAnchor
        m_ListBox.Location = m_lWidgAnchor
        Dim parentBounds As Rectangle = ImmediateParentForm.Bounds
        Dim BPBounds As Rectangle = Me.Bounds
        Dim promptBounds As Rectangle = m_Label.Bounds
        Dim listBounds As Rectangle = m_ListBox.Bounds
        Dim imageBounds As Rectangle = m_ImageBox.Bounds

        Dim maxWidth As Integer = Math.Max(listBounds.Width, promptBounds.Width)

        Dim deltaY As Integer
        Dim deltaX As Integer
        Dim newDialogHeight As Integer
        Dim newDialogWidth As Integer
        Dim vPadding As Integer
        Dim hPadding As Integer

        Dim widthAdjust As Integer
        Dim delta As Integer
        Dim Yloc As Integer
        ' Difference between the form's outer width and this control's width, counted twice in the
        ' needed width below.
        widthAdjust = parentBounds.Width - BPBounds.Width
        deltaY = parentBounds.Height - ImmediateParentForm.ClientRectangle.Height

        ' Needed height = label top + label height + list height + 10. Example: top 12, label 20,
        ' list 100 gives 142.
        vPadding = promptBounds.Y
        vPadding = vPadding + promptBounds.Height
        vPadding = vPadding + listBounds.Height
        vPadding = vPadding + 10
        ' If the list starts less than 4 pixels below the image's bottom, twice that overlap is
        ' added. Example: image bottom 40, list top 32 gives delta 12, so 142 becomes 166.
        If listBounds.Top < (imageBounds.Bottom + 4) Then
            ' Add extra for image
            delta = imageBounds.Bottom - listBounds.Top + 4
            vPadding = vPadding + (delta * 2)
        End If
        ' hPadding starts at 0 (the Integer default), so the needed width is the wider of label
        ' and list plus twice widthAdjust.
        hPadding = hPadding + Math.Max(promptBounds.Width, listBounds.Width)
        hPadding = hPadding + (widthAdjust * 2)
        deltaY = vPadding - BPBounds.Height
        ' Height is compared with this control's height, width with the form's outer width; both
        ' differences, which may be negative, are passed to AutoSizeInflate.
        deltaX = hPadding - parentBounds.Width
        ImmediateParentForm.AutoSizeInflate(deltaX, deltaY)

        ' Bounds are read again because AutoSizeInflate resizes the form and this control with it;
        ' the old values would center against the pre-inflation size.
        parentBounds = ImmediateParentForm.Bounds
        BPBounds = Me.Bounds

        Dim promptHeight As Integer
        Dim totalHeight = promptBounds.Height + listBounds.Height
        Dim newHeight = BPBounds.Height
        ' Top of the label-plus-list block so it is vertically centered. Example: new height 200
        ' and block height 120 give 100 - 60 = 40.
        Yloc = CInt((newHeight / 2) - (totalHeight / 2))

        m_Label.Location = New Point(promptBounds.X, Yloc)
        promptBounds = m_Label.Bounds
        ' The list is placed immediately under the label's new bottom before the horizontal pass,
        ' since CenterWidget keeps that vertical position.
        m_ListBox.Location = New Point(listBounds.X, promptBounds.Bottom)
        listBounds = m_ListBox.Bounds

        If Justification = WidgetControl.DialogJustification.CENTER Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
        CenterWidget()
    End Sub

    ''' <summary>
    ''' Layout for a fixed-size parent: widens the form only when the prompt overflows, sizes the
    ''' list to fill the remaining height (capped once Rows was set), then centers the block
    ''' vertically while keeping it below the image.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor
        m_ListBox.Location = m_lWidgAnchor
        Dim parentBounds As Rectangle = ImmediateParentForm.Bounds
        Dim BPBounds As Rectangle = Me.Bounds
        Dim promptBounds As Rectangle = m_Label.Bounds
        Dim listBounds As Rectangle = m_ListBox.Bounds
        Dim imageBounds As Rectangle = m_ImageBox.Bounds

        ' Adjust
        If promptBounds.Right > BPBounds.Width Then
            ' The prompt label is too wide for the parent form.
            Dim widthExtra As Integer
            ' Overflow in pixels past this control's right edge; the form is widened by just that
            ' amount and the bounds are read again afterward.
            widthExtra = promptBounds.Right - BPBounds.Width
            ImmediateParentForm.AutoSizeInflate(widthExtra, 0)
            parentBounds = ImmediateParentForm.Bounds
            BPBounds = Me.Bounds
        End If

        ' Prune back to the minimal height required to display the prompt
        ' and the fixed size list box.  autosize the prompt, leave the list
        ' box at its default height.
        Dim newHeight As Integer
        Dim totalHeight As Integer
        newHeight = BPBounds.Height
        newHeight = newHeight - promptBounds.Y
        ' Space left under the prompt. Example: control height 250, label top 10 and height 30
        ' leave 210.
        newHeight = newHeight - promptBounds.Height
        If promptBounds.Bottom < (imageBounds.Bottom + 5) Then
            Dim delta As Integer
            ' When the prompt ends less than 5 pixels below the image, twice that gap is removed.
            ' Example: image bottom 48, prompt bottom 40 gives (53 - 40) * 2 = 26, so 210 becomes
            ' 184.
            delta = ((imageBounds.Bottom + 5) - promptBounds.Bottom) * 2
            newHeight = newHeight - delta
        End If
        ' With Rows set, the height computed from the row count is kept whenever it is smaller.
        ' Example: 184 available and a 120-pixel list gives 120; without Rows the list takes all
        ' 184.
        If m_RowsSet Then
            If newHeight > m_ListBox.Size.Height Then
                newHeight = m_ListBox.Size.Height
            End If
        End If
        Dim newWidth As Integer
        newWidth = BPBounds.Width
        ' The list is made 20 pixels narrower than this control.
        newWidth = newWidth - 20
        m_ListBox.Size = New Size(newWidth, newHeight)
        listBounds = m_ListBox.Bounds

        ' Center
        Dim Yloc As Integer
        Dim promptHeight As Integer
        totalHeight = promptBounds.Height + listBounds.Height
        newHeight = BPBounds.Height
        ' Vertical centering of label plus list. Example: height 250, label 30 and list 120 give
        ' 125 - 75 = 50.
        Yloc = CInt((newHeight / 2) - (totalHeight / 2))
        ' If the centered label would end above image bottom + 5, Yloc is raised so the label's
        ' bottom lands exactly there. Example: Yloc 10, label 30, image bottom 48 gives 40 < 53,
        ' so Yloc becomes 23.
        If Yloc + promptBounds.Height < (imageBounds.Bottom + 5) Then
            ' Center would obliterate the bottom of the icon/prompt,
            ' so adjust Yloc
            Yloc = Yloc + ((imageBounds.Bottom + 5) - (Yloc + promptBounds.Height))
        End If

        m_Label.Location = New Point(promptBounds.X, Yloc)
        promptBounds = m_Label.Bounds
        m_ListBox.Location = New Point(listBounds.X, promptBounds.Bottom)
        listBounds = m_ListBox.Bounds
        If Justification = WidgetControl.DialogJustification.CENTER Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
        CenterWidget()
    End Sub

    ''' <summary>
    ''' Builds a new collection holding only the descriptors whose names appear in
    ''' VisibleProperties, in the order pdc lists them; names in the whitelist with no matching
    ''' descriptor are simply absent.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        Dim ReturnProperties As New List(Of String)
        For Each s As String In VisibleProperties
            ReturnProperties.Add(s)
        Next

        Dim pdcReturn As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})

        For Each pd As System.ComponentModel.PropertyDescriptor In pdc
            If ReturnProperties.Contains(pd.Name) Then
                pdcReturn.Add(pd)
            End If
        Next
        Return pdcReturn
    End Function

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Each pass-through uses the noCustomTypeDesc overload with True so TypeDescriptor reads
        ' the class metadata directly instead of calling back into these ICustomTypeDescriptor
        ' members, which would recurse.
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Properties matching the attribute filter are fetched first, then cut down to the
        ' whitelist.
        Dim pdc As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True)
        Return FilterProperties(pdc)
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim pdc As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me, True)
        Return FilterProperties(pdc)
    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor is bound to this control, so property reads and writes act on this
        ' instance.
        Return Me
    End Function

    ''' <summary>
    ''' Runs FindForm on every access; yields Nothing if the control is not on a form or the form is
    ''' not a WidgetDialog. Members that dereference it without a check, such as FinalizeLayout, X,
    ''' Y, Closeable and SetFont, require a WidgetDialog host.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm As WidgetControl.WidgetDialog
        Get
            Dim SearchControl As Control
            SearchControl = Me.FindForm()
            Return TryCast(SearchControl, WidgetControl.WidgetDialog)
        End Get
    End Property

    Public Property Maximizable As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Maximizable
            End If
            ' Return Nothing in a Boolean property yields False, so Maximizable reads as False
            ' when no WidgetDialog hosts the control, and the setter does nothing.
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property

    Public Property Minimizable As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Minimizable
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Movable
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property

    Public Property Resizable As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Resizable
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Menu entries are stored on the host form; without a host the getter returns Nothing and
    ''' assignments are dropped.
    ''' </summary>
    Public Property SystemMenu As String() Implements WidgetControl.IDialogAttributes.SystemMenu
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

    Public Property S_SYS_MENU As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' The single-string view returns the first menu entry, or Nothing when there is no
            ' menu or it is empty.
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then
                Return Nothing
            End If
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Assigning the single string replaces the whole menu with a one-element array holding
            ' value.
            Dim menuStrings As New List(Of String)({value})
            SystemMenu = menuStrings.ToArray
        End Set
    End Property

    Public Property A_SYS_MENU As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(value As String())
            SystemMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when there is no WidgetDialog host.
    ''' </summary>
    Public ReadOnly Property SystemMenuCount As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuCount
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            End If
            Return Nothing
        End Get
    End Property

    Public Property Title As String Implements WidgetControl.IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            End If
            ' Without a host the title reads as "0", the string form of the number 0.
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
            ' The name is upper-cased, so "font" in any casing takes the SetFont path; value is
            ' converted to Font implicitly, and every other name goes to WidgetSharedLibrary.
            If name.ToUpper = "FONT" Then
                SetFont(value)
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Saves the image size, label padding and label and list positions, applies the font to this
    ''' control and the host form, then puts those values back so the font change alters text only
    ''' and not the arrangement. Expects m_ImageBox to hold an image and a WidgetDialog host, and
    ''' ends by having the form resize through AdjustBPSize.
    ''' </summary>
    Private Sub SetFont(ByVal value As Font)
        Dim imSize As Size = m_ImageBox.Image.Size
        Dim promptPad As Padding = m_Label.Padding
        Dim promptLoc As System.Drawing.Point = m_Label.Location
        Dim listLoc As Point = m_ListBox.Location
        Me.Font = value
        ImmediateParentForm.Font = value
        m_ImageBox.Size = imSize
        m_Label.Padding = promptPad
        m_Label.Location = promptLoc
        m_ListBox.Location = listLoc
        ImmediateParentForm.AdjustBPSize()
    End Sub

    Public Property AttributeType(ByVal name As String) As Type Implements WidgetControl.IDialog.AttributeType
        Get
            ' Type lookup by attribute name is delegated to WidgetSharedLibrary, with this control
            ' as the target.
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
        Set(ByVal value As Type)
        End Set
    End Property

    Public Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IDialog.HasAttribute
        Get
            ' Existence check by attribute name is delegated to WidgetSharedLibrary.
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Shared ReadOnly Property WidgetName As String
        Get
            ' Fixed identifier shared by all instances of this widget.
            Return "LIST"
        End Get
    End Property

    Public Property DefaultButton As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DefaultButton
            End If
            ' Returns 0 when there is no WidgetDialog host.
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DefaultButton = value
            End If
        End Set
    End Property

    Public Property DialogButtons As String() Implements WidgetControl.IDialog.DialogButtons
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

    Public ReadOnly Property DefaultButtons As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            ' A new two-element array is built on each read, so callers may change it without
            ' affecting later reads.
            Return {"OK", "Cancel"}
        End Get
    End Property

    ''' <summary>
    ''' Picks the layout path from the host form's AutoSize flag; setting Width or Height turns that
    ''' flag off and so selects FixedSizeAdjust. SuspendLayout keeps Windows Forms from running
    ''' layout after each individual move, and PerformLayout forces one pass once all positions are
    ''' final.
    ''' </summary>
    Public Sub FinalizeLayout() Implements WidgetControl.IDialog.FinalizeLayout
        SuspendLayout()
        If ImmediateParentForm.AutoSize Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If

        Me.ResumeLayout()
        PerformLayout()
    End Sub

    Public Property Background As System.Drawing.Color
        Get
            ' Color is read from the list box only; the setter also paints the host form so the
            ' area around the list matches.
            Return m_ListBox.Background
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_ListBox.Background = value
            ImmediateParentForm.BackColor = value
        End Set
    End Property

    Public Property Border As Boolean
        Get
            Return m_ListBox.Border
        End Get
        Set(ByVal value As Boolean)
            m_ListBox.Border = value
        End Set
    End Property

    Public Property Columns As Integer
        Get
            Return m_ListBox.Columns
        End Get
        Set(ByVal value As Integer)
            m_ListBox.Columns = value
        End Set
    End Property

    Public Property Closeable As Boolean
        Get
            ' Reads and writes the host form directly, so a WidgetDialog host is required.
            Return ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property FONTS As String
        Get
            ' Rebuilds the font spec from the handle stored by the setter.
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim f As Font
            Dim hFont As IntPtr
            ' WidgetCreateFont returns the Font and fills hFont through its ByRef argument; the
            ' handle is kept for the getter and the Font goes through SetFont.
            f = WidgetControl.WidgetManagement.WidgetCreateFont(value, hFont)
            m_hFont = hFont
            SetFont(f)
        End Set
    End Property

    Public ReadOnly Property ItemCount As Integer
        Get
            Return m_ListBox.ItemCount
        End Get
    End Property

    Public Property Items As String()
        Get
            Return m_ListBox.Items
        End Get
        Set(ByVal value As String())
            m_ListBox.Items = value
        End Set
    End Property

    Public Property Justification As WidgetControl.DialogJustification
        Get
            ' Only TopLeft counts as LEFT; every other alignment reads as CENTER. The layout
            ' methods read this to choose between CenterPrompt and LeftJustPrompt.
            If m_Label.TextAlign = ContentAlignment.TopLeft Then
                Return WidgetControl.DialogJustification.LEFT
            Else
                Return WidgetControl.DialogJustification.CENTER
            End If
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            ' Values other than CENTER and LEFT leave the alignment unchanged.
            Select Case value
                Case WidgetControl.DialogJustification.CENTER
                    m_Label.TextAlign = ContentAlignment.TopCenter
                Case WidgetControl.DialogJustification.LEFT
                    m_Label.TextAlign = ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    Public Property MultiSelect As Boolean
        Get
            Return m_ListBox.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            m_ListBox.MultiSelect = value
        End Set
    End Property

    Public Property Pen As System.Drawing.Color
        Get
            ' Read from the list box, while the setter colors both the prompt text and the list.
            Return m_ListBox.Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_Label.ForeColor = value
            m_ListBox.Pen = value
        End Set
    End Property

    Public Property Rows As Integer
        Get
            Return m_ListBox.Rows
        End Get
        Set(ByVal value As Integer)
            m_ListBox.Rows = value
            ' Marks the row count as explicit so FixedSizeAdjust keeps the list's row-based height
            ' as an upper bound.
            m_RowsSet = True
        End Set
    End Property

    Public Property Selection As WidgetControl.IntegerOrIntegerArray
        Get
            Return m_ListBox.Selection
        End Get
        Set(ByVal value As WidgetControl.IntegerOrIntegerArray)
            m_ListBox.Selection = value
        End Set
    End Property

    ''' <summary>
    ''' Single-selection view of Selection: reads the scalar n of the selection; in multi-select
    ''' mode it reports WrongParamterType and returns 0.
    ''' </summary>
    Public Property SELECTEDITEM As Integer
        Get
            Dim i As WidgetControl.IntegerOrIntegerArray = Selection
            If Not MultiSelect Then
                Return i.n
            End If
            WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.WrongParamterType)
            Return 0
        End Get
        Set(ByVal value As Integer)
            Dim i As New WidgetControl.IntegerOrIntegerArray
            ' The type tag t tells the receiving Selection which field holds the value, here the
            ' scalar n.
            i.n = value
            i.t = GetType(Integer)
            Selection = i
        End Set
    End Property

    ''' <summary>
    ''' Multi-selection view: copies the selection's array a into a new array; in single-select mode
    ''' it reports WrongParamterType and returns an empty array.
    ''' </summary>
    Public Property SELECTEDITEMS As Integer()
        Get
            Dim i As WidgetControl.IntegerOrIntegerArray = Selection
            Dim SelArray As New List(Of Integer)
            If MultiSelect Then
                For Each s As Integer In i.a
                    SelArray.Add(s)
                Next
            Else
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.WrongParamterType)
            End If
            Return SelArray.ToArray
        End Get
        Set(ByVal value As Integer())
            Dim i As New WidgetControl.IntegerOrIntegerArray
            i.a = value
            ' Tagged as Integer() so the receiving Selection reads the array field a.
            i.t = GetType(Integer())
            Selection = i
        End Set
    End Property

    Public Property Sensitive As Boolean
        Get
            Return m_ListBox.Sensitive
        End Get
        Set(ByVal value As Boolean)
            m_ListBox.Sensitive = value
        End Set
    End Property

    Public Property TopItem As Integer
        Get
            Return m_ListBox.TopItem
        End Get
        Set(ByVal value As Integer)
            m_ListBox.TopItem = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the control's own Width: inside a WidgetDialog it reads and sets the form's width,
    ''' then another parent form's, then this control's.
    ''' </summary>
    Public Shadows Property Width As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Width
            End If
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ' An explicit width turns off the host's AutoSize so the next FinalizeLayout uses
                ' FixedSizeAdjust and keeps the width instead of recomputing it.
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            ElseIf Me.ParentForm IsNot Nothing Then
                Me.ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    Public Shadows Property Height As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Height
            End If
            Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ' Same rule as Width: an explicit height turns auto-sizing off for the next
                ' layout.
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            ElseIf Me.ParentForm IsNot Nothing Then
                Me.ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Property X As Integer
        Get
            Return ImmediateParentForm.Location.X
        End Get
        Set(ByVal value As Integer)
            ' Manual start position makes Windows Forms use the assigned Location when the form is
            ' shown instead of placing the form itself; the Y coordinate is kept.
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
        End Set
    End Property

    Public Property Y As Integer
        Get
            Return ImmediateParentForm.Location.Y
        End Get
        Set(ByVal value As Integer)
            ' Same as X: position becomes manual and only Y changes.
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
        End Set
    End Property

    Public Property PromptString As String
        Get
            ' The layout methods measure m_Label.Bounds when they run, so they use the label's
            ' size at that moment, with whatever text it holds then.
            Return m_Label.Text
        End Get
        Set(ByVal value As String)
            m_Label.Text = value
        End Set
    End Property
End Class
