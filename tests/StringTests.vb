Imports System.IO

''' <summary>
''' The String (025), a text entry field, driven as the host drives it.
''' </summary>
Public Class StringTests

    ''' <summary>
    ''' s is filled with the new system widget so the caller can drive it. Create leaves the string
    ''' field selected, so plain attribute names reach it.
    ''' </summary>
    Private Shared Function NewString(ByRef s As WSystemWidget.WSystemWidget) As WString.WString
        s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(s, top, "PANEL")
        Dim w = CType(StartTests.Create(s, top & "/s", "STRING"), WString.WString)
        ' Showing the window and pumping messages gives the field a live window before typing,
        ' focus and scroll checks.
        w.FindForm().Show()
        Application.DoEvents()
        Return w
    End Function

    Private Shared Function Events(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        ' Only event names are kept, without the widget name.
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(e)
        AddHandler WidgetManagement.EventLogged, handler
        Try
            action()
            ' Messages posted by the action, such as a focus change, are handled while the handler
            ' is still attached.
            Application.DoEvents()
        Finally
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Types the keys as the window system delivers them (key down, then the character).
    ''' </summary>
    Private Shared Sub Type(ByVal w As Control, ByVal keys As String)
        ' WndProc is protected, so it is reached by reflection to feed raw messages as the window
        ' system would.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each c As Char In keys
            ' For letters, the upper-case character code equals the virtual-key code, and vbCr
            ' gives 13, the Return key.
            Dim code As Integer = AscW(Char.ToUpper(c))
            ' &H100 is WM_KEYDOWN carrying the key code; &H102 below is WM_CHAR carrying the
            ' character as typed.
            wndProc.Invoke(w, {Message.Create(w.Handle, &H100, New IntPtr(code), IntPtr.Zero)})
            wndProc.Invoke(w, {Message.Create(w.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
    End Sub

    Private Shared Function LastError(ByVal action As Action) As Errors
        ' Cleared first, so the result is what the action alone reported.
        WidgetManagement.ClearLastError()
        action()
        Return WidgetManagement.GetLastError()
    End Function

    <Fact>
    Public Sub ValueTakesAStringOrLines()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("S_TEXT") = "one"
        Assert.Equal("one", s("S_TEXT"))
        ' A single-line field given lines keeps only the last one, "b"; an empty array leaves it
        ' empty.
        s("A_TEXT") = New String() {"a", "b"}
        Assert.Equal("b", w.Text)
        s("A_TEXT") = New String() {}
        Assert.Equal("", w.Text)
        s("Multiline") = True
        ' Once the field is Multiline, a Value holding lines reads back line for line through
        ' A_TEXT.
        s("Value") = New StringOrStringArray(New String() {"a", "b"})
        Assert.Equal(New String() {"a", "b"}, CType(s("A_TEXT"), String()))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub MultilineScrollbarsAndAutoScroll()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("Multiline") = True
        s("Scrollbars") = True
        s("AutoScroll") = False
        Assert.True(w.Multiline)
        Assert.Equal(ScrollBars.Both, CType(w, TextBox).ScrollBars)
        Assert.True(w.WordWrap)
        Assert.False(CBool(s("AutoScroll")))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ColumnsAndRowsSizeTheField()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("Multiline") = True
        s("Columns") = 10
        s("Rows") = 4
        ' Only the relation is checked: more columns and rows give a wider and taller field.
        Dim wide As Integer = w.Width, tall As Integer = w.Height
        s("Columns") = 20
        s("Rows") = 8
        Assert.True(w.Width > wide AndAlso w.Height > tall)
        Assert.Equal(20, s("Columns"))
        Assert.Equal(8, s("Rows"))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub MaximumLengthModifiedPasswordAndConvertCase()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("MaximumLength") = 5
        Assert.Equal(5, s("MaximumLength"))
        Assert.Equal(Errors.ValueOutOfRange, LastError(Sub() s("MaximumLength") = 70000))
        s("Modified") = False
        Assert.False(CBool(s("Modified")))
        s("PasswordCharacter") = "*"
        Assert.Equal("*"c, w.PasswordChar)
        s("PasswordCharacter") = ""
        ' An empty PasswordCharacter sets the null character, which turns masking off.
        Assert.Equal(Chr(0), w.PasswordChar)
        s("ConvertCase") = "UPSHIFT"
        Assert.Equal("UPSHIFT", s("ConvertCase"))
        ' The keyword is matched case-sensitively: lower-case upshift is InvalidValue, and UPSHIFT
        ' stays.
        Assert.Equal(Errors.InvalidValue, LastError(Sub() s("ConvertCase") = "upshift"))
        Type(w, "ab")
        Assert.Equal("AB", w.Text)
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub CursorAndSelection()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("S_TEXT") = "hello world"
        ' CursorPosition 6 with SelectionLength 5 selects characters 6 to 10, "world". Writing
        ' Selection replaces them, leaving 11 characters.
        s("CursorPosition") = 6
        s("SelectionLength") = 5
        Assert.Equal("world", s("Selection"))
        s("Selection") = "there"
        Assert.Equal("hello there", w.Text)
        Assert.Equal(11, s("TextLength"))
        ' Positions run from 0 to TextLength, so 12 is past the end of an 11-character text; a
        ' negative length is refused too.
        Assert.Equal(Errors.ValueOutOfRange, LastError(Sub() s("CursorPosition") = 12))
        Assert.Equal(Errors.ValueOutOfRange, LastError(Sub() s("SelectionLength") = -1))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub LinesAndTheCaretsLine()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("Multiline") = True
        s("A_TEXT") = New String() {"first", "second", "third"}
        Assert.Equal(3, s("Lines"))
        s("LineNumber") = 2
        Assert.Equal(2, s("LineNumber"))
        Assert.Equal("third", s("Line"))
        Assert.Equal(5, s("LineLength"))
        Assert.Equal(Errors.ValueOutOfRange, LastError(Sub() s("LineNumber") = 3))
        Assert.Equal(2, s("LineNumber"))
        ' A line above the last one reads without its line break.
        s("LineNumber") = 1
        Assert.Equal("second", s("Line"))
        Assert.Equal(6, s("LineLength"))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub SearchSelectsTheFirstMatch()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("S_TEXT") = "one two two"
        s("Search") = "two"
        ' The first of the two matches, at index 4, is found and selected, not the one at 8.
        Assert.Equal(4, s("CursorPosition"))
        Assert.Equal("two", s("Selection"))
        Assert.Equal(Errors.SearchFailure, LastError(Sub() s("Search") = "three"))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ClipboardCopyCutDeleteAndPaste()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("S_TEXT") = "abcdef"
        w.Select(0, 2)
        ' Copy puts "ab" on the clipboard, and the cut replaces it with "cd". That is what the
        ' paste at the end inserts, since Delete leaves the clipboard alone.
        s("CopySelection") = True
        w.Select(2, 2)
        s("CutSelection") = True
        Assert.Equal("abef", w.Text)
        w.Select(3, 1)
        s("DeleteSelection") = True
        Assert.Equal("abe", w.Text)
        w.Select(3, 0)
        s("Paste") = True
        Assert.Equal("abecd", w.Text)
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ReadFileInsertsAtTheCaretAndWritefileWritesTheText()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "middle")
        s("S_TEXT") = "[]"
        s("CursorPosition") = 1
        ' The file's text goes in at the caret, position 1 between the brackets.
        s("ReadFile") = file
        Assert.Equal("[middle]", w.Text)
        s("Writefile") = file
        Assert.Equal("[middle]", IO.File.ReadAllText(file))
        IO.File.Delete(file)
        ' The file was deleted above, so reading it again gives FileOrPathNotFound. A path under a
        ' plain file cannot be written and gives IOOperationNotAllowed.
        Assert.Equal(Errors.FileOrPathNotFound, LastError(Sub() s("ReadFile") = file))
        Assert.Equal(Errors.IOOperationNotAllowed, LastError(Sub() s("Writefile") = file & "/x"))
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub HorizontalAndVerticalScrollMoveTheView()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        s("Multiline") = True
        s("Rows") = 3
        ' Thirty lines, each a number followed by 200 x's, so the three-row field can scroll both
        ' ways.
        s("A_TEXT") = Enumerable.Range(1, 30).Select(Function(i) i & New String("x"c, 200)).ToArray()
        s("CursorPosition") = 0
        s("VerticalScroll") = 10
        Application.DoEvents()
        ' How far the first character has moved from the top left (see PrinterTextBoxAPIHelper).
        Assert.InRange(Math.Abs(w.GetPositionFromCharIndex(0).Y - 1) \ w.Font.Height, 9, 11)
        s("HorizontalScroll") = 2
        Dim near As Integer = Math.Abs(w.GetPositionFromCharIndex(w.GetFirstCharIndexOfCurrentLine()).X - 1)
        s("HorizontalScroll") = 20
        ' Going from 2 to 20 moves the start of the caret's line at least 100 pixels further left,
        ' and at most 20 font heights.
        Assert.InRange(Math.Abs(w.GetPositionFromCharIndex(w.GetFirstCharIndexOfCurrentLine()).X - 1), near + 100, near + 20 * w.Font.Height)
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub TypingLogsKeystrokeEnterLogsReturnAndLeavingLogsDone()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim w = NewString(s)
        CType(w, Control).Focus()
        ' Typing "a" logs KEYSTROKE and the carriage return logs RETURN, one event each.
        Dim seen = Events(Sub() Type(w, "a" & vbCr))
        Assert.Equal({"KEYSTROKE", "RETURN"}, seen.ToArray())
        Dim other As New TextBox()
        w.FindForm().Controls.Add(other)
        ' Moving focus to another control in the same window logs DONE for the field.
        Assert.Contains("DONE", Events(Sub() other.Focus()))
        w.FindForm().Close()
    End Sub

End Class
