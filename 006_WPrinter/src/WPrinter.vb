Imports System.ComponentModel
Imports WidgetControl

<System.Drawing.ToolboxBitmap(GetType(PrintDialog))> _
Public Class WPrinter
    Inherits RichTextBox
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes


#Region "Common widget code"

#Region "IWidget interface"

    Private m_DefBackColor As Color
    Private m_DefForeColor As Color
    Private m_ID As Int16 = 0
    Private m_SysID As Int16 = 0

    'User-editable properties and methods
    'Visual Basic projects using this control will see these items in the 
    'Visual Basic IntelliSense list.
    'NOTE: If you add or remove any properties, events, or methods that should
    'be very carefully, if at all, modified by the Visual Dialog user, you must
    'either add or remove them from this array.  If an item in this array should 
    'be read-only in Visual Dialog, follow the name with the code ":get"; if"
    'write-only, append the code ":set".
    Private VisibleProperties As String() = { _
         "Background", _
         "Border", _
         "Focus", _
         "Height", _
         "HelpFile", _
         "HelpTopic", _
         "InsideHeight", _
         "InsideWidth", _
         "RestoreScreen", _
         "StackingOrder", _
         "UserData", _
         "Version", _
         "Visible", _
         "Width", _
         "X", _
         "Y", _
         "Maximizable", _
         "Minimizable", _
         "Movable", _
         "Resizable", _
         "SystemMenu", _
         "SystemMenuCount", _
         "SystemMenuEvent", _
         "Title", _
         "AppendText", _
         "Closeable", _
         "Columns", _
         "CurrentLine", _
         "CurrentText", _
         "DeleteLines", _
         "DisplayText", _
         "EnableClearDisp", _
         "HiddenLines", _
         "HighlightCurrent", _
         "InsertText", _
         "LineWrap", _
         "Pen", _
         "Rows", _
         "Text", _
         "TopLine", _
         "ValidLines"}

    Private m_border As Boolean = True
    Private m_helpFile As String
    Private m_helpTopic As String

    Private m_userData As String

    Private Const m_Version As String = "10.0"

    Private Declare Function HideCaret Lib "user32" (ByVal hWnd As IntPtr) As Integer

    Public Sub Initialize() Implements IWidget.Initialize

        Me.ReadOnly = True
        MyBase.Multiline = True
        ScrollBars = RichTextBoxScrollBars.Both
        WordWrap = False
        ' Keeps any selection visible without focus. The highlight helpers collapse their
        ' selection so it does not linger.
        HideSelection = False
        Dim initialLines As String() = New String(0) {""}
        Me.Lines = initialLines

        BorderStyle = BorderStyle.FixedSingle
        ' These are the colors UnHiliteLine restores; later Background or Pen changes do not
        ' update them.
        m_DefBackColor = DefaultBackColor
        m_DefForeColor = DefaultForeColor
        Title = "Printer"
        Rows = 16
        Columns = 50

    End Sub


    Private ReadOnly Property ImmediateParentForm() As Windows.Forms.Form
        Get
            Return Me.FindForm()
        End Get
    End Property
   
    '------------------------------------------------------------------------------
    Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property


    'IGenericAttributes
    Public Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    'IWidget interface

    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements IWidget.AddToParent
        'handled by ContainedForm
        'shouldn't be called
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Printer"
        End Get
    End Property

    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    'helper function for TypeDescriptor
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        ' Property grids see only the names listed in VisibleProperties, matched exactly and
        ' case-sensitively, which leaves out FONTS, APPENDSTRING and the other uppercase aliases.
        Dim visibleNames As New List(Of String)

        'copy the visible properties list into a more
        'suitable data structure
        Dim propName As String
        For Each propName In Me.VisibleProperties
            visibleNames.Add(propName)
        Next

        'then copy only those properties in the list
        Dim pdcFiltered As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        Dim pd As PropertyDescriptor
        For Each pd In pdc
            If visibleNames.Contains(pd.Name) Then
                pdcFiltered.Add(pd)
            End If
        Next
        Return pdcFiltered
    End Function

    'ICustomTypeDescriptor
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

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As PropertyDescriptorCollection Implements _
        ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every property, including the filtered ones, belongs to this instance.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

