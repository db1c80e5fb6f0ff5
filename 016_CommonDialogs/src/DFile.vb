' Presents a file-choosing dialog body made of an image, a prompt label and a file widget, and
' lets the hosting WidgetDialog be configured through it. Window-level settings such as title,
' system menu, buttons, size and position are forwarded to the host form found through FindForm,
' while directory, pattern, pen and selection go to the file widget. FinalizeLayout drives layout:
' it resets the label and widget to the positions recorded at construction, then either grows the
' host to fit the content or sizes the widget to fit the host, and finally places the prompt and
' centers the widget below it. Property browsing is narrowed by an ICustomTypeDescriptor
' implementation that passes through only a fixed list of property names.
Imports System.ComponentModel
Imports WidgetControl
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl.WidgetManagement

Public Class DFile
    Implements ICustomTypeDescriptor
    Implements WidgetControl.IDialog
    Implements WidgetControl.IDialogAttributes
    'Label Anchor
    Private m_LabelAnchor As Point
    ''' <summary>
    ''' Designer position of the file widget, paired with m_LabelAnchor; both layout paths move the
    ''' widget back here before measuring anything.
    ''' </summary>
    Private m_fWidgAnchor As Point
    ''' <summary>
    ''' Exact, case-sensitive names that GetProperties lets through; any other property, such as
    ''' Justification, PromptString, FONTS or Background, is left out of the returned collection
    ''' even though it is public.
    ''' </summary>
    Private VisibleProperties() As String = _
        {"Maximizable", "Minimizable", "Movable", "Resizable", _
         "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "Title", _
         "DefaultButton", "DialogButtons", "Closeable", "Directory", _
         "Pattern", "Pen", "Selection", "Location", "Size"}
    ''' <summary>
    ''' Handle returned by WidgetCreateFont when FONTS is set, kept so the FONTS getter can rebuild
    ''' the font spec from it.
    ''' </summary>
    Private m_hFont As IntPtr
    Dim m_selection As String = String.Empty

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Captured once, right after InitializeComponent, so every layout pass restarts from the
        ' designer geometry instead of building on the moves made by the previous FinalizeLayout.
        m_LabelAnchor = m_Label.Location
        m_fWidgAnchor = m_fileWidget.Location
    End Sub

    Private Sub DFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Centers the label across the control, shifted right by half the gap between the host's
    ''' client width and the control width. Example: client width 400, control width 360 and label
    ''' width 100 give ValuePoint 180, LabPoint 50, labelX 130, BorderSize 20, so s is 150. CInt
    ''' rounds halves to even, so a width of 101 halves to 50.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim ParentLocation As Rectangle = ImmediateParentForm.ClientRectangle
        Dim ImageBoxBounds As Rectangle = m_ImageBox.Bounds
        Dim LabelBounds As Rectangle = m_Label.Bounds
        Dim ValueBounds = Me.Bounds
        Dim FormPoint As Integer = CInt(ParentLocation.Size.Width / 2)
        Dim ValuePoint As Integer = CInt(ValueBounds.Size.Width / 2)
        Dim LabPoint As Integer = CInt(LabelBounds.Size.Width / 2)
        Dim labelX As Integer = ValuePoint - LabPoint
        Dim BorderSize As Integer = CInt((ParentLocation.Width - ValueBounds.Width) / 2)
        Dim s As Integer = labelX + BorderSize
        Dim Yloc = LabelBounds.Y
        ' The label moves only when the centered X lies to its right or when its top is below the
        ' image, so a label sitting beside the image is never moved left over it.
        If (s > LabelBounds.X Or Yloc > ImageBoxBounds.Bottom) Then
            m_Label.Location = New Point(s, LabelBounds.Y)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same centering formula as CenterPrompt with the widget's width, and puts the
    ''' widget's top at the label's bottom, so it has to run after the label has reached its final
    ''' position.
    ''' </summary>
    Private Sub CenterWidget()
        Dim ParentLocation As Rectangle = ImmediateParentForm.ClientRectangle
        Dim ValueBounds = Me.Bounds
        Dim LabelBounds = m_Label.Bounds
        Dim fBounds = m_fileWidget.Bounds
        Dim FormPoint As Integer = CInt(ParentLocation.Size.Width / 2)
        Dim ValuePoint As Integer = CInt(ValueBounds.Size.Width / 2)
        Dim fPoint As Integer = CInt(fBounds.Size.Width / 2)
        Dim listX As Integer = ValuePoint - fPoint
        Dim BorderSize As Integer = CInt((ParentLocation.Width - ValueBounds.Width) / 2)
        Dim s As Integer = listX + BorderSize
        Dim t As Integer = LabelBounds.Bottom
        m_fileWidget.Location = New Point(s, t)
    End Sub

    Private Sub LeftJustPrompt()
        m_Label.Location = New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Auto-size path: works out the space the label and widget need, asks the host to grow or
    ''' shrink by the difference, then stacks label and widget vertically centered in the resized
    ''' control.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        'We need to restore the anchors to their pre-fixed sizes so that we can expand them
        m_Label.Location = m_LabelAnchor
        m_fileWidget.Location = m_fWidgAnchor
        Dim parentBounds = ImmediateParentForm.Bounds
        Dim BPBounds = Me.Bounds
        Dim imageBounds = m_ImageBox.Bounds
        Dim LabelBounds = m_Label.Bounds
        Dim widgetBounds = m_fileWidget.Bounds
        Dim maxWidth As Integer = Math.Max(widgetBounds.Width, LabelBounds.Width)
        Dim widthAdjust As Integer = parentBounds.Width - BPBounds.Width
        Dim captionHeight As Integer = parentBounds.Height - ImmediateParentForm.ClientRectangle.Height

        Dim deltaY As Integer
        Dim vPadding As Integer = 0
        Dim hPadding As Integer = 0
        ' Needed height is the label's top offset plus label and widget heights plus 10 spare
        ' pixels.
        vPadding += LabelBounds.Y
        vPadding += LabelBounds.Height
        vPadding += widgetBounds.Height
        vPadding += 10
        Dim delta As Integer
        ' If the widget's top is within 4 pixels of the image's bottom, twice that overlap is
        ' added. Example: label Y 10, label height 20, widget height 150 give 190; widget top 30
        ' and image bottom 40 give delta 14, so 218 is needed, and a control height of 180 yields
        ' deltaY 38.
        If (widgetBounds.Top < imageBounds.Bottom + 4) Then
            delta = imageBounds.Bottom - widgetBounds.Top + 4
            vPadding += (delta * 2)
        End If
        hPadding += Math.Max(LabelBounds.Width, widgetBounds.Width)
        ' Needed width is the wider of label and widget, plus twice the host's non-client width
        ' (host width minus control width).
        hPadding += (widthAdjust * 2)
        deltaY = vPadding - BPBounds.Height
        Dim deltaX As Integer = hPadding - parentBounds.Width
        ' Both deltas come out negative when the content needs less than the current size, so they
        ' are passed through as they are.
        ImmediateParentForm.AutoSizeInflate(deltaX, deltaY)
        ' Bounds are read again because the host, and with it this control, may have changed size.
        parentBounds = ImmediateParentForm.Bounds
        BPBounds = Me.Bounds
        Dim totalHeight As Integer = LabelBounds.Height + widgetBounds.Height
        Dim ctlHeight As Integer = BPBounds.Height
        ' Vertically centers the label and widget as one stack. Example: control height 200, label
        ' 20 and widget 120 give a stack of 140, so the label top is 100 - 70 = 30 and the widget
        ' starts at 50.
        Dim Yloc As Integer = CInt((ctlHeight / 2) - (totalHeight / 2))
        m_Label.Location = New Point(LabelBounds.X, Yloc)
        LabelBounds = m_Label.Bounds
        ' The widget keeps the X it had before the host was resized; CenterWidget below sets its
        ' final X.
        m_fileWidget.Location = New Point(widgetBounds.X, LabelBounds.Bottom)
        widgetBounds = m_fileWidget.Bounds
        If (Justification = DialogJustification.Center) Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If
        CenterWidget()

    End Sub

    ''' <summary>
    ''' Fixed-size path: keeps the host's size except for widening it to fit the label, then resizes
    ''' the widget to fill the remaining height and the width minus 20 pixels before centering the
    ''' stack.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        m_Label.Location = m_LabelAnchor
        m_fileWidget.Location = m_fWidgAnchor
        Dim parentBounds = ImmediateParentForm.Bounds
        Dim BPBounds = Me.Bounds
        Dim LabelBounds = m_Label.Bounds
        Dim widgetBounds = m_fileWidget.Bounds
        Dim imageBounds = m_ImageBox.Bounds
        ' Only a label whose right edge passes the control's width makes the host wider, by
        ' exactly the overflow; height is never inflated here.
        If (LabelBounds.Right > BPBounds.Width) Then
            Dim widthExtra As Integer = LabelBounds.Right - BPBounds.Width
            ImmediateParentForm.AutoSizeInflate(widthExtra, 0)
            parentBounds = ImmediateParentForm.Bounds
            BPBounds = Me.Bounds
        End If

        ' The widget gets whatever height is left below the label.
        Dim newHeight As Integer = BPBounds.Height
        newHeight -= LabelBounds.Y
        newHeight -= LabelBounds.Height
        Dim delta As Integer
        ' When the label's bottom is less than 5 pixels under the image, twice that shortfall is
        ' taken off the widget height. Example: control height 300, label Y 10 and height 20 leave
        ' 270; image bottom 50 against label bottom 30 gives delta (55 - 30) * 2 = 50, leaving
        ' 220.
        If (LabelBounds.Bottom < imageBounds.Bottom + 5) Then
            delta = (((imageBounds.Bottom + 5) - LabelBounds.Bottom) * 2)
            newHeight -= (delta)
        End If
        Dim w As Integer = BPBounds.Width
        ' Leaves a 20-pixel horizontal margin around the widget.
        w -= 20

        m_fileWidget.Size = New Size(w, newHeight)
        widgetBounds = m_fileWidget.Bounds
        Dim totalHeight As Integer = LabelBounds.Height + widgetBounds.Height
        Dim ctlHeight As Integer = BPBounds.Height
        Dim Yloc As Integer = CInt((ctlHeight / 2) - (totalHeight / 2))
        ' Continuing the example: a stack of 20 + 220 = 240 centered in 300 gives Yloc 30; 30 + 20
        ' = 50 is above 55, so the label is pushed down by 5 to 35 and the widget starts at 55,
        ' clear of the image.
        If ((Yloc + LabelBounds.Height) < (imageBounds.Bottom + 5)) Then
            Yloc += (imageBounds.Bottom + 5) - (Yloc + LabelBounds.Height)
        End If
        m_Label.Location = New Point(LabelBounds.X, Yloc)
        LabelBounds = m_Label.Bounds
        m_fileWidget.Location = New Point(widgetBounds.X, LabelBounds.Bottom)
        widgetBounds = m_fileWidget.Bounds

        If (Justification = DialogJustification.Center) Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        CenterWidget()
    End Sub
    ''' <summary>
    ''' Copies the whitelist into a List so it can be searched with Contains, then builds a new
    ''' collection holding only the descriptors whose names match.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim visibleOnes As New List(Of String)
        For Each p As String In VisibleProperties
            visibleOnes.Add(p)
        Next
        FilterProperties = New PropertyDescriptorCollection({})
        For Each pd As PropertyDescriptor In pdc
            ' List(Of String).Contains uses the default string comparison, so names must match in
            ' case exactly.
            If (visibleOnes.Contains(pd.Name) = True) Then
                FilterProperties.Add(pd)
            End If
        Next
    End Function
