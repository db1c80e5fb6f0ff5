' Wraps a Windows Forms TextBox as a scriptable widget. IWidget, IGenericAttributes and
' IDialogAttributes members either map onto TextBox properties or are passed to
' WidgetSharedLibrary with the control itself as the argument. ICustomTypeDescriptor hides every
' property whose name is not in VisibleProperties. Command-style properties such as CopySelection,
' Paste, Search, ReadFile and Writefile do their work inside a setter. Bad input goes to
' WidgetManagement.Report_Error instead of being thrown. Key, text and focus events become
' numbered events through WidgetManagement.BPW_log_event, but only while m_PassEvents is true.
Imports System.ComponentModel
Imports WidgetControl

''' <summary>
''' Each instance keeps its own ID, SysID, insert mode, case mode, font handle, help strings and
''' user data. Position, size, title, rows, columns and dialog chrome are read and written through
''' WidgetSharedLibrary calls that take this control.
''' </summary>
<ToolboxBitmap(GetType(System.Windows.Forms.TextBox))> _
Public Class WString
    Inherits System.Windows.Forms.TextBox
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Leaves m_PassEvents at its default of True, so RETURN, DONE and KEYSTROKE events are all
    ''' reported.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Checked before each BPW_log_event call. Only the Boolean constructor can set it to False,
    ''' because no property writes it.
    ''' </summary>
    Dim m_PassEvents As Boolean = True
    ''' <summary>
    ''' Toggled by the Insert key. It only decides whether Escape inserts its character or types
    ''' over the one at the caret; ordinary typing ignores it.
    ''' </summary>
    Dim m_InsertMode As Boolean = True
    Dim m_ID As Short = 0
    Dim m_SysID As Short = 0
    ''' <summary>
    ''' Passing False gives a widget that logs no events. Key handling, case conversion and trimming
    ''' still work as usual.
    ''' </summary>
    Public Sub New(ByVal DoEvents As Boolean)
        MyBase.New()
        m_PassEvents = DoEvents
    End Sub

    ''' <summary>
    ''' Neither constructor calls this, so the caller must run it to get the defaults. WordWrap
    ''' False matches m_AutoScroll's default of True, keeping the two in step the way the AutoScroll
    ''' setter would. AutoSize is turned off before Columns and Rows are set.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize
        Title = "String"

        AutoSize = False
        WordWrap = False

        Columns = 20
        Rows = 1
    End Sub

    ''' <summary>
    ''' Nearest Form up the parent chain, or Nothing while the control is not placed on a form.
    ''' Focus, InsideHeight and InsideWidth read it.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As System.Windows.Forms.Form
        Get
            Return FindForm()
        End Get
    End Property
#End Region

#Region " Interface Properties and Methods "

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Short)
            m_ID = Value
        End Set
    End Property
    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal Value As Short)
            m_SysID = Value
        End Set
    End Property
    ''' <summary>
    ''' Name-based access to this widget's attributes. Reading and writing are both resolved by
    ''' WidgetSharedLibrary, which receives the control and the name.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal Value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = Value
        End Set
    End Property
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
    ''' <summary>
    ''' Shared, and True for every WString.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Always returns Errors.ParentWidgetDoesNotSupportChild (embed me) without touching the parent.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "String"
        End Get
    End Property
    ''' <summary>
    ''' Returns the VisibleProperties array itself, the same one FilterProperties uses. The names
    ''' reported here and the properties exposed to designers therefore come from one list.
    ''' </summary>
    ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property
#End Region

