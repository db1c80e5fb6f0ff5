''' <summary>
''' 015 WClock: clock types, display attributes, the alarm and the count-down/count-up timer.
''' </summary>
Public Class WClockTests

    ''' <summary>
    ''' Every access goes through SyncLock on this list, so Logged and Count never read and write it
    ''' at the same time.
    ''' </summary>
    Private ReadOnly m_events As New List(Of String)

    ''' <summary>
    ''' Handler for WidgetManagement.EventLogged. Only the event name is kept, so Count can tell
    ''' ALARM from TIMER whatever widget or number raised it.
    ''' </summary>
    Private Sub Logged(ByVal widgetName As String, ByVal eventNo As Integer, ByVal eventName As String)
        SyncLock m_events
            m_events.Add(eventName)
        End SyncLock
    End Sub

    Private Function Count(ByVal name As String) As Integer
        SyncLock m_events
            ' Counts exact, case-sensitive matches. Tests use it once to stop waiting, then again
            ' after an extra pause to prove an event fired only once.
            Return m_events.Where(Function(e) e = name).Count()
        End SyncLock
    End Function

    ''' <summary>
    ''' Each call builds a fresh system widget and a uniquely named PANEL, so clocks from different
    ''' tests never share a parent. The CLOCK is created at path top &amp; "/c".
    ''' </summary>
    Private Shared Function NewClock() As WClock.WClock
        Dim sys As WSystemWidget.WSystemWidget = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("w")
        StartTests.Create(sys, top, "PANEL")
        Dim c As WClock.WClock = CType(StartTests.Create(sys, top & "/c", "CLOCK"), WClock.WClock)
        ' The render test counts pixels, so its thresholds, such as more than 5000 face pixels,
        ' depend on this 150 by 180 size.
        c.Attribute("Width") = 150
        c.Attribute("Height") = 180
        Return c
    End Function

    ''' <summary>
    ''' Pumps messages while the clock's own timer ticks, until the test holds or the time is up.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal test As Func(Of Boolean), ByVal milliseconds As Integer)
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        ' The test is checked before each pump, so a condition that is already true returns at
        ' once. Passing Function() False turns the call into a plain pause of the full duration.
        While Not test() AndAlso sw.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            ' Sleeping 20 ms between pumps keeps the loop from spinning. The deadline is checked
            ' only once per round, so the wait can overrun by about one round.
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Readout(ByVal c As Control) As Label
        ' Takes the first Label child as the text readout, so these tests depend on the readout
        ' being the clock's first Label.
        Return c.Controls.OfType(Of Label)().First()
    End Function

    Private Shared Function Render(ByVal c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        ' Captures the control as currently drawn. The caller receives the new bitmap.
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    ''' <summary>
    ''' Calls GetPixel on every pixel, so a 150 by 180 render costs 27000 calls. The counts are
    ''' compared with coarse thresholds, not exact values.
    ''' </summary>
    Private Shared Function Pixels(ByVal b As Bitmap, ByVal test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                If test(b.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub TypeShowsFaceReadoutOrBoth()
        Dim c As WClock.WClock = NewClock()
        ' Disposing the hosting form at the end of the Using block also disposes the clock it
        ' contains.
        Using c.FindForm()
            c.Attribute("Type") = WClock.WClock.ClockType.Analog
            ' Analog hides the readout. Digital and Timer fill the control with it, and Mixed
            ' docks it at the bottom.
            Assert.False(Readout(c).Visible)
            c.Attribute("Type") = WClock.WClock.ClockType.Digital
            Assert.True(Readout(c).Visible)
            Assert.Equal(DockStyle.Fill, Readout(c).Dock)
            c.Attribute("Type") = WClock.WClock.ClockType.Mixed
            Assert.Equal(DockStyle.Bottom, Readout(c).Dock)
            c.Attribute("Type") = WClock.WClock.ClockType.Timer
            Assert.Equal(DockStyle.Fill, Readout(c).Dock)
            Assert.Equal(WClock.WClock.ClockType.Timer, c.Attribute("Type"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadoutFormatFaceColoursAppearanceAndFont()
        Dim c As WClock.WClock = NewClock()
        Using c.FindForm()
            c.Attribute("Type") = WClock.WClock.ClockType.Digital
            c.Attribute("MilitaryTime") = True
            c.Attribute("Width") = 151
            ' With MilitaryTime the text is exactly two digits each for hours, minutes and
            ' seconds, e.g. 14:05:09.
            Assert.Matches("^\d\d:\d\d:\d\d$", Readout(c).Text)
            c.Attribute("MilitaryTime") = False
            c.Attribute("SecondsVisible") = False
            c.Attribute("Width") = 150
            ' With twelve-hour time and no seconds, the regex accepts any non-space suffix after
            ' the minutes, so the suffix text is not pinned.
            Assert.Matches("^\d\d:\d\d \S+$", Readout(c).Text)

            ' The shaded face is filled with FacePen; the legacy face is not.
            c.Attribute("Type") = WClock.WClock.ClockType.Analog
            c.Attribute("FacePen") = Color.FromArgb(0, 0, 255)
            c.Attribute("Pen") = Color.FromArgb(255, 0, 0)
            ' Pen reaches the readout's ForeColor even while Analog keeps the readout hidden.
            Assert.Equal(Color.FromArgb(255, 0, 0), Readout(c).ForeColor)
            Dim face As Bitmap = Render(c)
            ' Over 5000 mostly blue pixels mark the filled face, and over 50 strongly red pixels
            ' show the Pen colour drawn on it.
            Assert.True(Pixels(face, Function(p) p.B > 150 AndAlso p.R < 100 AndAlso p.G < 100) > 5000)
            Assert.True(Pixels(face, Function(p) p.R > 200 AndAlso p.G < 50 AndAlso p.B < 50) > 50)
            c.Attribute("Appearance") = WidgetControl.Appearance.Legacy
            ' After the switch to Legacy, fewer than 100 blue pixels may remain.
            Assert.True(Pixels(Render(c), Function(p) p.B > 150 AndAlso p.R < 100 AndAlso p.G < 100) < 100)

            c.Attribute("FONTS") = "Sans,16"
            Assert.Equal("Sans,16", c.Attribute("FONTS"))
            ' FONTS reads back exactly as written, and the readout takes the 16-point size.
            Assert.Equal(16.0F, Readout(c).Font.SizeInPoints)
        End Using
    End Sub

    <Fact>
    Public Sub AlarmLogsOnceAndZeroOrBadTextDoNotArm()
        ' The handler is attached before the clock exists and removed in Finally, so a failed
        ' assertion cannot leave it on the shared EventLogged event.
        AddHandler WidgetManagement.EventLogged, AddressOf Logged
        Dim c As WClock.WClock = NewClock()
        Try
            Using c.FindForm()
                ' The alarm is set to the current second. The 2.5 s wait gives the clock's own
                ' timer time to reach it.
                c.Attribute("AlarmTime") = Now.ToString("HH:mm:ss")
                WaitFor(Function() Count("ALARM") > 0, 2500)
                ' A further 1.2 s pause must bring no second ALARM. AlarmTime reads back empty
                ' once the alarm has fired.
                WaitFor(Function() False, 1200)
                Assert.Equal(1, Count("ALARM"))
                Assert.Equal("", c.Attribute("AlarmTime"))

                c.Attribute("AlarmTime") = "23:59:58"
                ' Writing "0" over the armed 23:59:58 alarm leaves AlarmTime empty.
                c.Attribute("AlarmTime") = "0"
                Assert.Equal("", c.Attribute("AlarmTime"))
                ' The error is cleared first, so the InvalidValue read next can only come from the
                ' bad text.
                WidgetManagement.ClearLastError()
                c.Attribute("AlarmTime") = "not a time"
                Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
                Assert.Equal("", c.Attribute("AlarmTime"))
                WidgetManagement.ClearLastError()
            End Using
        Finally
            RemoveHandler WidgetManagement.EventLogged, AddressOf Logged
        End Try
    End Sub

    <Fact>
    Public Sub TimerCountsToItsEndLogsTimerAndStops()
        AddHandler WidgetManagement.EventLogged, AddressOf Logged
        Dim c As WClock.WClock = NewClock()
        Try
            Using c.FindForm()
                c.Attribute("Type") = WClock.WClock.ClockType.Timer
                c.Attribute("TimerUpdate") = 500
                c.Attribute("TimerDirection") = WClock.WClock.ClockTimerDirection.Down
                ' The readout format is hh:mm:ss:fff, so this 1700 shows as 00:00:01:700 further
                ' down; counting down from it ends at 00:00:00:000.
                c.Attribute("TimerValue") = 1700L
                c.Attribute("TimerState") = WClock.WClock.ClockTimerState.Running
                WaitFor(Function() Count("TIMER") > 0, 4000)
                ' The extra 1.1 s must bring no second TIMER. The timer must then be Stopped at
                ' zero.
                WaitFor(Function() False, 1100)
                Assert.Equal(1, Count("TIMER"))
                Assert.Equal(WClock.WClock.ClockTimerState.Stopped, c.Attribute("TimerState"))
                Assert.Equal("00:00:00:000", Readout(c).Text)

                ' Counting up ends on TimerValue; with TimerRepeat it starts over and runs on.
                c.Attribute("TimerDirection") = WClock.WClock.ClockTimerDirection.Up
                c.Attribute("TimerRepeat") = True
                c.Attribute("TimerState") = WClock.WClock.ClockTimerState.Running
                ' Count > 1 waits for the second TIMER. Because TimerRepeat is on, the state stays
                ' Running afterwards.
                WaitFor(Function() Count("TIMER") > 1, 4000)
                Assert.Equal(WClock.WClock.ClockTimerState.Running, c.Attribute("TimerState"))
                Assert.Equal("00:00:01:700", Readout(c).Text)
                c.Attribute("TimerState") = WClock.WClock.ClockTimerState.Reset
                ' After Reset the readout may take up to 1.5 s to show zero.
                WaitFor(Function() Readout(c).Text = "00:00:00:000", 1500)
                Assert.Equal("00:00:00:000", Readout(c).Text)

                WidgetManagement.ClearLastError()
                ' Zero is rejected with InvalidValue, and the earlier 500 is kept.
                c.Attribute("TimerUpdate") = 0
                Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
                Assert.Equal(500, c.Attribute("TimerUpdate"))
                WidgetManagement.ClearLastError()
            End Using
        Finally
            RemoveHandler WidgetManagement.EventLogged, AddressOf Logged
        End Try
    End Sub

End Class
