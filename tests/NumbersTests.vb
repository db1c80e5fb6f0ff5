Imports System.Reflection

''' <summary>
''' Keypad (010) and Number (018), which share one number engine, driven through the system widget.
''' </summary>
Public Class NumbersTests

    ''' <summary>
    ''' Tests loop over both kinds, so every rule is checked for the keypad and for the number
    ''' widget.
    ''' </summary>
    Private Shared ReadOnly Parts() As String = {"KEYPAD", "NUMBER"}

    ''' <summary>
    ''' A panel with one widget of the given kind in it; the widget is selected in s.
    ''' </summary>
    Private Shared Function Make(ByVal s As WSystemWidget.WSystemWidget, ByVal expression As String) As Control
        Dim top As String = StartTests.Unique("n")
        StartTests.Create(s, top, "PANEL")
        Return StartTests.Create(s, top & "/w", expression)
    End Function

    Private Shared Function Events(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        ' Only the part after the first slash is kept, so top/num becomes num and the expected
        ' lists can be written without the unique prefix.
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(w.Substring(w.IndexOf("/"c) + 1) & " " & e)
        AddHandler WidgetManagement.EventLogged, handler
        Try
            action()
            ' DoEvents runs inside the Try, so events posted to the message queue during the
            ' action are logged before the handler is removed.
            Application.DoEvents()
        Finally
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
        Return seen
    End Function

    Private Shared Function Key(ByVal pad As Control, ByVal name As String) As Button
        ' Searches nested controls too and takes the first match; an unknown key name fails on the
        ' index.
        Return CType(pad.Controls.Find(name, True)(0), Button)
    End Function

    <Fact>
    Public Sub EachFormatShowsTheNumberInItsOwnDigits()
        For Each part As String In Parts
            Dim s = StartTests.NewSystem()
            Dim w As Control = Make(s, part)
            s("Format") = "HEX"
            s("NVALUE") = 26.0
            ' 26 shows as 1A in hex, 11010 in binary and 32 in octal.
            Assert.Equal("1A", s("SVALUE"))
            s("Format") = "BINARY"
            Assert.Equal("11010", s("SVALUE"))
            s("Format") = "OCTAL"
            Assert.Equal("32", s("SVALUE"))
            ' These formats are unsigned 32-bit, so values past the signed maximum are valid.
            s("NVALUE") = 3000000000.0
            ' 3000000000 is above the signed 32-bit maximum 2147483647 yet stays valid, and it
            ' shows in octal as 26264057000.
            Assert.Equal("26264057000", s("SVALUE"))
            Assert.Equal(3000000000.0, s("NVALUE"))
            Assert.Equal("ValidNumber", s("ErrorState").ToString())
            s("NVALUE") = 26.0
            s("Format") = "LONG INTEGER"
            s("FormatLength") = 5
            ' LONG INTEGER pads with zeros to FormatLength, so 26 becomes "00026".
            Assert.Equal("00026", s("SVALUE"))
            s("Format") = "REAL"
            s("NVALUE") = -0.0125
            ' REAL with FormatLength still 5 gives exponent form with a short mantissa and
            ' exponent: -0.0125 becomes "-1.25E-2".
            Assert.Equal("-1.25E-2", s("SVALUE"))
            s("FormatLength") = 0
            s("RealResolution") = 3
            s("RealNotation") = "FIXED"
            ' FIXED notation with resolution 3 shows -0.0125 rounded to three decimals.
            Assert.Equal("-0.013", s("SVALUE"))
            Assert.Equal("ValidNumber", s("ErrorState").ToString())
            WidgetManagement.ClearLastError()
            s("Format") = "ROMAN"
            Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
            ' An unknown format is refused with InvalidValue, and the previous format stays.
            Assert.Equal("REAL", s("Format"))
            s("NVALUE") = 100000.0
            WidgetManagement.ClearLastError()
            s("Format") = "SHORT INTEGER"
            ' A format change is checked against the current value, so 100000 blocks SHORT
            ' INTEGER.
            Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
            w.FindForm().Close()
        Next
    End Sub

    <Fact>
    Public Sub ValuesReadBackAndTheLastGoodOneSurvivesABadEntry()
        Dim s = StartTests.NewSystem()
        Dim w As Control = Make(s, "NUMBER")
        s("Format") = "INTEGER"
        s("Maximum") = 100.0
        s("SVALUE") = "42"
        Assert.Equal(42.0, s("NVALUE"))
        Assert.Equal(42, CType(s("Value"), Number).i32)
        Assert.Equal(2, s("TextLength"))
        w.Text = "420"
        ' Text typed past the maximum is kept on screen and flagged InvalidNumber, while
        ' LastGoodValue still holds 42.
        Assert.Equal("InvalidNumber", s("ErrorState").ToString())
        Assert.Equal("420", s("SVALUE"))
        Assert.Equal(42.0, CType(s("LastGoodValue"), Number).d)
        WidgetManagement.ClearLastError()
        ' Unlike typing, a bad value written through SVALUE is refused with InvalidValue.
        s("SVALUE") = "x"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub AFreshWidgetTakesAnyRealNumber()
        For Each part As String In Parts
            Dim s = StartTests.NewSystem()
            Dim w As Control = Make(s, part)
            WidgetManagement.ClearLastError()
            s("SVALUE") = "42"
            Assert.Equal(Errors.Success, WidgetManagement.GetLastError())
            Assert.Equal(42.0, s("NVALUE"))
            ' A fresh widget starts in the REAL format.
            Assert.Equal("REAL", s("Format"))
            w.FindForm().Close()
        Next
    End Sub

    <Fact>
    Public Sub RangeRefusesValuesOutsideItAndIncrementSnaps()
        For Each part As String In Parts
            Dim s = StartTests.NewSystem()
            Dim w As Control = Make(s, part)
            s("Format") = "SHORT INTEGER"
            s("Maximum") = 100.0
            s("Minimum") = 10.0
            WidgetManagement.ClearLastError()
            s("Minimum") = 100.0
            ' A minimum equal to the maximum is refused, so the range must stay strictly ordered.
            Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
            s("Maximum") = 40000.0
            ' Maximum 40000 was refused as well, so both bounds keep their earlier values.
            Assert.Equal(10.0, s("Minimum"))
            Assert.Equal(100.0, s("Maximum"))
            s("NVALUE") = 43.0
            WidgetManagement.ClearLastError()
            s("NVALUE") = 101.0
            Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
            ' An out-of-range write leaves the previous value, 43, in place.
            Assert.Equal(43.0, s("NVALUE"))
            s("Increment") = 5
            ' 43 lies between the steps 40 and 45 and is expected to land on 45.
            Assert.Equal("45", s("SVALUE"))
            w.FindForm().Close()
        Next
    End Sub

    <Fact>
    Public Sub TypingKeepsOnlyTheCharactersOfTheType()
        Dim s = StartTests.NewSystem()
        Dim w As Control = Make(s, "NUMBER")
        ' Raises a key press and returns its arguments, so the test can see whether the key was
        ' rejected (Handled) or rewritten (KeyChar).
        Dim press = Function(c As Char) As KeyPressEventArgs
                        Dim e As New KeyPressEventArgs(c)
                        Raise(w, "OnKeyPress", e)
                        Return e
                    End Function
        s("Format") = "HEX"
        Assert.True(press("g"c).Handled)
        ' HEX rejects "g" and turns "a" into "A"; REAL below likewise turns "e" into the exponent
        ' "E".
        Assert.Equal("A"c, press("a"c).KeyChar)
        s("Format") = "BINARY"
        Assert.True(press("2"c).Handled)
        Assert.False(press("1"c).Handled)
        s("Format") = "REAL"
        Assert.Equal("E"c, press("e"c).KeyChar)
        Assert.True(press("x"c).Handled)
        s("RealNotation") = "FIXED"
        ' FIXED notation rejects the exponent letter, and REAL rejects the comma.
        Assert.True(press("E"c).Handled)
        Assert.True(press(","c).Handled)
        w.FindForm().Close()
    End Sub

    <Fact>
    Public Sub EventsTellKeystrokeInvalidNumberReturnAndDone()
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("n")
        StartTests.Create(s, top, "PANEL")
        Dim pad As Control = StartTests.Create(s, top & "/pad", "KEYPAD")
        ' These writes go to the keypad, selected since its creation; the next Create selects num
        ' for the two writes after it.
        s("Format") = "INTEGER"
        s("Maximum") = 100.0
        s("CheckForDone") = True
        Dim num As Control = StartTests.Create(s, top & "/num", "NUMBER")
        s("Format") = "INTEGER"
        s("CheckForDone") = True
        ' Events left over from creation are run off before recording starts, so they do not land
        ' in the list.
        Application.DoEvents()
        ' "12" and "7" each log KEYSTROKE. "1-" logs only INVALID NUMBER, and Return logs RETURN.
        Assert.Equal({"num KEYSTROKE", "num INVALID NUMBER", "num KEYSTROKE", "num RETURN"}, Events(
            Sub()
                num.Text = "12"
                num.Text = "1-"
                num.Text = "7"
                Raise(num, "OnKeyDown", New KeyEventArgs(Keys.Return))
            End Sub))
        ' num takes the focus first, so that selecting the pad makes num report DONE at the start
        ' of the next list.
        num.Select()
        Application.DoEvents()
        ' 5 and 55 log KEYSTROKE, and 555 exceeds the maximum of 100, so it logs INVALID NUMBER.
        ' Left logs nothing, and Delete back to 55 logs KEYSTROKE. Enter gives RETURN, and losing
        ' the focus to num gives DONE.
        Assert.Equal({"num DONE", "pad KEYSTROKE", "pad KEYSTROKE", "pad INVALID NUMBER", "pad KEYSTROKE", "pad RETURN", "pad DONE"}, Events(
            Sub()
                pad.Select()
                For Each k As String In {"Key5", "Key5", "Key5", "KeyLeft", "KeyDelete", "KeyEnter"}
                    Key(pad, k).PerformClick()
                Next
                num.Select()
            End Sub))
        pad.FindForm().Close()
    End Sub

    <Fact>
    Public Sub PenBackgroundBorderFontsAndColumns()
        For Each part As String In Parts
            Dim s = StartTests.NewSystem()
            Dim w As Control = Make(s, part)
            s("Pen") = Color.Red
            s("Background") = Color.Blue
            Assert.Equal(Color.Red, s("Pen"))
            Assert.Equal(Color.Blue, w.BackColor)
            s("Border") = False
            Assert.Equal(False, s("Border"))
            s("Border") = True
            Assert.Equal(True, s("Border"))
            s("FONTS") = "Sans, 12, bold"
            Assert.True(w.Font.Bold)
            ' The font text is normalised: spaces are dropped and the style is uppercased.
            Assert.Equal("Sans,12,BOLD", s("FONTS"))
            s("Columns") = 10
            Assert.Equal(10, s("Columns"))
            w.FindForm().Close()
        Next
    End Sub

    <Fact>
    Public Sub KeypadKeysTypeEditAndFollowTheFormat()
        Dim s = StartTests.NewSystem()
        Dim pad As Control = Make(s, "KEYPAD")
        s("Format") = "INTEGER"
        ' INTEGER disables the letter keys and keeps minus; HEX below enables the letters but
        ' disables minus and the decimal point.
        Assert.False(Key(pad, "KeyA").Enabled)
        Assert.True(Key(pad, "KeyMinus").Enabled)
        s("Format") = "HEX"
        Assert.True(Key(pad, "KeyF").Enabled)
        Assert.False(Key(pad, "KeyMinus").Enabled)
        Assert.False(Key(pad, "KeyDecimal").Enabled)
        s("NVALUE") = 26.0
        For Each k As String In {"KeyLeft", "KeyLeft", "KeyDelete", "KeyRight", "KeyB", "KeyLeft", "KeyC", "KeyLeft", "KeyClear"}
            Key(pad, k).PerformClick()
        Next
        ' The keys edit at the caret rather than only appending, and this run of moves, deletions
        ' and insertions leaves just "A".
        Assert.Equal("A", s("SVALUE"))
        s("Format") = "REAL"
        For Each k As String In {"KeyLeft", "KeyLeft", "KeyLeft", "KeyClear", "Key1", "KeyDecimal", "Key0", "Key5", "KeyE", "KeyMinus", "Key2"}
            Key(pad, k).PerformClick()
        Next
        ' The typed text "1.05E-2" is 0.0105, and editing by keys marks the value as modified.
        Assert.Equal(0.0105, s("NVALUE"))
        Assert.Equal(True, s("Modified"))
        s("MaximumLength") = 8
        Key(pad, "Key3").PerformClick()
        Key(pad, "Key3").PerformClick()
        ' "1.05E-2" has 7 characters, so with MaximumLength 8 the first "3" fits and the second is
        ' refused.
        Assert.Equal("1.05E-23", s("SVALUE"))
        Key(pad, "KeyInsert").PerformClick()
        ' After a press, the Insert key's look reflects the editing mode through its FlatStyle.
        Assert.Equal(FlatStyle.Standard, Key(pad, "KeyInsert").FlatStyle)
        s("KeyBackground") = Color.Yellow
        s("KeyPen") = Color.Green
        Assert.Equal(Color.Yellow, Key(pad, "Key7").BackColor)
        Assert.Equal(Color.Green, Key(pad, "KeyEnter").ForeColor)
        s("Focus") = True
        Assert.True(pad.FindForm().Visible)
        s("Focus") = False
        ' Focus shows and hides the keypad's window.
        Assert.False(pad.FindForm().Visible)
        pad.FindForm().Close()
    End Sub

End Class
