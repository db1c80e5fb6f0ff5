' A user control that sits on a WidgetDialog and shows a prompt label and a text box under an
' image, and exposes the text box's and the dialog's settings as its own properties. The
' constructor records where the label and text box start. FinalizeLayout must run after the
' prompt, font, justification and size are set: it chooses AutoSizeAdjust or FixedSizeAdjust from
' the parent form's AutoSize flag, and each one resets both controls to those starting points,
' resizes the form, stacks the label over the text box, justifies the prompt and centers the text
' box. The ICustomTypeDescriptor members pass only the names in VisibleProperties on to property
' lookups, and most dialog-level properties forward to the parent WidgetDialog that FindForm
' locates.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports WidgetControl

Public Class DString
    Implements ICustomTypeDescriptor, IDialog, IDialogAttributes

    ''' <summary>
    ''' Design-time label position, captured once after InitializeComponent; every layout pass
    ''' starts from it, so calling FinalizeLayout again does not add shifts on top of earlier ones.
    ''' </summary>
    Private m_LabelAnchor As Point
    ''' <summary>
    ''' Design-time text box position, used by both layout paths in the same way as the label
    ''' anchor.
    ''' </summary>
    Private m_tWidgAnchor As Point

    ''' <summary>
    ''' Whitelist used by FilterProperties; each entry is matched exactly, case included, against
    ''' descriptor names, and an entry with no property of that name contributes nothing.
    ''' </summary>
    Private VisibleProperties As String() = _
     { _
     "AutoScroll", "Background", "Border", "Closeable", "Columns", "ConvertCase", _
     "CopySelection", "CursorPosition", "CutSelection", "DeleteSelection", "Focus", _
     "Font", "Height", "HelpFile", "HelpTopic", "HorizontalScroll", "InsideHeight", _
     "InsideWidth", "Line", "LineLength", "LineNumber", "Lines", "Maximizable", _
     "MaximumLength", "Minimizable", "Modified", "Movable", "Multiline", _
     "PasswordCharacter", "Paste", "Pen", "ReadFile", "Resizable", _
     "RestoreScreen", "Rows", "Scrollbars", "Search", "Selection", "SelectionLength", _
     "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", _
     "TextLength", "Title", "UserData", "Value", "Version", "VerticalScroll", _
     "Visible", "Width", "Writefile", "X", "Y", "Location", "Size" _
     }

    ''' <summary>
    ''' Native font handle returned by WidgetCreateFont; only the FONTS setter assigns it, and the
    ''' FONTS getter turns it back into a spec.
    ''' </summary>
    Private m_hFont As IntPtr

    ''' <summary>
    ''' The anchors are read here rather than at field declaration because m_Label and m_TextBox
    ''' exist only after InitializeComponent has run.
    ''' </summary>
    Sub New()
        InitializeComponent()

        m_LabelAnchor = m_Label.Location
        m_tWidgAnchor = m_TextBox.Location
    End Sub
    ''' <summary>
    ''' Focus is not set during Load itself; the timer defers it to the first tick after Load has
    ''' returned.
    ''' </summary>
    Private Sub DString_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFocusTimer.Start()
    End Sub

    Private Sub SetFocusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetFocusTimer.Tick
        ' Selecting and then stopping the timer makes the tick run once, so focus is moved to the
        ' text box a single time.
        Me.m_TextBox.Select()
        SetFocusTimer.Stop()
    End Sub

