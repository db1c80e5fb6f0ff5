Imports System.Reflection

''' <summary>
''' Helpers for the meter (003), the bar (004) and the bars (013): each widget is created by name
''' under a panel window, as the system widget creates it, and looked at through its painting.
''' </summary>
Friend NotInheritable Class Gauges

    ''' <summary>
    ''' Builds a fresh system through the StartTests helpers, a uniquely named PANEL as the top
    ''' window, and the widget under it as "top/w". It then sets Width and Height and runs
    ''' Application.DoEvents, so pending window messages are handled before any test renders.
    ''' </summary>
    Friend Shared Function Make(ByVal expression As String, ByVal width As Integer, ByVal height As Integer) As IWidget
        Dim s = StartTests.NewSystem()
        Dim top As String = StartTests.Unique("g")
        StartTests.Create(s, top, "PANEL")
        Dim w As IWidget = CType(StartTests.Create(s, top & "/w", expression), IWidget)
        w("Width") = width
        w("Height") = height
        Application.DoEvents()
        Return w
    End Function

    ''' <summary>
    ''' Closes the form that holds the widget, which takes the panel and the widget down with it.
    ''' </summary>
    Friend Shared Sub Close(ByVal w As Object)
        CType(w, Control).FindForm().Close()
    End Sub

    ''' <summary>
    ''' Paints the control at its current size into a new bitmap with DrawToBitmap, so the tests
    ''' read the pixels the widget itself draws.
    ''' </summary>
    Friend Shared Function Render(ByVal w As Object) As Bitmap
        Dim c As Control = CType(w, Control)
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    ''' <summary>
    ''' Pixels of exactly this colour, optionally only in row y.
    ''' </summary>
    Friend Shared Function Count(ByVal b As Bitmap, ByVal c As Color, Optional ByVal y As Integer = -1) As Integer
        Dim n As Integer = 0
        ' A negative y scans every row from 0 to Height-1. Any other y makes both loop bounds that
        ' row, so Count(b, Color.Yellow, 150) looks only at row 150.
        For j As Integer = If(y < 0, 0, y) To If(y < 0, b.Height - 1, y)
            For i As Integer = 0 To b.Width - 1
                ' Comparing ToArgb values matches on colour value alone. A named colour such as
                ' Color.Yellow then equals the unnamed pixel that GetPixel returns.
                If b.GetPixel(i, j).ToArgb() = c.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' The mean x of the pixels of this colour.
    ''' </summary>
    Friend Shared Function MeanX(ByVal b As Bitmap, ByVal c As Color) As Double
        Dim sum As Double = 0, n As Integer = 0
        For j As Integer = 0 To b.Height - 1
            For i As Integer = 0 To b.Width - 1
                If b.GetPixel(i, j).ToArgb() = c.ToArgb() Then sum += i : n += 1
            Next
        Next
        ' Returns -1 when no pixel has the colour, so the caller gets a value rather than a
        ' division by zero. The needle tests use this mean x as the needle's position.
        Return If(n = 0, -1, sum / n)
    End Function

    ''' <summary>
    ''' How many pixels differ between two renderings; extent is the x extent of those pixels.
    ''' </summary>
    Friend Shared Function Diff(ByVal a As Bitmap, ByVal b As Bitmap, Optional ByRef extent As Integer = 0) As Integer
        ' lo starts past the right edge and hi before the left edge, so the first differing pixel
        ' sets both. Bitmap b must be at least as large as a.
        Dim n As Integer = 0, lo As Integer = a.Width, hi As Integer = -1
        For j As Integer = 0 To a.Height - 1
            For i As Integer = 0 To a.Width - 1
                If a.GetPixel(i, j) <> b.GetPixel(i, j) Then
                    n += 1 : lo = Math.Min(lo, i) : hi = Math.Max(hi, i)
                End If
            Next
        Next
        ' Differences at x = 10 and x = 40 give an extent of 30. With no differences, extent is -1
        ' minus the width.
        extent = hi - lo
        Return n
    End Function

    ''' <summary>
    ''' A private field, or the property VB makes of a WithEvents field.
    ''' </summary>
    Friend Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        ' Looks up an instance field by its exact name, public or not. Failing that, it takes the
        ' property of that name, which VB generates for a WithEvents variable. A name that matches
        ' neither makes GetProperty return Nothing, and the GetValue call then throws.
        Dim f As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim fi As FieldInfo = o.GetType().GetField(name, f)
        If fi IsNot Nothing Then Return fi.GetValue(o)
        Return o.GetType().GetProperty(name, f).GetValue(o, Nothing)
    End Function