#Region " ICustomTypeDiscriptor "
    ''' <summary>
    ''' Compared with PropertyDescriptor.Name by exact, case-sensitive string equality, so
    ''' "Writefile" must match the property's spelling. Names such as FONTS, S_TEXT, A_TEXT,
    ''' S_SYS_MENU and A_SYS_MENU are not listed and stay hidden. Listed names that match no
    ''' property simply produce no descriptor.
    ''' </summary>
    Dim VisibleProperties() As String = _
        {"AutoScroll", "Background", "Border", "Closeable", "Columns", _
        "ConvertCase", "CopySelection", "CursorPosition", "CutSelection", "DeleteSelection", _
        "Focus", "Font", "Height", "HelpFile", "HelpTopic", "HorizontalScroll", "InsideHeight", "InsideWidth", _
        "Line", "LineLength", "LineNumber", "Lines", _
        "Maximizable", "MaximumLength", "Minimizable", "Modified", "Movable", "Multiline", _
        "PasswordCharacter", "Paste", "Pen", "ReadFile", "Resizable", "RestoreScreen", "Rows", _
        "Scrollbars", "Search", "Selection", "SelectionLength", "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", "TextLength", "Title", "UserData", _
        "Value", "Version", _
        "VerticalScroll", "Visible", "Width", "Writefile", "X", "Y", _
        "Location", "Size"}

    ''' <summary>
    ''' Keeps the descriptors from pdc whose names appear in VisibleProperties, in pdc's own order.
    ''' For example, an input of Text, Title and Location yields Title and Location. If nothing
    ''' matches, the result is an empty collection, not Nothing.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim list As New Generic.List(Of String)
        For Each item As String In VisibleProperties
            list.Add(item)
        Next

        ' A collection built from an array this way can be added to, which the loop below needs.
        Dim result As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd As PropertyDescriptor In pdc
            If list.Contains(pd.Name) Then
                result.Add(pd)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The True argument tells TypeDescriptor to skip this class's own ICustomTypeDescriptor. That
    ''' is why these methods can ask for the default metadata without calling back into themselves.
    ''' </summary>
    Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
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
    Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function
    Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Both GetProperties overloads pass their result through FilterProperties, so an
        ' attribute-filtered request is narrowed to the visible names as well.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function
    ''' <summary>
    ''' Every descriptor handed out belongs to this control, so property reads and writes act on
    ''' this instance.
    ''' </summary>
    Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region

#Region " Version "
    ''' <summary>
    ''' The only value the Version property returns.
    ''' </summary>
    Const m_Version As String = "10.0"
#End Region 'VB6Naming

#Region "Custom Properties - Common"
    Public Property Background() As System.Drawing.Color _
        Implements IGenericAttributes.Background
        Get
            Return BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            BackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads True only for FixedSingle, so a Fixed3D border reads False. Writing maps True to
    ''' FixedSingle and False to None.
    ''' </summary>
    Public Property Border() As Boolean _
        Implements IGenericAttributes.Border
        Get
            Return BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Else
                BorderStyle = System.Windows.Forms.BorderStyle.None
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter checks whether the text box itself has focus, but the setter acts on the
    ''' containing form. A ContainedForm has ApplicationFocus set to either value. Any other form is
    ''' only given focus when the value is True; False then does nothing.
    ''' </summary>
    Public Property Focus() As Boolean _
        Implements IGenericAttributes.Focus
        Get
            Return Me.Focused
        End Get
        Set(ByVal Value As Boolean)
            Dim wnd As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If wnd IsNot Nothing Then
                wnd.ApplicationFocus = Value
            Else
                If Value AndAlso ImmediateParentForm IsNot Nothing Then
                    ImmediateParentForm.Focus()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Height, Width, X and Y hide the TextBox members of the same names and go through
    ''' WidgetSharedLibrary's dialog geometry instead.
    ''' </summary>
    Public Property Height() As Integer _
        Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property
    Public Property HelpFile() As String _
        Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal Value As String)
            m_helpFile = Value
        End Set
    End Property
    Public Property HelpTopic() As String _
        Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal Value As String)
            m_helpTopic = Value
        End Set
    End Property
    ''' <summary>
    ''' Normally the text box's own client height. When WidgetSharedLibrary reports this as a
    ''' level-0 widget, the containing form's client height is returned instead. InsideWidth below
    ''' follows the same rule.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer _
        Implements IGenericAttributes.InsideHeight
        Get
            Dim result As Integer
            result = ClientSize.Height
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                result = ImmediateParentForm.ClientSize.Height
            End If

            Return result
        End Get
    End Property
    Public ReadOnly Property InsideWidth() As Integer _
        Implements IGenericAttributes.InsideWidth
        Get
            Dim result As Integer
            result = ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                result = ImmediateParentForm.ClientSize.Width
            End If

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Always reads False. Written values are discarded.
    ''' </summary>
    Public Property RestoreScreen() As Boolean _
        Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Position of this control in its parent's Controls collection, where index 0 is the front of
    ''' the z-order. With no parent the getter falls through to VB's default return value, 0. The
    ''' setter assumes Parent is set.
    ''' </summary>
    Public Property StackingOrder() As Integer _
        Implements IGenericAttributes.StackingOrder
        Get
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal Value As Integer)
            Me.Parent.Controls.SetChildIndex(Me, Value)
        End Set
    End Property
    Dim m_userData As String
    Public Property UserData() As String _
        Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal Value As String)
            m_userData = Value
        End Set
    End Property
    Public ReadOnly Property Version() As String _
        Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property
    ''' <summary>
    ''' Reads the base Visible directly, but writes go through WidgetSharedLibrary.Visible, which
    ''' receives the control.
    ''' </summary>
    Public Property Visible() As Boolean _
        Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property
    Public Property Width() As Integer _
        Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property
    Public Property X() As Integer _
        Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property
    Public Property Y() As Integer _
        Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property
    '#### Private ### Private ### Private ### Private ### Private ### Private ### Private ### Private
    Dim m_helpTopic As String
    Dim m_helpFile As String