#Region "ICustomTypeDescriptor Members"
    ''' <summary>
    ''' Each member passes noCustomTypeDesc = True so TypeDescriptor reads the type's own metadata
    ''' instead of calling back into this ICustomTypeDescriptor, which would recurse without end.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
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
        ' Same metadata lookup, then run through FilterProperties so only whitelisted names come
        ' back.
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function

    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object _
    Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' All descriptors handed out describe this control itself, so it is the owner for every
        ' one.
        Return Me
    End Function

    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return ImmediateParentForm.Maximizable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Maximizable = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return ImmediateParentForm.Minimizable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Minimizable = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return ImmediateParentForm.Movable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Movable = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return ImmediateParentForm.Resizable
        End Get
        Set(ByVal value As Boolean)
            ImmediateParentForm.Resizable = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return ImmediateParentForm.SystemMenu
        End Get
        Set(ByVal value As String())
            ImmediateParentForm.SystemMenu = value
        End Set
    End Property

    Public Property S_SYS_MENU() As String _
        Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' Returns the first system menu entry, or an empty string when the menu has no
            ' entries.
            If (SystemMenu.Length = 0) Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Setting replaces the whole system menu with a one-entry array holding the given
            ' value.
            Dim m As New List(Of String)
            m.Add(value)
            SystemMenu = m.ToArray
        End Set
    End Property

    Public Property A_SYS_MENU() As String() _
    Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            ' Array form of the same system menu; reads and writes go straight through SystemMenu.
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return ImmediateParentForm.SystemMenuCount
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return ImmediateParentForm.SystemMenuEvent
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return ImmediateParentForm.Title
        End Get
        Set(ByVal value As String)
            ImmediateParentForm.Title = value
        End Set
    End Property

    ''' <summary>
    ''' This is Nothing when the control is not on a WidgetDialog. The layout routines, the window
    ''' attributes, X, Y, Background and Closeable use it without a check, so they require that host.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As WidgetControl.WidgetDialog
        Get
            Return TryCast(Me.FindForm(), WidgetControl.WidgetDialog)
        End Get
    End Property

    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IDialog.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            ' The name is matched case-insensitively; a font goes through SetFont so child
            ' geometry is kept, and DirectCast requires the value to be a Font.
            If (name.ToUpper = "FONT") Then
                SetFont(DirectCast(value, Drawing.Font))
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    Private Sub SetFont(ByVal value As Drawing.Font)
        ' Saves the image size, label padding and the label and widget positions before the
        ' control and the host take the new font, then puts them back so the font change does not
        ' disturb them.
        Dim sz = m_ImageBox.Image.Size
        Dim padding = m_Label.Padding
        Dim lp = m_Label.Location
        Dim fwp As Point = m_fileWidget.Location
        Me.Font = value
        Me.ImmediateParentForm.Font = value
        m_ImageBox.Size = sz
        m_Label.Padding = padding
        m_Label.Location = lp
        m_fileWidget.Location = fwp
        ' Lets the host recompute its size for the new font.
        Me.ImmediateParentForm.AdjustBPSize()
    End Sub

    Public ReadOnly Property AttributeType(ByVal name As String) As Type Implements WidgetControl.IDialog.AttributeType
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
#Region "Interface Properties"
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Fixed identifier of this dialog type; being Shared, it can be read without an
            ' instance.
            Return "FILE"
        End Get
    End Property

    Public Property DefaultButton() As Integer Implements WidgetControl.IDialog.DefaultButton
        Get
            ' Unlike most members here, this checks for a host and falls back to 0 when there is
            ' none.
            If (ImmediateParentForm IsNot Nothing) Then
                Return ImmediateParentForm.DefaultButton
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If (ImmediateParentForm IsNot Nothing) Then
                ImmediateParentForm.DefaultButton = value
            End If
        End Set
    End Property

    Public Property DialogButtons() As String() Implements WidgetControl.IDialog.DialogButtons
        Get
            If (ImmediateParentForm IsNot Nothing) Then
                Return ImmediateParentForm.DialogButtons
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String())
            ' Without a host the assigned buttons are dropped silently, and the getter returns
            ' Nothing.
            If (ImmediateParentForm IsNot Nothing) Then
                If (ImmediateParentForm IsNot Nothing) Then
                    ImmediateParentForm.DialogButtons = value
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property DefaultButtons() As String() Implements WidgetControl.IDialog.DefaultButtons
        Get
            ' A new array is built on each call, so a caller may change the result without
            ' affecting later calls.
            Return New String() {"OK", "Cancel"}
        End Get
    End Property

    Public Sub FinalizeLayout() Implements WidgetControl.IDialog.FinalizeLayout
        Me.SuspendLayout()
        ' The host's AutoSize flag picks the path; setting Width or Height switches it off, which
        ' sends later passes to FixedSizeAdjust.
        If (ImmediateParentForm.AutoSize = True) Then
            AutoSizeAdjust()
        Else
            FixedSizeAdjust()
        End If
        ' Layout is suspended while the child controls move, then resumed and forced once so the
        ' final positions are applied together.
        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub

    Public Property Background() As System.Drawing.Color
        Get
            Return m_fileWidget.Background
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The color goes to both the widget and the host's BackColor, while the getter reads
            ' only the widget.
            m_fileWidget.Background = value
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

    Public Property Directory() As String
        Get
            Return m_fileWidget.Directory
        End Get
        Set(ByVal value As String)
            m_fileWidget.Directory = value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            ' The spec is rebuilt from the stored handle, not from the current Font.
            Return WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim fontHandle As IntPtr
            ' WidgetCreateFont fills fontHandle through its ByRef argument; the handle is stored
            ' before the font is applied.
            Dim f As Font = WidgetCreateFont(value, fontHandle)
            m_hFont = fontHandle
            SetFont(f)
        End Set
    End Property

    Public Property Justification() As WidgetControl.DialogJustification
        Get
            ' Only TopLeft counts as left; any other label alignment reports Center. The layout
            ' paths read this to choose between CenterPrompt and LeftJustPrompt.
            If (m_Label.TextAlign = Drawing.ContentAlignment.TopLeft) Then
                Return DialogJustification.Left
            Else
                Return DialogJustification.Center
            End If
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            ' Justification values other than Center and Left leave the alignment unchanged.
            Select Case value
                Case DialogJustification.Center
                    m_Label.TextAlign = Drawing.ContentAlignment.TopCenter
                Case DialogJustification.Left
                    m_Label.TextAlign = Drawing.ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    Public Property Pattern() As String
        Get
            Return m_fileWidget.Pattern
        End Get
        Set(ByVal value As String)
            m_fileWidget.Pattern = value
        End Set
    End Property

    Public Property Pen() As System.Drawing.Color
        Get
            Return m_fileWidget.Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' The label and the widget share the same foreground color, while the getter reads it
            ' from the widget.
            m_Label.ForeColor = value
            m_fileWidget.Pen = value
        End Set
    End Property

    Public Property Selection() As String
        Get
            Return m_fileWidget.Selection
        End Get
        Set(ByVal value As String)
            m_fileWidget.Selection = value
        End Set
    End Property


    Public Shadows Property Width() As Integer
        Get
            If (ImmediateParentForm IsNot Nothing) Then
                Return ImmediateParentForm.Width
            Else
                Return MyBase.Width
            End If
        End Get
        Set(ByVal value As Integer)
            If (ImmediateParentForm IsNot Nothing) Then
                ' Turning AutoSize off keeps the explicit width from being overridden by
                ' AutoSizeAdjust on the next FinalizeLayout.
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            ElseIf (Me.ParentForm IsNot Nothing) Then
                Me.ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    Public Shadows Property Height() As Integer
        Get
            If (ImmediateParentForm IsNot Nothing) Then
                Return ImmediateParentForm.Height
            Else
                Return MyBase.Height
            End If

        End Get
        Set(ByVal value As Integer)
            If (ImmediateParentForm IsNot Nothing) Then
                ' Same rules as Width: the host leaves auto-size mode, with fallbacks to a
                ' containing form or the control itself.
                ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            ElseIf (Me.ParentForm IsNot Nothing) Then
                Me.ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    Public Shadows Property X() As Integer
        Get
            Return ImmediateParentForm.Location.X
        End Get
        Set(ByVal value As Integer)
            ' Switching to Manual start position makes Windows Forms honor the assigned Location
            ' when the form is shown; the other coordinate is kept.
            ImmediateParentForm.StartPosition = Windows.Forms.FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(value, ImmediateParentForm.Location.Y)
        End Set
    End Property

    Public Shadows Property Y() As Integer
        Get
            Return ImmediateParentForm.Location.Y
        End Get
        Set(ByVal value As Integer)
            ' As with X, only the vertical coordinate changes and the start position becomes
            ' Manual.
            ImmediateParentForm.StartPosition = Windows.Forms.FormStartPosition.Manual
            ImmediateParentForm.Location = New Point(ImmediateParentForm.Location.X, value)
        End Set
    End Property

    Public Property PromptString() As String
        Get
            Return m_Label.Text
        End Get
        Set(ByVal value As String)
            ' The label's size feeds the layout computations, so a new prompt is only positioned
            ' by the next FinalizeLayout.
            m_Label.Text = value
        End Set
    End Property

#End Region
End Class
