''' <summary>
''' The Printer (006), a read-only scrolling text output, driven as the host drives it.
''' </summary>
Public Class PrinterTests

    Private Shared Function NewPrinter(ByRef s As WSystemWidget.WSystemWidget) As WPrinter.WPrinter
        s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(s, top, "PANEL")
        Return CType(StartTests.Create(s, top & "/p", "PRINTER"), WPrinter.WPrinter)
    End Function

    Private Shared Function Lines(ByVal s As WSystemWidget.WSystemWidget) As String()
        ' Reading SETSTRINGARRAY returns the whole buffer.
        Return CType(s("SETSTRINGARRAY"), String())
    End Function

    <Fact>
    Public Sub AppendAddsLinesAndDropsTheOldestPastTheBuffer()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("Rows") = 3
        s("HiddenLines") = 1
        s("APPENDSTRING") = "a"
        Assert.Equal(1, s("CurrentLine"))
        s("APPENDSTRINGARRAY") = New String() {"b", "c", "d", "e"}
        s("AppendText") = New StringOrStringArray("f")
        ' Rows 3 plus HiddenLines 1 makes a buffer of 4 lines. Appending a to f is six lines, so
        ' the oldest two, a and b, are dropped.
        Assert.Equal(New String() {"c", "d", "e", "f"}, Lines(s))
        ' APPENDSTRING reads back the last line appended.
        Assert.Equal("f", s("APPENDSTRING"))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub InsertGoesAboveTheCurrentLineInOrder()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("SETSTRINGARRAY") = New String() {"a", "b", "c"}
        s("CurrentLine") = 2
        s("INSERTSTRINGARRAY") = New String() {"x", "y"}
        s("INSERTSTRING") = "z"
        ' x, y and then z go above b, the current line, in the order given.
        Assert.Equal(New String() {"a", "x", "y", "z", "b", "c"}, Lines(s))
        Assert.Equal(5, s("CurrentLine"))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub SetStringReplacesTheTextWithTheHighlightOn()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("SETSTRINGARRAY") = New String() {"1", "2", "3", "4", "5"}
        s("HighlightCurrent") = True
        s("CurrentLine") = 5
        s("SETSTRING") = "only"
        Assert.Equal(New String() {"only"}, Lines(s))
        Assert.Equal("only", s("SETSTRING"))
        Assert.Equal(1, s("CurrentLine"))
        s("SETSTRING") = ""
        Assert.Empty(Lines(s))
        ' An empty string empties the buffer, and the current line becomes 0.
        Assert.Equal(0, s("CurrentLine"))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub DeleteLinesRemovesFromTheCurrentLine()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("APPENDSTRINGARRAY") = New String() {"a", "b", "c", "d"}
        s("DeleteLines") = 1
        ' After the appends the current line is 1, so one line is deleted starting at "a".
        Assert.Equal(New String() {"b", "c", "d"}, Lines(s))
        s("CurrentLine") = 2
        s("DeleteLines") = 2
        Assert.Equal(New String() {"b"}, Lines(s))
        ' Deleting c and d leaves one line, and the current line falls back to it.
        Assert.Equal(1, s("CurrentLine"))
        WidgetManagement.ClearLastError()
        s("DeleteLines") = 2
        ' Two lines cannot be deleted from a one-line buffer, so ValueOutOfRange is raised.
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ValidLinesShrinksAndHiddenLinesTrimsTheBuffer()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("HighlightCurrent") = True
        s("SETSTRINGARRAY") = New String() {"a", "b", "c", "d", "e"}
        s("CurrentLine") = 5
        s("ValidLines") = 3
        Assert.Equal(New String() {"a", "b", "c"}, Lines(s))
        ' Shrinking to 3 valid lines pulls the current line from 5 back to 3, on "c".
        Assert.Equal("c", s("CURRENTSTRING"))
        s("Rows") = 1
        s("HiddenLines") = 1
        ' Rows 1 plus HiddenLines 1 keeps only the last two lines, and the current line moves from
        ' 3 to 2, still on "c".
        Assert.Equal(New String() {"b", "c"}, Lines(s))
        Assert.Equal(2, s("CurrentLine"))
        Assert.Equal(1, s("HiddenLines"))
        WidgetManagement.ClearLastError()
        s("ValidLines") = 9
        ' ValidLines cannot grow the buffer beyond its 2 lines.
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        s("ValidLines") = 0
        Assert.Empty(Lines(s))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub CurrentTextReadsFromTheCurrentLine()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("SETSTRINGARRAY") = New String() {"a", "b", "c"}
        s("CurrentLine") = 2
        Assert.Equal("b", s("CURRENTSTRING"))
        ' CurrentText runs from the current line to the end of the buffer.
        Assert.Equal(New String() {"b", "c"}, CType(s("CurrentText"), StringOrStringArray).a)
        WidgetManagement.ClearLastError()
        s("CurrentLine") = 0
        ' Lines are counted from 1, so 0 is refused and the current line stays 2.
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(2, s("CurrentLine"))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub HighlightAndLineWrap()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("SETSTRINGARRAY") = Enumerable.Range(1, 60).Select(Function(i) "line " & i).ToArray()
        s("CurrentLine") = 2
        s("HighlightCurrent") = True
        p.Select(p.GetFirstCharIndexFromLine(1), 1)
        Assert.Equal(Color.RoyalBlue, p.SelectionBackColor)
        s("HighlightCurrent") = False
        p.Select(p.GetFirstCharIndexFromLine(1), 1)
        Assert.NotEqual(Color.RoyalBlue, p.SelectionBackColor)
        s("LineWrap") = True
        Assert.True(p.WordWrap)
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub TopLinePutsTheLineAtTheTop()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("AppendText") = New StringOrStringArray(Enumerable.Range(1, 40).Select(Function(i) "l" & i).ToArray())
        For Each line As Integer In {12, 15, 3}
            s("TopLine") = line
            ' DoEvents lets the scroll settle before TopLine is read back.
            Application.DoEvents()
            Assert.Equal(line, s("TopLine"))
        Next
        WidgetManagement.ClearLastError()
        s("TopLine") = 99
        ' 99 is beyond the 40 lines, so ValueOutOfRange is raised.
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub PenBackgroundFontsRowsAndColumns()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("Pen") = Color.Red
        s("Background") = Color.Yellow
        s("FONTS") = "Sans,14"
        s("Rows") = 5
        s("Columns") = 30
        Assert.Equal(Color.Red, p.ForeColor)
        Assert.Equal(Color.Yellow, p.BackColor)
        Assert.Equal(14.0F, p.Font.Size)
        Assert.Equal(5, s("Rows"))
        Assert.Equal(30, s("Columns"))
        p.FindForm().Close()
    End Sub

    <Fact>
    Public Sub AClickMakesTheClickedLineCurrent()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim p = NewPrinter(s)
        s("SETSTRINGARRAY") = New String() {"a", "bb", "ccc"}
        ' The caret is put one character into the third line, at zero-based index 2.
        p.SelectionStart = p.GetFirstCharIndexFromLine(2) + 1
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p, {EventArgs.Empty})
        Assert.Equal(3, s("CurrentLine"))
        p.FindForm().Close()
    End Sub

End Class