#End Region

#Region " Custom Properties - Non-Visible Dialog "
    ''' <summary>
    ''' Dialog chrome flags have no TextBox equivalent. All four are stored and applied by
    ''' WidgetSharedLibrary for this control.
    ''' </summary>
    Public Property Maximizable() As Boolean _
        Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = Value
        End Set
    End Property
    Public Property Minimizable() As Boolean _
        Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = Value
        End Set
    End Property
    Public Property Movable() As Boolean _
        Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Movable(Me) = Value
        End Set
    End Property
    Public Property Resizable() As Boolean _
        Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = Value
        End Set
    End Property
    Public Property SystemMenu() As String() _
        Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal Value As String())
            WidgetSharedLibrary.SystemMenu(Me) = Value
        End Set
    End Property
    ''' <summary>
    ''' Single-string view of SystemMenu. Reading gives the first entry, or an empty string when the
    ''' menu is empty. Writing replaces the whole menu with a one-element array: a menu of {"A","B"}
    ''' set to "C" becomes {"C"}.
    ''' </summary>
    Public Property S_SYS_MENU() As String _
        Implements IDialogAttributes.S_SYS_MENU
        Get
            If SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal Value As String)
            Dim sysMenu As New System.Collections.Generic.List(Of String)
            sysMenu.Add(Value)
            SystemMenu = sysMenu.ToArray
        End Set
    End Property
    ''' <summary>
    ''' Same array as SystemMenu, read and written without conversion.
    ''' </summary>
    Public Property A_SYS_MENU() As String() _
        Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal Value As String())
            SystemMenu = Value
        End Set
    End Property
    Public ReadOnly Property SystemMenuCount() As Integer _
           Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property
    Public ReadOnly Property SystemMenuEvent() As Integer _
           Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property
    ''' <summary>
    ''' Title is stored by WidgetSharedLibrary.DialogTitle rather than in TextBox.Text, so it never
    ''' changes the edited text.
    ''' </summary>
    Public Property Title() As String _
            Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal Value As String)
            WidgetSharedLibrary.DialogTitle(Me) = Value
        End Set
    End Property
#End Region 'VB6Naming

