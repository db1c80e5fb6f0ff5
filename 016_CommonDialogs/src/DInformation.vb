' A user control that shows a prompt label beside an image inside a WidgetDialog host form, and
' passes most dialog attributes through to that host. FinalizeLayout picks AutoSizeAdjust when the
' host has AutoSize on and FixedSizeAdjust otherwise. Each resets the label to its designer
' anchor, may resize the host through AutoSizeInflate, centres the label vertically, then places
' it horizontally by Justification. Font changes from Attribute("FONT") and FONTS both go through
' SetFont. The ICustomTypeDescriptor members delegate to TypeDescriptor, and the property lists
' are filtered to the names in VisibleProperties.
Imports WidgetControl
Imports System.ComponentModel
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl.WidgetManagement
Imports System.Drawing.Text
Public Class DInformation
    Implements WidgetControl.IDialog, WidgetControl.IDialogAttributes, ICustomTypeDescriptor
    ''' <summary>
    ''' The label's designer position, captured once in the constructor. Both layout paths reset the
    ''' label to it first, so repeated FinalizeLayout calls start from the same place.
    ''' LeftJustPrompt restores its X. SetFont does not update it.
    ''' </summary>
    Dim m_LabelAnchor As Point
    ''' <summary>
    ''' The only property names FilterProperties lets through, matched case-sensitively. Public
    ''' members such as Height, Pen, PromptString, FONTS and Closeable are not listed, so
    ''' GetProperties never reports them.
    ''' </summary>
    Dim VisibleProperties() As String = { _
         "Background", _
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
         "Size" _
         }
    ''' <summary>
    ''' Set only by the FONTS setter, and read back by the FONTS getter.
    ''' </summary>
    Dim m_hFont As IntPtr
    ''' <summary>
    ''' Backing store for UserData. It is kept on this control and never passed to the host.
    ''' </summary>
    Dim m_userData As String
    Private Sub DInformation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    ''' <summary>
    ''' The anchor must be read after InitializeComponent, because that call creates m_Label.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_LabelAnchor = m_Label.Location

    End Sub
   
    ''' <summary>
    ''' Places the label horizontally as if the control were centred in the host's client area.
    ''' Example: client width 400, control width 300 and label width 100 give HalfWidth 150,
    ''' HalfTextString 50, OrigEdge 100, FinalEdge 50, so lblx is 150. The VB "/" divides as Double,
    ''' and the Integer assignment rounds half to even.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim rcf As Rectangle, rci As Rectangle, CenterPoint As Integer
        Dim HalfWidth As Integer
        Dim HalfTextString As Integer
        Dim OrigEdge As Integer
        Dim FinalEdge As Integer

        rcf = ImmediateParentForm.ClientRectangle
        CenterPoint = rcf.Size.Width / 2

        rci = Me.Bounds
        HalfWidth = rci.Size.Width / 2

        Dim TextRect As Rectangle = m_Label.Bounds

        HalfTextString = TextRect.Size.Width / 2

        OrigEdge = HalfWidth - HalfTextString

        FinalEdge = (rcf.Width - rci.Width) / 2

        Dim lblx As Integer = OrigEdge + FinalEdge
        Dim lbly As Integer = TextRect.Y
        ' If the label top is not below the image bottom, the label only moves right, which keeps
        ' it clear of the image on its left. Once the label sits below the image, it may move left
        ' as well.
        If lblx > TextRect.X Or lbly > m_ImageBox.Bounds.Bottom Then
            m_Label.Location = New Point(lblx, TextRect.Y)
        End If
    End Sub
    ''' <summary>
    ''' Keeps the Y that the calling layout method just set, and only restores the anchor X.
    ''' </summary>
    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub
    ''' <summary>
    ''' Sizes the host to fit the label, then centres the label vertically in the resized control.
    ''' It requires a host.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        m_Label.Location = m_LabelAnchor

        Dim Deltax As Integer
        Dim Deltay As Integer
        Dim rcf As Rectangle, rci As Rectangle
        Dim rLabel As Rectangle
        Dim rImage As Rectangle

        ' get current inside area of the dialog, and set the dialog size
        ' so that the client area will fit the area it needs
        ' compute the width and height of the dialog

        rcf = ImmediateParentForm.Bounds
        rci = Me.Bounds
        rLabel = m_Label.Bounds
        rImage = m_ImageBox.Bounds


        Dim labelWidth As Integer = rLabel.Width

        ' Deltax first measures how much wider the host is than this control, which is its frame
        ' and margins.
        Deltax = rcf.Width - rci.Width
        Deltay = rcf.Height - ImmediateParentForm.ClientRectangle.Height

        Dim Height As Integer = 0
        Dim Width As Integer = 0

        ' Needed height is the label top plus the label height plus a 10 px bottom margin. Needed
        ' width is the label width plus twice the frame allowance. Example: label at Y 15, 40 high
        ' and 200 wide, with an allowance of 20, gives a height of 65 and a width of 240.
        Height = Height + rLabel.Y
        Height = Height + rLabel.Height
        Height = Height + 10

        Width = Width + rLabel.Width
        Width = Width + Deltax * 2

        ' These become the changes relative to the current sizes, and they are negative when the
        ' label needs less room. Continuing the example, a control 80 high and a host 320 wide
        ' give Deltay -15 and Deltax -80.
        Deltay = Height - rci.Height
        Deltax = Width - rcf.Width

        ImmediateParentForm.AutoSizeInflate(Deltax, Deltay)

        ' The bounds are read again because AutoSizeInflate may have resized the host and this
        ' control. rLabel still holds the old bounds, but only the label's location changes here,
        ' so its height stays valid.
        rcf = ImmediateParentForm.Bounds
        rci = Me.Bounds
        Dim labelHeight As Integer = rLabel.Height

        Dim TextOnly As Integer

        ' Centres the label in the new control height. Example: height 65 and label height 40 give
        ' 32.5 - 20 = 12.5, which rounds to 12.
        Dim labelTop As Integer = rci.Height / 2 - labelHeight / 2

        With m_Label
            .Location = New Point(rLabel.X, labelTop)
        End With

        rLabel = m_Label.Bounds
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
    End Sub
    ''' <summary>
    ''' Layout used when the host does not auto-size. The host only ever grows, only in width, and
    ''' only when the label's right edge passes the control's width. Example: label right 330 and
    ''' control width 300 give an inflate of 30, 0.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor

        Dim Deltax As Integer
        Dim DeltaY As Integer
        Dim rcf As Rectangle, rci As Rectangle
        Dim rLabel As Rectangle
        Dim rImage As Rectangle

        ' get the rectangles of the form, the control, the label and the image

        rcf = ImmediateParentForm.Bounds
        rci = Me.Bounds
        rLabel = m_Label.Bounds
        rImage = m_ImageBox.Bounds

        If rLabel.Right > rci.Width Then
            Deltax = rLabel.Right - rci.Width
            ImmediateParentForm.AutoSizeInflate(Deltax, 0)
            rcf = ImmediateParentForm.Bounds
            rci = Me.Bounds

        End If
        ' now position the elements
        DeltaY = rci.Height
        DeltaY = DeltaY - rLabel.Y
        DeltaY = DeltaY - rLabel.Height

        Dim Overlap As Integer
        If rLabel.Bottom < rImage.Bottom + 5 Then
            Overlap = ((rImage.Bottom + 5) - rLabel.Bottom) * 2
            DeltaY = DeltaY - Overlap
        End If

        Dim Width As Integer
        Width = rci.Width
        Width = Width - 20

        Dim labelHeight As Integer = rLabel.Height

        Dim TextOnly As Integer

        Dim labelTop As Integer = rci.Height / 2 - labelHeight / 2

        ' Pushes the label down until its bottom is 5 px below the icon. Example: icon bottom 50,
        ' label height 23 and labelTop 15 give 38 < 55, so labelTop becomes 32.
        If labelTop + rLabel.Height < rImage.Bottom + 5 Then
            labelTop = labelTop + ((rImage.Bottom + 5) - (labelTop + rLabel.Height))
        End If

        With m_Label
            ' rLabel.X is the anchor X, because the label was reset to the anchor at the start of
            ' this method.
            .Location = New Point(rLabel.X, labelTop)
        End With

        rLabel = m_Label.Bounds

        If Justification = DialogJustification.Center Then

            CenterPrompt()

        Else

            LeftJustPrompt()

        End If

    End Sub
    ''' <summary>
    ''' Keeps the descriptors whose Name appears in VisibleProperties, in the order of the incoming
    ''' collection. An empty input gives an empty collection, and duplicate descriptors are kept.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim List As New List(Of String)

        For Each S As String In VisibleProperties
            List.Add(S)
        Next
        Dim itpdc As PropertyDescriptor
        FilterProperties = New PropertyDescriptorCollection(New PropertyDescriptor() {})

        For Each itpdc In pdc
            If List.Contains(itpdc.Name) Then FilterProperties.Add(itpdc)
        Next itpdc
    End Function
    ''' <summary>
    ''' Each TypeDescriptor call here passes True for noCustomTypeDesc. That makes TypeDescriptor
    ''' read the class metadata instead of calling back into this ICustomTypeDescriptor
    ''' implementation, which would recurse without end.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        GetAttributes = TypeDescriptor.GetAttributes(Me, True)
    End Function
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        GetClassName = TypeDescriptor.GetClassName(Me, True)
    End Function
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        GetComponentName = TypeDescriptor.GetComponentName(Me, True)
    End Function
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        GetConverter = TypeDescriptor.GetConverter(Me, True)
    End Function
    Public Function GetDefaultEvent() As ComponentModel.EventDescriptor Implements ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        GetDefaultEvent = TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        GetDefaultProperty = TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        GetEditor = TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        GetEvents = TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        GetEvents = TypeDescriptor.GetEvents(Me, True)
    End Function
    ''' <summary>
    ''' TypeDescriptor filters by the given attributes first, and FilterProperties then narrows the
    ''' result by name.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        GetProperties = FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function
    ''' <summary>
    ''' Every descriptor acts on this control, whose properties then forward to the host where one
    ''' exists.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        GetPropertyOwner = Me
    End Function
    ''' <summary>
    ''' This is Nothing when the control is not on a form or the form is not a WidgetDialog. Most
    ''' members check for that, but Background, Closeable, FinalizeLayout and SetFont
    ''' require a host.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetDialog
        Get
            ' FindForm is evaluated again on every access, so a control that is moved to another
            ' form follows the new host.
            Return TryCast(Me.FindForm(), WidgetDialog)
        End Get
    End Property
    ''' <summary>
    ''' Without a host, the getter returns Nothing, which for a Boolean reads as False, and the
    ''' setter is silently dropped. The other forwarding properties below behave the same way,
    ''' giving 0 for Integer and Nothing for arrays.
    ''' </summary>
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Maximizable Else Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property
    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Minimizable Else Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property
    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Movable Else Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property
    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Resizable Else Return Nothing
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property
    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.SystemMenu Else Return Nothing
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.SystemMenu = value
            End If
        End Set
    End Property
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' This reads the host's menu, so with no host it reads as empty.
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Replaces the whole system menu with a single-entry array. Without a host, the
            ' SystemMenu setter drops it.
            Dim array As New List(Of String)
            array.Add(value)
            SystemMenu = array.ToArray
        End Set
    End Property
    ''' <summary>
    ''' Another name for SystemMenu, with no extra handling.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value() As String)
            SystemMenu = value
        End Set
    End Property
    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.SystemMenuCount Else Return Nothing
        End Get
    End Property
    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.SystemMenuEvent Else Return Nothing
        End Get
    End Property
    Public Overloads Property Title() As String Implements IDialogAttributes.Title
        Get
            ' Without a host, this returns the string "0", not an empty string.
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Title Else Return CStr(0)
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The name is upper-cased only for the FONT check, so "font" or "Font" also go through
    ''' SetFont. A value that is not a Font throws InvalidCastException, and a Nothing name throws
    ''' on ToUpper. Every other name goes to the shared library.
    ''' </summary>
    Public Overloads Property Attribute(ByVal name As String) As Object Implements IBPlusBase.Attribute
        Get
            Attribute = WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            Select Case name.ToUpper
                Case "FONT"
                    SetFont(DirectCast(value, Font))
                Case Else
                    WidgetSharedLibrary.Attribute(Me, name) = value
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Saves the host size and image box size before changing fonts, then restores them so that any
    ''' resizing caused by the font change is undone. The image box needs an image, and the host
    ''' must exist. The label is moved to a fixed point instead of m_LabelAnchor before the host's
    ''' AdjustBPSize runs.
    ''' </summary>
    Private Sub SetFont(ByVal value As Font)
        Dim sz As Size = ImmediateParentForm.Size
        Dim szi As Size = m_ImageBox.Image.Size
        Me.Font = value
        ImmediateParentForm.Font = value
        m_ImageBox.Size = szi
        ImmediateParentForm.Size = sz
        m_Label.Location = New Point(68, 15)
        ImmediateParentForm.AdjustBPSize()
    End Sub
    Public Overloads ReadOnly Property AttributeType(ByVal name As String) As Type Implements IBPlusBase.AttributeType
        Get
            AttributeType = WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    Public Overloads ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IBPlusBase.HasAttribute
        Get
            HasAttribute = WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
    ''' <summary>
    ''' Shared, so it can be read without an instance.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "INFORMATION"
        End Get
    End Property
    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.DefaultButton Else Return Nothing
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.DefaultButton = value
        End Set
    End Property
    Public Property DialogButtons() As String() Implements WidgetControl.IDialog.DialogButtons
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.DialogButtons Else Return Nothing
        End Get
        Set(ByVal value() As String)
            If ImmediateParentForm IsNot Nothing Then ImmediateParentForm.DialogButtons = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a new single-element array on each call, so callers may change it freely.
    ''' </summary>
    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            Return New String() {"OK"}
        End Get
    End Property
    ''' <summary>
    ''' Requires a host. Setting Width or Height turns the host's AutoSize off, so after either
    ''' setter this takes the fixed-size path.
    ''' </summary>
    Public Sub FinalizeLayout() Implements IDialog.FinalizeLayout
        SuspendLayout()
        If ImmediateParentForm.AutoSize = True Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If
        ' ResumeLayout is followed by an explicit PerformLayout so the moved label is laid out at
        ' once.
        ResumeLayout()
        PerformLayout()
    End Sub
    ''' <summary>
    ''' Reads and writes the host's BackColor, not this control's.
    ''' </summary>
    Public Property Background() As System.Drawing.Color
        Get
            Return Me.ImmediateParentForm.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ImmediateParentForm.BackColor = value
        End Set
    End Property
    Public Property Closeable() As Boolean
        Get
            Return Me.ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            Me.ImmediateParentForm.Closeable = value
        End Set
    End Property
    ''' <summary>
    ''' The getter works from the handle stored by the setter, not from the current Font. A font set
    ''' through Attribute("FONT") is therefore not reflected here.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim nf As Font, w As IntPtr
            nf = WidgetManagement.WidgetCreateFont(value, w)
            m_hFont = w
            SetFont(nf)
        End Set
    End Property
    ''' <summary>
    ''' Only TopLeft reads as Left, and every other TextAlign reads as Center. The setter ignores
    ''' values other than Center and Left. The value takes effect on the label's position at the
    ''' next FinalizeLayout.
    ''' </summary>
    Public Property Justification() As WidgetControl.DialogJustification
        Get
            If m_Label.TextAlign = ContentAlignment.TopLeft Then Return WidgetControl.DialogJustification.Left Else Return WidgetControl.DialogJustification.Center
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            Select Case value
                Case WidgetControl.DialogJustification.Center
                    m_Label.TextAlign = ContentAlignment.TopCenter
                Case WidgetControl.DialogJustification.Left
                    m_Label.TextAlign = ContentAlignment.TopLeft
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Sets this control's ForeColor.
    ''' </summary>
    Public Property Pen() As System.Drawing.Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ForeColor = value
        End Set
    End Property
    ''' <summary>
    ''' Me.Height binds to the shadowing Height property below, so when hosted this is the host's
    ''' height minus this control's vertical padding.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer
        Get
            Return Me.Height - Me.Padding.Vertical
        End Get
    End Property
    ''' <summary>
    ''' Me.Width binds to the shadowing Width property, so when hosted this is the host's width
    ''' minus this control's horizontal padding.
    ''' </summary>
    Public ReadOnly Property InsideWidth() As Integer
        Get
            Return Me.Width - Me.Padding.Horizontal
        End Get
    End Property
    Public Property UserData() As String
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property
    ''' <summary>
    ''' Declared Shadows, so only code typed as DInformation reaches this. Through a Control
    ''' reference, Width stays the control's own width.
    ''' </summary>
    Public Shadows Property Width() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Width Else Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
            ' Turning AutoSize off first stops the explicit width from being sized away, and it
            ' sends later layout through FixedSizeAdjust.
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mirrors Width: it reports and sets the host's height, and turning AutoSize off switches
    ''' layout to the fixed-size path.
    ''' </summary>
    Public Shadows Property Height() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Height Else Return MyBase.Height
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' When hosted, this is the host form's X position, not this control's position within the
    ''' form.
    ''' </summary>
    Public Overloads Property X() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Location.X Else Return Me.Location.X
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
            Else
                Me.Location = New Point(value, Me.Location.Y)
            End If
        End Set
    End Property
    ''' <summary>
    ''' As with X, this moves the whole host when one exists.
    ''' </summary>
    Public Overloads Property Y() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then Return ImmediateParentForm.Location.Y Else Return Me.Location.Y
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
            Else
                Me.Location = New Point(Me.Location.X, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only the label text changes. The layout is not redone until FinalizeLayout runs.
    ''' </summary>
    Public Property PromptString() As String
        Get
            Return m_Label.Text
        End Get
        Set(ByVal value As String)
            m_Label.Text = value
        End Set
    End Property
End Class
