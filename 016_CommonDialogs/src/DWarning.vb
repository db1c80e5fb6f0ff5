' Implements a warning dialog body that sits inside a WidgetDialog form and shows an image next to
' a text prompt. Most dialog attributes are forwarded to the hosting form found through
' ImmediateParentForm: title, buttons, system menu, window flags, position and size. When no such
' form is found, each of these falls back to a default. Once attributes are set, FinalizeLayout
' picks either the auto-size or the fixed-size layout pass, and both passes end by centring or
' left-aligning the prompt according to Justification. The ICustomTypeDescriptor members expose
' only whitelisted property names to property browsing.
Imports System.ComponentModel
Imports WidgetControl
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl.WidgetManagement

Public Class DWarning
    Implements ICustomTypeDescriptor, IDialog, IDialogAttributes
    ''' <summary>
    ''' Label position captured right after the designer layout. Both layout passes reset the label
    ''' to this point before measuring, so repeated FinalizeLayout calls start from the same place
    ''' instead of compounding earlier moves.
    ''' </summary>
    Private m_LabelAnchor As Point
    ''' <summary>
    ''' Whitelist used by FilterProperties, matched case-sensitively against descriptor names.
    ''' Public properties not listed here, such as Pen, Closeable, FONTS, PromptString and Height,
    ''' do not appear in GetProperties results.
    ''' </summary>
    Private VisibleProperties() As String = New String() {"Background", _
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
    ''' <summary>
    ''' Font handle produced by WidgetCreateFont in the FONTS setter; the FONTS getter formats its
    ''' spec from this handle.
    ''' </summary>
    Private m_hFont As IntPtr
    Private m_userData As String
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because m_Label only has its designer location after
        ' that call.
        m_LabelAnchor = m_Label.Location
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub DWarning_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub
    ''' <summary>
    ''' Horizontally centres the label within the host's client area. Example: client width 400,
    ''' widget width 300, label width 100 give labelLeft = 150 - 50 = 100, plus the side margin (400
    ''' - 300) / 2 = 50, so labelLeft = 150. The label keeps its current Y.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim midpoint, halfsize, halfPrompt As Integer
        Dim labelLeft, labelTop As Integer
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim labelRect As Rectangle = m_Label.Bounds
        Dim WidgetRect As Rectangle = Me.Bounds
        Dim ClientRect As Rectangle = Me.ImmediateParentForm.ClientRectangle
        ' VB "/" yields a Double here, so each assignment rounds to the nearest integer rather
        ' than truncating.
        midpoint = ClientRect.Size.Width / 2
        halfsize = WidgetRect.Size.Width / 2
        halfPrompt = labelRect.Size.Width / 2
        labelLeft = halfsize - halfPrompt
        labelTop = (ClientRect.Width - WidgetRect.Width) / 2
        labelLeft += labelTop
        ' Use textbox top, text can grow downward indefinately

        labelTop = labelRect.Y
        ' The label is moved only if the centred X lies right of its current X, or if the label's
        ' top is already below the image. Otherwise it stays where it is.
        If labelLeft > labelRect.X Or labelTop > imageRect.Bottom Then
            m_Label.Location = New Point(labelLeft, labelRect.Y)
        End If
    End Sub
    ''' <summary>
    ''' Restores the designer X while keeping whatever Y the layout pass chose.
    ''' </summary>
    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub
    ' look at dialog size and reset button positions
    Private Sub AutoSizeAdjust()
        m_Label.Location = m_LabelAnchor
        Dim FormRect As Rectangle = Me.ImmediateParentForm.Bounds
        Dim WidgetRect As Rectangle = Me.Bounds
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim promptRect As Rectangle = m_Label.Bounds

        Dim promptWidth As Integer = promptRect.Width
        Dim growRL, growTB, hMargins, wMargins As Integer
        Dim labelTop As Integer
        ' Horizontal chrome is the difference between the form width and this control's width; it
        ' is counted twice in growRL.
        wMargins = FormRect.Width - WidgetRect.Width
        hMargins = FormRect.Height - ImmediateParentForm.ClientRectangle.Height

        growTB = 0
        growRL = 0
        ' growTB is the label bottom plus a 10-pixel gap, minus the current widget height.
        ' Example: label Y 15 and height 40 with widget height 50 gives 15 - 50 + 40 + 10... i.e.
        ' 65 - 50 = 15 extra pixels requested.
        growTB += promptRect.Y
        growTB += promptRect.Height
        growTB += 10

        ' growRL is the prompt width plus twice the chrome, minus the current form width. A wide
        ' prompt yields a positive value and a narrow one a negative value.
        growRL += promptRect.Width
        growRL += wMargins * 2
        growTB -= WidgetRect.Height
        growRL -= FormRect.Width
        Me.ImmediateParentForm.AutoSizeInflate(growRL, growTB)
        ' Bounds are read again because AutoSizeInflate may have resized the form and this
        ' control.
        FormRect = Me.ImmediateParentForm.Bounds
        WidgetRect = Me.Bounds
        promptWidth = promptRect.Height
        ' Vertically centres the label using its height (held in promptWidth). Example: widget
        ' height 80 and label height 20 give top 30.
        labelTop = WidgetRect.Height / 2 - promptWidth / 2
        m_Label.Location = New Point(promptRect.X, labelTop)
        ' now centre the prompt as close as we center the buttons
        promptRect = m_Label.Bounds

        If Me.Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If


    End Sub
    ''' <summary>
    ''' Keeps the form's set size except for widening when the label overhangs. It then centres the
    ''' label vertically without letting its bottom rise above 5 pixels below the image.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor
        Dim FormRect As Rectangle = Me.ImmediateParentForm.Bounds
        Dim labelRect As Rectangle = m_Label.Bounds
        Dim WidgetRect As Rectangle = Me.Bounds
        Dim promptHeight As Integer = labelRect.Height
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim labelTop As Integer
        Dim growBy As Integer
        ' Widening happens only when the label's right edge passes the widget width, and only by
        ' the overhang amount.
        If labelRect.Right > WidgetRect.Width Then
            growBy = labelRect.Right - WidgetRect.Width
            Me.ImmediateParentForm.AutoSizeInflate(growBy, 0)
            FormRect = Me.ImmediateParentForm.Bounds
            WidgetRect = Me.Bounds
        End If
        promptHeight = WidgetRect.Height
        promptHeight = promptHeight - labelRect.Y
        promptHeight = promptHeight - labelRect.Height
        If labelRect.Bottom < imageRect.Bottom + 5 Then
            growBy = (imageRect.Bottom + 5 - labelRect.Bottom) * 2
            promptHeight = promptHeight - growBy
        End If
        growBy = WidgetRect.Width
        growBy = growBy - 20
        labelTop = labelRect.Height
        promptHeight = WidgetRect.Height
        ' Example: widget height 100 and label height 20 give labelTop 40, so the label bottom is
        ' 60. With the image bottom at 70, the floor is 75, so labelTop becomes 40 + 15 = 55.
        labelTop = WidgetRect.Height / 2 - labelRect.Height / 2
        If labelTop + labelRect.Height < imageRect.Bottom + 5 Then labelTop += imageRect.Bottom + 5 - (labelTop + labelRect.Height)
        ' labelRect.X still holds the anchor X, because the label was reset before its bounds were
        ' read.
        m_Label.Location = New Point(labelRect.X, labelTop)
        labelRect = m_Label.Bounds
        If Me.Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
    End Sub
    '
    ' Component properties
    '
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim VisibleList As New List(Of String)
        Dim name As String
        Dim pd As PropertyDescriptor
        For Each name In Me.VisibleProperties
            VisibleList.Add(name)
        Next
        Dim moddedPDC As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd In pdc
            If VisibleList.Contains(pd.Name) Then moddedPDC.Add(pd)
        Next
        Return moddedPDC
    End Function
    '
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Passing True for noCustomTypeDesc asks TypeDescriptor for default reflection-based data,
        ' so it does not call back into this ICustomTypeDescriptor and recurse.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function
    '
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function
    '
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function
    '
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function
    '
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    '
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    '
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    '
    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    '
    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function
    '
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    '
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Same default lookup as above, but filtered through the whitelist.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function
    '
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Descriptors act on this control itself, not on the host form.
        Return Me
    End Function
    ' --------------------------------------------------------------------------------
    ' 
    ' IDialog
    '
    ' --------------------------------------------------------------------------------
    ' Shared Properties
    Private ReadOnly Property ImmediateParentForm() As WidgetDialog
        Get
            ' Nothing when the control is not yet on a form or its form is not a WidgetDialog.
            ' Members that dereference it without a check expect the control to be hosted.
            Return TryCast(Me.FindForm, WidgetDialog)
        End Get
    End Property

    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            ' Reads as False with no host; the setter silently does nothing in that case. The next
            ' three properties follow the same pattern.
            Return Me.ImmediateParentForm IsNot Nothing AndAlso Me.ImmediateParentForm.Maximizable
        End Get
        Set(ByVal value As Boolean)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Maximizable = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return Me.ImmediateParentForm IsNot Nothing AndAlso Me.ImmediateParentForm.Minimizable
        End Get
        Set(ByVal value As Boolean)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Minimizable = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return Me.ImmediateParentForm IsNot Nothing AndAlso Me.ImmediateParentForm.Movable
        End Get
        Set(ByVal value As Boolean)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Movable = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return Me.ImmediateParentForm IsNot Nothing AndAlso Me.ImmediateParentForm.Resizable
        End Get
        Set(ByVal value As Boolean)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Resizable = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.SystemMenu
            Else
                ' With no host, the menu reads as Nothing, which S_SYS_MENU and A_SYS_MENU pass
                ' on.
                Return Nothing
            End If
        End Get
        Set(ByVal value As String())
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.SystemMenu = value
        End Set
    End Property
    '
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' No host (a Nothing SystemMenu) or an empty menu reads as
            ' String.Empty, and otherwise only the first entry is returned.
            If Me.SystemMenu Is Nothing OrElse Me.SystemMenu.Length = 0 Then
                Return String.Empty
            Else
                Return Me.SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            ' Wraps the value as a one-entry array, replacing any existing menu entries.
            Dim hold As New List(Of String)
            hold.Add(value)
            Me.SystemMenu = hold.ToArray
        End Set
    End Property
    '
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            ' Array form of SystemMenu with identical get and set behaviour.
            Return Me.SystemMenu
        End Get
        Set(ByVal value As String())
            Me.SystemMenu = value
        End Set
    End Property
    '
    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.SystemMenuCount
            Else
                Return 0
            End If
        End Get
    End Property
    '
    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.SystemMenuEvent
            Else
                ' Nothing converts to 0 for the Integer return type.
                Return Nothing
            End If
        End Get
    End Property
    '
    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.Title
            Else
                ' Without a host the title reads as the string "0".
                Return CStr(0)
            End If
        End Get
        Set(ByVal value As String)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Title = value
        End Set
    End Property
    '
    Public Overloads Property Attribute(ByVal name As String) As Object Implements IDialog.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            ' Name matching for FONT ignores case. The value must be a Drawing.Font, or DirectCast
            ' throws InvalidCastException. Every other name is handled by WidgetSharedLibrary.
            If name.ToUpper = "FONT" Then
                Me.SetFont(DirectCast(value, Drawing.Font))
            Else
                WidgetSharedLibrary.Attribute(Me, name) = value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Applies a font to this control and the host while keeping the host size and the image at its
    ''' natural size. Both are captured before the font is assigned and restored after. Requires a
    ''' host form and an image in m_ImageBox.
    ''' </summary>
    Private Sub SetFont(ByVal value As Drawing.Font)
        Dim parentSize As Size
        Dim imageSize As Size
        parentSize = Me.ImmediateParentForm.Size
        imageSize = m_ImageBox.Image.Size
        MyBase.Font = value
        Me.ImmediateParentForm.Font = value
        m_ImageBox.Size = imageSize
        Me.ImmediateParentForm.Size = parentSize
        ' Puts the label at a fixed point. m_LabelAnchor is not changed, so a later FinalizeLayout
        ' resets the label to the constructor-time anchor.
        m_Label.Location = New Point(68, 15)
        Me.ImmediateParentForm.AdjustBPSize()
    End Sub
    '
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IDialog.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    '
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IDialog.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
    '
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Fixed identifier for this dialog kind, available without an instance.
            Return "WARNING"
        End Get
    End Property

    ' Shared Properties
    '
    ' --------------------------------------------------------------------------------
    Public Property DefaultButton() As Integer Implements IDialog.DefaultButton
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.DefaultButton
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.DefaultButton = value
        End Set
    End Property
    '
    Public Property DialogButtons() As String() Implements IDialog.DialogButtons
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.DialogButtons
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String())
            If Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.DialogButtons = value
        End Set
    End Property
    '
    Public ReadOnly Property DefaultButtons() As String() Implements IDialog.DefaultButtons
        Get
            ' A warning always defaults to a single OK button, whatever DialogButtons holds.
            Return New String() {"OK"}
        End Get
    End Property
    '
    Public Sub FinalizeLayout() Implements IDialog.FinalizeLayout
        Me.SuspendLayout()
        If Me.ImmediateParentForm.AutoSize Then
            Me.AutoSizeAdjust()
        Else
            ' Fixed Size Form
            Me.FixedSizeAdjust()
        End If
        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub
    '
    ' Shared Properties
    '
    Public Property Background() As System.Drawing.Color
        Get
            ' Background and Closeable read and write the host directly and need a hosted control.
            Return Me.ImmediateParentForm.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ImmediateParentForm.BackColor = value
        End Set
    End Property
    '
    Public Property Closeable() As Boolean
        Get
            Return Me.ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            Me.ImmediateParentForm.Closeable = value
        End Set
    End Property
    '
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim newFont As Font
            Dim hFont As IntPtr
            ' WidgetCreateFont returns the font and fills hFont by reference. The handle is stored
            ' so the getter reports the new spec.
            newFont = WidgetManagement.WidgetCreateFont(value, hFont)
            m_hFont = hFont
            SetFont(newFont)
        End Set
    End Property
    '
    Public Property Justification() As WidgetControl.DialogJustification
        Get
            ' Any alignment other than TopLeft reads as Center.
            If m_Label.TextAlign = ContentAlignment.TopLeft Then
                Return DialogJustification.Left
            Else
                Return DialogJustification.Center
            End If
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            Select Case value
                Case DialogJustification.Center
                    m_Label.TextAlign = ContentAlignment.TopCenter
                Case DialogJustification.Left
                    m_Label.TextAlign = ContentAlignment.TopLeft
                ' Values other than Center and Left leave the alignment unchanged.
                Case Else
            End Select
        End Set
    End Property
    '
    Public Property Pen() As System.Drawing.Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ForeColor = value
        End Set
    End Property
    '
    Public ReadOnly Property InsideHeight() As Integer
        Get
            ' Uses this control's own size minus padding, not the host form's size.
            Return (Me.Height - Me.Padding.Vertical)
        End Get
    End Property
    '
    Public ReadOnly Property InsideWidth() As Integer
        Get
            Return (Me.Width - Me.Padding.Horizontal)
        End Get
    End Property
    '
    Public Property UserData() As String
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property
    '
    Public Overloads Property Width() As Integer
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.Width
            Else
                Return MyBase.Width
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.ImmediateParentForm IsNot Nothing Then
                ' Turning off AutoSize makes the next FinalizeLayout keep this width instead of
                ' auto-inflating.
                Me.ImmediateParentForm.AutoSize = False
                Me.ImmediateParentForm.Width = value
            Else
                MyBase.Width = value
            End If

        End Set
    End Property
    '
    Public Overloads Property Height() As Integer
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.Height
            Else
                Return MyBase.Height
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.ImmediateParentForm IsNot Nothing Then
                ' Same AutoSize switch as the Width setter, for height.
                Me.ImmediateParentForm.AutoSize = False
                Me.ImmediateParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property
    '
    Public Property X() As Integer
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.Location.X
            Else
                Return MyBase.Location.X
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.ImmediateParentForm IsNot Nothing Then
                ' X and Y move the host form when there is one, so the whole dialog is positioned
                ' on screen; otherwise they move this control.
                Me.ImmediateParentForm.Location = New Point(value, Me.ImmediateParentForm.Location.Y)
            Else
                MyBase.Location = New Point(value, Me.Location.Y)
            End If
        End Set
    End Property
    '
    Public Property Y() As Integer
        Get
            If Me.ImmediateParentForm IsNot Nothing Then
                Return Me.ImmediateParentForm.Location.Y
            Else
                Return MyBase.Location.Y
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.ImmediateParentForm IsNot Nothing Then
                Me.ImmediateParentForm.Location = New Point(Me.ImmediateParentForm.Location.X, value)
            Else
                MyBase.Location = New Point(Me.Location.X, value)
            End If
        End Set
    End Property

    Public Property PromptString() As String
        Get
            ' Prompt text lives in the label. Changing it does not re-lay out the dialog until
            ' FinalizeLayout runs.
            Return Me.m_Label.Text
        End Get
        Set(ByVal value As String)
            Me.m_Label.Text = value
        End Set
    End Property

End Class