#Region "Custom Properties - Specific"
    ''' <summary>
    ''' Case mode applied to typed characters in WString_KeyPress. ConvertCase turns it into a
    ''' string and back.
    ''' </summary>
    Private Enum CaseProcessing
        ConvertCase_None
        ConvertCase_Upper
        ConvertCase_Lower
    End Enum

    ''' <summary>
    ''' Upper bounds used by MaximumLength and Value. Values above them are reported as
    ''' ValueOutOfRange.
    ''' </summary>
    Const c_MaxTextLength As Integer = 65535
    ''' <summary>
    ''' Caps the number of array entries the Value setter accepts in multiline mode.
    ''' </summary>
    Const c_MaxNumLines As Integer = 32767

    ''' <summary>
    ''' True means long text scrolls instead of wrapping. When False in single-line mode,
    ''' WString_KeyPress trims the text to the visible width.
    ''' </summary>
    Dim m_AutoScroll As Boolean = True
    Dim m_ConvertCase As CaseProcessing = CaseProcessing.ConvertCase_None
    ''' <summary>
    ''' Handle produced by WidgetCreateFont. Only the FONTS getter reads it, and setting Font
    ''' directly does not update it.
    ''' </summary>
    Dim m_hFont As IntPtr

    ''' <summary>
    ''' The two flags are inverse: True sets WordWrap False, and False sets WordWrap True. The
    ''' Multiline setter applies the same rule again.
    ''' </summary>
    Public Property AutoScroll() As Boolean
        Get
            Return m_AutoScroll
        End Get
        Set(ByVal Value As Boolean)
            m_AutoScroll = Value
            If Value Then
                WordWrap = False
            Else
                WordWrap = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Columns and Rows size the control in text units through WidgetSharedLibrary. Initialize sets
    ''' them to 20 and 1.
    ''' </summary>
    Public Property Columns() As Integer
        Get
            Return WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogColumns(Me) = Value
        End Set
    End Property
    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Closable(Me) = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the exact upper-case strings UPSHIFT, DOWNSHIFT and NONE are accepted. Any other value
    ''' reports InvalidValue and keeps the current mode.
    ''' </summary>
    Public Property ConvertCase() As String
        Get
            ' Any mode other than Upper or Lower reads as "NONE".
            Select Case m_ConvertCase
                Case CaseProcessing.ConvertCase_Upper
                    Return "UPSHIFT"
                Case CaseProcessing.ConvertCase_Lower
                    Return "DOWNSHIFT"
                Case Else
                    Return "NONE"
            End Select
        End Get
        Set(ByVal Value As String)
            Select Case Value
                Case "UPSHIFT"
                    m_ConvertCase = CaseProcessing.ConvertCase_Upper
                Case "DOWNSHIFT"
                    m_ConvertCase = CaseProcessing.ConvertCase_Lower
                Case "NONE"
                    m_ConvertCase = CaseProcessing.ConvertCase_None
                Case Else
                    WidgetManagement.Report_Error(Errors.InvalidValue)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The assigned value is ignored, so setting True or False both copy the selection.
    ''' CutSelection, DeleteSelection and Paste behave the same way.
    ''' </summary>
    Public WriteOnly Property CopySelection() As Boolean
        Set(ByVal Value As Boolean)
            Me.Copy()
        End Set
    End Property
    ''' <summary>
    ''' Valid positions run from 0 to Text.Length inclusive. For "abc", 0 to 3 are accepted.
    ''' Anything else reports ValueOutOfRange and leaves the caret where it was.
    ''' </summary>
    Public Property CursorPosition() As Integer
        Get
            ' The caret is the start of the selection. With text selected, this is the left end of
            ' the selection.
            Return SelectionStart
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > Text.Length Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            SelectionStart = Value
        End Set
    End Property
    Public WriteOnly Property CutSelection() As Boolean
        Set(ByVal Value As Boolean)
            Me.Cut()
        End Set
    End Property
    Public WriteOnly Property DeleteSelection() As Boolean
        Set(ByVal Value As Boolean)
            ' Replacing the selection with an empty string removes it. With nothing selected, the
            ' text is left as it was.
            Me.SelectedText = String.Empty
        End Set
    End Property
    ''' <summary>
    ''' The setter builds a Font from a spec string and receives the matching handle through the out
    ''' parameter. The font is applied before the handle is stored. The getter turns the stored
    ''' handle back into a spec.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal Value As String)
            Dim hFont As IntPtr
            Dim newFont As Font = WidgetManagement.WidgetCreateFont(Value, hFont)
            Me.Font = newFont
            m_hFont = hFont
        End Set
    End Property
    ''' <summary>
    ''' Passes straight through to the base Font. Overriding it keeps a Font member on this class
    ''' for the "Font" entry in VisibleProperties.
    ''' </summary>
    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
        End Set
    End Property
    ''' <summary>
    ''' The value is in character widths and is converted to pixels with the current font width. For
    ''' example, 3 with a 7-pixel font scrolls 21 pixels.
    ''' </summary>
    Public WriteOnly Property HorizontalScroll() As Integer
        Set(ByVal Value As Integer)
            PrinterTextBoxAPIHelper.ScrollHorizontally(Me, Value * CustomDrawing.FontWidth(Me, Font))
        End Set
    End Property
    ''' <summary>
    ''' Text of the caret's line without its line break. The selection is borrowed to read the text
    ''' and then put back. For "ab" CR LF "cd" with the caret at 1, the walk stops at index 4 ('c').
    ''' The selected "ab" CR LF is then trimmed to "ab".
    ''' </summary>
    Public ReadOnly Property Line() As String
        Get
            Dim startIndex, stopIndex, thisLine As Integer
            Dim selStart, selLen As Integer
            Dim result As String = ""

            ' Lines() is zero when the text is empty, so there is no line to read.
            If Lines() = 0 Then
                Return String.Empty
            End If

            startIndex = GetFirstCharIndexOfCurrentLine()
            thisLine = GetLineFromCharIndex(startIndex)
            stopIndex = SelectionStart
            ' Walks forward from the caret until the index falls on the next line or reaches the
            ' end of the text. The count from the line start becomes the selection length, and
            ' the line break it takes in is trimmed from the result.
            While GetLineFromCharIndex(stopIndex) = thisLine And stopIndex < TextLength
                stopIndex = stopIndex + 1
            End While
            stopIndex = stopIndex - startIndex

            ' The caller's selection is saved here and restored after the read, so reading Line
            ' leaves the caret and selection where they were.
            selStart = SelectionStart
            selLen = SelectionLength
            Me.SelectionStart = startIndex
            ' Writes through MyBase to skip this class's negative check. The count cannot be
            ' negative, because the walk starts at SelectionStart, which is never before the line
            ' start.
            MyBase.SelectionLength() = stopIndex
            result = MyBase.SelectedText.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            SelectionStart = selStart
            MyBase.SelectionLength() = selLen

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Based on Line, so the CR and LF ending the line are not counted.
    ''' </summary>
    Public ReadOnly Property LineLength() As Integer
        Get
            Return Line().Length
        End Get
    End Property
    ''' <summary>
    ''' Zero-based. The setter accepts 0 to Lines()-1 and moves the caret to the first character of
    ''' that line. With three lines, 0 to 2 are accepted and 3 is reported as ValueOutOfRange.
    ''' </summary>
    Public Property LineNumber() As Integer
        Get
            Return PrinterTextBoxAPIHelper.GetLineFromCharIndex(Me, Me.SelectionStart)
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value >= Lines() Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            Me.SelectionStart = PrinterTextBoxAPIHelper.GetLineIndex(Me, Value)
        End Set
    End Property
    ''' <summary>
    ''' Hides TextBox.Lines with a count; the line array itself is still reached through
    ''' MyBase.Lines. Text ending in a line break counts one more, empty line: "ab" CR LF gives 2.
    ''' </summary>
    Public ReadOnly Property Lines() As Integer
        Get
            Return MyBase.Lines.Length
        End Get
    End Property
    ''' <summary>
    ''' Only an upper bound is checked: 65535 is accepted and 65536 is reported, leaving MaxLength
    ''' unchanged.
    ''' </summary>
    Public Property MaximumLength() As Integer
        Get
            Return MyBase.MaxLength
        End Get
        Set(ByVal Value As Integer)
            If Value > c_MaxTextLength Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            MyBase.MaxLength = Value
        End Set
    End Property
    Public Property Modified() As Boolean
        Get
            Return MyBase.Modified
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Modified = Value
        End Set
    End Property
    Public Overrides Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Multiline = Value
            ' Mono's TextBox drops a WordWrap set while single-line, so AutoScroll's choice is
            ' applied again.
            WordWrap = Not m_AutoScroll
        End Set
    End Property
    ''' <summary>
    ''' An empty string stores Chr(0), which turns masking off. A single character masks with it.
    ''' Longer strings are reported and ignored. When no mask is set, the getter returns a
    ''' one-character string holding Chr(0), not an empty string.
    ''' </summary>
    Public Property PasswordCharacter() As String
        Get
            Return PasswordChar.ToString
        End Get
        Set(ByVal Value As String)
            If Value.Length > 1 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
                Return
            End If
            PasswordChar = If(Value.Length = 0, Chr(0), Value(0))
        End Set
    End Property
    Public WriteOnly Property Paste() As Boolean
        Set(ByVal Value As Boolean)
            MyBase.Paste()
        End Set
    End Property
    ''' <summary>
    ''' Pen is another name for ForeColor, just as Background is for BackColor.
    ''' </summary>
    Public Property Pen() As System.Drawing.Color
        Get
            Return ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ForeColor = Value
        End Set
    End Property
    ''' <summary>
    ''' SelectionLength is cleared first so the file contents are inserted at the caret instead of
    ''' replacing the current selection. Any exception is reported as Errors.FileOrPathNotFound.
    ''' </summary>
    Public WriteOnly Property ReadFile() As String
        Set(ByVal Value As String)
            Dim io As System.IO.TextReader = Nothing
            Try
                io = New System.IO.StreamReader(Value)
                SelectionLength = 0
                ' This text change passes through WString_TextChanged, so a KEYSTROKE event is
                ' logged when events are enabled.
                SelectedText = io.ReadToEnd()
            Catch exc As System.Exception
                WidgetManagement.Report_Error(Errors.FileOrPathNotFound)
            Finally
                If io IsNot Nothing Then
                    io.Close()
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Like Columns, the row count is converted by WidgetSharedLibrary, not stored by TextBox.
    ''' </summary>
    Public Property Rows() As Integer
        Get
            Return WidgetSharedLibrary.DialogRows(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogRows(Me) = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads True only for Both, so Horizontal or Vertical alone read False. Writing True sets Both
    ''' and False sets None.
    ''' </summary>
    Public Property Scrollbars() As Boolean
        Get
            Return MyBase.ScrollBars = Windows.Forms.ScrollBars.Both
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                MyBase.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Else
                MyBase.ScrollBars = System.Windows.Forms.ScrollBars.None
            End If
        End Set
    End Property
    ''' <summary>
    ''' Always searches from the start of the text, case-sensitively, so repeating the same search
    ''' selects the same first match. In "abcabc", searching "bc" selects 2 characters from index 1.
    ''' An empty search string matches at 0 and selects nothing.
    ''' </summary>
    Public WriteOnly Property Search() As String
        Set(ByVal Value As String)
            Dim index As Integer = Text.IndexOf(Value)
            If index <> -1 Then
                SelectionStart = index
                ' Writes through MyBase to skip the override's check. Value.Length is never
                ' negative.
                MyBase.SelectionLength() = Value.Length
            Else
                WidgetManagement.Report_Error(Errors.SearchFailure)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Writing replaces the current selection, or inserts at the caret when nothing is selected.
    ''' </summary>
    Public Property Selection() As String
        Get
            Return MyBase.SelectedText
        End Get
        Set(ByVal Value As String)
            MyBase.SelectedText = Value
        End Set
    End Property
    ''' <summary>
    ''' Rejects only negative lengths. Other values go to the base TextBox unchanged.
    ''' </summary>
    Public Overrides Property SelectionLength() As Integer
        Get
            Return MyBase.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            MyBase.SelectionLength = Value
        End Set
    End Property
    Public Overrides ReadOnly Property TextLength() As Integer
        Get
            Return MyBase.TextLength()
        End Get
    End Property
    Public Property Value() As WidgetControl.StringOrStringArray
        Get
            ' The constructor argument is overwritten straight away. The returned value holds both
            ' forms: s is the full text and a is the base line array.
            Dim result As New StringOrStringArray("")
            result.s = Text
            result.a = MyBase.Lines
            Return result
        End Get
        Set(ByVal Value As WidgetControl.StringOrStringArray)
            ' An array value sets the lines in multiline mode, limited to c_MaxNumLines entries.
            ' In single-line mode only the last element is used, and an empty array empties it.
            If Value.t Is GetType(System.String) Then
                Text = Value.s
            Else
                If MyBase.Multiline Then
                    ' 32767 entries are accepted. 32768 is reported and the existing lines are
                    ' left in place.
                    If Value.a.Length > c_MaxNumLines Then
                        WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                        Return
                    Else
                        MyBase.Lines = Value.a
                    End If
                Else
                    ' Example: {"a","b","c"} in single-line mode sets the text to "c".
                    Text = If(Value.a.Length = 0, "", Value.a(Value.a.Length - 1))
                End If
            End If
            ' Checked against the text actually stored by whichever branch ran. For example, a
            ' 70000-character string is reported as ValueOutOfRange.
            If Text.Length > c_MaxTextLength Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Wraps the string in a StringOrStringArray and passes it to the Value setter, so the same
    ''' length check and TextChanged event apply.
    ''' </summary>
    Public Property S_TEXT() As String
        Get
            Return Me.Value.s
        End Get
        Set(ByVal value As String)
            Dim result As New StringOrStringArray(value)
            Me.Value = result
        End Set
    End Property
    ''' <summary>
    ''' Takes the array branch of the Value setter. Multiline mode sets the lines; single-line mode
    ''' keeps the last element.
    ''' </summary>
    Public Property A_TEXT() As String()
        Get
            Return Me.Value.a
        End Get
        Set(ByVal Value As String())
            Dim result As New StringOrStringArray(Value)
            Me.Value = result
        End Set
    End Property
    ''' <summary>
    ''' The value is in lines and is converted to pixels with the current font height.
    ''' </summary>
    Public WriteOnly Property VerticalScroll() As Integer
        Set(ByVal Value As Integer)
            PrinterTextBoxAPIHelper.ScrollVertically(Me, Value * CustomDrawing.FontHeight(Me, Font))
        End Set
    End Property
    ''' <summary>
    ''' Writes the whole Text to the file, not just the selection. Any exception is reported as
    ''' Errors.IOOperationNotAllowed, and the writer is closed in every case.
    ''' </summary>
    Public WriteOnly Property Writefile() As String
        Set(ByVal Value As String)
            Dim io As System.IO.TextWriter = Nothing
            Try
                ' A StreamWriter opened on a path creates the file, or overwrites an existing one
                ' instead of appending.
                io = New System.IO.StreamWriter(Value)
                io.Write(Text)
            Catch exc As System.Exception
                WidgetManagement.Report_Error(Errors.IOOperationNotAllowed)
            Finally
                If io IsNot Nothing Then
                    io.Close()
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' When a single-line box is docked to fill its form, its height grows by the form's title bar
    ''' height. This goes through the Height property, and so through DialogHeight. Parent is
    ''' expected to be a Form here.
    ''' </summary>
    Private Sub WString_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DockChanged
        If Not MyBase.Multiline AndAlso Me.Dock = Windows.Forms.DockStyle.Fill Then
            Height = MyBase.Height + WidgetSharedLibrary.GetTitlebarHeight(DirectCast(Parent, System.Windows.Forms.Form))
        End If
    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Event codes sent to BPW_log_event. DONE is sent on focus loss, KEYSTROKE on every text
    ''' change and RETURN on Enter.
    ''' </summary>
    Const EVENT_DONE As Integer = 0
    Const EVENT_KEYSTROKE As Integer = 1
    Const EVENT_RETURN As Integer = 2

    Private Sub WString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Logging RETURN does not set e.Handled, so the key still reaches the TextBox afterwards.
        If (e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Return) Then
            If m_PassEvents Then
                WidgetManagement.BPW_log_event(Me, EVENT_RETURN, "RETURN")
            End If
        ElseIf (e.KeyCode = Keys.Escape) Then
            ' Escape puts a literal character 27 into the text, inserted or typed over according
            ' to m_InsertMode.
            InsertESCChar()
        ElseIf (e.KeyCode = Keys.Insert) Then
            m_InsertMode = Not m_InsertMode
        ElseIf (e.KeyCode = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1) Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub
    Private Sub InsertESCChar()
        If m_InsertMode Then
            InsertChar(Chr(27)) 'Escape
        Else
            TypeoverChar(Chr(27)) 'Escape
        End If

        Dim selStart As Integer = SelectionStart
        SelectionStart = selStart
    End Sub
    ''' <summary>
    ''' Replaces the selection with one character and puts the caret after it. For "hello" with the
    ''' caret at 2 and 2 characters selected, the result is "he" + character + "o" with the caret at
    ''' 3. Assigning Text raises TextChanged.
    ''' </summary>
    Private Sub InsertChar(ByVal character As Char)
        Dim selStart, selLength As Integer
        Dim newText As String
        selStart = SelectionStart
        selLength = SelectionLength

        newText = Text.Substring(0, selStart)
        newText = newText & character & Text.Substring(selStart + selLength)
        Text = newText
        SelectionStart = selStart + 1
    End Sub
    ''' <summary>
    ''' Overwrites the character at the caret. With a selection, or with the caret at the end of the
    ''' text, it inserts instead. For "abc" with the caret at 1, the result is "a" + character + "c"
    ''' with the caret at 2.
    ''' </summary>
    Private Sub TypeoverChar(ByVal character As Char)
        Dim TextLen = Text.Length
        Dim selStart As Integer = SelectionStart
        Dim selLength = SelectionLength
        Dim newText As String

        If selLength > 0 OrElse selStart = TextLen Then
            InsertChar(character)
        Else
            newText = Text.Substring(0, selStart)
            newText = newText & character & Text.Substring(selStart + 1)
            Text = newText
            SelectionStart = selStart + 1
        End If
    End Sub

    ''' <summary>
    ''' Changes the typed character before the TextBox inserts it. Text arriving through Value,
    ''' Paste or ReadFile is not case-converted.
    ''' </summary>
    Private Sub WString_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If m_ConvertCase = CaseProcessing.ConvertCase_Upper Then
            e.KeyChar = Char.ToUpper(e.KeyChar)
        ElseIf m_ConvertCase = CaseProcessing.ConvertCase_Lower Then
            e.KeyChar = Char.ToLower(e.KeyChar)
        End If

        If Not m_AutoScroll And Not MyBase.Multiline And Not Char.IsControl(e.KeyChar) Then
            'If AutoScroll has been turned off, then when the user types beyond the edge
            'of the widget, it does not scroll.  Thus, the following code remove the last
            'last non-user-entered characters until the line fits in the edit boundary.
            Dim selStart As Integer = SelectionStart
            ' KeyPress runs before the typed character is inserted, so the measurement covers the
            ' text as it was. The whole Text is measured with the current Font against the client
            ' width.
            Dim g As System.Drawing.Graphics = CreateGraphics()
            Dim size As SizeF = g.MeasureString(Text, Font)
            SuspendLayout()
            While CInt(size.Width) > ClientSize.Width
                Text = Text.Remove(Text.Length - 1, 1)
                size = g.MeasureString(Text, Font)
            End While
            ' Assigning Text moves the caret, so the position saved before trimming is set back.
            SelectionStart = selStart
            ResumeLayout()
        End If
    End Sub
    ''' <summary>
    ''' Fires on every focus loss while events are enabled, whether or not the text changed.
    ''' </summary>
    Private Sub WString_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        If m_PassEvents Then
            WidgetManagement.BPW_log_event(Me, EVENT_DONE, "DONE")
        End If
    End Sub
    ''' <summary>
    ''' Right-click help also depends on a WidgetManagement switch. The click is otherwise handled
    ''' as usual.
    ''' </summary>
    Private Sub WString_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub
    ''' <summary>
    ''' Fires for program changes as well as typing. Value, Selection, ReadFile, the Escape
    ''' insertion and the KeyPress trimming each log KEYSTROKE.
    ''' </summary>
    Private Sub WString_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        If m_PassEvents Then
            WidgetManagement.BPW_log_event(Me, EVENT_KEYSTROKE, "KEYSTROKE")
        End If
    End Sub
#End Region
End Class
