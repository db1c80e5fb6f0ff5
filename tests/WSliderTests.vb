Imports System.Reflection
Imports WSlider

''' <summary>
''' 014 WSlider: value by thumb, track and arrows, auto-repeat and direct move, events, layout and
''' format attributes, colours and fonts.
''' </summary>
Public Class WSliderTests

    ''' <summary>
    ''' Event names from the shared EventLogged event collect here, and Logged adds them under a
    ''' lock on the list itself.
    ''' </summary>
    Private ReadOnly m_events As New List(Of String)

    Private Sub Logged(ByVal widgetName As String, ByVal eventNo As Integer, ByVal eventName As String)
        SyncLock m_events
            m_events.Add(eventName)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Mouse invokes the protected Control method OnMouse plus Down, Up or Move by reflection, with
    ''' the left button at (x, y), so the slider's own mouse handling runs without real input.
    ''' </summary>
    Private Shared Sub Mouse(ByVal c As Control, ByVal what As String, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod("OnMouse" & what, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Shared Sub Click(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
        Mouse(c, "Down", x, y)
        Mouse(c, "Up", x, y)
    End Sub

    ''' <summary>
    ''' A horizontal 300 x 60 slider from 0 to 100 set to 50, as the host makes it.
    ''' </summary>
    Private Shared Function NewSlider() As WSlider.WSlider
        Dim sys As WSystemWidget.WSystemWidget = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(sys, top, "PANEL")
        Dim s As WSlider.WSlider = CType(StartTests.Create(sys, top & "/s", "SLIDER"), WSlider.WSlider)
        s.Attribute("Orientation") = WSlider.WSlider.SliderOrientation.Horizontal
        s.Attribute("Width") = 300
        s.Attribute("Height") = 60
        s.Attribute("Value") = 50.0
        Return s
    End Function

    ''' <summary>
    ''' Where the buttons start with ShowLimits on: 4 px plus the two-font-height limit box.
    ''' </summary>
    Private Shared Function Offset(ByVal s As Control) As Integer
        Return 4 + s.Font.Height * 2
    End Function

    Private Shared Function Render(ByVal c As Control) As Bitmap
        ' DrawToBitmap paints the control at its full size into a new bitmap, so pixel checks work
        ' without a visible window.
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    ''' <summary>
    ''' SamePixels reads every pixel of a from b at the same point; the callers always compare two
    ''' renders of the same control at the same size.
    ''' </summary>
    Private Shared Function SamePixels(ByVal a As Bitmap, ByVal b As Bitmap) As Boolean
        For x As Integer = 0 To a.Width - 1
            For y As Integer = 0 To a.Height - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    <Fact>
    Public Sub ArrowsStepTrackPagesAndThumbDragsWithinTheLimits()
        Dim s As WSlider.WSlider = NewSlider()
        Using s.FindForm()
            Dim off As Integer = Offset(s)
            ' 300 - off - 15 is 15 pixels inside the increment button on the right, and off + 15
            ' is 15 pixels inside the decrement button, so one click gives 51 and two give 49.
            Click(s, 300 - off - 15, 30)
            Assert.Equal(51.0, s.Attribute("Value"))
            Click(s, off + 15, 30)
            Click(s, off + 15, 30)
            Assert.Equal(49.0, s.Attribute("Value"))
            s.Attribute("MajorIncrement") = 20.0
            ' At 32 pixels from a button's outer edge the click lands just past a 30-pixel button,
            ' in the track, so it pages by MajorIncrement: 49 to 69 and back to 49.
            Click(s, 300 - off - 32, 30)
            Assert.Equal(69.0, s.Attribute("Value"))
            Click(s, off + 32, 30)
            Assert.Equal(49.0, s.Attribute("Value"))

            ' The thumb's centre follows the cursor: x = track start + (value - min) * ratio + FH.
            Dim fh As Integer = s.Font.Height
            ' The usable track runs from off + 30 to 300 - off - 30, less one font height at each
            ' end, spread over 100 units; with off = 30 and fh = 13 that is 154 / 100 = 1.54
            ' pixels a unit, and thumbX for 49 is CInt(60 + 75.46 + 13) = 148.
            Dim ratio As Double = (300 - 2 * (off + 30) - 2 * fh) / 100.0
            Dim thumbX As Integer = CInt(off + 30 + 49 * ratio + fh)
            Mouse(s, "Down", thumbX, 30)
            Mouse(s, "Move", CInt(off + 30 + 25 * ratio + fh), 30)
            ' The range of 24 to 26 allows for rounding between pixels and values.
            Assert.InRange(CDbl(s.Attribute("Value")), 24.0, 26.0)
            ' Dragging past either end clamps at Maximum and Minimum, and the value stays at 0
            ' after the release.
            Mouse(s, "Move", 299, 30)
            Assert.Equal(100.0, s.Attribute("Value"))
            Mouse(s, "Move", 0, 30)
            Mouse(s, "Up", 0, 30)
            Assert.Equal(0.0, s.Attribute("Value"))
        End Using
    End Sub

    <Fact>
    Public Sub AutoRepeatKeepsSteppingAndDirectMoveJumpsOnBothScales()
        ' Configuration's delays are saved, shortened so the test runs quickly, and restored in
        ' Finally so later tests see the original values.
        Dim initial As Integer = Configuration.InitialDelay, repeat As Integer = Configuration.RepeatDelay
        Configuration.InitialDelay = 100
        Configuration.RepeatDelay = 20
        Try
            Dim s As WSlider.WSlider = NewSlider()
            Using s.FindForm()
                Dim off As Integer = Offset(s)
                s.Attribute("AutoRepeat") = True
                Mouse(s, "Down", 300 - off - 15, 30)
                Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
                ' DoEvents lets queued messages be handled while the test waits 600 ms with the
                ' button held, giving the auto-repeat time to keep stepping.
                While sw.ElapsedMilliseconds < 600
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                Mouse(s, "Up", 300 - off - 15, 30)
                Dim reached As Double = CDbl(s.Attribute("Value"))
                ' With a 100 ms first delay and 20 ms repeats, 600 ms allows many steps; the test
                ' only asks for more than three beyond 50, which leaves slack for a slow machine.
                Assert.True(reached > 53.0, "repeat gave " & reached)
                ' Waiting another 150 ms, longer than the first delay, with messages pumped checks
                ' that releasing the button stopped the repeat.
                Application.DoEvents()
                Threading.Thread.Sleep(150)
                Application.DoEvents()
                Assert.Equal(reached, s.Attribute("Value"))

                ' A click in the track jumps to the value under the cursor rather than paging.
                s.Attribute("AutoRepeat") = False
                s.Attribute("DirectMove") = True
                Dim fh As Integer = s.Font.Height
                Dim trackX As Integer = off + 30, trackW As Integer = 300 - 2 * (off + 30)
                ' One quarter along the usable track maps to about 25 when DirectMove makes a
                ' track click jump instead of page.
                Click(s, CInt(trackX + fh + (trackW - 2 * fh) * 0.25), 30)
                Assert.InRange(CDbl(s.Attribute("Value")), 24.0, 26.0)
                ' Minimum is made positive before Logarithmic is switched on; on 1 to 10000, three
                ' quarters of the track is 10 to the power 0.75 × 4 = 3, that is 1000.
                s.Attribute("Minimum") = 1.0
                s.Attribute("Maximum") = 10000.0
                s.Attribute("Logarithmic") = True
                Click(s, CInt(trackX + fh + (trackW - 2 * fh) * 0.75), 30)
                Assert.InRange(CDbl(s.Attribute("Value")), 900.0, 1100.0)
            End Using
        Finally
            Configuration.InitialDelay = initial
            Configuration.RepeatDelay = repeat
        End Try
    End Sub

    <Fact>
    Public Sub DragLogsChangedOnEachMoveAndDoneOnRelease()
        ' The RemoveHandler in Finally builds a new delegate with AddressOf Logged, which still
        ' removes this one because both point to the same method on the same instance.
        AddHandler WidgetManagement.EventLogged, AddressOf Logged
        Try
            Dim s As WSlider.WSlider = NewSlider()
            Using s.FindForm()
                Dim off As Integer = Offset(s), fh As Integer = s.Font.Height
                Dim ratio As Double = (300 - 2 * (off + 30) - 2 * fh) / 100.0
                Dim thumbX As Integer = CInt(off + 30 + 50 * ratio + fh)
                ' The list is cleared after the slider is built, so only the drag's events are
                ' counted.
                m_events.Clear()
                Mouse(s, "Down", thumbX, 30)
                Mouse(s, "Move", thumbX + 10, 30)
                Mouse(s, "Move", thumbX + 20, 30)
                ' Each move logs CHANGED and no DONE comes before the release; the release adds
                ' DONE, and an arrow click then adds a single CHANGED with no DONE after it.
                Assert.Equal(New String() {"CHANGED", "CHANGED"}, m_events.ToArray())
                Mouse(s, "Up", thumbX + 20, 30)
                Assert.Equal("DONE", m_events.Last())
                Assert.Equal(3, m_events.Count)
                Click(s, 300 - off - 15, 30)
                Assert.Equal(New String() {"CHANGED", "CHANGED", "DONE", "CHANGED"}, m_events.ToArray())
            End Using
        Finally
            RemoveHandler WidgetManagement.EventLogged, AddressOf Logged
        End Try
    End Sub

    <Fact>
    Public Sub OrientationLimitsValueFormatAndLogarithmicScale()
        Dim s As WSlider.WSlider = NewSlider()
        Using s.FindForm()
            ' A square 300 by 300 lets the vertical layout reuse the horizontal offsets along y.
            s.Size = New Size(300, 300)
            Dim off As Integer = Offset(s)
            ' Turning the slider lays the buttons out again: the increment button is now at the top.
            s.Attribute("Orientation") = WSlider.WSlider.SliderOrientation.Vertical
            ' x = 150 is the centre across the bar, and off + 15 is inside the increment button,
            ' now at the top.
            Click(s, 150, off + 15)
            Assert.Equal(51.0, s.Attribute("Value"))
            Click(s, 150, 300 - off - 15)
            Assert.Equal(50.0, s.Attribute("Value"))

            ' With the limit boxes gone the buttons sit at the very ends.
            s.Attribute("ShowLimits") = False
            ' Without the limit boxes the decrement button starts at the bottom edge, so 300 - 15
            ' lies inside it and 50 drops to 49.
            Click(s, 150, 300 - 15)
            Assert.Equal(49.0, s.Attribute("Value"))

            s.Attribute("ShowLimits") = True
            ' Each render is compared with the render that has the value shown, to prove that
            ' ShowValue, Exponentialformat and DecimalDigits each change the painting.
            Dim shown As Bitmap = Render(s)
            s.Attribute("ShowValue") = False
            Dim hidden As Bitmap = Render(s)
            Assert.False(SamePixels(shown, hidden))
            s.Attribute("ShowValue") = True
            s.Attribute("Exponentialformat") = True
            Assert.False(SamePixels(shown, Render(s)))
            s.Attribute("Exponentialformat") = False
            s.Attribute("DecimalDigits") = 3S
            Assert.False(SamePixels(shown, Render(s)))

            ' The last error is cleared first, so the check sees only the error from the rejected
            ' 16; DecimalDigits keeps 3.
            WidgetManagement.ClearLastError()
            s.Attribute("DecimalDigits") = 16S
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
            Assert.Equal(3S, s.Attribute("DecimalDigits"))

            ' A scale with Maximum equal to Minimum still paints, in either orientation.
            s.Attribute("Minimum") = 49.0
            s.Attribute("Maximum") = 49.0
            Render(s).Dispose()
            s.Attribute("Orientation") = WSlider.WSlider.SliderOrientation.Horizontal
            Render(s).Dispose()
            s.Attribute("Orientation") = WSlider.WSlider.SliderOrientation.Vertical
            s.Attribute("Maximum") = 100.0
            s.Attribute("Minimum") = 0.0
            ' Turning a linear scale linear again leaves its limits as they are.
            s.Attribute("Logarithmic") = False
            Assert.Equal(0.0, s.Attribute("Minimum"))

            WidgetManagement.ClearLastError()
            ' The error is cleared before both lines, so either line may raise it; the test checks
            ' only that it is LogOfNonPositiveNumber and that Value stays at 49, where the
            ' zero-width range left it.
            s.Attribute("Logarithmic") = True
            s.Attribute("Value") = 0.0
            Assert.Equal(Errors.LogOfNonPositiveNumber, WidgetManagement.GetLastError())
            Assert.Equal(49.0, s.Attribute("Value"))
            ' The shared last error is cleared again so this test's error does not reach later
            ' tests.
            WidgetManagement.ClearLastError()
        End Using
    End Sub

    <Fact>
    Public Sub ColoursBorderFontAndColumns()
        Dim s As WSlider.WSlider = NewSlider()
        Using s.FindForm()
            s.Attribute("Value") = 100.0
            s.Attribute("Border") = False
            s.Attribute("Background") = Color.FromArgb(0, 0, 255)
            s.Attribute("Pen") = Color.FromArgb(255, 0, 0)
            s.Attribute("DisplayBackground") = Color.FromArgb(0, 255, 0)
            Dim off As Integer = Offset(s)
            Dim b As Bitmap = Render(s)
            ' With the border off, the top row at x = 150 shows Background, the point 32 pixels
            ' past the limit box near the top shows Pen, and (10, 30) inside the left limit box
            ' shows DisplayBackground; turning the border on changes row 0.
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), b.GetPixel(150, 1).ToArgb())
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), b.GetPixel(off + 32, 4).ToArgb())
            Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), b.GetPixel(10, 30).ToArgb())
            s.Attribute("Border") = True
            Assert.NotEqual(Color.FromArgb(0, 0, 255).ToArgb(), Render(s).GetPixel(150, 0).ToArgb())

            ' The FONTS string reads back unchanged and sets a 14-point font.
            s.Attribute("FONTS") = "Sans,14"
            Assert.Equal("Sans,14", s.Attribute("FONTS"))
            Assert.Equal(14.0F, s.Font.SizeInPoints)
            s.Attribute("Columns") = 10
            ' Columns sets the width to ten times CustomDrawing.FontWidth of the current font.
            Assert.Equal(10 * CustomDrawing.FontWidth(s, s.Font), s.Width)
            Assert.Equal(10, s.Attribute("Columns"))
        End Using
    End Sub

End Class
