''' <summary>
''' Hosts a prompt label, an image box and a keypad control, and exposes their settings as one
''' property set. Most properties pass straight through to m_WKeypad or to the enclosing
''' WidgetDialog form found through FindForm; many of the form-level ones return defaults when there
''' is no such form. FinalizeLayout chooses AutoSizeAdjust or FixedSizeAdjust from the form's
''' AutoSize flag. Both reset the two controls to their designed anchors, size things to fit, stack
''' the label directly above the keypad, and then justify the label and center the keypad. Property
''' lists given out through ICustomTypeDescriptor are narrowed to the names in VisibleProperties. On
''' load, a timer moves focus to the keypad once.
''' </summary>
Public Class DKeypad
    Implements System.ComponentModel.ICustomTypeDescriptor, WidgetControl.IDialog, WidgetControl.IDialogAttributes

    ''' <summary>
    ''' Label location as designed, recorded in New. Both adjust routines reset the label to it, so
    ''' repeated FinalizeLayout calls start from the same point instead of adding offsets to an
    ''' earlier layout. LeftJustPrompt reuses its X.
    ''' </summary>
    Private m_LabelAnchor As Point
    ''' <summary>
    ''' Keypad location as designed, recorded in New and restored at the start of each adjust
    ''' routine, for the same reason as the label anchor.
    ''' </summary>
    Private m_kWidgAnchor As Point
    ''' <summary>
    ''' Whitelist for FilterProperties. Names must match descriptor names exactly, because
    ''' List.Contains compares strings case-sensitively. Members not listed here, such as
    ''' PromptString, Justification and FONTS, are left out of GetProperties results but can still
    ''' be called directly.
    ''' </summary>
    Private VisibleProperties() As String = _
        {"Background", "Border", _
         "CheckForDone", "Columns", "Closeable", "Format", "FormatLength", "Height", "HelpFile", "HelpTopic", _
         "Increment", "InsideHeight", "InsideWidth", "KeyBackground", "KeyPen", "Maximizable", _
         "Maximum", "MaximumLength", "Minimizable", "Minimum", "Modified", "Movable", _
         "Pen", "RealNotation", "RealResolution", "Resizable", "RestoreScreen", "ShowEdit", "StackingOrder", _
         "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", "TextLength", "Title", "UserData", _
         "Value", "Version", "Visible", "Width", "X", "Y"}
    ''' <summary>
    ''' Handle filled in by the FONTS setter and turned back into a font spec by the FONTS getter.
    ''' </summary>
    Private m_hFont As IntPtr

    Public Sub New()
        InitializeComponent()
        ' The anchors can only be read after InitializeComponent, because the label and keypad
        ' controls are created there.
        m_LabelAnchor = m_Label.Location
        m_kWidgAnchor = m_WKeypad.Location
    End Sub

    Private Sub DKeypad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Focus is not set here but on the first tick of SetFocusTimer, which stops the timer. The
        ' keypad is therefore selected once, after Load has run.
        SetFocusTimer.Start()
    End Sub

    Private Sub SetFocusTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetFocusTimer.Tick
        ' Select comes before Stop, so the keypad is focused on the one tick that fires.
        m_WKeypad.Select()
        SetFocusTimer.Stop()
    End Sub

    'helper functions
    Private Sub CenterPrompt()
        ' Gives the label an X that centers it across a span as wide as this control, shifted by
        ' half the gap between the parent's client width and this control's width. For example,
        ' with parent client width 400, control width 300 and label width 100: widgetCenter 150,
        ' fw 50, centerAdjustment 100, iLeft 50, so the new X is 150.
        Dim fw, parentCenter, widgetCenter, centerAdjustment, iLeft As Integer

        Dim parentCR As Rectangle = Me.ImmediateParentForm.ClientRectangle
        Dim imgR As Rectangle = Me.m_ImageBox.Bounds
        Dim promptR As Rectangle = Me.m_Label.Bounds
        Dim widgR As Rectangle = Me.Bounds

        parentCenter = CType(parentCR.Size.Width / 2, Integer)
        widgetCenter = CType(widgR.Size.Width / 2, Integer)
        ' Each halving divides to a Double, and CType then rounds half to even. For example, 101/2
        ' gives 50, while 103/2 gives 52.
        fw = CType(promptR.Size.Width / 2, Integer)

        centerAdjustment = widgetCenter - fw
        ' This is negative when this control is wider than the parent's client area, which moves
        ' the label left of the computed center.
        iLeft = CType((parentCR.Width - widgR.Width) / 2, Integer)

        Dim iMoveLeft As Integer = centerAdjustment + iLeft
        ' The Y is never changed and serves only in the test below. The label moves when the
        ' centered X lies to the right of its current X. When the label top is below the image
        ' bottom, it moves whatever the direction.
        Dim iMoveUp As Integer = promptR.Y

        'compute new prompt location based on keypad center and new PV bounds
        If iMoveLeft > promptR.X Or iMoveUp > imgR.Bottom Then
            'set prompt location
            Me.m_Label.Location = New Point(iMoveLeft, promptR.Y)
        End If
    End Sub

    ''' <summary>
    ''' Sets the keypad's X the same way CenterPrompt sets the label's, and sets its Y to the
    ''' label's bottom so the keypad sits right under the prompt. This must run after the label is
    ''' placed. Example: control width 300, keypad width 200, parent client width 400 gives fw 150,
    ''' widgetCenter 100, centerAdjustment 50, iLeft 50, so X is 100. Unlike CenterPrompt, the move
    ''' happens every time.
    ''' </summary>
    Private Sub CenterWidget()
        Dim fw, parentCenter, widgetCenter, centerAdjustment, iLeft As Integer
        Dim pvR As Rectangle
        Dim kpR As Rectangle

        Dim parentCR As Rectangle = Me.ImmediateParentForm.ClientRectangle
        Dim widgR As Rectangle = Me.Bounds
        pvR = Me.m_Label.Bounds
        kpR = Me.m_WKeypad.Bounds

        'compute new keypad location based on prompt center and new WG bounds
        parentCenter = CType(parentCR.Size.Width / 2, Integer)

        fw = CType(widgR.Size.Width / 2, Integer)
        widgetCenter = CType(kpR.Size.Width / 2, Integer)

        centerAdjustment = fw - widgetCenter
        iLeft = CType((parentCR.Width - widgR.Width) / 2, Integer)

        Dim iMoveLeft As Integer = centerAdjustment + iLeft

        Dim iMoveUp As Integer = pvR.Bottom

        'set keypad location
        Me.m_WKeypad.Location = New Point(iMoveLeft, iMoveUp)
    End Sub

    ''' <summary>
    ''' Puts the label back at its designed X and keeps whatever Y the adjust routine gave it.
    ''' </summary>
    Private Sub LeftJustPrompt()
        'position label on left of widget
        Me.m_Label.Location = New Point(Me.m_LabelAnchor.X, Me.m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Grows the parent form to fit the label and keypad, then centers them vertically and aligns
    ''' them horizontally. The needed height is label Y plus label height plus keypad height plus
    ''' 10. The needed width is the wider of the two controls plus twice the border, where the
    ''' border is the parent's outer width minus this control's width.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        Dim iNudge, iExtra, iWidth, iHeight, iTotal, iBorderSize, iTop As Integer
        Dim parentBnds, widgBnds, imgR, promptR As Rectangle

        'position prompt and keypad
        Me.m_Label.Location = Me.m_LabelAnchor
        ' Both controls start from their anchors, so the bounds read below are the designed ones,
        ' not the result of an earlier layout.
        Me.m_WKeypad.Location = Me.m_kWidgAnchor

        'adjust to fit components
        parentBnds = Me.ImmediateParentForm.Bounds
        widgBnds = Me.Bounds
        imgR = Me.m_ImageBox.Bounds
        promptR = Me.m_Label.Bounds

        Dim kpR As Rectangle = Me.m_WKeypad.Bounds

        ' The widest of label and keypad is computed again below in iTotal.
        iWidth = Math.Max(kpR.Width, promptR.Width)

        iBorderSize = parentBnds.Width - widgBnds.Width

        Dim iCaptionSize As Integer = parentBnds.Height - Me.ImmediateParentForm.ClientRectangle.Height

        'determine height
        iHeight = 0
        ' Example: label Y 10, label height 20 and keypad height 200 give 240 after the fixed 10
        ' is added.
        iHeight = iHeight + promptR.Y
        iHeight = iHeight + promptR.Height
        iHeight = iHeight + kpR.Height
        iHeight = iHeight + 10

        ' If the keypad top is less than 4 pixels below the image bottom, the overlap plus 4 is
        ' added twice. Example: keypad top 30 and image bottom 40 give iExtra 14, so 240 becomes
        ' 268.
        If kpR.Top < imgR.Bottom + 4 Then
            iExtra = (imgR.Bottom - kpR.Top) + 4
            iHeight = iHeight + (iExtra * 2)
        End If

        'determine width
        iTotal = 0
        iTotal = iTotal + Math.Max(promptR.Width, kpR.Width)
        iTotal = iTotal + (iBorderSize * 2)

        'calculate amount to autosize parent by
        iNudge = (iHeight) - (widgBnds.Height)
        ' iExtra is reused here as the width change. The inflate values are differences, so a
        ' negative value shrinks the form.
        iExtra = (iTotal) - (parentBnds.Width)

        'AutoSize the parent form
        Me.ImmediateParentForm.AutoSizeInflate(iExtra, iNudge)

        ' Bounds are read again after the inflate, because the centering must use the sizes after
        ' the change. promptR and kpR still hold the anchor-based X values and the control sizes.
        parentBnds = Me.ImmediateParentForm.Bounds
        widgBnds = Me.Bounds

        Dim iComponentsHeight As Integer = promptR.Height + kpR.Height

        'adjust top to center pv and kp in parent form
        iHeight = widgBnds.Height
        ' Centers the label-plus-keypad stack in this control's height. Example: height 300 with
        ' 20 + 200 of components gives 150 - 110 = 40. The result is negative when the components
        ' are taller than the control.
        iTop = CType((iHeight / 2) - (iComponentsHeight / 2), Integer)

        Me.m_Label.Location = New Point(promptR.X, iTop)
        promptR = Me.m_Label.Bounds

        ' The keypad goes directly under the label, using the label's updated bottom.
        Me.m_WKeypad.Location = New Point(kpR.X, promptR.Bottom)
        kpR = Me.m_WKeypad.Bounds

        ' The label is justified before CenterWidget runs, because CenterWidget reads the label's
        ' bottom.
        If Me.Justification = WidgetControl.DialogJustification.Center Then
            Call CenterPrompt()
        Else
            Call LeftJustPrompt()
        End If
        Call CenterWidget()
    End Sub

    ''' <summary>
    ''' Keeps the form's size, widening it only when the label overflows, and stretches the keypad
    ''' to fill the space left. Keypad height is this control's height minus the label's top and
    ''' height, less twice any shortfall in clearance below the image. Keypad width is the control
    ''' width minus 20.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        Dim iHeight, iWidth, iBorderSize, iExtra, iTotal, iTop As Integer
        Dim parentBnds, widgBnds, promptR, imgR, kpR As Rectangle

        'position prompt and kypad
        Me.m_Label.Location = Me.m_LabelAnchor
        Me.m_WKeypad.Location = Me.m_kWidgAnchor

        parentBnds = Me.ImmediateParentForm.Bounds
        widgBnds = Me.Bounds

        'adjust to fit
        promptR = Me.m_Label.Bounds
        kpR = Me.m_WKeypad.Bounds
        imgR = Me.m_ImageBox.Bounds

        ' Widens the form by exactly the label's overflow past this control's width. The height
        ' inflate is 0.
        If promptR.Right > widgBnds.Width Then
            'enlarge parent form if keypad is not wide enough
            iBorderSize = promptR.Right - widgBnds.Width
            Me.ImmediateParentForm.AutoSizeInflate(iBorderSize, 0)

            parentBnds = Me.ImmediateParentForm.Bounds
            ' Bounds are read again so the keypad sizing below uses the widened control.
            widgBnds = Me.Bounds
        End If

        'determine total height
        iHeight = widgBnds.Height
        ' Example: control height 400, label Y 10 and label height 20 leave 370 for the keypad.
        iHeight = iHeight - promptR.Y
        iHeight = iHeight - promptR.Height

        ' The label bottom should be at least 5 pixels below the image bottom. Twice the shortfall
        ' is taken off the keypad height. Example: label bottom 30 and image bottom 40 give a
        ' buffer of (45 - 30) * 2 = 30, so 370 becomes 340.
        If promptR.Bottom < imgR.Bottom + 5 Then
            Dim iBuffer As Integer
            iBuffer = ((imgR.Bottom + 5) - promptR.Bottom) * 2
            iHeight = iHeight - iBuffer
        End If

        'determine width
        iWidth = widgBnds.Width
        ' This leaves 20 pixels of the control's width outside the keypad.
        iWidth = iWidth - 20

        'size keypad
        Me.m_WKeypad.Size = New Size(iWidth, iHeight)
        kpR = Me.m_WKeypad.Bounds

        'center prompt and keypad
        iExtra = promptR.Height + kpR.Height
        iTotal = widgBnds.Height
        ' Example: height 400 with 20 + 340 of components gives iTop 200 - 180 = 20.
        iTop = CType(iTotal / 2 - iExtra / 2, Integer)

        ' Pushes the stack down until the label bottom is exactly 5 pixels below the image bottom.
        ' With iTop 20, label height 20 and image bottom 40, iTop becomes 25.
        If iTop + promptR.Height < imgR.Bottom + 5 Then
            iTop = iTop + ((imgR.Bottom + 5) - (iTop + promptR.Height))
        End If

        Me.m_Label.Location = New Point(promptR.X, iTop)
        promptR = Me.m_Label.Bounds

        Me.m_WKeypad.Location = New Point(kpR.X, promptR.Bottom)
        kpR = Me.m_WKeypad.Bounds

        ' The same order as in AutoSizeAdjust: the label is justified first, then the keypad is
        ' centered under it.
        If Me.Justification = WidgetControl.DialogJustification.Center Then
            Call CenterPrompt()
        Else
            Call LeftJustPrompt()
        End If
        Call CenterWidget()

    End Sub

    ''' <summary>
    ''' Returns a new collection holding only the descriptors of pdc whose names appear in
    ''' VisibleProperties, in pdc's order. When nothing matches, the result is an empty collection.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection

        Dim al As New System.Collections.Generic.List(Of String)
        Dim tStr As String
        Dim pd As System.ComponentModel.PropertyDescriptor

        For Each tStr In VisibleProperties
            al.Add(tStr)
        Next

        ' A PropertyDescriptorCollection built from an array is writable, so the Add calls below
        ' are allowed.
        FilterProperties = New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        For Each pd In pdc
            If al.Contains(pd.Name) Then
                FilterProperties.Add(pd)
            End If
        Next pd
    End Function

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Passing True as noCustomTypeDesc makes TypeDescriptor skip this ICustomTypeDescriptor
        ' implementation. Without it, these calls would call back into themselves.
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
        ' Only property lists are filtered. Attributes, events, converters and editors are passed
        ' through unchanged.
        GetProperties = FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        GetProperties = FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' This control is reported as the owner of every property, so property values are read
        ' from and written to it.
        Return Me
    End Function

    'IDialog interface
    '========================================================
    'IDialog properties
    '========================================================
    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            ' Without a WidgetDialog host, the getter returns False and the setter ignores the
            ' value. Minimizable, Movable and Resizable behave the same way.
            Return Not Me.ImmediateParentForm Is Nothing AndAlso Me.ImmediateParentForm.Maximizable
        End Get
        Set(ByVal value As Boolean)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return Not Me.ImmediateParentForm Is Nothing AndAlso Me.ImmediateParentForm.Minimizable
        End Get
        Set(ByVal value As Boolean)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return Not Me.ImmediateParentForm Is Nothing AndAlso Me.ImmediateParentForm.Movable
        End Get
        Set(ByVal value As Boolean)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.Movable = value
            End If
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return Not Me.ImmediateParentForm Is Nothing AndAlso Me.ImmediateParentForm.Resizable
        End Get
        Set(ByVal value As Boolean)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no WidgetDialog host, and a set is then ignored.
    ''' </summary>
    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.SystemMenu
            End If
            Return Nothing
        End Get
        Set(ByVal value As String())
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.SystemMenu = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the first menu entry, or an empty string when there is no menu or it has
    ''' no entries. The setter replaces the whole menu with a one-entry array. Example: with the
    ''' menu {"A","B"}, reading gives "A", and setting "C" leaves {"C"}.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            Dim menu As String() = Me.SystemMenu
            If menu Is Nothing OrElse menu.Length = 0 Then
                Return String.Empty
            End If
            Return menu(0)
        End Get
        Set(ByVal value As String)
            Dim alMenu As New System.Collections.Generic.List(Of String)
            alMenu.Add(value)
            Me.SystemMenu = alMenu.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Another name for SystemMenu, reading and writing the same value.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu
        End Get
        Set(ByVal value As String())
            Me.SystemMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Gives 0 when there is no WidgetDialog host.
    ''' </summary>
    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.SystemMenuCount
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.SystemMenuEvent
            End If
            Return 0
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.Title
            End If
            ' Without a host this returns CStr(0), which is the text "0", not an empty string.
            Return CStr(0)
        End Get
        Set(ByVal value As String)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.Title = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The containing form, but only if it is a WidgetDialog; otherwise Nothing. Members that use
    ''' it without checking, such as FinalizeLayout, the layout helpers, SetFont, Closeable, the
    ''' Background setter, X and Y, need a WidgetDialog host.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetControl.WidgetDialog
        Get
            Return TryCast(Me.FindForm, WidgetControl.WidgetDialog)
        End Get
    End Property

#Region "IDialogAttributes"
    ''' <summary>
    ''' Reads and writes attributes by name through WidgetSharedLibrary. A set of "FONT", in any
    ''' letter case, goes to SetFont instead, so the layout is kept after the font changes.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IDialog.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            If name.ToUpper = "FONT" Then
                Call SetFont(value)
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Records the image size, label padding and both control locations, applies the font to this
    ''' control and its form, then restores those values. Only the text appearance should change.
    ''' The image box size is restored from its image's size, so an image must be assigned.
    ''' AdjustBPSize on the form runs last.
    ''' </summary>
    Private Sub SetFont(ByVal value As Font)

        Dim imgSz = Me.m_ImageBox.Image.Size
        Dim padd = Me.m_Label.Padding
        Dim lLoc = Me.m_Label.Location
        Dim wLoc = Me.m_WKeypad.Location
        Me.Font = value
        Me.ImmediateParentForm.Font = value
        Me.m_ImageBox.Size = imgSz
        Me.m_Label.Padding = padd
        Me.m_Label.Location = lLoc
        Me.m_WKeypad.Location = wLoc
        Me.ImmediateParentForm.AdjustBPSize()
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

    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Constant name for this dialog kind.
            Return "KEYPAD"
        End Get
    End Property

    ''' <summary>
    ''' Gives 0 when there is no WidgetDialog host, and a set is then ignored.
    ''' </summary>
    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.DefaultButton
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.DefaultButton = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing when there is no WidgetDialog host.
    ''' </summary>
    Public Property DialogButtons() As String() Implements WidgetControl.IDialog.DialogButtons
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.DialogButtons
            End If
            Return Nothing
        End Get
        Set(ByVal value As String())
            If Not Me.ImmediateParentForm Is Nothing Then
                Me.ImmediateParentForm.DialogButtons = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a new {"OK","Cancel"} array on each read, separate from DialogButtons.
    ''' </summary>
    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            Dim s(1) As String
            s(0) = "OK"
            s(1) = "Cancel"
            DefaultButtons = s
        End Get
    End Property

    Public Sub FinalizeLayout() Implements WidgetControl.IDialog.FinalizeLayout
        ' Layout is suspended so the many moves and resizes in the adjust routines do not each
        ' start a layout pass. PerformLayout then forces a single pass.
        Me.SuspendLayout()

        ' The form's AutoSize flag chooses the path. Setting Width or Height turns that flag off,
        ' which selects FixedSizeAdjust.
        If Me.ImmediateParentForm.AutoSize Then
            Call AutoSizeAdjust()
        Else
            Call FixedSizeAdjust()
        End If

        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub

    Public Property Background() As System.Drawing.Color
        Get
            Return Me.m_WKeypad.Background
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The color goes to both the keypad and the form's BackColor. The getter reads only
            ' the keypad's value.
            Me.m_WKeypad.Background = value
            Me.ImmediateParentForm.BackColor = value
        End Set
    End Property

    Public Property Border() As Boolean
        Get
            Return Me.m_WKeypad.Border
        End Get
        Set(ByVal value As Boolean)
            Me.m_WKeypad.Border = value
        End Set
    End Property

    Public Property CheckForDone() As Boolean
        Get
            Return Me.m_WKeypad.CheckForDone
        End Get
        Set(ByVal value As Boolean)
            Me.m_WKeypad.CheckForDone = value
        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return Me.m_WKeypad.Columns
        End Get
        Set(ByVal value As Integer)
            Me.m_WKeypad.Columns = value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            ' Unlike the dialog attributes above, this reads the form without a check.
            Return Me.ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            Me.ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            ' Turns the handle stored by the last FONTS set back into a font spec. A font set
            ' through Attribute("FONT") does not change this handle.
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(Me.m_hFont)
        End Get
        Set(ByVal value As String)
            Dim hFont As IntPtr
            ' WidgetCreateFont returns the Font and fills in hFont. The handle is stored before
            ' the font is applied.
            Dim lf As Font = WidgetControl.WidgetManagement.WidgetCreateFont(value, hFont)
            Me.m_hFont = hFont
            SetFont(lf)
        End Set
    End Property

    Public Property Format() As String
        Get
            Return Me.m_WKeypad.Format
        End Get
        Set(ByVal value As String)
            Me.m_WKeypad.Format = value
        End Set
    End Property

    Public Property FormatLength() As Integer
        Get
            Return Me.m_WKeypad.FormatLength
        End Get
        Set(ByVal value As Integer)
            Me.m_WKeypad.FormatLength = value
        End Set
    End Property

    Public Property Increment() As Integer
        Get
            Return Me.m_WKeypad.Increment
        End Get
        Set(ByVal value As Integer)
            Me.m_WKeypad.Increment = value
        End Set
    End Property

    Public Property Justification() As WidgetControl.DialogJustification
        Get
            ' Only TopLeft reads as Left; any other alignment reports Center. The setter
            ' ignores values other than the two it handles.
            If Me.m_Label.TextAlign = ContentAlignment.TopLeft Then
                Return WidgetControl.DialogJustification.Left
            End If
            Return WidgetControl.DialogJustification.Center
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            ' Only the text alignment changes here. The label's position follows at the next
            ' FinalizeLayout, which reads this property to choose between CenterPrompt and
            ' LeftJustPrompt.
            Select Case value
                Case WidgetControl.DialogJustification.Center
                    Me.m_Label.TextAlign = ContentAlignment.TopCenter
                Case WidgetControl.DialogJustification.Left
                    Me.m_Label.TextAlign = ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    Public Property KeyBackground() As System.Drawing.Color
        Get
            Return Me.m_WKeypad.KeyBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.m_WKeypad.KeyBackground = value
        End Set
    End Property

    Public Property KeyPen() As System.Drawing.Color
        Get
            Return Me.m_WKeypad.KeyPen
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.m_WKeypad.KeyPen = value
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return Me.m_WKeypad.Maximum
        End Get
        Set(ByVal value As Double)
            ' Once the new maximum is set, the current value is lowered to it if it is above.
            ' Example: value 50 with Maximum set to 40 gives a value of 40. If GetLastError is
            ' nonzero, the clamp is skipped and the error is cleared.
            Me.m_WKeypad.Maximum = value
            'set value to max if it is less
            If WidgetControl.WidgetManagement.GetLastError = 0 Then
                If Me.m_WKeypad.NVALUE > value Then
                    Me.m_WKeypad.NVALUE = value
                End If
            Else
                ' Clearing the error matters because the Value setter does nothing while
                ' GetLastError is nonzero.
                WidgetControl.WidgetManagement.ClearLastError()
            End If
        End Set
    End Property

    Public Property MaximumLength() As Integer
        Get
            Return Me.m_WKeypad.MaximumLength
        End Get
        Set(ByVal value As Integer)
            Me.m_WKeypad.MaximumLength = value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return Me.m_WKeypad.Minimum
        End Get
        Set(ByVal value As Double)
            ' Mirrors Maximum: a value below the new minimum is raised to it, and an error
            ' reported at this point is cleared instead of clamping.
            Me.m_WKeypad.Minimum = value
            'set value to min if it is more
            If WidgetControl.WidgetManagement.GetLastError = 0 Then
                If Me.m_WKeypad.NVALUE < value Then
                    Me.m_WKeypad.NVALUE = value
                End If
            Else
                WidgetControl.WidgetManagement.ClearLastError()
            End If
        End Set
    End Property

    Public Property Modified() As Boolean
        Get
            Return Me.m_WKeypad.Modified
        End Get
        Set(ByVal value As Boolean)
            Me.m_WKeypad.Modified = value
        End Set
    End Property

    Public Property Pen() As System.Drawing.Color
        Get
            Return Me.m_WKeypad.Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The prompt text color and the keypad pen are kept the same. The getter reads only
            ' the keypad's value.
            Me.m_Label.ForeColor = value
            Me.m_WKeypad.Pen = value
        End Set
    End Property

    Public Property RealNotation() As String
        Get
            Return Me.m_WKeypad.RealNotation
        End Get
        Set(ByVal value As String)
            Me.m_WKeypad.RealNotation = value
        End Set
    End Property

    Public Property RealResolution() As Integer
        Get
            Return Me.m_WKeypad.RealResolution
        End Get
        Set(ByVal value As Integer)
            Me.m_WKeypad.RealResolution = value
        End Set
    End Property

    Public Property ShowEdit() As Boolean
        Get
            Return Me.m_WKeypad.ShowEdit
        End Get
        Set(ByVal value As Boolean)
            Me.m_WKeypad.ShowEdit = value
        End Set
    End Property

    Public Property TabStop() As Boolean
        Get
            Return Me.m_WKeypad.TabStop
        End Get
        Set(ByVal value As Boolean)
            Me.m_WKeypad.TabStop = value
        End Set
    End Property

    Public ReadOnly Property TextLength() As Integer
        Get
            Return Me.m_WKeypad.TextLength
        End Get
    End Property

    Public Shadows Property Width() As Integer
        Get
            ' Reports the form's outer width when there is a WidgetDialog host, otherwise this
            ' control's own width.
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.Width
            End If
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            If Not Me.ImmediateParentForm Is Nothing Then
                'stop autosizing form
                Me.ImmediateParentForm.AutoSize = False
                Me.ImmediateParentForm.Width = value
            ElseIf Not Me.ParentForm Is Nothing Then
                Me.ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    Public Shadows Property Height() As Integer
        Get
            If Not Me.ImmediateParentForm Is Nothing Then
                Return Me.ImmediateParentForm.Height
            End If
            Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            If Not Me.ImmediateParentForm Is Nothing Then
                'stop autosizing form
                Me.ImmediateParentForm.AutoSize = False
                Me.ImmediateParentForm.Height = value
            ElseIf Not Me.ParentForm Is Nothing Then
                Me.ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Property Value() As WidgetControl.Number
        Get
            Dim n As WidgetControl.Number
            ' While the keypad holds an invalid number, its last good value is returned instead of
            ' the current text.
            If Me.m_WKeypad.ErrorState = WKeypad.WKeypad.ValidateReturnTypes.InvalidNumber Then
                n = Me.m_WKeypad.LastGoodValue
            Else
                n = Me.m_WKeypad.Value
            End If
            ' Returns a new Number built from the source's s field, with its type set to Double.
            Return New WidgetControl.Number(n.s) With {.t = GetType(Double)}
        End Get
        Set(ByVal value As WidgetControl.Number)
            ' While an error is pending, the set is dropped without reporting anything.
            If WidgetControl.WidgetManagement.GetLastError <> 0 Then
                Exit Property
            End If
            ' An out-of-range value is reported as ValueOutOfRange and the keypad keeps its
            ' current value.
            If Me.m_WKeypad.IsNumInMinMaxRange(value.d) = False Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
            Else
                Me.m_WKeypad.Value = value
            End If
        End Set
    End Property

    Public Property X() As Integer
        Get
            Return Me.ImmediateParentForm.Location.X
        End Get
        Set(ByVal value As Integer)
            ' StartPosition is switched to Manual so the form uses this Location when shown. The
            ' other coordinate stays the same. Y works the same way.
            Me.ImmediateParentForm.StartPosition = FormStartPosition.Manual
            Me.ImmediateParentForm.Location = New Point(value, Me.ImmediateParentForm.Location.Y)
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return Me.ImmediateParentForm.Location.Y
        End Get
        Set(ByVal value As Integer)
            Me.ImmediateParentForm.StartPosition = FormStartPosition.Manual
            Me.ImmediateParentForm.Location = New Point(Me.ImmediateParentForm.Location.X, value)
        End Set
    End Property
    Public Property PromptString() As String
        Get
            Return Me.m_Label.Text
        End Get
        Set(ByVal value As String)
            ' Only the label text changes here. Label and keypad positions are recomputed at the
            ' next FinalizeLayout.
            Me.m_Label.Text = value
        End Set
    End Property
End Class
