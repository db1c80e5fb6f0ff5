' Implements a number-entry dialog body that sits inside a WidgetDialog form and holds a prompt
' label, an image box and a numeric text box. Most properties pass through to the text box or to
' the parent form that FindForm returns. The dialog-attribute members fall back to False, Nothing
' or 0 when there is no such parent. FinalizeLayout measures whatever label text, font and sizes
' are current, so it belongs after those are set. It resets the label and text box to their
' designer positions, then either grows the form to fit the content or fits the content into a
' fixed form, and finally places the prompt and centers the text box. A name whitelist filters
' what ICustomTypeDescriptor reports, and a one-shot timer moves focus to the text box after load.
Imports WidgetControl
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl.WidgetManagement

''' <summary>
''' ICustomTypeDescriptor lets property browsers see only the whitelisted properties, and
''' IDialog/IDialogAttributes let the framework read and write dialog settings by name.
''' </summary>
Public Class DNumber
    Implements System.ComponentModel.ICustomTypeDescriptor, WidgetControl.IDialog, WidgetControl.IDialogAttributes

#Region " Fields and Constructor "

    ''' <summary>
    ''' Designer positions of the prompt label and the text box, captured once in the constructor.
    ''' Both layout paths reset to them first, so repeated FinalizeLayout calls start from the same
    ''' baseline instead of compounding earlier moves.
    ''' </summary>
    Private m_LabelAnchor As Point
    Private m_tWidgAnchor As Point
    ''' <summary>
    ''' Whitelist used by FilterProperties. Matching against property names is exact and
    ''' case-sensitive, and entries that name no property are never hit. Properties defined below
    ''' but absent here, such as Maximum, Minimum, Format or PromptString, are left out of what
    ''' GetProperties reports.
    ''' </summary>
    Private VisibleProperties() As String = {"AutoScroll", "Background", "Border", "Closeable", _
        "Columns", "ConvertCase", "CopySelection", "CursorPosition", "CutSelection", _
        "DeleteSelection", "Focus", "Font", "Height", "HelpFile", "HelpTopic", _
        "HorizontalScroll", "InsideHeight", "InsideWidth", "Line", "LineLength", _
        "LineNumber", "Lines", "Maximizable", "MaximumLength", "Minimizable", "Modified", _
        "Movable", "Multiline", "PasswordCharacter", "Paste", "Pen", "ReadFile", "Resizable", _
        "RestoreScreen", "Rows", "Scrollbars", "Search", "Selection", "SelectionLength", _
        "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", _
        "TextLength", "Title", "UserData", "Value", "Version", "VerticalScroll", "Visible", _
        "Width", "Writefile", "X", "Y", "Location", "Size"}

    Public Sub New()
        InitializeComponent()

        ' The anchors must be read after InitializeComponent, which creates the controls and gives
        ' them their designer locations.
        m_LabelAnchor = m_Label.Location
        m_tWidgAnchor = m_TextBox.Location
    End Sub

    ''' <summary>
    ''' Font handle stored by the FONTS setter and read back by the FONTS getter. Fonts set through
    ''' Attribute("FONT") go straight to SetFont and leave this handle as it was.
    ''' </summary>
    Private m_hFont As IntPtr

#End Region
    
#Region " Handling Focus "

    Private Sub DNumber_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Focus is moved on the first timer tick rather than here, so that Select runs after the
        ' Load handler has returned.
        SetFocusTimer.Start()
    End Sub

    Private Sub SetFocusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetFocusTimer.Tick
        m_TextBox.Select()
        ' Stopping on the first tick makes this a one-shot; without it the text box would take
        ' focus again on every interval.
        SetFocusTimer.Stop()
    End Sub

#End Region

#Region " Layout Subs "

    ''' <summary>
    ''' Centers the prompt against the form's client area. Half the control width minus half the
    ''' label width gives the label's left edge inside the control. Adding half the gap between
    ''' client width and control width then shifts the label to the client center. Each "/" yields a
    ''' Double that rounds to even when stored as Integer. For example, control 280, label 101 and
    ''' client 300 give 140 - 50 + 10 = 100.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim cBounds, iBounds, lBounds, tBounds As Rectangle
        Dim cWidth, tWidth, lWidth, mid As Integer
        Dim diff As Integer
        Dim l, t As Integer

        cBounds = ImmediateParentForm.ClientRectangle
        iBounds = m_ImageBox.Bounds
        lBounds = m_Label.Bounds
        tBounds = Me.Bounds
        cWidth = cBounds.Size.Width / 2
        tWidth = tBounds.Size.Width / 2
        lWidth = lBounds.Size.Width / 2
        mid = tWidth - lWidth
        diff = (cBounds.Width - tBounds.Width) / 2
        l = mid + diff
        t = lBounds.Y

        ' The label moves only when the new X is to the right of its current one, or when it
        ' already sits below the image box. A prompt beside the image is therefore never pushed
        ' further left toward it.
        If l > lBounds.X Or t > iBounds.Bottom Then
            m_Label.Location = New Point(l, lBounds.Y)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same centering formula as CenterPrompt, but for the text box, and sets its top to
    ''' the label's bottom so the two stack without a gap. Unlike the prompt, the text box is always
    ''' moved.
    ''' </summary>
    Private Sub CenterWidget()
        Dim cBounds, tBounds, lBounds, wBounds As Rectangle
        Dim cWidth, tWidth, wWidth, mid As Integer
        Dim diff As Integer
        Dim l, t As Integer

        cBounds = ImmediateParentForm.ClientRectangle
        tBounds = Me.Bounds
        lBounds = m_Label.Bounds
        wBounds = m_TextBox.Bounds
        cWidth = cBounds.Size.Width / 2
        tWidth = tBounds.Size.Width / 2
        wWidth = wBounds.Size.Width / 2
        mid = tWidth - wWidth
        diff = (cBounds.Width - tBounds.Width) / 2
        l = mid + diff
        t = lBounds.Bottom

        m_TextBox.Location = New Point(l, t)

    End Sub

    Private Sub LeftJustPrompt()
        ' Restores only the anchored X and keeps the Y already chosen by the vertical centering.
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Auto-size path: computes the size the content needs, lets the form grow or shrink by the
    ''' difference through AutoSizeInflate, then centers the label and text box vertically in the
    ''' resulting height.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        m_Label.Location = m_LabelAnchor
        m_TextBox.Location = m_tWidgAnchor

        Dim pBounds, tBounds, iBounds, lBounds, wBounds As Rectangle
        Dim ptHeight, ptWidth, lWidth, tWidth As Integer
        Dim wHdiff, wWdiff, hdiff, wdiff, t, l As Integer

        pBounds = ImmediateParentForm.Bounds
        tBounds = Me.Bounds
        iBounds = m_ImageBox.Bounds
        lBounds = m_Label.Bounds
        wBounds = m_TextBox.Bounds
        lWidth = Math.Max(wBounds.Width, lBounds.Width)
        ' Horizontal space the form has around this control; it is doubled below as padding on the
        ' needed width.
        wWdiff = pBounds.Width - tBounds.Width
        wHdiff = pBounds.Height - ImmediateParentForm.ClientRectangle.Height

        'start with the height
        ptHeight = 0
        ptWidth = 0
        ' Needed height is the label's offset plus the label height plus the text box height, with
        ' 10 pixels of slack.
        ptHeight += lBounds.Y
        ptHeight += lBounds.Height
        ptHeight += wBounds.Height
        ptHeight += 10

        ' If the text box starts less than 4 pixels below the image box, the shortfall is added
        ' twice, once for each side of the centered block. For example, an image bottom of 40 and
        ' a text box top of 30 give hdiff 14 and 28 extra pixels.
        If wBounds.Top < iBounds.Bottom + 4 Then
            hdiff = iBounds.Bottom - wBounds.Top + 4
            ptHeight += hdiff * 2
        End If

        'width logic is to take the maximum of Prompt & textbox
        ptWidth += Math.Max(lBounds.Width, wBounds.Width)
        ' Needed width is the wider of prompt and text box, plus the form's surrounding space on
        ' each side.
        ptWidth += (wWdiff * 2)

        ' Height is compared with this control, while width is compared with the whole form,
        ' because ptWidth already includes the form's surround.
        hdiff = ptHeight - tBounds.Height
        wdiff = ptWidth - pBounds.Width

        ImmediateParentForm.AutoSizeInflate(wdiff, hdiff)

        'lets get the new bounds
        pBounds = ImmediateParentForm.Bounds
        ' AutoSizeInflate changes the form's size, so the cached bounds are refreshed before
        ' centering.
        tBounds = Me.Bounds

        'center widget
        tWidth = lBounds.Height + wBounds.Height
        ' tWidth holds the combined height of label and text box, and the block's top is half the
        ' control height minus half of that. For example, height 120 with a 20-pixel label and a
        ' 24-pixel text box puts the label at 60 - 22 = 38.
        t = tBounds.Height
        t = t / 2 - tWidth / 2
        m_Label.Location = New Point(lBounds.X, t)
        lBounds = m_Label.Bounds

        ' The text box keeps its anchored X here; CenterWidget below recomputes it.
        m_TextBox.Location = New Point(wBounds.X, lBounds.Bottom)
        wBounds = m_TextBox.Bounds

        ' Horizontal placement comes last, so it works from the final vertical positions.
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        CenterWidget()

    End Sub

    ''' <summary>
    ''' Fixed-size path: the form keeps its size except for widening when the label or text box
    ''' overflows. The text box is stretched into the remaining width and height, and the block is
    ''' centered vertically while staying clear of the image box.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor
        m_TextBox.Location = m_tWidgAnchor

        Dim pBounds, tBounds, lBounds, iBounds, wBounds As Rectangle
        Dim tWidth, ptHeight, lWidth, tWidth2 As Integer
        Dim t, l As Integer
        Dim wHdiff, wWdiff, hdiff, wdiff As Integer

        pBounds = ImmediateParentForm.Bounds
        tBounds = Me.Bounds
        lBounds = m_Label.Bounds
        wBounds = m_TextBox.Bounds
        iBounds = m_ImageBox.Bounds

        ' The form only grows here; a prompt that fits leaves the width unchanged.
        If lBounds.Right > tBounds.Width Then
            wdiff = lBounds.Right - tBounds.Width
            ImmediateParentForm.AutoSizeInflate(wdiff, 0)
            pBounds = ImmediateParentForm.Bounds
            tBounds = Me.Bounds
        End If

        ' The text box height is what remains below the label. If the label ends less than 5
        ' pixels below the image bottom, twice that shortfall is also reserved. For example,
        ' height 200, label Y 10, label height 20 and image bottom 30 give 200 - 10 - 20 - 10 =
        ' 160.
        ptHeight = tBounds.Height
        ptHeight -= lBounds.Y
        ptHeight -= lBounds.Height
        If lBounds.Bottom < iBounds.Bottom + 5 Then
            hdiff = ((iBounds.Bottom + 5 - lBounds.Bottom) * 2)
            ptHeight -= hdiff
        End If

        If wBounds.Right > tBounds.Width Then
            wdiff = wBounds.Right - tBounds.Width
            ImmediateParentForm.AutoSizeInflate(wdiff, 0)
            pBounds = ImmediateParentForm.Bounds
            tBounds = Me.Bounds
        End If

        tWidth = tBounds.Width
        ' The text box width is the control width less 20 pixels of margin.
        tWidth -= 20

        m_TextBox.Size = New Size(tWidth, ptHeight)
        wBounds = m_TextBox.Bounds

        'center control
        tWidth2 = lBounds.Height + wBounds.Height
        l = tBounds.Height
        ' Same vertical centering as the auto-size path. Continuing the example, a 20-pixel label
        ' and a 160-pixel text box give t = 100 - 90 = 10.
        t = l / 2 - tWidth2 / 2

        ' Pushes the block down so the label ends at least 5 pixels below the image box. In the
        ' example the label bottom of 30 is under 35, so t becomes 15 and the text box spans 35 to
        ' 195.
        If t + lBounds.Height < iBounds.Bottom + 5 Then
            t += (iBounds.Bottom + 5 - (t + lBounds.Height))
        End If

        m_Label.Location = New Point(lBounds.X, t)
        lBounds = m_Label.Bounds
        m_TextBox.Location = New Point(wBounds.X, lBounds.Bottom)
        wBounds = m_TextBox.Bounds

        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        CenterWidget()

    End Sub