End Class

''' <summary>
''' The meter (003_WMeter).
''' </summary>
Public Class MeterTests

    ''' <summary>
    ''' The starting dial (180 degrees from 0 to 100, lime green, yellow and red bands) with limits
    ''' at 30 and 70, on white, with a blue needle and magenta ticks.
    ''' </summary>
    Friend Shared Function Dial() As IWidget
        ' With the needle in blue and the ticks in magenta on white, the tests can count the
        ' needle's pixels apart from the bands. Limits at 30 and 70 give the dial a low, a middle
        ' and a high band.
        Dim m As IWidget = Gauges.Make("METER", 220, 180)
        m("MeterBackground") = Color.White
        m("NeedlePen") = Color.Blue
        m("TickPen") = Color.Magenta
        m("LowLimit") = 30.0
        m("HighLimit") = 70.0
        m("RVALUE") = 50.0
        Return m
    End Function

    <Fact>
    Public Sub DialPlacesTheValueBetweenMinimumAndMaximumWithLimitBands()
        Dim m As IWidget = Dial()
        ' The maximum is set in its string form and the value in its real form. On 0..200, a value
        ' of 180 puts the needle right of centre, and an SVALUE of 20 puts it left.
        m("SMAXIMUM") = "200"
        m("RVALUE") = 180.0
        Dim b As Bitmap = Gauges.Render(m)
        Assert.True(Gauges.MeanX(b, Color.Blue) > b.Width / 2)
        Assert.True(Gauges.Count(b, Color.LimeGreen) > 0 AndAlso Gauges.Count(b, Color.Red) > 0)
        m("SVALUE") = "20"
        Assert.True(Gauges.MeanX(Gauges.Render(m), Color.Blue) < b.Width / 2)
        ' With the limits at the scale's two ends, no lime green or red band is left to draw.
        m("LowLimit") = 0.0
        m("HighLimit") = 200.0
        b = Gauges.Render(m)
        Assert.Equal(0, Gauges.Count(b, Color.LimeGreen) + Gauges.Count(b, Color.Red))
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub EachPenDrawsItsPart()
        Dim m As IWidget = Dial()
        ' Each pen is set to black, compared with the earlier render, and then restored. Every pen
        ' is therefore tested against the same starting dial.
        For Each pen As String In New String() {"LowPen", "MiddlePen", "HighPen", "NeedlePen", "TickPen"}
            Dim before As Bitmap = Gauges.Render(m)
            Dim old As Color = CType(m(pen), Color)
            m(pen) = Color.Black
            Assert.True(Gauges.Diff(before, Gauges.Render(m)) > 0, pen)
            m(pen) = old
        Next
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub SweepArcNeedleAndTicksSizeTheDialAndRefuseOutOfRange()
        Dim m As IWidget = Dial()
        ' Yellow pixels measure the arc and blue pixels the needle. A wider ArcWidth or
        ' NeedleWidth must raise these counts.
        Dim arc As Integer = Gauges.Count(Gauges.Render(m), Color.Yellow)
        Dim needle As Integer = Gauges.Count(Gauges.Render(m), Color.Blue)
        m("ArcWidth") = 10
        m("NeedleWidth") = 6
        Assert.True(Gauges.Count(Gauges.Render(m), Color.Yellow) > arc, "ArcWidth")
        Assert.True(Gauges.Count(Gauges.Render(m), Color.Blue) > needle, "NeedleWidth")
        Dim half As Bitmap = Gauges.Render(m)
        m("SweepAngle") = 90
        Assert.True(Gauges.Diff(half, Gauges.Render(m)) > 0, "SweepAngle")
        ' A white tick pen on the white background hides the ticks. The diff between this bare
        ' render and a magenta one then isolates the tick pixels.
        m("TickPen") = Color.White
        Dim bare As Bitmap = Gauges.Render(m)
        m("TickPen") = Color.Magenta
        Dim inside, outside As Integer
        ' The ByRef extent receives the x span of the tick pixels under the starting TickLocation.
        ' Outside ticks must span farther.
        Gauges.Diff(bare, Gauges.Render(m), inside)
        m("TickLocation") = WMeter.WMeter.MeterTickLocation.Outside
        Gauges.Diff(bare, Gauges.Render(m), outside)
        Assert.True(outside > inside, "TickLocation")
        Dim ticks As Integer = Gauges.Diff(bare, Gauges.Render(m))
        m("TickLength") = 30
        Assert.True(Gauges.Diff(bare, Gauges.Render(m)) > ticks, "TickLength")
        ' Each of these values is one past what the attribute accepts. The last error is cleared
        ' before each set, so every assertion sees only its own error.
        Dim bad As Object(,) = {{"SweepAngle", 361}, {"ArcWidth", 11}, {"TickLength", 101}}
        For i As Integer = 0 To 2
            WidgetManagement.ClearLastError()
            m(CStr(bad(i, 0))) = bad(i, 1)
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Next
        ' A rejected set keeps the earlier value, so SweepAngle stays 90 and ArcWidth stays 10.
        Assert.Equal(90, m("SweepAngle"))
        Assert.Equal(10, m("ArcWidth"))
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub VerticalAndHorizontalDrawAsUpAndRightAndCenterAndLogarithmicMoveTheDial()
        Dim m As IWidget = Dial()
        ' Vertical must draw pixel for pixel as Up does, and Horizontal as Right does.
        m("Orientation") = WMeter.WMeter.MeterOrientation.Up
        Dim up As Bitmap = Gauges.Render(m)
        m("Orientation") = WMeter.WMeter.MeterOrientation.Vertical
        Assert.Equal(0, Gauges.Diff(up, Gauges.Render(m)))
        m("Orientation") = WMeter.WMeter.MeterOrientation.Right
        Dim right As Bitmap = Gauges.Render(m)
        Assert.True(Gauges.Count(right, Color.Yellow) > 0)
        m("Orientation") = WMeter.WMeter.MeterOrientation.Horizontal
        Assert.Equal(0, Gauges.Diff(right, Gauges.Render(m)))
        m("Orientation") = WMeter.WMeter.MeterOrientation.Up
        m("Center") = True
        Assert.NotEqual(0, Gauges.Diff(up, Gauges.Render(m)))
        ' On a linear 1..1000 scale, 100 sits near the left end, about 10 percent along. On a
        ' logarithmic scale it sits at log10(100) / log10(1000), two thirds along, so the needle
        ' moves right of centre.
        m("RMINIMUM") = 1.0
        m("RMAXIMUM") = 1000.0
        m("LowLimit") = 1.0
        m("HighLimit") = 1000.0
        m("RVALUE") = 100.0
        Dim b As Bitmap = Gauges.Render(m)
        Assert.True(Gauges.MeanX(b, Color.Blue) < b.Width / 2)
        m("Logarithmic") = True
        Assert.True(Gauges.MeanX(Gauges.Render(m), Color.Blue) > b.Width / 2)
        WidgetManagement.ClearLastError()
        ' Here the LogOfNonPositiveNumber error is checked after rendering, once the zero value is
        ' drawn on the logarithmic scale.
        m("RVALUE") = 0.0
        Gauges.Render(m)
        Assert.Equal(Errors.LogOfNonPositiveNumber, WidgetManagement.GetLastError())
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub LimitsAndValueBoxesShowTheirTextInTheFont()
        Dim m As IWidget = Dial()
        Dim plain As Bitmap = Gauges.Render(m)
        m("ShowLimits") = True
        m("ShowValue") = True
        Assert.NotEqual(0, Gauges.Diff(plain, Gauges.Render(m)))
        ' Renders the limits and value text in green and then in red. The pixel difference counts
        ' the text, so a larger font must give a larger count.
        Dim text As Func(Of Integer) = Function()
                                          m("LimitsPen") = Color.Green
                                          m("ValuePen") = Color.Green
                                          Dim green As Bitmap = Gauges.Render(m)
                                          m("LimitsPen") = Color.Red
                                          m("ValuePen") = Color.Red
                                          Return Gauges.Diff(green, Gauges.Render(m))
                                      End Function
        Dim small As Integer = text()
        Assert.True(small > 0)
        ' FONTS takes "name,size". Reading it back must start with the same text, and the
        ' control's Font must take the size 14.
        m("FONTS") = "Sans,14"
        Assert.Equal(14.0F, CType(m, Control).Font.Size)
        Assert.StartsWith("Sans,14", CStr(m("FONTS")))
        Assert.True(text() > small)
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub AlarmRangesRaiseAnAlarmEventWhenTheValueEntersThem()
        Dim m As IWidget = Dial()
        ' With limits at 30 and 70, a value of 50 lies in no HIGH range and logs nothing. A value
        ' of 90 logs exactly one "name ALARM" event.
        m("AlarmRanges") = "HIGH"
        m("AlarmType") = WMeter.WMeter.MeterAlarmType.Event
        Assert.Empty(StartTests.Events(Sub() m("RVALUE") = 50.0))
        Assert.Equal(New String() {CType(m, Control).Name & " ALARM"}, StartTests.Events(Sub() m("SVALUE") = "90").ToArray())
        ' Range names are matched whatever their case and may be separated by ", ". The middle
        ' range catches 50.
        m("AlarmRanges") = "low, middle"
        Assert.Single(StartTests.Events(Sub() m("RVALUE") = 50.0))
        WidgetManagement.ClearLastError()
        ' One unknown word makes the whole list report InvalidValue.
        m("AlarmRanges") = "high sideways"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub PropertyNamesAndTheTypeDescriptorListTheMetersAttributes()
        ' PropertyNames and the type descriptor must both list the meter's attributes, and the
        ' descriptor must not list SysID.
        Dim m As IWidget = Gauges.Make("METER", 220, 180)
        Assert.Contains("SweepAngle", m.PropertyNames)
        Dim names As New List(Of String)
        For Each p As System.ComponentModel.PropertyDescriptor In System.ComponentModel.TypeDescriptor.GetProperties(m)
            names.Add(p.Name)
        Next
        Assert.Contains("NeedlePen", names)
        Assert.DoesNotContain("SysID", names)
        Gauges.Close(m)
    End Sub

End Class

''' <summary>
''' The bar (004_WBar), 100 by 200: the bar area is the client area less a one-pixel frame.
''' </summary>
Public Class BarTests

    ''' <summary>
    ''' A solid bar at 50 on 0..100 with limits at 30 and 70, in its own red, yellow and green.
    ''' </summary>
    Private Shared Function Bar() As IWidget
        ' Maximum is left at its starting 100, so 50 fills about half of the 198-pixel bar area.
        Dim w As IWidget = Gauges.Make("BAR", 100, 200)
        w("Minimum") = 0.0
        w("LowLimit") = 30.0
        w("HighLimit") = 70.0
        w("Value") = 50.0
        Return w
    End Function

    <Fact>
    Public Sub TheValueFillsTheScaleInThePenOfItsBand()
        Dim w As IWidget = Bar()
        Dim b As Bitmap = Gauges.Render(w)
        ' At 50, the fill reaches about y = 100. Row 150 therefore holds the bar's 20 to 25 yellow
        ' pixels, and row 90 holds none.
        Assert.InRange(Gauges.Count(b, Color.Yellow, 150), 20, 25)
        Assert.Equal(0, Gauges.Count(b, Color.Yellow, 90))
        ' 90 is above the high limit of 70, so the fill turns red and reaches row 30. At 10, below
        ' the low limit of 30, the fill is lime green near the bottom.
        w("Value") = 90.0
        b = Gauges.Render(w)
        Assert.True(Gauges.Count(b, Color.Red, 30) > 0 AndAlso Gauges.Count(b, Color.Yellow) = 0)
        w("Value") = 10.0
        Assert.True(Gauges.Count(Gauges.Render(w), Color.LimeGreen, 190) > 0)
        Gauges.Close(w)
        ' A new bar takes a high limit set before its low limit.
        w = Gauges.Make("BAR", 100, 200)
        w("HighLimit") = 70.0
        Assert.Equal(70.0, w("HighLimit"))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub BarWidthOrientationAndOriginShapeTheBar()
        Dim w As IWidget = Bar()
        ' A bar width of 40 shows as 36 to 40 pixels across row 150, and a negative width reports
        ' ValueOutOfRange.
        w("BarWidth") = 40
        Assert.InRange(Gauges.Count(Gauges.Render(w), Color.Yellow, 150), 36, 40)
        WidgetManagement.ClearLastError()
        w("BarWidth") = -1
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        ' With the origin at 80, the fill runs between 80 and 50, about rows 40 to 100. It covers
        ' row 70 but not row 150.
        w("Origin") = 80.0
        Dim b As Bitmap = Gauges.Render(w)
        Assert.True(Gauges.Count(b, Color.Yellow, 70) > 0 AndAlso Gauges.Count(b, Color.Yellow, 150) = 0)
        w("Origin") = 0.0
        ' Laid horizontally, 50 fills about half of the width along row 100. Row 50 lies outside
        ' the bar's thickness.
        w("Orientation") = BarOrientation.Horizontal
        b = Gauges.Render(w)
        Assert.InRange(Gauges.Count(b, Color.Yellow, 100), 45, 50)
        Assert.Equal(0, Gauges.Count(b, Color.Yellow, 50))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub LimitsLineAppearanceBorderAndLogarithmicChangeTheLook()
        Dim w As IWidget = Bar()
        Dim plain As Bitmap = Gauges.Render(w)
        ' At 50 the fill is yellow, so the plain bar has no lime green. LimitsLine adds at least
        ' 98 lime green pixels, a full row across the bar area.
        Assert.Equal(0, Gauges.Count(plain, Color.LimeGreen))
        w("LimitsLine") = True
        Assert.True(Gauges.Count(Gauges.Render(w), Color.LimeGreen) >= 98)
        w("LimitsLine") = False
        w("Appearance") = WidgetControl.Appearance.Standard
        ' The Standard appearance must paint fewer than half as many flat yellow pixels as the
        ' Legacy appearance.
        Assert.True(Gauges.Count(Gauges.Render(w), Color.Yellow) < Gauges.Count(plain, Color.Yellow) \ 2)
        w("Appearance") = WidgetControl.Appearance.Legacy
        w("Border") = False
        Assert.NotEqual(0, Gauges.Diff(plain, Gauges.Render(w)))
        ' On a linear 0..1000 scale, 100 would fill only the lowest tenth, rows 179 and below. Red
        ' reaching row 80 but not row 50 therefore shows the logarithmic scale.
        w("Maximum") = 1000.0
        w("Value") = 100.0
        w("Logarithmic") = True
        Dim b As Bitmap = Gauges.Render(w)
        Assert.True(Gauges.Count(b, Color.Red, 80) > 0 AndAlso Gauges.Count(b, Color.Red, 50) = 0)
        WidgetManagement.ClearLastError()
        ' The bar reports LogOfNonPositiveNumber as soon as the value is set, and it keeps the
        ' earlier 100.
        w("Value") = 0.0
        Assert.Equal(Errors.LogOfNonPositiveNumber, WidgetManagement.GetLastError())
        Assert.Equal(100.0, w("Value"))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub AlarmRangesRaiseAnAlarmEventWhenTheValueEntersThem()
        Dim w As IWidget = Bar()
        w("AlarmRanges") = "HIGH"
        w("AlarmType") = WBar.WBar.BarAlarmType.Event
        Assert.Empty(StartTests.Events(Sub() w("Value") = 50.0))
        ' 75 is above the high limit of 70, so entering the HIGH range logs one alarm.
        Assert.Equal(New String() {CType(w, Control).Name & " ALARM"}, StartTests.Events(Sub() w("Value") = 75.0).ToArray())
        Gauges.Close(w)
    End Sub

End Class

''' <summary>
''' The bars (013_WBars), 300 by 300. Stacked vertically (the start), each bar grows to the right.
''' </summary>
Public Class BarsTests

    ''' <summary>
    ''' n solid bars on 0..100 in their starting pens, bar width 20, limits at 20 and 90, without
    ''' label or value panels.
    ''' </summary>
    Private Shared Function Bars(ByVal n As Integer) As IWidget
        ' BarCount comes first, so the loop can give each of the n bars its own limits. CurrentBar
        ' chooses which bar LowLimit and HighLimit reach, and it is left at 1 afterwards.
        Dim w As IWidget = Gauges.Make("BARS", 300, 300)
        w("BarCount") = n
        w("RMAXIMUM") = 100.0
        w("RMINIMUM") = 0.0
        w("BarWidth") = 20
        w("ShowLabels") = False
        w("ShowValues") = False
        w("Appearance") = WidgetControl.Appearance.Legacy
        For i As Integer = 1 To n
            w("CurrentBar") = i
            w("LowLimit") = 20.0
            w("HighLimit") = 90.0
        Next
        w("CurrentBar") = 1
        Return w
    End Function

    Private Shared Function Bar(ByVal w As IWidget, ByVal i As Integer) As Control
        ' m_bars holds the bar controls in order, and bar i sits at index i - 1 because the bars
        ' are numbered from 1.
        Return CType(CType(Gauges.Field(w, "m_bars"), IList)(i - 1), Control)
    End Function

    ''' <summary>
    ''' The share of bar i's width that its colour covers along the bar's middle row.
    ''' </summary>
    Private Shared Function Length(ByVal w As IWidget, ByVal i As Integer, Optional ByVal c As String = "Yellow") As Double
        Dim b As Control = Bar(w, i)
        ' The share of the middle row in the colour, divided by the bar's width. For example, 50
        ' on 0..200 gives about 0.25.
        Return Gauges.Count(Gauges.Render(b), Color.FromName(c), b.Height \ 2) / b.Width
    End Function

    <Fact>
    Public Sub BarCountBarsShareMaximumAndMinimumInEachForm()
        Dim w As IWidget = Bars(3)
        ' The BarsContainer child holds one control per bar.
        Assert.Equal(3, CType(w, Control).Controls.Find("BarsContainer", False)(0).Controls.Count)
        w("RVALUES") = New Double() {50, 50, 50}
        ' The integer form of the maximum shows as "200" in the limits panel, and 50 of 200 fills
        ' 0.22 to 0.27 of each bar.
        w("IMAXIMUM") = 200
        Assert.Equal("200", CType(Gauges.Field(w, "m_Limits"), WBars.BarLimits).Max.s)
        For i As Integer = 1 To 3
            Assert.InRange(Length(w, i), 0.22, 0.27)
        Next
        w("SMAXIMUM") = "100"
        ' 50 on 25..100 is 25/75, about 0.33, of the bar.
        w("RMINIMUM") = 25.0
        Assert.InRange(Length(w, 2), 0.3, 0.36)
        WidgetManagement.ClearLastError()
        ' Zero reports ValueOutOfRange, and 2001 is also refused. Both times the count stays 3.
        w("BarCount") = 0
        Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Assert.Equal(3, w("BarCount"))
        w("BarCount") = 2001
        Assert.Equal(3, w("BarCount"))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub CurrentBarChoosesWhichBarTakesValueLabelLimitsAndPens()
        Dim w As IWidget = Bars(3)
        ' 80 lies between the limits 20 and 90, so bar 1 shows about 0.8 in yellow.
        w("RVALUES") = New Double() {80, 80, 80}
        w("CurrentBar") = 2
        ' Bar 2 alone gets a high limit of 50, so its value of 60 is drawn in bar 2's blue high
        ' pen along about 0.6 of its width.
        w("HighLimit") = 50.0
        w("HighPen") = Color.Blue
        w("BarLabel") = "two"
        w("RVALUE") = 60.0
        Assert.InRange(Length(w, 2, "Blue"), 0.57, 0.62)
        Assert.InRange(Length(w, 1), 0.77, 0.82)
        Assert.Equal(New Double() {80, 60, 80}, CType(w("RVALUES"), Double()))
        w("CurrentBar") = 1
        ' Each bar keeps its own label, and bar 1 has none.
        Assert.Null(w("BarLabel"))
        w("CurrentBar") = 2
        Assert.Equal("two", w("BarLabel"))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub ValuesSetEveryBarAtOnceInEachForm()
        Dim w As IWidget = Bars(3)
        ' Extra values are dropped. A shorter array sets only the leading bars and leaves the
        ' others as they were, so {70} then gives {70, 60, 30}.
        w("RVALUES") = New Double() {10, 20, 30, 40}
        Assert.Equal(New Double() {10, 20, 30}, CType(w("RVALUES"), Double()))
        w("SVALUES") = New String() {"50", "60"}
        Assert.Equal(New String() {"50", "60", "30"}, CType(w("SVALUES"), String()))
        w("IVALUES") = New Integer() {70}
        Assert.Equal(New Integer() {70, 60, 30}, CType(w("IVALUES"), Integer()))
        ' Values returns NumberOrString entries whose n field holds the number.
        Assert.Equal(60.0, CType(w("Values"), NumberOrString())(1).n)
        Assert.InRange(Length(w, 3), 0.27, 0.33)
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub OrientationBarWidthSeparationAutoPositionAndScrollableLayTheBarsOut()
        Dim w As IWidget = Bars(3)
        ' With a bar width of 20 and a separation of 10, each bar control is 30 pixels high.
        w("BarSeparation") = 10
        Assert.Equal(30, Bar(w, 2).Height)
        w("RVALUES") = New Double() {50, 50, 50}
        w("Orientation") = BarOrientation.Horizontal
        Assert.Equal(DockStyle.Left, Bar(w, 1).Dock)
        Assert.Equal(DockStyle.Left, CType(Gauges.Field(w, "m_Limits"), Control).Dock)
        w("BarWidth") = 16
        Dim b As Control = Bar(w, 1)
        ' Horizontal bars are docked left, as is the limits panel. A row 5 pixels above the bottom
        ' then crosses a 16-wide bar as 14 to 16 yellow pixels.
        Assert.InRange(Gauges.Count(Gauges.Render(b), Color.Yellow, b.Height - 5), 14, 16)
        w("AutoPosition") = True
        Dim container As ScrollableControl = CType(b.Parent, ScrollableControl)
        ' AutoPosition shares the container's width, less 2, among the three bars, with one pixel
        ' of rounding either way.
        Assert.InRange(b.Width, (container.ClientSize.Width - 2) \ 3 - 1, (container.ClientSize.Width - 2) \ 3 + 1)
        ' Turning Scrollable on sets AutoScroll and turns AutoPosition off.
        w("Scrollable") = True
        Assert.True(container.AutoScroll)
        Assert.False(CBool(w("AutoPosition")))
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub FirstBarScrollsToAnyBarFromTheFirstToTheLast()
        ' Ten bars, each 20 wide and separated by 40, take about 600 pixels in a 300-pixel widget,
        ' so the container must scroll.
        Dim w As IWidget = Bars(10)
        w("BarSeparation") = 40
        w("Scrollable") = True
        Dim container As ScrollableControl = CType(Bar(w, 1).Parent, ScrollableControl)
        ' DoEvents lets the scroll take place. FirstBar 10 scrolls down, which makes
        ' AutoScrollPosition.Y negative, and FirstBar 1 returns it to 0.
        w("FirstBar") = 10
        Application.DoEvents()
        Assert.True(container.AutoScrollPosition.Y < 0)
        w("FirstBar") = 1
        Application.DoEvents()
        Assert.Equal(0, container.AutoScrollPosition.Y)
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub LabelValueAndLimitPanelsShowWithTheirPensAndBackgrounds()
        Dim w As IWidget = Bars(2)
        w("LabelBackground") = Color.Cyan
        w("ValueBackground") = Color.Orange
        w("BarLabel") = "one"
        Dim b As Bitmap = Gauges.Render(Bar(w, 1))
        ' Bars starts with the label and value panels hidden, so their backgrounds do not show.
        Assert.Equal(0, Gauges.Count(b, Color.Cyan) + Gauges.Count(b, Color.Orange))
        w("ShowLabels") = True
        w("ShowValues") = True
        b = Gauges.Render(Bar(w, 1))
        Assert.True(Gauges.Count(b, Color.Cyan) > 0 AndAlso Gauges.Count(b, Color.Orange) > 0)
        w("LabelPen") = Color.Red
        w("ValuePen") = Color.Blue
        Assert.NotEqual(0, Gauges.Diff(b, Gauges.Render(Bar(w, 1))))
        ' The limits panel is the m_Limits field. Its background and visibility follow
        ' LimitsBackground and ShowLimits.
        Dim limits As Control = CType(Gauges.Field(w, "m_Limits"), Control)
        w("LimitsBackground") = Color.Pink
        Assert.True(Gauges.Count(Gauges.Render(limits), Color.Pink) > 0)
        w("ShowLimits") = False
        Assert.False(limits.Visible)
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub LogarithmicReachesEveryBarAndAutoScaleWidensThePaintedScale()
        Dim w As IWidget = Bars(2)
        ' A bar added after Logarithmic is set must take it too, which the m_Logarithmic field of
        ' bar 3 shows.
        w("RVALUES") = New Double() {100, 10}
        w("Logarithmic") = True
        w("BarCount") = 3
        ' 10 is below the low limit of 20, so bar 2 is lime green. It fills about half the bar,
        ' where a linear scale would fill a tenth.
        Assert.InRange(Length(w, 2, "LimeGreen"), 0.47, 0.53)
        Assert.True(CBool(Gauges.Field(Bar(w, 3), "m_Logarithmic")))
        w("CurrentBar") = 3
        WidgetManagement.ClearLastError()
        w("RVALUE") = 0.0
        Assert.Equal(Errors.LogOfNonPositiveNumber, WidgetManagement.GetLastError())
        Gauges.Close(w)
        w = Bars(3)
        ' AutoScale widens the maximum to the largest value, 150, so 50 fills 50/150, about 0.33.
        w("AutoScale") = True
        w("RVALUES") = New Double() {150, 50, 50}
        Assert.Equal("150", CType(Gauges.Field(w, "m_Limits"), WBars.BarLimits).Max.s)
        Assert.InRange(Length(w, 2), 0.3, 0.36)
        Gauges.Close(w)
    End Sub

    <Fact>
    Public Sub AlarmRangesRaiseAnAlarmEventForTheirBar()
        Dim w As IWidget = Bars(3)
        w("CurrentBar") = 2
        ' Only bar 2 gets the alarm ranges and the high limit of 70. Bar 2 at 80 raises an alarm,
        ' while bar 1 at 95 does not.
        w("HighLimit") = 70.0
        w("AlarmRanges") = "HIGH"
        w("AlarmType") = WBars.WBars.BarsAlarmType.Event
        Assert.Empty(StartTests.Events(Sub() w("RVALUE") = 50.0))
        Assert.Equal(New String() {CType(w, Control).Name & " ALARM"}, StartTests.Events(Sub() w("RVALUE") = 80.0).ToArray())
        w("CurrentBar") = 1
        Assert.Empty(StartTests.Events(Sub() w("RVALUE") = 95.0))
        WidgetManagement.ClearLastError()
        ' An unknown range name in the list reports InvalidValue.
        w("AlarmRanges") = "HIGH, sideways"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        Gauges.Close(w)
    End Sub

End Class
