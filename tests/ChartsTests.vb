Imports System.Reflection

''' <summary>
''' The strip chart (011) and the XY graph (017): each test runs on both, created by name as the
''' system widget creates them, and embedded on a form.
''' </summary>
Public Class ChartsTests

    ''' <summary>
    ''' Each call builds a separate system and a top-level panel under a unique name, so tests never
    ''' share widgets, then creates the chart under "&lt;top&gt;/chart" by its type name. Width and
    ''' Height are set on the system object, and DoEvents lets the resulting layout run before the
    ''' tests read the layout rectangles.
    ''' </summary>
    Private Shared Function Make(ByVal name As String) As IWidget
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("c")
        StartTests.Create(s, top, "PANEL")
        Dim w As IWidget = CType(StartTests.Create(s, top & "/chart", name), IWidget)
        s("Width") = 400
        s("Height") = 300
        Application.DoEvents()
        Return w
    End Function

    ''' <summary>
    ''' The chart must sit on a form: FindForm returns Nothing otherwise, and this line would then
    ''' throw.
    ''' </summary>
    Private Shared Sub Close(ByVal w As IWidget)
        CType(w, Control).FindForm().Close()
    End Sub

    ''' <summary>
    ''' Reads a private instance field by reflection. GetField with these flags does not see private
    ''' fields declared on a base class, and a renamed field returns Nothing, so the GetValue call
    ''' throws and the test fails.
    ''' </summary>
    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>
    ''' Unboxes one of the chart's private layout rectangles, such as m_gridRect, for the geometry
    ''' checks.
    ''' </summary>
    Private Shared Function Rect(ByVal w As IWidget, ByVal name As String) As Rectangle
        Return CType(Field(w, name), Rectangle)
    End Function

    ''' <summary>
    ''' Gives one trace its points: XData and YData on the XY graph, PointLocation and Value on the
    ''' strip chart.
    ''' </summary>
    Private Shared Sub Feed(ByVal w As IWidget, ByVal trace As Integer, ByVal xs() As Single, ByVal ys() As Single)
        ' The trace is selected first, because both branches below write to whichever trace is
        ' current.
        w("CurrentTrace") = trace
        ' Only the XY graph is expected to expose XData, so this attribute tells the two chart
        ' types apart.
        If w.HasAttribute("XData") Then
            w("XData") = xs
            w("YData") = ys
        Else
            ' The strip chart takes one sample at a time: PointLocation is set before each Value
            ' so that the sample lands at its x. ys must be at least as long as xs.
            For i As Integer = 0 To xs.Length - 1
                w("PointLocation") = xs(i)
                w("Value") = ys(i)
            Next
        End If
    End Sub

    Private Shared Sub Scale(ByVal w As IWidget, ByVal axis As Integer, ByVal origin As Double, ByVal range As Double)
        ' Origin and Range apply to the axis selected here. In the default orientation axis 0 is
        ' horizontal: in the grid check, a spacing of 5 over a range of 10 puts a line at half the
        ' grid width. Axis 1 carries the left-side label.
        w("CurrentAxis") = axis
        w("Origin") = origin
        w("Range") = range
    End Sub

    Private Shared Sub Invoke(ByVal w As IWidget, ByVal method As String, ByVal args As EventArgs)
        ' The handler is looked up on Control and invoked on the widget, so virtual dispatch runs
        ' the widget's own override of OnMouseClick or OnKeyDown without any real input.
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(w, New Object() {args})
    End Sub

    ''' <summary>
    ''' Whether the action ends within five seconds.
    ''' </summary>
    Private Shared Function EndsInTime(ByVal action As Threading.ThreadStart) As Boolean
        ' A background thread does not keep the test process alive if the action never returns.
        ' Join gives False after 5000 ms and the thread is left running. The action runs off the
        ' UI thread.
        Dim t As New Threading.Thread(action) With {.IsBackground = True}
        t.Start()
        Return t.Join(5000)
    End Function

    Private Shared Function Render(ByVal w As IWidget) As Bitmap
        Dim c As Control = CType(w, Control)
        Dim b As New Bitmap(c.Width, c.Height)
        ' DrawToBitmap paints the whole control into a bitmap of its own size; the caller disposes
        ' the bitmap.
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    <Theory, InlineData("STRIPCHART"), InlineData("XY GRAPH")>
    Public Sub TracesCountPensLabelsSymbolsAndPoints(ByVal name As String)
        Dim w As IWidget = Make(name)
        w("TraceCount") = 2
        ' With two traces, 3 is out of range: the error is recorded and the current trace reads 1.
        ' Trace numbers start at 1, while m_traces is indexed from 0.
        w("CurrentTrace") = 3
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(1, w("CurrentTrace"))
        w("CurrentTrace") = 2
        w("TracePen") = Color.Red
        w("PointSymbol") = 3S
        ' m_traces(1) is trace 2; the test expects pixel (0, 5) of its point symbol image to be
        ' fully transparent.
        Assert.Equal(0, CType(Field(CType(Field(w, "m_traces"), IList)(1), "m_pointImage"), Bitmap).GetPixel(0, 5).A)
        ' No trace has a label yet, so the legend takes no lines; one label then adds one line
        ' above the grid.
        Assert.Equal(0, CInt(Field(w, "m_traceLines")))
        w("TraceLabel") = "second"
        Assert.Equal(1, CInt(Field(w, "m_traceLines")))
        Assert.True(Rect(w, "m_traceLabelRect").Bottom < Rect(w, "m_gridRect").Top)
        ' A legend cell 11 pixels wide still draws the point symbols and ends. The width goes back
        ' before the check, so that no later paint meets the narrow cell.
        Dim wide As Integer = CInt(w("Width"))
        ' Example: if the control is 400 pixels wide and the label cell is 150, the width becomes
        ' 261. The cell should then be 11 pixels wide, provided it shrinks pixel for pixel with
        ' the control.
        w("Width") = wide - Rect(w, "m_traceLabelRect").Width + 11
        Dim ends As Boolean = EndsInTime(Sub() Render(w).Dispose())
        w("Width") = wide
        Assert.True(ends)
        Feed(w, 2, New Single() {1, 2, 3}, New Single() {4, 5, 6})
        ' The capacity is set below the three points already fed, and ValidPoints is still
        ' expected to read 3.
        w("PointCapacity") = 2L
        Assert.Equal(3, w("ValidPoints"))
        w("ValidPoints") = 2
        Assert.Equal(2, w("ValidPoints"))
        Assert.Equal(Color.Red, w("TracePen"))
        w("CurrentTrace") = 1
        ' Trace 1 was never fed, so it has no valid points.
        Assert.Equal(0, w("ValidPoints"))
        ' Dropping the current trace leaves no current trace, so the pen goes to every trace left.
        w("CurrentTrace") = 2
        w("TraceCount") = 1
        w("TracePen") = Color.Blue
        ' Index 0 is trace 1, the only trace left.
        Assert.Equal(Color.Blue, Field(CType(Field(w, "m_traces"), IList)(0), "m_TracePen"))
        Close(w)
    End Sub

    <Fact>
    Public Sub StripChartValuesAppendAndScrollByAtLeastMinimumScroll()
        Dim w As IWidget = Make("STRIPCHART")
        Scale(w, 0, 0, 10)
        w("MinimumScroll") = 20
        ' Each array attribute carries one value per trace at the current PointLocation. Here
        ' trace 1 gets 0.5 and trace 2 gets 1.5 at x 5; reading them back as integers gives {0,
        ' 2}, which matches rounding half to even.
        w("PointLocation") = 5.0F
        w("RVALUES") = New Double() {0.5, 1.5}
        Assert.Equal(New Integer() {0, 2}, w("IVALUES"))
        w("PointLocation") = 11.0F
        ' x 11 lies past Origin + Range = 10, so the axis scrolls. Moving by 1 would be enough,
        ' but the expected origin of 2 fits a scroll of at least 20 percent of the range of 10.
        w("Values") = New Single() {0.25F}
        Assert.Equal(2.0, w("Origin"))
        w("PointLocation") = 20.0F
        ' x 20 needs an origin of at least 10. That is a scroll of 8 from origin 2, above the
        ' minimum of 2, so the origin becomes exactly 10.
        w("IVALUES") = New Integer() {1}
        Assert.Equal(10.0, w("Origin"))
        ' The newest sample sits at Origin + Range and is still drawn.
        Dim trace As Object = CType(Field(w, "m_traces"), IList)(0)
        ' Trace 1 holds x 5, 11 and 20. With origin 10 and range 10, indexes 1 and 2 fall in the
        ' window, and the sample at 20 sits on its right edge.
        Dim ends As Size = CType(trace.GetType().GetMethod("GetStartEndPoint").Invoke(trace, New Object() {10.0, 10.0}), Size)
        Assert.Equal(New Size(1, 2), ends)
        w("CurrentTrace") = 2
        w("Value") = 7.0F
        ' Values reads the latest value of each trace: trace 1's 1 and trace 2's 7, both at x 20.
        Assert.Equal(New Single() {1.0F, 7.0F}, w("Values"))
        WidgetManagement.ClearLastError()
        ' Trace 2 has only two samples (x 5 and x 20), so 3 is rejected and the count stays at 2.
        w("ValidPoints") = 3
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(2, w("ValidPoints"))
        ' A value that auto-scales a negative range to zero leaves the tick spacing workable.
        Scale(w, 1, 0, -1)
        w("AutoScale") = True
        ' The call runs under EndsInTime, so a tick computation that never ends fails the test
        ' instead of hanging it.
        Assert.True(EndsInTime(Sub() w("Value") = 0.0F))
        Close(w)
    End Sub

    <Fact>
    Public Sub XYGraphDataArraysSharedXAndAutoScale()
        Dim w As IWidget = Make("XY GRAPH")
        w("CurrentAxis") = 0
        w("AutoScale") = True
        ' Auto-scale fits the x axis to the data: the minimum 2 becomes Origin and the spread 9 -
        ' 2 = 7 becomes Range.
        w("IXDATA") = New Integer() {5, 2, 9}
        Assert.Equal(2.0, w("Origin"))
        Assert.Equal(7.0, CDbl(w("Range")), 6)
        w("RYDATA") = New Single() {1.5F, 2.5F, 3.5F}
        ' Reading back as integers gives 1.5 -> 2, 2.5 -> 2 and 3.5 -> 4, which is rounding half
        ' to even.
        Assert.Equal(New Integer() {2, 2, 4}, w("IYDATA"))
        Assert.Equal(3, w("ValidPoints"))
        WidgetManagement.ClearLastError()
        ' ValidPoints is capped by the three points present, so 4 is rejected.
        w("ValidPoints") = 4
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(3, w("ValidPoints"))
        w("SharedX") = True
        w("CurrentTrace") = 2
        ' With SharedX, trace 2 takes its x values from trace 1 ({5, 2, 9}), so its second point
        ' is (2, 8).
        w("YData") = New Single() {7, 8, 9}
        Dim pts As List(Of PointF) = CType(Field(CType(Field(w, "m_traces"), IList)(1), "m_value"), List(Of PointF))
        Assert.Equal(New PointF(2, 8), pts(1))
        ' A zero tick spacing seeds auto-scale with a zero range, where auto tick still ends.
        w("CurrentAxis") = 1
        w("AutoTick") = False
        w("TickSpacing") = 0.0
        w("AutoScale") = True
        w("YData") = New Single() {4, 4, 4}
        Assert.True(EndsInTime(Sub() w("AutoTick") = True))
        Close(w)
    End Sub

    <Theory, InlineData("STRIPCHART"), InlineData("XY GRAPH")>
    Public Sub AxesScaleTickAndLabel(ByVal name As String)
        Dim w As IWidget = Make(name)
        Dim label As MethodInfo = w.GetType().GetMethod("GetTickLabel")
        ' The format enum type is taken from GetTickLabel's second parameter, so the test never
        ' names that type.
        Dim fmt As Type = label.GetParameters()(1).ParameterType
        ' Read fresh on each call, so every check sees the ticks of the axis current at that
        ' moment.
        Dim majors As Func(Of Double()) = Function() CType(Field(Field(w, "m_currentAxis"), "m_majorTicks"), Double())
        Scale(w, 0, 0, 10000)
        ' A range of 10000 is expected to give an automatic spacing wider than 100.
        Assert.True(CDbl(w("TickSpacing")) > 100)
        ' A range so small that the grid holds billions of spacings still gets its ticks.
        w("Range") = 0.0000001
        Assert.True(majors().Length > 1 AndAlso majors().Max() <= 0.0000001)
        w("Range") = 10000.0
        w("Range") = 1.0
        w("AutoTick") = False
        w("TickSpacing") = 0.001
        ' Format 1 with a spacing of 0.001 shows three decimals, as in "3725.000".
        w("NumberFormat") = [Enum].ToObject(fmt, 1)
        Assert.Equal("3725.000", label.Invoke(w, New Object() {3725.0, w("NumberFormat"), False}))
        w("TickSpacing") = 0.5
        ' Format 8 gives hours:minutes:seconds: 3725 s = 1 h 2 min 5 s, so "01:02:05".
        Assert.Equal("01:02:05", label.Invoke(w, New Object() {3725.0, [Enum].ToObject(fmt, 8), False}))
        ' Format 3 gives scientific notation for the same value.
        Assert.Equal("3.7E+003", label.Invoke(w, New Object() {3725.0, [Enum].ToObject(fmt, 3), False}))
        ' A linear range of 500 becomes 500 decades, more than a Double holds; the ticks still end.
        w("Range") = 500.0
        Assert.True(EndsInTime(Sub() w("Logarithmic") = True))
        w("Range") = 1.0
        ' Log ticks fall on whole decades whatever the origin.
        w("Origin") = 5.0
        Assert.Contains(10.0, majors())
        WidgetManagement.ClearLastError()
        ' An origin of 0 cannot lie on a logarithmic axis, so some error is expected; its code is
        ' left open.
        w("Origin") = 0.0
        Assert.NotEqual(Errors.Success, WidgetManagement.GetLastError())
        ' 19 digits is past the accepted range.
        w("Digits") = 19
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        ' No axis label has been set yet, so the left label area takes no room.
        Assert.True(Rect(w, "m_leftLabelRect").IsEmpty)
        w("CurrentAxis") = 1
        w("AxisLabel") = "volts"
        w("ShowTicks") = False
        ' A label on axis 1 fills the left label rectangle, which shows that axis 1 is the left
        ' axis.
        Assert.False(Rect(w, "m_leftLabelRect").IsEmpty)
        Assert.True(Rect(w, "m_leftTickBarRect").IsEmpty)
        Dim numbers As Integer = Rect(w, "m_leftAxisRect").Width
        w("Digits") = 10
        ' Going to 10 digits widens the number column by exactly four character widths, measured
        ' by m_fontWidth.
        Assert.Equal(numbers + 4 * CInt(Field(w, "m_fontWidth")), Rect(w, "m_leftAxisRect").Width)
        w("ShowNumbering") = False
        Assert.True(Rect(w, "m_leftAxisRect").IsEmpty)
        Close(w)
    End Sub

    <Theory, InlineData("STRIPCHART"), InlineData("XY GRAPH")>
    Public Sub LookFillsGridAndOrientationSwapsAxes(ByVal name As String)
        Dim w As IWidget = Make(name)
        ' The enum value is built from the attribute's own type, so the test does not name that
        ' enum.
        w("ShowGrid") = [Enum].ToObject(w.AttributeType("ShowGrid"), 1)
        w("GridPen") = Color.Blue
        w("TraceBackground") = Color.Yellow
        ' In Legacy appearance the grid is filled with TraceBackground; Standard appearance is
        ' checked later not to fill it.
        w("Appearance") = WidgetControl.Appearance.Legacy
        w("Pen") = Color.Green
        Scale(w, 0, 0, 10)
        w("AutoTick") = False
        w("TickSpacing") = 5.0
        Dim g As Rectangle = Rect(w, "m_gridRect")
        ' A spacing of 5 over a range of 10 puts a grid line at half the grid width. For example,
        ' with a grid 300 wide starting at x 50, the line is at x 200.
        Dim line As Integer = CInt(5 * g.Width / 10.0 + g.Left)
        Dim axis As Object = Field(w, "m_XAxis")
        Dim tick As Integer = CInt(axis.GetType().GetProperty("TickHeight").GetValue(axis, Nothing))
        ' The axis length is the grid width plus one tick height at each end.
        Assert.Equal(g.Width + 2 * tick, CType(axis.GetType().GetProperty("Size").GetValue(axis, Nothing), Point).Y)
        Using b As Bitmap = Render(w)
            ' The sample point is 3 pixels inside the grid corner, clear of the border and of the
            ' grid lines.
            Assert.Equal(Color.Yellow.ToArgb(), b.GetPixel(g.Left + 3, g.Top + 3).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), b.GetPixel(line, g.Top + 3).ToArgb())
        End Using
        ' A trace at half height is drawn until TraceVisible hides it.
        Feed(w, 1, New Single() {1, 9}, New Single() {0.5F, 0.5F})
        w("TracePen") = Color.Red
        Dim traced As Func(Of Boolean) = Function()
                                             Using b As Bitmap = Render(w)
                                                 ' At a quarter of the width (x 2.5, inside the
                                                 ' trace's span 1..9), five rows around mid-height
                                                 ' are checked, so a line that is off by a pixel or
                                                 ' two through rounding still counts.
                                                 Return Enumerable.Range(g.Top + g.Height \ 2 - 2, 5).Any(Function(y) b.GetPixel(g.Left + g.Width \ 4, y).ToArgb() = Color.Red.ToArgb())
                                             End Using
                                         End Function
        Assert.True(traced())
        w("TraceVisible") = False
        Assert.False(traced())
        w("Appearance") = WidgetControl.Appearance.Standard
        Using b As Bitmap = Render(w)
            Assert.NotEqual(Color.Yellow.ToArgb(), b.GetPixel(g.Left + 3, g.Top + 3).ToArgb())
        End Using
        ' The pen set in Legacy appearance is still kept after switching to Standard.
        Assert.Equal(Color.Green, CType(Field(w, "m_truePen"), Pen).Color)
        ' Orientation 2 swaps the axes, so the X axis length now follows the grid height.
        w("Orientation") = [Enum].ToObject(w.AttributeType("Orientation"), 2)
        g = Rect(w, "m_gridRect")
        Assert.Equal(g.Height + 2 * tick, CType(axis.GetType().GetProperty("Size").GetValue(axis, Nothing), Point).Y)
        Close(w)
    End Sub

    <Theory, InlineData("STRIPCHART"), InlineData("XY GRAPH")>
    Public Sub MarkersFollowClicksButtonsAndKeys(ByVal name As String)
        Dim w As IWidget = Make(name)
        w("TraceCount") = 2
        Scale(w, 0, 0, 10)
        Scale(w, 1, 0, 10)
        ' While the marker's trace holds no points, a click in the grid sends it to the origin.
        Dim empty As Rectangle = Rect(w, "m_gridRect")
        ' The click hits the middle of the grid while both traces are still empty.
        Invoke(w, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, empty.Left + empty.Width \ 2, empty.Top + empty.Height \ 2, 0))
        Assert.Equal(0.0, w("Marker1X"))
        ' Its button steps marker 1 onto the other empty trace, and the marker stays where it is.
        w("Marker") = [Enum].ToObject(w.AttributeType("Marker"), 1)
        ' The click lands 5 pixels inside marker 1's button.
        Dim m1 As Rectangle = Rect(w, "m_marker1Rect")
        Invoke(w, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, m1.X + 5, m1.Y + 5, 0))
        Assert.Equal(2, w("Marker1Trace"))
        w("Marker1Trace") = 1
        ' Trace 1 gets points (2,2), (5,5), (8,8); trace 2 gets (3,9), (6,1).
        Feed(w, 1, New Single() {2, 5, 8}, New Single() {2, 5, 8})
        Feed(w, 2, New Single() {3, 6}, New Single() {9, 1})
        ' Only two traces exist, so 3 is rejected.
        w("Marker1Trace") = 3
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        w("Marker") = [Enum].ToObject(w.AttributeType("Marker"), 1)
        ' In marker mode 1 the whole marker area is expected to equal marker 1's rectangle.
        Assert.Equal(Rect(w, "m_marker1Rect"), Rect(w, "m_markerRect"))
        w("Marker") = [Enum].ToObject(w.AttributeType("Marker"), 2)
        ' A click near the point (5, 5) of trace 1 moves marker 1 there.
        Dim g As Rectangle = Rect(w, "m_gridRect")
        ' With both axes 0..10, the grid centre is (5, 5). The click is 2 pixels right of and
        ' above it, so the nearest point is (5, 5) on trace 1.
        Dim at As New Point(g.Left + g.Width \ 2 + 2, g.Top + g.Height \ 2 - 2)
        ' StartTests.Events returns what was logged while the click ran; the names are joined so
        ' one Contains check finds the marker event.
        Dim moved = StartTests.Events(Sub() Invoke(w, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0)))
        Assert.Equal(5.0, w("Marker1X"))
        Assert.Contains("MARKER1_MOVED", String.Join(" ", moved))
        ' In Ratio mode the marker 2 button selects marker 2 and steps it to trace 2's first point.
        w("Marker") = [Enum].ToObject(w.AttributeType("Marker"), 4)
        Dim m2 As Rectangle = Rect(w, "m_marker2Rect")
        Invoke(w, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, m2.X + 5, m2.Y + 5, 0))
        Assert.Equal(2, w("Marker2Trace"))
        ' Trace 2's first point has x 3.
        Assert.Equal(3.0, w("Marker2X"))
        w("Focus") = True
        Assert.True(CType(w, Control).FindForm().Visible)
        WidgetManagement.SysQueueEvents = True
        Try
            ' Flushing empties any events already queued, so the count below starts from zero.
            Dim flushed As Long = WidgetManagement.SysFlushQueuedEvents
            Invoke(w, "OnKeyDown", New KeyEventArgs(Keys.Right))
            ' Right steps marker 2 to trace 2's next point, at x 6.
            Assert.Equal(6.0, w("Marker2X"))
            Assert.Equal(1L, WidgetManagement.SysQueuedEvents)
            ' A queued event is an array holding the widget name at index 0 and the event name at
            ' index 1.
            Assert.Equal("MARKER2_MOVED", WidgetManagement.SysQueuedEvent()(1))
        Finally
            ' The queueing flag is shared state, so it is reset even if an assertion fails.
            WidgetManagement.SysQueueEvents = False
        End Try
        ' Dropping trace 2 moves marker 2 back to trace 1, and the chart still paints.
        w("TraceCount") = 1
        Assert.Equal(1, w("Marker2Trace"))
        ' Painting after the trace is dropped must not throw.
        Render(w).Dispose()
        Close(w)
    End Sub

End Class
