Imports System.Reflection

''' <summary>
''' Separator (002), Label (007) and RadioButton (012), created in a panel and driven through the
''' system widget as the host drives them.
''' </summary>
Friend Module LabelsHost

    ''' <summary>
    ''' A new window holding a panel, and in it one widget per expression, created in order under
    ''' the names p/a, p/b, ...; the last one stays selected.
    ''' </summary>
    Friend Function InPanel(ByRef s As WSystemWidget.WSystemWidget, ByVal ParamArray expressions() As String) As Control()
        ' ByRef hands the caller this system, so its later property writes reach the widgets made
        ' here; each s("...") write acts on whichever widget the system has selected.
        s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        ' The form is moved to a fixed on-screen spot because Screen copies real screen pixels
        ' from where the control actually is.
        StartTests.Create(s, top, "PANEL").FindForm().Location = New Point(50, 50)
        Dim made As New List(Of Control)
        For i As Integer = 0 To expressions.Length - 1
            ' Each name is the top name, a slash and a letter counted up from "a": index 0 gives
            ' "a" and index 2 gives "c". Past 26 expressions the code points run beyond "z" into
            ' "{", "|" and so on.
            made.Add(StartTests.Create(s, top & "/" & ChrW(AscW("a"c) + i), expressions(i)))
        Next
        ' The array keeps the order of the expressions, so element i is the widget named with
        ' letter i.
        Return made.ToArray()
    End Function

    ''' <summary>
    ''' What the screen shows of a control, after pending paints.
    ''' </summary>
    Friend Function Screen(ByVal c As Control) As Bitmap
        ' Five rounds of DoEvents, each with a 40 ms sleep (about 200 ms in all), let queued paint
        ' messages run before the copy. Without them the pixels could predate the repaint that
        ' follows a property change.
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(40)
        Next
        ' The pixels come from the screen rather than from the control's own drawing, so they show
        ' what was really painted. The source corner is the client origin converted to screen
        ' coordinates.
        Dim b As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(b)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        ' The caller owns the returned bitmap and disposes it, as the one-pixel case in the
        ' separator test does directly.
        Return b
    End Function

    ''' <summary>
    ''' Colours are near when the summed absolute red, green and blue differences are below 90;
    ''' alpha is ignored. Red (255,0,0) against (230,20,20) gives 25+20+20=65, which is near.
    ''' Against (200,40,40) it gives 55+40+40=135, which is not. CInt makes each subtraction
    ''' Integer, because Byte minus Byte stays Byte and would overflow when negative.
    ''' </summary>
    Friend Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) + Math.Abs(CInt(a.G) - b.G) + Math.Abs(CInt(a.B) - b.B) < 90
    End Function

    Friend Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        ' Reflection reaches the protected On... method declared on Control. Invoke dispatches to
        ' the widget's override, so its own handling runs as if Windows had delivered the input,
        ' with no real focus or input needed. A misspelt name makes GetMethod return Nothing, and
        ' Invoke then fails.
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

End Module

''' <summary>
''' Separator painting and help behaviour, each test in a fresh window that it closes at the end.
''' </summary>
Public Class SeparatorTests

    <Fact>
    Public Sub BandIsDrawnInPenColourAlongTheOrientationAndRedrawnOnChange()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim sep As Control = InPanel(s, "SEPARATOR")(0)
        s("Width") = 60
        s("Height") = 60
        s("Background") = Color.White
        s("Pen") = Color.Red
        Dim b As Bitmap = Screen(sep)
        ' With the default orientation the band is horizontal through the middle. The centre
        ' (30,30) and a point on the same row near the left edge (5,30) are the pen red, while
        ' (30,5) near the top stays the white background.
        Assert.True(Near(Color.Red, b.GetPixel(30, 30)))
        Assert.True(Near(Color.White, b.GetPixel(30, 5)))
        Assert.True(Near(Color.Red, b.GetPixel(5, 30)))
        ' Orientation 1 makes the band vertical, so the top point of the centre column turns red
        ' and the left point of the centre row turns white. This also shows that the widget
        ' repaints after the change.
        s("Orientation") = 1
        b = Screen(sep)
        Assert.True(Near(Color.Red, b.GetPixel(30, 5)))
        Assert.True(Near(Color.White, b.GetPixel(5, 30)))
        ' A change of pen alone must also trigger a repaint; the centre pixel belongs to the band
        ' in either orientation.
        s("Pen") = Color.Blue
        Assert.True(Near(Color.Blue, Screen(sep).GetPixel(30, 30)))
        ' A separator one pixel across still paints.
        s("Width") = 1
        ' Only the paint matters here, so the bitmap is dropped at once; the call just lets the
        ' one-pixel-wide paint run.
        Screen(sep).Dispose()
        s("Orientation") = 0
        s("Width") = 60
        s("Height") = 1
        ' At a height of one pixel the band must fill the single row 0.
        Assert.True(Near(Color.Blue, Screen(sep).GetPixel(30, 0)))
        sep.FindForm().Close()
    End Sub

    <Fact>
    Public Sub BackgroundFillsAndBorderOutlines()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim sep As Control = InPanel(s, "SEPARATOR")(0)
        s("Width") = 40
        s("Height") = 40
        s("Background") = Color.Lime
        Assert.True(Near(Color.Lime, Screen(sep).GetPixel(0, 0)))
        ' With the border on, the corner (0,0) turns the system border colour while (2,2) is still
        ' lime. The outline is therefore at most two pixels thick and is drawn over the fill.
        s("Border") = True
        Dim b As Bitmap = Screen(sep)
        Assert.True(Near(CustomDrawing.SystemBorderPen.Color, b.GetPixel(0, 0)))
        Assert.True(Near(Color.Lime, b.GetPixel(2, 2)))
        sep.FindForm().Close()
    End Sub

    <Fact>
    Public Sub F1AndRightClickAskTheHelpViewerForTheTopic()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim sep As Control = InPanel(s, "SEPARATOR")(0)
        Dim log As String = IO.Path.GetTempFileName()
        ' The help file is only passed through as a name; each expected log line embeds its full
        ' path.
        Dim file As String = IO.Path.GetTempFileName()
        ' The viewer variable points at a stub script four directories above the build output. The
        ' log variable tells the stub where to write, and the assertion expects one "HELP file
        ' topic" line per request.
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/helpviewer.sh")))
        Environment.SetEnvironmentVariable("HELP_VIEWER_LOG", log)
        s("HelpFile") = file
        s("HelpTopic") = "Bands"
        ' Shift+F1 and a left click must not ask for help. Only the plain F1 and the right click
        ' each add a line, so exactly two identical lines are expected.
        Raise(sep, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Shift))
        Raise(sep, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Raise(sep, "OnKeyDown", New KeyEventArgs(Keys.F1))
        Raise(sep, "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        ' The viewer's lines arrive after the calls return, so the log is polled every 100 ms, for
        ' at most 5 seconds, until two lines are there.
        For i As Integer = 1 To 50
            Threading.Thread.Sleep(100)
            If IO.File.ReadAllLines(log).Length >= 2 Then Exit For
        Next
        ' The extra wait gives an unexpected third line time to appear and fail the equality.
        Threading.Thread.Sleep(300)
        Assert.Equal({"HELP " & file & " Bands", "HELP " & file & " Bands"}, IO.File.ReadAllLines(log))
        Environment.SetEnvironmentVariable("HELP_VIEWER_LOG", Nothing)
        IO.File.Delete(log)
        IO.File.Delete(file)
        sep.FindForm().Close()
    End Sub

End Class

Public Class LabelTests

    <Fact>
    Public Sub ValueAndSvalueShowText()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim l As Control = InPanel(s, "LABEL")(0)
        s("Value") = "Hello"
        Assert.Equal("Hello", l.Text)
        ' Value and SVALUE are two names for the same text; the writes and reads below check both
        ' directions.
        Assert.Equal("Hello", s("SVALUE"))
        s("SVALUE") = "Bye"
        Assert.Equal("Bye", s("Value"))
        l.FindForm().Close()
    End Sub

    <Fact>
    Public Sub NumbersAreShownFormatted()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim l As Control = InPanel(s, "LABEL")(0)
        s("RVALUE") = 1234.5
        ' A real is shown with two decimals.
        Assert.Equal("1234.50", l.Text)
        Assert.Equal(1234.5, s("RVALUE"))
        ' A larger real switches to exponent form with six decimals and a three-digit exponent.
        ' The switch lies somewhere above 1234.5 and at or below 123456.
        s("RVALUE") = 123456.0
        Assert.Equal("1.234560E+005", l.Text)
        s("IVALUE") = 42
        Assert.Equal("42", l.Text)
        Assert.Equal(42, s("IVALUE"))
        s("CVALUE") = New Complex_Number() With {.r = 1.5, .i = -2}
        ' A complex value shows its real and imaginary parts, two decimals each, separated by a
        ' space with the sign kept: (1.5, -2) gives "1.50 -2.00".
        Assert.Equal("1.50 -2.00", l.Text)
        Assert.Equal(-2.0, CType(s("CVALUE"), Complex_Number).i)
        l.FindForm().Close()
    End Sub

    <Fact>
    Public Sub JustificationTakesTokensInAnyOrder()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim l As Label = CType(InPanel(s, "LABEL")(0), Label)
        s("Justification") = "TOP,LEFT"
        Assert.Equal(ContentAlignment.TopLeft, l.TextAlign)
        Assert.Equal("TOP,LEFT", s("Justification"))
        s("Justification") = "RIGHT,BOTTOM"
        ' Tokens are accepted in any order but read back vertical first, so "RIGHT,BOTTOM" reads
        ' as "BOTTOM,RIGHT".
        Assert.Equal("BOTTOM,RIGHT", s("Justification"))
        s("Justification") = "RIGHT"
        ' A lone horizontal token leaves the vertical placement in the middle.
        Assert.Equal(ContentAlignment.MiddleRight, l.TextAlign)
        l.FindForm().Close()
    End Sub

    <Fact>
    Public Sub WordWrapPenBackgroundBorderAndFonts()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim l As Label = CType(InPanel(s, "LABEL")(0), Label)
        Assert.Equal(False, s("WordWrap"))
        s("WordWrap") = True
        Assert.False(l.AutoEllipsis)
        s("Pen") = Color.Red
        s("Background") = Color.Yellow
        Assert.Equal(Color.Red, l.ForeColor)
        Assert.Equal(Color.Yellow, l.BackColor)
        ' Border was never set, so FixedSingle is the label's starting border.
        Assert.Equal(BorderStyle.FixedSingle, l.BorderStyle)
        s("Border") = False
        Assert.Equal(BorderStyle.None, l.BorderStyle)
        s("FONTS") = "Sans,14,BOLD"
        Assert.True(l.Font.Bold)
        ' The font reads back in the same "name,size,style" comma form.
        Assert.Equal("Sans,14,BOLD", s("FONTS"))
        l.FindForm().Close()
    End Sub

    <Fact>
    Public Sub RowsAndColumnsAreSizedFromTheFont()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim l As Control = InPanel(s, "LABEL")(0)
        Dim w As Integer = CustomDrawing.FontWidth(l, l.Font)
        ' A row is the font height plus its external leading.
        Dim h As Integer = CustomDrawing.FontHeight(l, l.Font) + CustomDrawing.FontExternalLeading(l, l.Font)
        ' The default width is 21 character widths, which fits the n+1 rule below with 20 columns.
        ' Columns 10 gives 11 widths and Rows 3 gives 4 row heights: with w=7 the width is 77
        ' pixels.
        Assert.Equal(21 * w, l.Width)
        s("Columns") = 10
        s("Rows") = 3
        Assert.Equal(11 * w, l.Width)
        Assert.Equal(4 * h, l.Height)
        Assert.Equal(10, s("Columns"))
        Assert.Equal(3, s("Rows"))
        s("FONTS") = "Sans,24"
        ' Columns is written again after the font change, and the width is recomputed from the
        ' larger font's character width, so it exceeds the old 11*w.
        s("Columns") = 10
        Assert.True(l.Width > 11 * w)
        l.FindForm().Close()
    End Sub

    <Fact>
    Public Sub AloneInAWindowItDrivesTheWindow()
        Dim s As WSystemWidget.WSystemWidget = StartTests.NewSystem()
        ' Created straight under a top-level name with no panel, the label's form is a WidgetForm,
        ' and window properties written through s land on that form. The title starts as "Label".
        Dim l As Control = StartTests.Create(s, StartTests.Unique("l"), "LABEL")
        Dim f As WidgetForm = CType(l.FindForm(), WidgetForm)
        Assert.Equal("Label", f.Text)
        s("Title") = "Labels"
        Assert.Equal("Labels", f.Text)
        s("Minimizable") = True
        s("Maximizable") = False
        Assert.Equal(False, s("Maximizable"))
        Assert.Equal(True, s("Minimizable"))
        s("Movable") = False
        ' Movable written through s reaches the form's own Movable.
        Assert.False(f.Movable)
        s("Closeable") = True
        Assert.Equal(True, s("Closeable"))
        f.Close()
    End Sub

End Class

Public Class RadioButtonTests

    <Fact>
    Public Sub LabelValueAndSensitive()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        ' The radio button widget must be a CheckBox for this cast to hold.
        Dim r As CheckBox = CType(InPanel(s, "RADIOBUTTON")(0), CheckBox)
        s("Label") = "Option"
        Assert.Equal("Option", s("Label"))
        s("Value") = True
        Assert.True(r.Checked)
        s("Sensitive") = False
        Assert.False(r.Enabled)
        r.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ClickLogsChanged()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim r As Control = InPanel(s, "RADIOBUTTON")(0)
        Dim seen As New List(Of String)
        ' The handler records only the widget name and the event name; its middle argument is
        ' ignored.
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(w & " " & e)
        AddHandler WidgetManagement.EventLogged, handler
        Raise(r, "OnClick", EventArgs.Empty)
        RemoveHandler WidgetManagement.EventLogged, handler
        ' One click logs exactly one CHANGED, under the control's name, and checks the button.
        Assert.Equal(New String() {r.Name & " CHANGED"}, seen.ToArray())
        Assert.Equal(True, s("Value"))
        ' A click on the checked button leaves it checked.
        Raise(r, "OnClick", EventArgs.Empty)
        Assert.Equal(True, s("Value"))
        r.FindForm().Close()
    End Sub

    <Fact>
    Public Sub TabStopLeadsAGroupOfExclusiveButtonsInCreationOrder()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim r() As Control = InPanel(s, "RADIOBUTTON", "RADIOBUTTON", "RADIOBUTTON", "RADIOBUTTON", "RADIOBUTTON")
        Dim b() As CheckBox = r.Cast(Of CheckBox)().ToArray()
        For i As Integer = 0 To 4
            ' TabStop marks group leaders: buttons 0 to 2 form one group led by 0, and buttons 3
            ' and 4 form another led by 3.
            b(i).TabStop = (i = 0 OrElse i = 3)
        Next
        b(0).Checked = True
        b(3).Checked = True
        Raise(b(1), "OnClick", EventArgs.Empty)
        ' Clicking b(1) clears b(0) in its own group and leaves b(3) in the other group alone.
        Assert.Equal({False, True, False, True, False}, b.Select(Function(x) x.Checked).ToArray())
        b(2).Checked = True
        Raise(b(4), "OnClick", EventArgs.Empty)
        ' Setting Checked in code clears the group as well, since b(1) is false here. The click on
        ' b(4) clears only b(3).
        Assert.Equal({False, False, True, False, True}, b.Select(Function(x) x.Checked).ToArray())
        r(0).FindForm().Close()
    End Sub

    <Fact>
    Public Sub PenBackgroundBorderFontsAndColumns()
        Dim s As WSystemWidget.WSystemWidget = Nothing
        Dim r As Control = InPanel(s, "RADIOBUTTON")(0)
        s("Pen") = Color.Red
        s("Background") = Color.Yellow
        Assert.Equal(Color.Red, r.ForeColor)
        Assert.Equal(Color.Yellow, r.BackColor)
        s("Height") = 24
        Dim b As Bitmap = Screen(r)
        ' The border is on by default: the corner shows the border colour while a point inside the
        ' right edge shows the background.
        Assert.True(Near(CustomDrawing.SystemBorderPen.Color, b.GetPixel(0, 0)))
        Assert.True(Near(Color.Yellow, b.GetPixel(r.Width - 3, 2)))
        s("Border") = False
        ' The control is invalidated here, so the check does not depend on the Border write
        ' causing a repaint.
        r.Invalidate()
        Assert.True(Near(Color.Yellow, Screen(r).GetPixel(0, 0)))
        s("FONTS") = "Sans,16"
        Assert.Equal("Sans,16", s("FONTS"))
        s("Columns") = 12
        ' Columns 12 gives 13 character widths, the same n+1 rule as the label.
        Assert.Equal(13 * CustomDrawing.FontWidth(r, r.Font), r.Width)
        Assert.Equal(12, s("Columns"))
        r.FindForm().Close()
    End Sub

End Class