#Region "IGenericAttributes interface"
    'basic attributes
    Public Property Background() As System.Drawing.Color Implements _
         IGenericAttributes.Background
        Get
            Return BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColor = value
        End Set
    End Property

    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            ' Only FixedSingle counts as a border; Fixed3D reads as False.
            Return (Me.BorderStyle = BorderStyle.FixedSingle)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then BorderStyle = BorderStyle.FixedSingle Else BorderStyle = BorderStyle.None
        End Set
    End Property

    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Me.Focused
        End Get
        Set(ByVal value As Boolean)
            ' Inside a ContainedForm, focus goes through ApplicationFocus. Otherwise only True has
            ' an effect, and it focuses the form.
            Dim cf As ContainedForm = TryCast(Me.ImmediateParentForm, ContainedForm)
            If cf IsNot Nothing Then
                cf.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If

        End Set
    End Property

    Public Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

    Public Property HelpFile() As String Implements _
         IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Public Property HelpTopic() As String Implements _
         IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            'return ClientSize.Height unless this is a level-0
            'widget
            Dim iHeight As Integer = ClientSize.Height
            ' A level-0 widget reports the client size of its form rather than its own.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                'level-0 widget: return client window height
                iHeight = ImmediateParentForm.ClientSize.Height
            End If
            Return iHeight
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            'return ClientSize.Width unless this is a level-0
            'widget
            Dim iWidth As Integer = ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                'level-0 widget: return client window width
                iWidth = ImmediateParentForm.ClientSize.Width
            End If
            Return iWidth
        End Get
    End Property

    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            'not applicable
            Return False
        End Get
        Set(ByVal value As Boolean)
            'not applicable
        End Set
    End Property

    Public Property StackingOrder() As Integer Implements _
         IGenericAttributes.StackingOrder
        Get
            ' The stacking order is the control's index in its parent's collection. Without a
            ' parent, the getter returns 0.
            If Parent IsNot Nothing AndAlso Parent.Controls IsNot Nothing Then
                Return Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property

    Public Property UserData() As String Implements _
         IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    Public ReadOnly Property Version() As String Implements _
         IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    Public Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    Public Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    Public Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Public Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property

#End Region

#Region "Font support"
    Private m_hFont As IntPtr

    Public Property FONTS() As String
        Get
            Dim ResultStr As String = WidgetManagement.WidgetGetFontSpec(m_hFont)
            Return ResultStr
        End Get

        Set(ByVal Value As String)
            ' WidgetCreateFont returns the Font and hands back its handle through hFont. The
            ' handle is kept so the getter can rebuild the font spec from it.
            Dim hFont As IntPtr

            'Set font in hiden long field to handle.
            Font = WidgetManagement.WidgetCreateFont(Value, hFont)

            'Set new font handle
            m_hFont = hFont
        End Set
    End Property

    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
        End Set
    End Property

#End Region

#Region "IDialogAttributes"
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Reads the first system menu entry, or an empty string when the menu is empty.
            If Me.SystemMenu.Length = 0 Then Return String.Empty
            Return Me.SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Setting replaces the whole system menu with this single entry.
            Dim list As New List(Of String)
            list.Add(value)
            SystemMenu = list.ToArray
        End Set
    End Property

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
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property



    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region

#End Region

#Region "Specialized widget code"