#End Region

#Region " Member Required By ICustomTypeDescriptor "

    ''' <summary>
    ''' Copies the whitelist into a List so Contains can be used. It then returns a new collection
    ''' holding, in input order, only the descriptors whose Name is listed; an empty input yields an
    ''' empty collection.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As ComponentModel.PropertyDescriptorCollection
        Dim visibleProps As List(Of String) = New List(Of String)
        Dim p As String
        Dim ps As ComponentModel.PropertyDescriptor
        Dim npdc As ComponentModel.PropertyDescriptorCollection

        For Each p In VisibleProperties
            visibleProps.Add(p)
        Next

        ' Built from an empty array so that the collection is writable and Add works.
        npdc = New ComponentModel.PropertyDescriptorCollection(New ComponentModel.PropertyDescriptor() {})


        For Each ps In pdc
            If visibleProps.Contains(ps.Name) Then
                npdc.Add(ps)
            End If
        Next

        Return npdc

    End Function

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes

        ' These members pass noCustomTypeDesc True to TypeDescriptor, which returns the default
        ' reflected data without calling back into these same methods.
        Return ComponentModel.TypeDescriptor.GetAttributes(Me, True)

    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName

        Return ComponentModel.TypeDescriptor.GetClassName(Me, True)

    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName

        Return ComponentModel.TypeDescriptor.GetComponentName(Me, True)

    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter

        Return ComponentModel.TypeDescriptor.GetConverter(Me, True)

    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent

        Return ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)

    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty

        Return ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)

    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor

        Return ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)

    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents

        Return ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)

    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents

        Return ComponentModel.TypeDescriptor.GetEvents(Me, True)

    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties

        ' Both GetProperties overloads run through FilterProperties, so attribute-filtered and
        ' unfiltered queries see the same whitelist.
        Return FilterProperties(ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))

    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties

        Return FilterProperties(ComponentModel.TypeDescriptor.GetProperties(Me, True))

    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner

        ' The descriptors are reflected from this instance, so it is returned as their owner.
        Return Me

    End Function