#Region "Layout"
    ''' <summary>
    ''' Horizontally centers the prompt over the same center line CenterWidget uses for the text
    ''' box; e.g. client width 400, control width 300, label width 100 gives BaseLine 50, PromptDiff
    ''' 150 - 50 = 100, new X 150.
    ''' </summary>
    Private Sub CenterPrompt()
        Dim FormBounds As Rectangle = Me.ImmediateParentForm.ClientRectangle

        Dim ImageBounds As Rectangle = m_ImageBox.Bounds
        Dim LabelBounds As Rectangle = m_Label.Bounds
        Dim WidgBounds As Rectangle = Me.Bounds

        ' "/" yields a Double, and assigning it to Integer rounds to nearest with halves going to
        ' even, so a width of 301 gives 150 (150.5 rounded to even).
        Dim HalfForm As Integer = FormBounds.Size.Width / 2
        Dim HalfWidg As Integer = WidgBounds.Size.Width / 2
        Dim HalfText As Integer = LabelBounds.Size.Width / 2


        'I need the prompt centered with the widget
        Dim PromptDiff As Integer = HalfWidg - HalfText
        ' Half of the horizontal gap between the form's client area and this control, used as the
        ' left offset of the control's own centering.
        Dim BaseLine As Integer = CInt((FormBounds.Width - WidgBounds.Width) / 2)
        Dim NewPromptX As Integer = PromptDiff + BaseLine
        ' Only X is recomputed; the label keeps the Y that the layout pass gave it.
        Dim PromptY As Integer = LabelBounds.Y

        'I also need to ensure that if the prompt is shifted left, it is not shifted too far.
        If NewPromptX > LabelBounds.X Or PromptY > ImageBounds.Bottom Then
            m_Label.Location = New Point(NewPromptX, LabelBounds.Y)
        End If
    End Sub

    ''' <summary>
    ''' Computes the text box X with the same formula as CenterPrompt and places its top exactly at
    ''' the label's bottom, so it must run after the label has its final position; e.g. client 400,
    ''' control 300, text 200 gives 50 + (150 - 100) = 100.
    ''' </summary>
    Private Sub CenterWidget()
        Dim FormBounds As Rectangle = Me.ImmediateParentForm.ClientRectangle
        Dim WidgBounds As Rectangle = Me.Bounds
        Dim LabelBounds As Rectangle = m_Label.Bounds
        Dim TextBounds As Rectangle = m_TextBox.Bounds

        Dim HalfForm As Integer = FormBounds.Size.Width / 2
        Dim HalfWidg As Integer = WidgBounds.Size.Width / 2
        Dim HalfText As Integer = TextBounds.Size.Width / 2


        Dim BaseLine As Integer = CInt((FormBounds.Width - WidgBounds.Width) / 2)
        Dim TextDiff As Integer = HalfWidg - HalfText

        Dim NewX As Integer = TextDiff + BaseLine
        ' Y comes from the label, so any vertical move of the label must be followed by this call
        ' to keep the text box directly beneath it.
        Dim NewY As Integer = LabelBounds.Bottom

        m_TextBox.Location = New Point(NewX, NewY)
    End Sub

    ''' <summary>
    ''' Returns the label to its design-time X while keeping the Y chosen by the current layout
    ''' pass.
    ''' </summary>
    Private Sub LeftJustPrompt()
        'Set the X to the view coordinates of the text
        m_Label.Location = _
            New Point(m_LabelAnchor.X, m_Label.Location.Y)
    End Sub

    ''' <summary>
    ''' Sizes the parent form to fit the label and text box, then centers the pair vertically inside
    ''' this control and lines them up horizontally; the text box keeps its own size on this path.
    ''' </summary>
    Private Sub AutoSizeAdjust()
        'Reset label and image to their original locations plus autosizing
        m_Label.Location = m_LabelAnchor
        m_TextBox.Location = m_tWidgAnchor

        'Obtain the Bounds for each object
        Dim FormBounds As Rectangle = Me.ImmediateParentForm.Bounds
        Dim WidgetBounds As Rectangle = Me.Bounds
        Dim ImageBounds As Rectangle = Me.m_ImageBox.Bounds
        Dim LabelBounds As Rectangle = Me.m_Label.Bounds
        Dim TextBounds As Rectangle = Me.m_TextBox.Bounds


        'Obtaining Widget Maximum length and also Maximum Height
        Dim TempW As Integer = Math.Max(TextBounds.Width, LabelBounds.Width)

        '=============================================================================
        'Obtain the size of the dialog - this includes title bars and borders
        Dim BorderWidth As Integer = FormBounds.Width - WidgetBounds.Width
        Dim BorderHeight As Integer = FormBounds.Height - Me.ImmediateParentForm.ClientRectangle.Height
        '=============================================================================

        Dim NewYLabel As Integer
        Dim Height As Integer = 0
        Dim Width As Integer = 0

        '==========================================================================
        'Calculating Required Height
        Height += LabelBounds.Y
        Height += LabelBounds.Height
        Height += TextBounds.Height
        Height += 10   '10 Pixels for margin

        Dim PromptY As Integer
        Dim Prompt_Offset As Integer

        ' When the text box top is less than 4 pixels below the image bottom, twice that shortfall
        ' is added so the centered stack has room above and below; e.g. image bottom 40, text top
        ' 30 gives an offset of 14 and 28 extra pixels.
        If TextBounds.Top < (ImageBounds.Bottom + 4) Then
            Prompt_Offset = ImageBounds.Bottom - TextBounds.Top + 4
            Height += (Prompt_Offset * 2)
        End If


        '=====================================================================================
        'Performing window resize
        Width += System.Math.Max(LabelBounds.Width, TextBounds.Width)
        Width += (BorderWidth * 2)

        ' Deltas passed to AutoSizeInflate: the height difference is measured against this
        ' control's height and the width difference against the form's outer width; e.g. required
        ' height 62 with a control 80 high gives -18, so the form can shrink as well as grow.
        Dim NewHeight As Integer = Height - WidgetBounds.Height
        Dim NewWidth As Integer = Width - FormBounds.Width

        ImmediateParentForm.AutoSizeInflate(NewWidth, NewHeight)

        'Centering the prompt and textbox vertically
        FormBounds = Me.ImmediateParentForm.Bounds
        WidgetBounds = Me.Bounds

        PromptY = LabelBounds.Height + TextBounds.Height
        Dim HeightDiff As Integer = WidgetBounds.Height
        ' Centers the label-plus-text stack vertically; e.g. control height 100, stack 20 + 24 =
        ' 44 gives label Y 50 - 22 = 28.
        NewYLabel = CInt(HeightDiff / 2 - PromptY / 2)

        m_Label.Location = New Point(LabelBounds.X, NewYLabel)

        ' The label's new bounds are needed so the text box lands right at its new bottom.
        LabelBounds = m_Label.Bounds
        m_TextBox.Location = _
                        New Point(TextBounds.X, LabelBounds.Bottom)

        TextBounds = m_TextBox.Bounds

        ' The prompt is justified before CenterWidget because CenterWidget reads the label's
        ' bottom to set the text box Y.
        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        CenterWidget()
    End Sub

    ''' <summary>
    ''' Keeps the form's size except for widening it to fit, stretches the text box to fill the
    ''' space under the label, then centers the stack vertically with the same justification and
    ''' centering steps as the auto-size path.
    ''' </summary>
    Private Sub FixedSizeAdjust()
        'Reset label and image to their original locations plus autosizing
        m_Label.Location = m_LabelAnchor
        m_TextBox.Location = m_tWidgAnchor

        'Obtain the Bounds for each object
        Dim FormBounds As Rectangle = Me.ImmediateParentForm.Bounds
        Dim WidgetBounds As Rectangle = Me.Bounds
        Dim LabelBounds As Rectangle = Me.m_Label.Bounds
        Dim TextBounds As Rectangle = Me.m_TextBox.Bounds
        Dim ImageBounds As Rectangle = Me.m_ImageBox.Bounds

        Dim W As Integer
        Dim H As Integer

        'CHECKING FOR WIDTH EXPANSION TO FIT THE WIDGET 
        If LabelBounds.Right > WidgetBounds.Width Then
            Dim HorizDiff As Integer = LabelBounds.Right - WidgetBounds.Width
            ImmediateParentForm.AutoSizeInflate(HorizDiff, 0)

            FormBounds = Me.ImmediateParentForm.Bounds
            WidgetBounds = Me.Bounds
        End If

        'ADJUSTING HEIGHT OF TEXTBOX (FIXED SIZE)
        H = WidgetBounds.Height
        H -= LabelBounds.Y
        H -= LabelBounds.Height     'Height is trimmed from the extra space left.

        Dim LabelOfset As Integer

        ' When the label bottom is less than 5 pixels below the image bottom, twice the shortfall
        ' is taken off the text height; e.g. image bottom 40, label bottom 30 gives (45 - 30) * 2
        ' = 30 pixels removed.
        If LabelBounds.Bottom < (ImageBounds.Bottom + 5) Then
            LabelOfset = (ImageBounds.Bottom + 5 - LabelBounds.Bottom) * 2
            H -= LabelOfset
        End If

        'CHECKING FOR WIDTH EXPANSION TO FIT THE WIDGET 
        If TextBounds.Right > WidgetBounds.Width Then
            Dim HorizDiff As Integer = TextBounds.Right - WidgetBounds.Width
            ImmediateParentForm.AutoSizeInflate(HorizDiff, 0)

            FormBounds = Me.ImmediateParentForm.Bounds
            WidgetBounds = Me.Bounds
        End If

        'ADJUSTING WIDTH OF TEXTBOX (FIXED SIZE)
        W = WidgetBounds.Width
        W -= 20

        m_TextBox.Size = New Size(W, H)
        TextBounds = m_TextBox.Bounds

        'Calculating Required Optimal width and height to fit contents
        Dim H1 As Integer = LabelBounds.Height + TextBounds.Height
        Dim HeightDiff As Integer = WidgetBounds.Height

        'Adjusting Prompt/Text control locations if necessary
        Dim PromptY As Integer = CInt(HeightDiff / 2 - H1 / 2)
        ' If the centered label would end less than 5 pixels below the image, it is pushed down so
        ' its bottom sits exactly 5 below; e.g. PromptY 10, label 20 high, image bottom 40 gives
        ' 10 + (45 - 30) = 25.
        If (PromptY + LabelBounds.Height) < (ImageBounds.Bottom + 5) Then
            PromptY += ImageBounds.Bottom + 5 - (PromptY + LabelBounds.Height)
        End If

        m_Label.Location = New Point(LabelBounds.X, PromptY)
        LabelBounds = m_Label.Bounds
        m_TextBox.Location = _
         New Point(TextBounds.X, LabelBounds.Bottom)
        TextBounds = m_TextBox.Bounds

        If Justification = DialogJustification.Center Then
            CenterPrompt()
        Else
            LeftJustPrompt()
        End If

        CenterWidget()

    End Sub
#End Region

#Region "Property Filtering"
    ''' <summary>
    ''' Builds a list of the whitelisted names and keeps only the descriptors whose Name appears in
    ''' it, in the order pdc supplies them; an empty input gives an empty collection.
    ''' </summary>
    Private Function FilterProperties( _
      ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection

        Dim filteredPdc As New List(Of String)

        For Each property_name As String In VisibleProperties
            filteredPdc.Add(property_name)
        Next

        Dim newPdc As New PropertyDescriptorCollection( _
            New PropertyDescriptor() {})

        Dim onePD As PropertyDescriptor

        For Each onePD In pdc
            If filteredPdc.Contains(onePD.Name) Then
                newPdc.Add(onePD)
            End If
        Next

        Return newPdc
    End Function

    ''' <summary>
    ''' Each descriptor member passes True as the noCustomTypeDesc argument, so TypeDescriptor uses
    ''' plain reflection and does not call back into this class, which would otherwise recurse.
    ''' </summary>
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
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
    ''' <summary>
    ''' Only the two GetProperties overloads are filtered; attributes, events, converter and editor
    ''' come back unchanged.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function
    ''' <summary>
    ''' Every property descriptor is owned by this control, so values are read from and written to
    ''' it directly.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region

#Region "Implementation of IDialogAttributes"
    '--- The IDialog interface has one method that can fire once all controls 
    '    have been created and their values assigned by reading the prompt.
    '    THIS IS REQUIRED!!!!!!!!!
    Private ReadOnly Property ImmediateParentForm() As WidgetControl.WidgetDialog
        Get
            ' FindForm walks up the parent chain, and TryCast yields Nothing when the form is not
            ' a WidgetDialog; the guarded properties check for that, but layout, SetFont,
            ' Background, Closeable, X and Y use the result directly and so require a WidgetDialog
            ' parent.
            Return TryCast(Me.FindForm(), WidgetControl.WidgetDialog)
        End Get
    End Property

    ''' <summary>
    ''' Dialog-level properties forward to the parent form; without one, the getter's Nothing
    ''' becomes False for Boolean, 0 for Integer and Nothing for arrays, and the setter does
    ''' nothing.
    ''' </summary>
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Maximizable
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Maximizable = value
            End If
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Minimizable
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Minimizable = value
            End If
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Movable
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Boolean)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Movable = value
            End If
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Resizable
            Else
                Return Nothing
            End If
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
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String())
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.SystemMenu = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Single-string view of the system menu: reading gives the first entry, or an empty string
    ''' when the menu is Nothing or empty, and GetValue's Object result is converted to String.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            'I need to do this because the dic file may not contain this.
            If Me.SystemMenu Is Nothing OrElse Me.SystemMenu.Length = 0 Then Return String.Empty
            Return Me.SystemMenu.GetValue(0)
        End Get
        Set(ByVal value As String)
            'I need to do this because the dic file may not contain this.
            Dim TempMenu As List(Of String) = New List(Of String)

            ' Assigning replaces the whole menu with a one-element array, so any later entries are
            ' dropped.
            TempMenu.Add(value)
            Me.SystemMenu = TempMenu.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Array view that reads and writes SystemMenu unchanged.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only counts from the form; 0 when there is no WidgetDialog parent.
    ''' </summary>
    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuCount
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.SystemMenuEvent
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Title
            Else
                ' Without a WidgetDialog parent the title reads as the string "0".
                Return CStr(0)
            End If
        End Get
        Set(ByVal value As String)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Title = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Layout is suspended while controls move, then ResumeLayout and PerformLayout apply it in one
    ''' pass; because the Width and Height setters clear the form's AutoSize, setting either one
    ''' before this call selects FixedSizeAdjust.
    ''' </summary>
    Public Sub FinalizeLayout() Implements IDialog.FinalizeLayout
        Me.SuspendLayout()
        '=================================================================

        If Me.ImmediateParentForm.AutoSize = True Then
            'Do AutoSize Resize
            AutoSizeAdjust()
        Else
            'Do Fixed Size Resize
            FixedSizeAdjust()
        End If

        Me.ResumeLayout()
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Name-based access shared with other widgets through WidgetSharedLibrary; any casing of
    ''' "FONT" is routed to SetFont, whose parameter takes the value as a Font.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements IDialog.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            If name.ToUpper = "FONT" Then
                Me.SetFont(value)
            Else
                WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes the font on this control and its form while keeping the image box size and label
    ''' padding as they were before the change, then lets the form resize its button panel with
    ''' AdjustBPSize; m_ImageBox must already hold an image.
    ''' </summary>
    Private Sub SetFont(ByVal value As System.Drawing.Font)

        Dim ImageSize As Size = m_ImageBox.Image.Size
        Dim LablePad As Padding = m_Label.Padding

        Me.Font = value
        CType(Me.ImmediateParentForm, Form).Font = value

        m_ImageBox.Size = ImageSize
        m_Label.Padding = LablePad

        Me.ImmediateParentForm.AdjustBPSize()
    End Sub

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IDialog.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IDialog.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
#End Region

#Region "Properties of IDialog"
    ''' <summary>
    ''' Shared name identifying this widget type, independent of any instance.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "STRING"
        End Get
    End Property
    ''' <summary>
    ''' Index of the default dialog button; 0 when there is no WidgetDialog parent.
    ''' </summary>
    Public Property DefaultButton() As Integer Implements IDialog.DefaultButton
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DefaultButton
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DefaultButton = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Button captions kept on the parent form; Nothing when there is none.
    ''' </summary>
    Public Property DialogButtons() As String() Implements IDialog.DialogButtons
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.DialogButtons
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String())
            If ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.DialogButtons = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new two-element array of OK and Cancel, so callers may change it without
    ''' affecting later reads.
    ''' </summary>
    Public ReadOnly Property DefaultButtons() As String() Implements IDialog.DefaultButtons
        Get
            Return New String() {"OK", "Cancel"}
        End Get
    End Property
#End Region

    '######################################################################################################
    'Mapping of methods
    '######################################################################################################

#Region "Methods for IWString"
    ''' <summary>
    ''' Overrides the control's own AutoScroll so reading or setting it affects only the text box.
    ''' </summary>
    Public Overrides Property AutoScroll() As Boolean
        Get
            Return m_TextBox.AutoScroll
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.AutoScroll = value
        End Set
    End Property

    ''' <summary>
    ''' Setting colors both the form and the text box, but reading reports only the form's color.
    ''' </summary>
    Public Property Background() As System.Drawing.Color
        Get
            Return CType(Me.ImmediateParentForm, Form).BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            CType(Me.ImmediateParentForm, Form).BackColor = value
            m_TextBox.Background = value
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

    ''' <summary>
    ''' Forwards straight to the form, so this property needs a WidgetDialog parent in both
    ''' directions.
    ''' </summary>
    Public Property Closeable() As Boolean
        Get
            Return Me.ImmediateParentForm.Closeable
        End Get
        Set(ByVal value As Boolean)
            Me.ImmediateParentForm.Closeable = value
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

    Public Property ConvertCase() As String
        Get
            Return m_TextBox.ConvertCase
        End Get
        Set(ByVal value As String)
            m_TextBox.ConvertCase = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only action properties: assigning passes the value to the matching text box member,
    ''' which performs the operation.
    ''' </summary>
    Public WriteOnly Property CopySelection() As Boolean
        Set(ByVal value As Boolean)
            m_TextBox.CopySelection = value
        End Set
    End Property

    ''' <summary>
    ''' The cursor position is the text box's SelectionStart.
    ''' </summary>
    Public Property CursorPosition() As Integer
        Get
            Return m_TextBox.SelectionStart
        End Get
        Set(ByVal value As Integer)
            m_TextBox.SelectionStart = value
        End Set
    End Property

    Public WriteOnly Property CutSelection() As Boolean
        Set(ByVal value As Boolean)
            m_TextBox.CutSelection = value
        End Set
    End Property

    Public WriteOnly Property DeleteSelection() As Boolean
        Set(ByVal value As Boolean)
            m_TextBox.DeleteSelection = value
        End Set
    End Property

    ''' <summary>
    ''' The setter builds both a Font and a native handle from the spec through WidgetCreateFont,
    ''' keeps the handle for the getter, and applies the Font with SetFont so the form and its
    ''' buttons follow the change.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim hFont As System.IntPtr
            Dim f As Font = WidgetManagement.WidgetCreateFont(value, hFont)
            m_hFont = hFont
            Me.SetFont(f)

        End Set
    End Property

    Public WriteOnly Property HorizontalScroll() As Integer
        Set(ByVal value As Integer)
            m_TextBox.HorizontalScroll = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from the label's TextAlign: only TopLeft reads as Left and any other alignment reads
    ''' as Center; the layout methods use it to choose between CenterPrompt and LeftJustPrompt.
    ''' </summary>
    Public Property Justification() As WidgetControl.DialogJustification
        Get
            If (m_Label.TextAlign = ContentAlignment.TopLeft) Then
                Return DialogJustification.Left
            Else
                Return DialogJustification.Center
            End If
        End Get
        Set(ByVal value As WidgetControl.DialogJustification)
            ' Only Center and Left change the alignment; any other value leaves the label
            ' unchanged.
            Select Case value
                Case DialogJustification.Center
                    m_Label.TextAlign = ContentAlignment.TopCenter
                Case DialogJustification.Left
                    m_Label.TextAlign = ContentAlignment.TopLeft
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Read-only line information comes straight from the text box.
    ''' </summary>
    Public ReadOnly Property Line() As String
        Get
            Return m_TextBox.Line
        End Get
    End Property

    Public ReadOnly Property LineLength() As Integer
        Get
            Return m_TextBox.LineLength
        End Get
    End Property

    Public Property LineNumber() As Integer
        Get
            Return m_TextBox.LineNumber
        End Get
        Set(ByVal value As Integer)
            m_TextBox.LineNumber = value
        End Set
    End Property

    Public ReadOnly Property Lines() As Integer
        Get
            Return m_TextBox.Lines
        End Get
    End Property

    Public Property MaximumLength() As Integer
        Get
            Return m_TextBox.MaximumLength
        End Get
        Set(ByVal value As Integer)
            m_TextBox.MaximumLength = value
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

    Public Property Multiline() As Boolean
        Get
            Return m_TextBox.Multiline
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.Multiline = value
        End Set
    End Property

    ''' <summary>
    ''' The text box's password character is converted to Char on read.
    ''' </summary>
    Public Property PasswordCharacter() As Char
        Get
            Return CType(m_TextBox.PasswordCharacter, Char)
        End Get
        Set(ByVal value As Char)
            m_TextBox.PasswordCharacter = value
        End Set
    End Property

    Public WriteOnly Property Paste() As Boolean
        Set(ByVal value As Boolean)
            m_TextBox.Paste = True
        End Set
    End Property

    ''' <summary>
    ''' Setting colors the prompt text and the text box, while reading reports only the text box's
    ''' pen.
    ''' </summary>
    Public Property Pen() As System.Drawing.Color
        Get
            Return m_TextBox.Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_Label.ForeColor = value
            m_TextBox.Pen = value
        End Set
    End Property

    Public WriteOnly Property ReadFile() As String
        Set(ByVal value As String)
            m_TextBox.ReadFile = value
        End Set
    End Property

    Public Property Rows() As Integer
        Get
            Return m_TextBox.Rows
        End Get
        Set(ByVal value As Integer)
            m_TextBox.Rows = value
        End Set
    End Property

    Public Property Scrollbars() As Boolean
        Get
            Return m_TextBox.Scrollbars
        End Get
        Set(ByVal value As Boolean)
            m_TextBox.Scrollbars = value
        End Set
    End Property

    Public WriteOnly Property Search() As String
        Set(ByVal value As String)
            m_TextBox.Search = value
        End Set
    End Property

    Public Property Selection() As String
        Get
            Return m_TextBox.Selection
        End Get
        Set(ByVal value As String)
            m_TextBox.Selection = value
        End Set
    End Property

    Public Property SelectionLength() As Integer
        Get
            Return m_TextBox.SelectionLength
        End Get
        Set(ByVal value As Integer)
            m_TextBox.SelectionLength = value
        End Set
    End Property

    Public ReadOnly Property TextLength() As Integer
        Get
            Return m_TextBox.TextLength
        End Get
    End Property

    ''' <summary>
    ''' Hides the base Width: when hosted in a WidgetDialog it reports and sets the form's outer
    ''' width, and setting it turns off the form's AutoSize so the fixed-size layout is used;
    ''' without one it falls back to ParentForm, then to the control itself.
    ''' </summary>
    Overloads Property Width() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Width
            Else
                Return MyBase.Width
            End If
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                Me.ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Width = value
            ElseIf ParentForm IsNot Nothing Then
                ParentForm.Width = value
            Else
                MyBase.Width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing as Width for height, including clearing the form's AutoSize on assignment.
    ''' </summary>
    Overloads Property Height() As Integer
        Get
            If ImmediateParentForm IsNot Nothing Then
                Return ImmediateParentForm.Height
            Else
                Return MyBase.Height
            End If
        End Get
        Set(ByVal value As Integer)
            If ImmediateParentForm IsNot Nothing Then
                Me.ImmediateParentForm.AutoSize = False
                ImmediateParentForm.Height = value
            ElseIf ParentForm IsNot Nothing Then
                ParentForm.Height = value
            Else
                MyBase.Height = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text content is forwarded to the text box as a single value that holds a string or a string
    ''' array; S_TEXT and A_TEXT give the plain string and array views.
    ''' </summary>
    Public Property Value() As WidgetControl.StringOrStringArray
        Get
            Return m_TextBox.Value
        End Get
        Set(ByVal value As WidgetControl.StringOrStringArray)
            m_TextBox.Value = value
        End Set
    End Property

    Public Property S_TEXT() As String
        Get
            Return m_TextBox.S_TEXT
        End Get
        Set(ByVal value As String)
            m_TextBox.S_TEXT = value
        End Set
    End Property

    Public Property A_TEXT() As String()
        Get
            Return m_TextBox.A_TEXT
        End Get
        Set(ByVal value As String())
            m_TextBox.A_TEXT = value
        End Set
    End Property

    Public WriteOnly Property VerticalScroll() As Integer
        Set(ByVal value As Integer)
            m_TextBox.VerticalScroll = value
        End Set
    End Property

    Public WriteOnly Property Writefile() As String
        Set(ByVal value As String)
            m_TextBox.Writefile = value
        End Set
    End Property

    ''' <summary>
    ''' Setting switches the form to a manual start position so the assigned location is kept when
    ''' it is shown, and keeps the current Y.
    ''' </summary>
    Public Property X() As Integer
        Get
            Return CType(Me.ImmediateParentForm, Form).Location.X
        End Get
        Set(ByVal value As Integer)
            CType(Me.ImmediateParentForm, Form).StartPosition = FormStartPosition.Manual
            Me.ImmediateParentForm.Location = _
                  New Point(value, CType(Me.ImmediateParentForm, Form).Location.Y)
        End Set
    End Property

    ''' <summary>
    ''' Mirror of X: changes only the vertical position and also forces a manual start position.
    ''' </summary>
    Public Property Y() As Integer
        Get
            Return CType(Me.ImmediateParentForm, Form).Location.Y
        End Get
        Set(ByVal value As Integer)
            CType(Me.ImmediateParentForm, Form).StartPosition = FormStartPosition.Manual
            Me.ImmediateParentForm.Location = _
                  New Point(CType(Me.ImmediateParentForm, Form).Location.X, value)
        End Set
    End Property

    ''' <summary>
    ''' The prompt text sets the label's bounds, which both layout paths measure, so it should be
    ''' assigned before FinalizeLayout.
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