#Region "Internal variables and methods"

    Private m_CurrentLine As Integer = 0
    Private m_paintEnabled As Boolean = True
    Private m_HighlightCurrent As Boolean = False
    Private m_TopLine As Integer = 0


    ' Unhilite the  line number Line.
    '
    ' PRE: line between 0 and number of lines in text
    Private Sub UnHiliteLine(ByVal line As Integer)
        ' Does nothing while HighlightCurrent is off or the line is negative. Otherwise the line
        ' must be a valid zero-based index into Lines.
        If HighlightCurrent Then
            If line < 0 Then
                Return
            End If
            ' Update selection info for the line
            SelectionStart = Me.GetFirstCharIndexOfLine(line)
            SelectionLength = Lines(line).Length
            ' Restores the colors captured in Initialize, not the current Background or Pen
            ' values.
            SelectionBackColor = m_DefBackColor
            SelectionColor = m_DefForeColor

            ' Clear selection
            SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' Colors are applied through the selection, and then the selection is collapsed so only the
    ''' color change stays visible. HideSelection is off, so a live selection would show even
    ''' without focus.
    ''' </summary>
    Private Sub HiliteLine(ByVal line As Integer)
        If HighlightCurrent Then
            If line < 0 Then
                Return
            End If
            ' Update selection info for the line
            SelectionStart = Me.GetFirstCharIndexOfLine(line)
            SelectionLength = Lines(line).Length
            SelectionBackColor = Color.RoyalBlue
            SelectionColor = Color.White

            ' Clear selection
            SelectionLength = 0
        End If

    End Sub


    ''' <summary>
    ''' Maps a character index to a zero-based logical line by counting through Lines, so wrapped
    ''' display lines are not counted separately the way GetLineFromCharIndex counts them.
    ''' </summary>
    Private Function GetLineFromCharIdx(ByVal charIndex As Integer) As Integer
        ' Since Windows help controls do things funny, we are going to have
        ' to use a special method to retrieve this information
        Dim allLines As String() = Me.Lines
        Dim runningIdx As Integer = 0

        If allLines.Length > 0 Then
            For i As Integer = 0 To allLines.Length - 1
                runningIdx += allLines(i).Length + 1   ' To account for New Line char
                If charIndex < runningIdx Then
                    Return i
                End If
            Next i
        End If


        Return runningIdx
    End Function

    Private Function GetFirstCharIndexOfLine(ByVal line As Integer) As Integer
        Dim allLines As String() = Me.Lines
        Dim runningIdx As Integer = 0

        If line > 0 Then
            For i As Integer = 0 To line - 1
                runningIdx += allLines(i).Length + 1
            Next i
        End If

        Return runningIdx
    End Function


    Private Function GetFirstCharIndex(ByVal startIndex As Integer) As Integer
        ' Start at charIdx and move backwards until reach the beginning
        ' of a line
        Dim sIdx As Integer = startIndex
        ' Walks back one display line at a time. A line start not preceded by a line feed is a
        ' wrapped continuation of the previous line, so the walk goes on from the character before
        ' it. The loop ends at a line start that follows a line feed, or at 0.
        While sIdx > 0
            ' Step 1 - Get current line
            Dim line As Integer = Me.GetLineFromCharIndex(sIdx)

            ' Step 2 - Get index of first character in line
            Dim firstIdx As Integer = Me.GetFirstCharIndexFromLine(line)

            ' Step 3 - See if we are at start of our target line
            If firstIdx > 0 Then
                ' Not quite there yet - see if we are at start of a target line
                ' For example, if text is "one\ntwo" and charIdx is 3, then
                ' 'on' new line char at idx 3, but we are not really at next
                ' line until char 4.  We correct that by checking if charIdx
                ' is \n
                If MyBase.Text(firstIdx - 1) = vbLf Then
                    sIdx = firstIdx
                    Exit While
                Else
                    sIdx = firstIdx - 1
                End If
            Else
                ' Got to start of first line
                sIdx = 0
            End If
        End While

        Return sIdx
    End Function

    ''' <summary>
    ''' Removes the oldest line together with its line feed; when only one line is left, the control
    ''' is emptied.
    ''' </summary>
    Private Sub TrimLine()
        Dim pEnd As Integer = MyBase.Text.IndexOf(vbLf, 0)
        If pEnd > -1 Then
            ' Remove chars up to, but not including, \n
            MyBase.Text = MyBase.Text.Remove(0, pEnd + 1)
        Else
            Me.Clear()
        End If
    End Sub


    Private Sub AppendLine(ByVal line As String)
        ' selLine is the zero-based current line. It is -1 when there is no current line, which
        ' the highlight helpers ignore.
        Dim selLine As Integer = CurrentLine - 1
        Dim numTotal As Integer = TotalLines
        Dim numValid As Integer = ValidLines
        Dim savedSelectionStart As Integer = 0
        ' unHide records that the highlight must be painted again once the text has changed.
        Dim unHide As Boolean = False

        If selLine = numValid - 1 Then
            ' If Current Line was on last line, then unhilite it because
            ' it will now move down
            UnHiliteLine(selLine)
            unHide = True
        End If

        ' The buffer holds at most TotalLines lines. Example: with 100 valid lines and a limit of
        ' 100, the oldest line is dropped before the new one is added, leaving 100.
        If numValid + 1 > numTotal Then
            ' Need to trim off a line first
            If selLine = 0 Then
                ' Unhilite first line before it is deleted
                UnHiliteLine(0)
                unHide = True
            End If

            TrimLine()

            ' If the current line was the first line (selLine 0), it is the line just dropped; the
            ' highlight moves to the new first line and CurrentLine stays 1.
            If selLine > 0 Then
                ' Keep highlight where it is
                ' First make sure we unhighlight line, since back color
                ' doesn't refresh
                If selLine < numValid - 1 Then
                    UnHiliteLine(selLine)
                End If

                selLine = selLine - 1
                ' The current line follows its text up one place; m_CurrentLine stays one more
                ' than selLine.
                m_CurrentLine = selLine + 1
                unHide = True
            End If
        End If

        ' Determine text to append.  If text already
        ' exists, add a vbLf
        Dim newText As String
        ' A line feed is added only when text already exists, so the first append fills the
        ' control instead of leaving a blank first line.
        If Me.TextLength > 0 Then
            newText = ControlChars.Lf & line
        Else
            newText = line
        End If

        MyBase.AppendText(newText)

        If m_CurrentLine = 0 Then
            ' The first line into an empty printer becomes the current line.
            m_CurrentLine = 1
            selLine = 0
            unHide = True
        End If

        ' The caret position after the append is saved because HiliteLine moves SelectionStart to
        ' the highlighted line; it is restored below.
        savedSelectionStart = Me.SelectionStart

        If unHide Then
            ' Now unhide the current line
            HiliteLine(selLine)
        End If

        ' Reset selection info
        SelectionStart = savedSelectionStart

    End Sub

#End Region

#Region "Printer Interface"


    'Properties
    'NoInit:get
    Public Property AppendText() As WidgetControl.StringOrStringArray
        Get

            Dim AllStr As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray("")

            ' a holds every line and s the last one, the most recently appended.
            AllStr.a = Me.Lines
            If Me.Lines.Length > 0 Then
                AllStr.s = Me.Lines(Me.Lines.Length - 1)
            End If

            Return AllStr
        End Get
        Set(ByVal Value As WidgetControl.StringOrStringArray)

            If Value.t Is GetType(String) Then
                ' If value is empty string then try to do just that,
                ' do not want to append extra line to control
                AppendLine(Value.s)
            Else
                ' Each array element becomes its own line, and the buffer limit is applied per
                ' line.
                For Each line As String In Value.a
                    AppendLine(line)
                Next
            End If
        End Set
    End Property

    Public Property APPENDSTRING() As String
        Get
            Return AppendText.s
        End Get
        Set(ByVal Value As String)
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            AppendText = val
        End Set
    End Property

    Public Property APPENDSTRINGARRAY() As String()
        Get
            Return AppendText.a
        End Get
        Set(ByVal Value As String())
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            AppendText = val
        End Set
    End Property

    'IDialogAttributes implementation
    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogColumns(Me) = value
        End Set
    End Property

    Public Property CurrentLine() As Integer
        Get
            Return m_CurrentLine
        End Get
        Set(ByVal Value As Integer)
            Dim CurLine As Integer = Value
            ' The check below relies on And binding tighter than Or. It rejects negative values,
            ' zero while any lines exist, and anything past the last valid line, so zero is
            ' accepted only on an empty buffer.
            Dim valLines As Integer = Me.ValidLines

            ' Current Line must be between 1 and num valid lines
            If CurLine < 0 Or CurLine = 0 And valLines > 0 Or CurLine > valLines Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            ElseIf CurLine = m_CurrentLine Then
                ' Don't do anything
            Else
                ' Must unhilite previous line
                UnHiliteLine(m_CurrentLine - 1)
                m_CurrentLine = CurLine
                HiliteLine(m_CurrentLine - 1)
            End If
        End Set
    End Property

    Public ReadOnly Property CurrentText() As WidgetControl.StringOrStringArray
        Get
            Dim CurText As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray("")
            Dim curLine As Integer

            curLine = Me.CurrentLine
            CurText.a = Me.Lines
            If curLine > 0 Then
                Dim remaining As List(Of String) = New List(Of String)(Me.Lines)
                remaining.RemoveRange(0, curLine - 1)
                CurText.a = remaining.ToArray
                CurText.s = remaining(0)
            End If

            Return CurText
        End Get
    End Property

    Public ReadOnly Property CURRENTSTRING() As String
        Get
            Return CurrentText.s
        End Get
    End Property

    Public ReadOnly Property CURRENTSTRINGARRAY() As String()
        Get
            Dim current As StringOrStringArray = CurrentText
            ' Never returns Nothing; callers get an empty array instead.
            If current.a Is Nothing Then
                Dim list As New List(Of String)(0)
                Return list.ToArray
            End If
            Return current.a
        End Get
    End Property


    Public WriteOnly Property DeleteLines() As Integer
        Set(ByVal Value As Integer)
            Dim numValid As Integer = Me.ValidLines
            Dim curLine As Integer = Me.CurrentLine


            If numValid = 0 And Value > 0 Or curLine - 1 + Value > numValid Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                UnHiliteLine(curLine - 1)

                ' Delete the lines and adjust things
                Dim str As List(Of String) = New List(Of String)(Me.Lines)
                ' Deletion starts at the current line. If the deletion removed the tail, the
                ' current line moves to the new last line.
                str.RemoveRange(curLine - 1, Value)
                If curLine > str.Count Then
                    curLine = str.Count
                End If
                ' Assigning Lines rewrites the whole text, so the highlight is reapplied below.
                Me.Lines = str.ToArray
                m_CurrentLine = curLine
                HiliteLine(curLine - 1)
            End If
        End Set
    End Property

    Public Property DisplayText() As Boolean
        Get
            Return m_paintEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_paintEnabled = Value
        End Set
    End Property

    Public Property EnableClearDisp() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Read only property
        End Set
    End Property

    Public Property HiddenLines() As Integer
        Get
            Dim numTotal As Integer = Me.TotalLines
            Dim numRows As Integer = Rows
            ' Lines kept beyond the visible rows. Example: a 100-line buffer with 16 rows gives 84
            ' hidden lines.
            Return numTotal - numRows
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                Dim numValid As Integer = Me.ValidLines
                Dim numRows As Integer = Rows
                Dim oldTotal As Integer = TotalLines
                ' The buffer size becomes the visible rows plus the hidden count.
                Dim newTotal As Integer = numRows + Value
                Me.TotalLines = newTotal

                If numValid > newTotal Then
                    ' Need to delete first few lines
                    Dim curLine As Integer = Me.CurrentLine - 1

                    ' Unhilite current line since it may be deleted
                    UnHiliteLine(curLine)

                    ' Delete the first lines and adjust current line as needed
                    While numValid > newTotal
                        Me.TrimLine()
                        ' Each trimmed line moves the current line up by one. If the current line
                        ' itself was trimmed, it stops at the first line.
                        curLine = curLine - 1
                        numValid = Me.ValidLines
                    End While

                    If curLine < 0 Then
                        curLine = 0
                    End If
                    HiliteLine(curLine)

                    m_CurrentLine = curLine + 1
                End If
            End If
        End Set
    End Property

    'NoInit:get,set,save,restore
    Public Property HighlightCurrent() As Boolean
        Get
            Return m_HighlightCurrent
        End Get
        Set(ByVal Value As Boolean)
            Dim curLine As Integer = Me.CurrentLine - 1

            ' Order matters here. UnHiliteLine does nothing once the flag is False, so the line is
            ' cleared before the flag. HiliteLine needs the flag True, so the flag is set first.
            If (Not Value) Then
                ' Unhilite line is needed
                UnHiliteLine(curLine)
                m_HighlightCurrent = False
            Else
                m_HighlightCurrent = True
                HiliteLine(curLine)
            End If
        End Set
    End Property

    Private Sub InsertLine(ByVal line As String)
        Dim numValid As Integer = Me.ValidLines
        Dim curLine As Integer = Me.CurrentLine - 1
        Dim savedSelectionStart As Integer = 0

        ' Unhilite current line in case it moves
        UnHiliteLine(curLine)
        If curLine < 0 Then
            curLine = 0
        End If

        ' Trim lines to make room
        If (numValid + 1 > Me.TotalLines) Then
            ' Dropping the oldest line shifts every remaining line up by one index.
            TrimLine()
            If curLine > 0 Then
                ' Didn't trim current line, keep same current line
                curLine = curLine - 1
            End If
        End If

        ' Now get first char index of line we should insert string
        ' before
        Dim sIdx As Integer = GetFirstCharIndexOfLine(curLine)

        ' Determine text to append.  If text already exists, add a vbLf
        Dim newText As String
        ' Into an empty control the text goes in without a line feed, so no empty second line is
        ' created.
        If Me.TextLength = 0 Then
            newText = line
        Else
            newText = line & ControlChars.Lf
        End If

        ' So we are in the middle of a line, need to split it and put our text
        ' in between
        MyBase.Text = MyBase.Text.Insert(sIdx, newText)

        ' SelectionStart is saved here and restored at the end because HiliteLine moves it.
        savedSelectionStart = Me.SelectionStart

        If m_CurrentLine = 0 Then
            m_CurrentLine = 1
        Else
            curLine = curLine + 1
            ' curLine now indexes the old current line, one below the inserted text; m_CurrentLine
            ' is its 1-based number.
            m_CurrentLine = curLine + 1
        End If

        HiliteLine(curLine)

        ' Reset selection info
        SelectionStart = savedSelectionStart

    End Sub

    Public WriteOnly Property InsertText() As WidgetControl.StringOrStringArray
        Set(ByVal Value As WidgetControl.StringOrStringArray)
            ' Each inserted line goes above the current line and the current line moves down with
            ' its text, so an array comes out in its original order.
            If Value.t Is GetType(String()) Then
                For Each line As String In Value.a
                    InsertLine(line)
                Next
            Else
                InsertLine(Value.s)
            End If
        End Set
    End Property

    Public WriteOnly Property INSERTSTRING() As String
        Set(ByVal Value As String)
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            InsertText = val
        End Set
    End Property

    Public WriteOnly Property INSERTSTRINGARRAY() As String()
        Set(ByVal Value As String())
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            InsertText = val
        End Set
    End Property

    Public Property LineWrap() As Boolean
        Get
            Return WordWrap
        End Get
        Set(ByVal Value As Boolean)
            WordWrap = Value
        End Set
    End Property

    'NoInit:get
    Public Property Pen() As System.Drawing.Color
        Get
            Return ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ForeColor = Value
        End Set
    End Property

    Public Property Rows() As Integer
        Get
            Return WidgetSharedLibrary.DialogRows(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogRows(Me) = value
        End Set
    End Property

    Public Property Text() As WidgetControl.StringOrStringArray
        Get
            Dim allText As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray("")
            allText.a = Me.Lines
            If Me.Lines.Length > 0 Then
                ' s holds the first line here, while AppendText returns the last.
                allText.s = Me.Lines(0)
            End If

            Return allText
        End Get
        Set(ByVal Value As WidgetControl.StringOrStringArray)
            Dim lineNum As Integer = Me.CurrentLine - 1

            ' Unhilite current line; the old number does not apply to the new text
            UnHiliteLine(lineNum)
            m_CurrentLine = 0

            If Value.t Is GetType(String()) Then
                If Value.a.Length = 0 Then
                    lineNum = 0
                    Me.Clear()
                Else
                    lineNum = 1
                    Me.Lines = Value.a
                End If
            Else
                If String.IsNullOrEmpty(Value.s) Then
                    lineNum = 0
                    Me.Clear()
                Else
                    lineNum = 1
                    ' Text here is the StringOrStringArray property, so the raw control text is
                    ' reached through MyBase.Text.
                    MyBase.Text = Value.s
                End If
            End If

            ' The CurrentLine setter does nothing when the number is unchanged, so the first line
            ' is highlighted explicitly afterwards.
            CurrentLine = lineNum

            ' Hilite new line
            HiliteLine(lineNum - 1)
        End Set
    End Property

    Public Property SETSTRING() As String
        Get
            Return Text.s
        End Get
        Set(ByVal Value As String)
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            Text = val
        End Set
    End Property

    Public Property SETSTRINGARRAY() As String()
        Get
            Return Text.a
        End Get
        Set(ByVal Value As String())
            Dim val As WidgetControl.StringOrStringArray = New WidgetControl.StringOrStringArray(Value)
            Text = val
        End Set
    End Property

    Public Property TopLine() As Integer
        Get
            ' The only way to really do this is to take a point above 
            Dim samplePoint As Point
            Dim topLineHeight As Integer
            topLineHeight = Me.Font.Height
            ' Samples a point just inside the left edge, halfway down the first text row. Example:
            ' a 13-pixel font gives y = 6, since CInt rounds 6.5 to the even integer.
            samplePoint = New Point(2, CInt(topLineHeight / 2))

            Dim charIndex As Integer = Me.GetCharIndexFromPosition(samplePoint)
            m_TopLine = Me.GetLineFromCharIndex(charIndex)
            ' The line under the sample point is zero-based; the property is 1-based like
            ' CurrentLine.
            Return m_TopLine + 1
        End Get
        Set(ByVal Value As Integer)
            If Value <= 0 Or Value > Me.ValidLines Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                ' Use win helper to get a char idx that is in the given line
                ' Line numbers start at 0 and m_topLine is the line number
                ' to put at the top
                m_TopLine = Value

                ' ScrollToCaret only brings the caret into view, so the view
                ' first goes to the end of the text: scrolling back up to the
                ' desired line then puts that line at the top.
                Me.SelectionStart = Me.TextLength
                Me.ScrollToCaret()
                Me.SelectionStart = PrinterTextBoxAPIHelper.GetLineIndex(Me, m_TopLine - 1)
                Me.ScrollToCaret()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Buffer limit. AppendLine and InsertLine drop the oldest line rather than exceed it, and
    ''' HiddenLines sets it to Rows plus the hidden count.
    ''' </summary>
    Dim m_TotalLines As Integer = 100 ' arbitrary but this will do for now
    Private Property TotalLines() As Integer
        Get
            Return m_TotalLines
        End Get
        Set(ByVal Value As Integer)
            m_TotalLines = Value
        End Set
    End Property

    Public Property ValidLines() As Integer
        Get
            ' Counts the lines actually held. Setting this property can only shrink the buffer.
            Return Me.Lines.Length
        End Get
        Set(ByVal Value As Integer)
            If Value > Me.Lines.Length Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            ElseIf Value = Me.Lines.Length Then
                ' Do nothing
            Else
                UnHiliteLine(Me.CurrentLine - 1)
                If m_CurrentLine > Value Then
                    m_CurrentLine = Value
                End If

                ' Shrinking goes through Array.Resize on the Lines property. Because Lines is
                ' passed to a ByRef parameter, Visual Basic writes the shortened array back
                ' through the Lines setter. Growing is rejected above.
                If Value = 0 Then
                    MyBase.Text = String.Empty
                    CurrentLine = 0
                Else
                    ' Only decrement lines because get/set do not exist for incrementing
                    Array.Resize(Me.Lines, Value)
                End If

                HiliteLine(CurrentLine - 1)
            End If

        End Set
    End Property

#End Region

#End Region

#Region "Event handling code"

    ''' <summary>
    ''' The caret is hidden every time focus arrives, since the read-only display has no insertion
    ''' point to show.
    ''' </summary>
    Private Sub WPrinter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Hide caret since will move to Start of line
        HideCaret(Me.Handle)
    End Sub

    ''' <summary>
    ''' With DisplayText False the base painting is skipped, so the display is not redrawn until
    ''' DisplayText is set True again.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Only renders if display text property is true
        If m_paintEnabled Then
            MyBase.OnPaint(e)
        End If
    End Sub

    '------------------------------------------------------------------------------
    ' F1 handler
    '------------------------------------------------------------------------------
    Private Sub WPrinter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Provide help in response to an F1 key press
        If (e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1()) Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub


    '------------------------------------------------------------------------------
    ' Right click handler
    '------------------------------------------------------------------------------
    Private Sub WPrinter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Provide help in response to a right-click, if the user
        ' has selected this preference in the wb.ini file
        If (e.Button = System.Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick()) Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub


    Private Sub WPrinter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If MyBase.Text.Length > 0 Then
            ' Since this windows help control does things special with
            ' lines, we need to use a special method that gets the 
            ' line from the char index.  The special method returns
            ' a line number form 0 to n-1.  Thus we add one to match
            ' what Visual Dialog would expect to be the line returned.
            Dim selStart As Integer = Me.SelectionStart
            ' Snap the caret to the start of its logical line before counting lines, so a click
            ' inside a wrapped continuation still maps to the line it belongs to.
            Dim startIdx As Integer = GetFirstCharIndex(selStart)
            Dim iLine As Integer = GetLineFromCharIdx(startIdx)
            Dim curLine As Integer = iLine + 1
            ' Clicking past the last line selects the last valid line.
            If curLine > Me.ValidLines Then
                curLine = Me.ValidLines
            End If
            Me.CurrentLine = curLine
        End If
    End Sub


#End Region

End Class
