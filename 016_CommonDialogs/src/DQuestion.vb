' Shows a question prompt (a label beside an image) inside a WidgetDialog form and sends most
' dialog settings on to that form. The form is found through FindForm on each access, and most
' members fall back to their own values or defaults when no such form hosts the control.
' FinalizeLayout picks the auto-size or fixed-size layout. Both first reset the label to the
' anchor taken in the constructor, may grow the form through AutoSizeInflate, centre the label
' vertically, and then apply Justification. The ICustomTypeDescriptor members filter reported
' properties through VisibleProperties, and Attribute sends writes to FONT through SetFont.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports WidgetControl
Public Class DQuestion
    Implements ICustomTypeDescriptor
    Implements IDialog
    Implements IDialogAttributes

#Region "Constructor"
    ''' <summary>
    ''' Design-time position of the prompt label, taken once after InitializeComponent. Both layout
    ''' passes reset the label to it first, so calling FinalizeLayout again starts from the same
    ''' place and shifts do not add up.
    ''' </summary>
    Private m_LabelAnchor As Point
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_LabelAnchor = m_Label.Location

    End Sub
#End Region


    Private Shadows Sub DQuestion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Moves the label so its centre lines up with the centre of the parent form's client area.
    ''' Example: client width 400, control width 360 and label width 200 give halfWidth 180,
    ''' centercontrolx1 100, insetcontrolx1 80 and insetx1 20, so iX is 100. The label only moves
    ''' when that X is right of its current X, or when it already sits below the image.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim containerRect As Rectangle = ImmediateParentForm.ClientRectangle
        Dim imageRect As Rectangle = m_ImageBox.Bounds
        Dim labelRect As Rectangle = m_Label.Bounds

        Dim controlRect As Rectangle = Bounds

        Dim centerx1 As Integer
        Dim centercontrolx1 As Integer
        Dim halfWidth As Integer
        Dim insetcontrolx1 As Integer
        Dim insetx1 As Integer

        ' CInt on a Double uses banker's rounding, so a width of 7 gives 4 here, not 3.
        centerx1 = CInt(containerRect.Size.Width / 2)
        halfWidth = CInt(controlRect.Size.Width / 2)
        centercontrolx1 = CInt(labelRect.Size.Width / 2)
        insetcontrolx1 = (halfWidth - centercontrolx1)

        insetx1 = CInt((containerRect.Width - controlRect.Width) / 2)
        Dim iX As Integer
        iX = insetcontrolx1 + insetx1

        Dim iY As Integer
        iY = labelRect.Y
        If iX > labelRect.X Or iY > imageRect.Bottom Then
            Me.m_Label.Location = New Point(iX, labelRect.Y)
        End If
    End Sub

    ''' <summary>
    ''' Puts the label back at its anchor X and keeps whatever Y the layout pass chose.
    ''' </summary>
    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Layout used when the parent form auto-sizes. It works out the size the label needs, asks the
    ''' form to grow or shrink by the difference, then centres the label vertically in the resized
    ''' control. It requires a hosting WidgetDialog.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        m_Label.Location = m_LabelAnchor
        'container
        Dim containerRect As Rectangle = ImmediateParentForm.Bounds
        Dim imageRect As Rectangle
        Dim labelRect As Rectangle
        Dim controlRect As Rectangle = Bounds
        imageRect = m_ImageBox.Bounds
        labelRect = m_Label.Bounds

        Dim w As Integer
        w = labelRect.Width

        Dim margin As Integer
        ' The form's width beyond this control. It is counted once on each side when the needed
        ' width is worked out.
        margin = containerRect.Width - controlRect.Width
        Dim windowtrim As Integer
        windowtrim = containerRect.Size.Height - ImmediateParentForm.ClientRectangle.Size.Height
        Dim diffy As Integer
        Dim diffx As Integer

        Dim neededHeight As Integer = 0
        Dim neededWidth As Integer = 0

        ' Needed height is the label's bottom edge plus 10 pixels. Example: label Y 15 and height
        ' 30 need 55, so a control 100 high gives diffy -45. A label 500 wide with margin 40 needs
        ' 580, so a form 400 wide gives diffx 180.
        neededHeight = neededHeight + labelRect.Y
        neededHeight = neededHeight + labelRect.Height
        neededHeight = neededHeight + 10
        neededWidth = neededWidth + labelRect.Width
        neededWidth = neededWidth + (margin * 2)

        diffy = neededHeight - controlRect.Height
        diffx = neededWidth - containerRect.Width
        ' Both differences can be negative, and they are passed on unchanged.
        Me.ImmediateParentForm.AutoSizeInflate(diffx, diffy)
        ' get the new container rect
        containerRect = ImmediateParentForm.Bounds
        controlRect = Bounds
        Dim centery As Integer

        ' The X comes from the anchor reset above, and only Y is centred here. Justification then
        ' decides the final X.
        centery = CInt((controlRect.Height / 2) - (labelRect.Height / 2))

        m_Label.Location = New Point(labelRect.X, centery)
        labelRect = m_Label.Bounds


        If Me.Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If


    End Sub

    ''' <summary>
    ''' Layout used when the parent form has a fixed size. It widens the form only if the label runs
    ''' past the control's right edge, then centres the label vertically without letting it end
    ''' above the image. It requires a hosting WidgetDialog.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor
        'container
        Dim containerRect As Rectangle = ImmediateParentForm.Bounds
        Dim imageRect As Rectangle
        Dim labelRect As Rectangle
        Dim controlRect As Rectangle = Bounds
        labelRect = m_Label.Bounds
        imageRect = m_ImageBox.Bounds


        ' this part first guarantees access to the lenghty prompt
        ' some prompts might be short and thus not brushing the
        ' right boundry will not present a problem, however, if 
        ' the prompt is indeed lenghty, the display area must be
        ' expanded to meet the message
        If labelRect.Right > controlRect.Width Then
            Dim itrim As Integer
            ' Only the horizontal overflow is added. Example: label right edge 420 in a control
            ' 360 wide grows the form by 60 and leaves the height unchanged.
            itrim = labelRect.Right - controlRect.Width
            ImmediateParentForm.AutoSizeInflate(itrim, 0)
            containerRect = ImmediateParentForm.Bounds
            controlRect = Bounds
        End If

        Dim h As Integer

        ' 1st stage, calc current workspace
        h = controlRect.Height
        h = h - labelRect.Y
        h = h - labelRect.Height
        ' determine how much the prompt clases the image
        If labelRect.Bottom < imageRect.Bottom + 5 Then
            Dim diff As Integer
            diff = ((imageRect.Bottom + 5) - labelRect.Bottom) * 2
            h = h - diff
        End If

        Dim w As Integer
        w = controlRect.Width
        w = w - 20

        Dim centery As Integer

        ' Vertical centre, pushed down when the label would end less than 5 pixels below the
        ' image. Example: control height 120, label height 20 and image bottom 80 give centery 50.
        ' Its bottom of 70 is under 85, so centery becomes 65 and the label ends at 85.
        centery = CInt((controlRect.Height / 2) - (labelRect.Height / 2))
        If centery + labelRect.Height < imageRect.Bottom + 5 Then
            centery = centery + ((imageRect.Bottom + 5) - (centery + labelRect.Height))
        End If



        m_Label.Location = New Point(labelRect.X, centery)
        labelRect = m_Label.Bounds
        If Me.Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

    End Sub

    ''' <summary>
    ''' Names of the only properties the ICustomTypeDescriptor members report. Members not listed
    ''' here, such as PromptString, Pen and FONTS, do not appear to callers that browse properties
    ''' through TypeDescriptor.
    ''' </summary>
    Dim VisibleProperties() As String = New String() {"Background", _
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
    ''' Builds a new collection with only the descriptors whose Name exactly matches an entry in
    ''' VisibleProperties, using case-sensitive comparison. It keeps the order of the incoming
    ''' collection, and an empty input gives an empty result.
    ''' </summary>
    Private Function FilterProperties( _
      ByVal pdc As PropertyDescriptorCollection) _
      As PropertyDescriptorCollection

        Dim newPDC As PropertyDescriptorCollection

        Dim L As New List(Of String)
        Dim S As String
        For Each S In VisibleProperties
            L.Add(S)
        Next

        Dim pd As PropertyDescriptor
        newPDC = New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd In pdc
            ' For the current property, if its name is the
            ' same as the string in the VisibleProperty 
            ' list, add its PropertyDescriptor 
            ' to the new collection.
            If L.Contains(pd.Name) Then
                newPDC.Add(pd)
            End If
        Next pd

        Return newPDC
    End Function

    Public Function GetAttributes() As AttributeCollection Implements _
                ICustomTypeDescriptor.GetAttributes
        ' Passing True makes TypeDescriptor skip this class's own ICustomTypeDescriptor, which
        ' stops the call from re-entering these methods. Every member in this group does the same.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements _
                ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements _
                ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements _
                ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements _
                ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements _
                ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As _
      System.Type) As [Object] Implements _
      ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function


    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements _
        ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements _
                ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements _
                ICustomTypeDescriptor.GetProperties
        ' Both GetProperties overloads filter the default property set, so attribute filtering and
        ' visibility filtering both apply.
        Return Me.FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements _
                ICustomTypeDescriptor.GetProperties
        Return Me.FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Descriptors read and write their values on this instance.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As [Object] Implements _
                ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function


    ''' <summary>
    ''' Found again on every access, so the result follows the control when it is moved to a
    ''' different form. It is Nothing when the form is missing or is not a WidgetDialog.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetControl.WidgetDialog
        Get
            Return TryCast(Me.FindForm(), WidgetControl.WidgetDialog)
        End Get
    End Property
#Region "IDialogAttributes"
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            ' Without a hosting form, each Boolean here reads False and setting it does nothing.
            Return (ImmediateParentForm IsNot Nothing AndAlso ImmediateParentForm.Maximizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property
    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso ImmediateParentForm.Minimizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso ImmediateParentForm.Movable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property


    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return (ImmediateParentForm IsNot Nothing AndAlso ImmediateParentForm.Resizable)
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Resizable = value
            End If
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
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

    'dynamic properties
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            If SystemMenu Is Nothing OrElse SystemMenu.Length = 0 Then
                Return String.Empty
            End If
            Return Me.SystemMenu(0)
        End Get
        Set(ByVal value As String)
            Dim L As List(Of String)
            L = New List(Of String)
            L.Add(value)
            SystemMenu = L.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Another name for SystemMenu that reads and writes the same array.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property


    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuCount
            End If
            ' Nothing converts to 0 for an Integer result, so with no hosting form this reads 0.
            ' SystemMenuEvent and DefaultButton do the same.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            End If
            Return Nothing
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            End If
            ' With no hosting form this returns the string "0", not an empty string.
            Return CStr(0)
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property

#End Region

#Region "ICustomTypeDescriptor"
    ''' <summary>
    ''' Reads and writes named attributes through WidgetSharedLibrary, except FONT, matched in any
    ''' case, which goes through SetFont. The cast means the value must be a Font. A name of Nothing
    ''' fails at ToUpper.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements IBPlusBase.Attribute
        Get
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
    'special property font
    Private Sub SetFont(ByVal value As Font)
        Dim parentSize As Size = ImmediateParentForm.Size
        Dim imagesize As Size = m_ImageBox.Image.Size

        Me.Font = value
        Me.ImmediateParentForm.Font = value
        m_ImageBox.Size = imagesize
        ImmediateParentForm.Size = parentSize

        ' Fixed label position used after a font change, separate from the anchor that the layout
        ' passes use.
        m_Label.Location = New Point(68, 15)

        ImmediateParentForm.AdjustBPSize()

    End Sub
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IBPlusBase.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IBPlusBase.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region


#Region "IDialog"
    ''' <summary>
    ''' Shared, so it can be read without an instance.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "QUESTION"
        End Get
    End Property

    Public Property DefaultButton() As Integer Implements IDialog.DefaultButton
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

    Public Property DialogButtons() As String() Implements IDialog.DialogButtons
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

    ''' <summary>
    ''' Button captions this dialog offers by default. They are separate from DialogButtons, which
    ''' forwards to the form.
    ''' </summary>
    Public ReadOnly Property DefaultButtons() As String() Implements IDialog.DefaultButtons
        Get
            Return New String() {"Yes", "No"}
        End Get
    End Property

    ''' <summary>
    ''' Entry point for layout. The form's AutoSize flag selects the pass, and setting Width or
    ''' Height clears that flag, so those setters send later calls down the fixed-size path. Layout
    ''' is suspended while labels move and then run once through PerformLayout.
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


#Region "PropertyContainer"
    ''' <summary>
    ''' Handle returned by WidgetCreateFont. FONTS reads its spec back from this handle, not from
    ''' the Font object.
    ''' </summary>
    Private m_hFont As IntPtr
    Private m_userData As String
    Public Property Background() As Color
        Get
            ' Unlike the forwarders above, Background and Closeable have no Nothing check and
            ' require a hosting WidgetDialog.
            Return ImmediateParentForm.BackColor
        End Get
        Set(ByVal value As Color)
            ImmediateParentForm.BackColor = value
        End Set
    End Property
    Public Property Closeable() As Boolean
        Get
            Return ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Closeable = value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim newFont As Font
            Dim hFont As IntPtr
            ' The handle comes back through the ByRef argument and is stored before the font is
            ' applied.
            newFont = WidgetManagement.WidgetCreateFont(value, hFont)
            m_hFont = hFont
            SetFont(newFont)
        End Set
    End Property

    ''' <summary>
    ''' Reads as Left only for TopLeft alignment and as Center for any other alignment. Values other
    ''' than Center and Left are ignored when set. The layout passes check this to choose
    ''' CenterPrompt or LeftJustPrompt.
    ''' </summary>
    Public Property Justification() As DialogJustification
        Get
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

    Public Property Pen() As Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As Color)
            Me.ForeColor = value
        End Set
    End Property
    Public ReadOnly Property InsideHeight() As Integer
        Get
            ' Example: height 100 with 5 pixels of padding at top and bottom gives 90.
            Return Me.Height - Me.Padding.Vertical
        End Get
    End Property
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
    ''' Reads and writes the form's width when hosted, otherwise the control's own width. Setting it
    ''' turns off the form's AutoSize so the next FinalizeLayout uses the fixed-size pass. Height
    ''' below does the same.
    ''' </summary>
    Public Overloads Property Width() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return (ImmediateParentForm.Width)
            End If
            Return MyBase.Width
        End Get
        Set(ByVal value As Integer)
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
                Return (ImmediateParentForm.Height)
            End If
            Return MyBase.Height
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
    ''' X and Y move the hosting form when there is one and keep its other coordinate. Without a
    ''' form they move this control.
    ''' </summary>
    Public Property X() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return (ImmediateParentForm.Location.X)
            End If
            Return (MyBase.Location.X)
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
            Else
                MyBase.Location = New Point(value, MyBase.Location.Y)
            End If
        End Set
    End Property
    Public Property Y() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return (ImmediateParentForm.Location.Y)
            End If
            Return (MyBase.Location.Y)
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
    ''' Changing the text does not rerun layout. FinalizeLayout has to be called to fit the label
    ''' again.
    ''' </summary>
    Public Property PromptString() As String
        Get
            Return Me.m_Label.Text
        End Get
        Set(ByVal value As String)
            Me.m_Label.Text = value
        End Set
    End Property
#End Region


End Class