#End Region

#Region " Members Required by IDialog "

    ''' <summary>
    ''' The hosting WidgetDialog, or Nothing under another form type or no form. The
    ''' IDialogAttributes members check for Nothing, but the layout code and several properties
    ''' below use it directly and so need a WidgetDialog host.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetDialog
        Get
            Return TryCast(Me.FindForm, WidgetDialog)
        End Get
    End Property

    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            ' Without a host the getter yields False and the setter does nothing; the other
            ' form-backed members below follow the same pattern.
            Return (ImmediateParentForm IsNot Nothing AndAlso _
                    ImmediateParentForm.Maximizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.Maximizable = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso _
                    ImmediateParentForm.Minimizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.Minimizable = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso _
                    ImmediateParentForm.Movable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.Movable = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso _
                    ImmediateParentForm.Resizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.Resizable = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenu
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.SystemMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Single-string view of the system menu: reading gives the first entry or an empty string, and
    ''' writing replaces the whole menu with a one-element array.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then
                Return String.Empty
            Else
                Return SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            Dim sysMenuList As List(Of String)
            sysMenuList = New List(Of String)
            sysMenuList.Add(value)
            SystemMenu = sysMenuList.ToArray

        End Set
    End Property

    Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            ' Array alias that reads and writes SystemMenu unchanged.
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
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property

#End Region

#Region " Members Required by IDialogAttributes "

    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IDialog.Attribute
        Get
            ' Reads and writes by name go through the shared Attribute helper. The exception is a
            ' write to FONT, matched case-insensitively, which goes through SetFont so the image
            ' box and label padding are kept.
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            If name.ToUpper = "FONT" Then
                SetFont(CType(value, Font))
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Records the image's own size and the label padding, applies the font to this control and its
    ''' form, restores both, then calls AdjustBPSize on the form. It needs an image in the image box
    ''' and a WidgetDialog host.
    ''' </summary>
    Private Sub SetFont(ByVal value As Font)

        Dim oldSize As Size = m_ImageBox.Image.Size
        Dim oldmargin As System.Windows.Forms.Padding = m_Label.Padding

        Me.Font = value
        ImmediateParentForm.Font = value
        m_ImageBox.Size = oldSize
        m_Label.Padding = oldmargin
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

#Region " Shared Methods to Implement in Child "

    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Shared, so the dialog kind can be read without creating an instance.
            Return "NUMBER"
        End Get
    End Property

    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DefaultButton
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.DefaultButton = value
        End Set
    End Property

    Public Property DialogButtons() As String() Implements WidgetControl.IDialog.DialogButtons
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DialogButtons
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.DialogButtons = value
        End Set
    End Property

    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            ' A new array is built on each call, so a caller that changes it does not affect later
            ' reads.
            Return New String() {"OK", "Cancel"}
        End Get
    End Property

#End Region

#Region " Members Specific to Widgets "

    ''' <summary>
    ''' The form's AutoSize flag chooses between growing the form to fit and fitting the content
    ''' into a fixed form. Suspending layout batches the many moves and resizes, and PerformLayout
    ''' then runs a single pass over the result.
    ''' </summary>
    Public Sub FinalizeLayout() Implements IDialog.FinalizeLayout

        Me.SuspendLayout()

        If ImmediateParentForm.AutoSize Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If

        Me.ResumeLayout()
        Me.PerformLayout()

    End Sub

#End Region

#Region " Members to Expose as Properties "

    ''' <summary>
    ''' Reading returns the text box color, but writing also sets the form's back color.
    ''' </summary>
    Public Property Background() As Color
        Get
            Return m_TextBox.Background
        End Get
        Set(ByVal value As Color)
            m_TextBox.Background = value
            ImmediateParentForm.BackColor = value
        End Set
    End Property

    Public Property Border() As Boolean
        Get
            Return m_TextBox.Border
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.Border = value
        End Set
    End Property

    Public Property CheckForDone() As Boolean
        Get
            Return m_TextBox.CheckForDone
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.CheckForDone = value
        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return m_TextBox.Columns
        End Get
        Set(ByVal value As Integer)
            m_TextBox.Columns = value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            ' Goes straight to the form with no Nothing check.
            Return ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            Dim tStr As String

            ' Returns the spec for the handle last stored by the setter, not for the font
            ' currently shown.
            tStr = WidgetManagement.WidgetGetFontSpec(m_hFont)

            Return tStr

        End Get
        Set(ByVal value As String)
            Dim tFont As Font
            Dim hFont As IntPtr

            ' hFont is passed to WidgetCreateFont and stored afterwards, so the getter can rebuild
            ' the spec string.
            tFont = WidgetManagement.WidgetCreateFont(value, hFont)
            m_hFont = hFont

            SetFont(tFont)

        End Set
    End Property

    Public Property Format() As String
        Get
            Return m_TextBox.Format
        End Get
        Set(ByVal value As String)
            m_TextBox.Format = value
        End Set
    End Property

    Public Property FormatLength() As Integer
        Get
            Return m_TextBox.FormatLength
        End Get
        Set(ByVal value As Integer)
            m_TextBox.FormatLength = value
        End Set
    End Property

    Public Property Increment() As Integer
        Get
            Return m_TextBox.Increment
        End Get
        Set(ByVal value As Integer)
            m_TextBox.Increment = value
        End Set
    End Property

    ''' <summary>
    ''' Layout reads this through CenterPrompt or LeftJustPrompt, so a new value moves the prompt
    ''' only at the next FinalizeLayout.
    ''' </summary>
    Public Property Justification() As DialogJustification
        Get
            ' Any alignment other than TopLeft reads as Center. The setter ignores values other
            ' than Center and Left.
            If m_Label.TextAlign = System.Drawing.ContentAlignment.TopLeft Then
                Return DialogJustification.Left
            Else
                Return DialogJustification.Center
            End If
        End Get
        Set(ByVal value As DialogJustification)
            Select Case value
                Case DialogJustification.Center
                    m_Label.TextAlign = System.Drawing.ContentAlignment.TopCenter
                Case DialogJustification.Left
                    m_Label.TextAlign = System.Drawing.ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return m_TextBox.Maximum
        End Get
        Set(ByVal value As Double)
            m_TextBox.Maximum = value
            ' Clamps the current value down to the new maximum; for example, a value of 50 with a
            ' maximum of 40 becomes 40. Any non-Success error state after the assignment skips the
            ' clamp and is cleared instead.
            If GetLastError() = Errors.Success Then
                If m_TextBox.NVALUE > value Then m_TextBox.NVALUE = value
            Else
                ClearLastError()
            End If
        End Set
    End Property

    Public Property MaximumLength() As Integer
        Get
            Return m_TextBox.MaximumLength
        End Get
        Set(ByVal value As Integer)
            m_TextBox.MaximumLength = value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return m_TextBox.Minimum
        End Get
        Set(ByVal value As Double)
            m_TextBox.Minimum = value
            ' Mirrors Maximum, clamping upward; for example, a value of 5 with a minimum of 10
            ' becomes 10.
            If GetLastError() = Errors.Success Then
                If m_TextBox.NVALUE < value Then m_TextBox.NVALUE = value
            Else
                ClearLastError()
            End If
        End Set
    End Property

    Public Property Modified() As Boolean
        Get
            Return m_TextBox.Modified
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.Modified = value
        End Set
    End Property

    Public Property Pen() As Color
        Get
            ' Reads only the text box pen, although the setter also colors the label.
            Return m_TextBox.Pen
        End Get
        Set(ByVal value As Color)
            m_Label.ForeColor = value
            m_TextBox.Pen = value
        End Set
    End Property

    Public Property RealNotation() As String
        Get
            Return m_TextBox.RealNotation
        End Get
        Set(ByVal value As String)
            m_TextBox.RealNotation = value
        End Set
    End Property

    Public Property RealResolution() As Integer
        Get
            Return m_TextBox.RealResolution
        End Get
        Set(ByVal value As Integer)
            m_TextBox.RealResolution = value
        End Set
    End Property

    ''' <summary>
    ''' With a WidgetDialog host the width is the form's, and setting it turns off the form's
    ''' AutoSize so the next FinalizeLayout takes the fixed-size path. Without that host it falls
    ''' back to any parent form, then to this control.
    ''' </summary>
    Public Shadows Property Width() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Width
            Else
                Return MyBase.Width
            End If
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            ElseIf Me.ParentForm IsNot Nothing Then
                Me.ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same three-way rule as Width.
    ''' </summary>
    Public Shadows Property Height() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Height
            Else
                Return MyBase.Height
            End If

        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            ElseIf Me.ParentForm IsNot Nothing Then
                Me.ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Property Value() As WidgetControl.Number
        Get
            Dim tNum As WidgetControl.Number

            ' While the text box reports InvalidNumber, the last good value is returned instead of
            ' the current entry. Either way the result is rebuilt from its s field with t set to
            ' Double.
            If m_TextBox.ErrorState = WNumber.WNumber.ValidateReturnTypes.InvalidNumber Then
                tNum = m_TextBox.LastGoodValue
            Else
                tNum = m_TextBox.Value
            End If

            Return New WidgetControl.Number(tNum.s) With {.t = GetType(Double)}
        End Get
        Set(ByVal value As WidgetControl.Number)

            ' Writes are ignored while an error is pending. A value outside the text box's min/max
            ' range reports ValueOutOfRange and leaves the current value unchanged.
            If GetLastError() <> Errors.Success Then Exit Property
            If Not m_TextBox.IsNumInMinMaxRange(value.d) Then
                Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If

            m_TextBox.Value = value

        End Set
    End Property

    ''' <summary>
    ''' X and Y move the form, not this control. Switching StartPosition to Manual keeps Windows
    ''' Forms from replacing the location with its own start position when the form is first shown.
    ''' </summary>
    Public Shadows Property X() As Integer
        Get
            Return ImmediateParentForm.Location.X
        End Get
        Set(ByVal value As Integer)
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
        End Set
    End Property

    Public Shadows Property Y() As Integer
        Get
            Return ImmediateParentForm.Location.Y
        End Get
        Set(ByVal value As Integer)
            ImmediateParentForm.StartPosition = FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
        End Set
    End Property

    ''' <summary>
    ''' Layout measures the label's bounds, so a change of text shows in its placement only at the
    ''' next FinalizeLayout.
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
