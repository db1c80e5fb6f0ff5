Imports System.Reflection

''' <summary>
''' Helpers for the meter (003), the bar (004) and the bars (013): each widget is created by name
''' under a panel window, as the system widget creates it, and looked at through its painting.
''' </summary>
Friend NotInheritable Class Gauges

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

    Friend Shared Sub Close(ByVal w As Object)
        CType(w, Control).FindForm().Close()
    End Sub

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
        For j As Integer = If(y < 0, 0, y) To If(y < 0, b.Height - 1, y)
            For i As Integer = 0 To b.Width - 1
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
        Return If(n = 0, -1, sum / n)
    End Function

    ''' <summary>
    ''' How many pixels differ between two renderings; extent is the x extent of those pixels.
    ''' </summary>
    Friend Shared Function Diff(ByVal a As Bitmap, ByVal b As Bitmap, Optional ByRef extent As Integer = 0) As Integer
        Dim n As Integer = 0, lo As Integer = a.Width, hi As Integer = -1
        For j As Integer = 0 To a.Height - 1
            For i As Integer = 0 To a.Width - 1
                If a.GetPixel(i, j) <> b.GetPixel(i, j) Then
                    n += 1 : lo = Math.Min(lo, i) : hi = Math.Max(hi, i)
                End If
            Next
        Next
        extent = hi - lo
        Return n
    End Function

    Friend Shared Function Events(ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(w & " " & e)
        AddHandler WidgetManagement.EventLogged, handler
        Try
            action()
        Finally
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
        Return seen
    End Function

    Friend Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = If(TypeOf o Is Type, CType(o, Type), o.GetType())
        Return t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).GetValue(If(TypeOf o Is Type, Nothing, o))
    End Function

End Class

''' <summary>
''' The meter (003_WMeter).
''' </summary>
Public Class MeterTests

    ''' <summary>
    ''' A 180-degree dial from 0 to 100 with bands at 30 and 70, in colours of its own.
    ''' </summary>
    Friend Shared Function Dial() As IWidget
        Dim m As IWidget = Gauges.Make("METER", 220, 180)
        m("MeterBackground") = Color.White
        m("LowPen") = Color.Lime
        m("MiddlePen") = Color.Yellow
        m("HighPen") = Color.Red
        m("NeedlePen") = Color.Blue
        m("TickPen") = Color.Magenta
        m("SweepAngle") = 180
        m("ArcWidth") = 6
        m("NeedleWidth") = 3
        m("TickLength") = 10
        m("RMINIMUM") = 0.0
        m("RMAXIMUM") = 100.0
        m("LowLimit") = 30.0
        m("HighLimit") = 70.0
        m("RVALUE") = 50.0
        Return m
    End Function

    <Fact>
    Public Sub DialPlacesTheValueBetweenMinimumAndMaximumWithLimitBands()
        Dim m As IWidget = Dial()
        m("SMAXIMUM") = "200"
        m("RVALUE") = 180.0
        Dim b As Bitmap = Gauges.Render(m)
        Assert.True(Gauges.MeanX(b, Color.Blue) > b.Width / 2)
        Assert.True(Gauges.Count(b, Color.Lime) > 0 AndAlso Gauges.Count(b, Color.Red) > 0)
        m("SVALUE") = "20"
        Assert.True(Gauges.MeanX(Gauges.Render(m), Color.Blue) < b.Width / 2)
        m("LowLimit") = 0.0
        m("HighLimit") = 200.0
        b = Gauges.Render(m)
        Assert.Equal(0, Gauges.Count(b, Color.Lime) + Gauges.Count(b, Color.Red))
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub EachPenDrawsItsPart()
        Dim m As IWidget = Dial()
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
        Dim arc As Integer = Gauges.Count(Gauges.Render(m), Color.Yellow)
        Dim needle As Integer = Gauges.Count(Gauges.Render(m), Color.Blue)
        m("ArcWidth") = 10
        m("NeedleWidth") = 6
        Assert.True(Gauges.Count(Gauges.Render(m), Color.Yellow) > arc, "ArcWidth")
        Assert.True(Gauges.Count(Gauges.Render(m), Color.Blue) > needle, "NeedleWidth")
        Dim half As Bitmap = Gauges.Render(m)
        m("SweepAngle") = 90
        Assert.True(Gauges.Diff(half, Gauges.Render(m)) > 0, "SweepAngle")
        m("TickPen") = Color.White
        Dim bare As Bitmap = Gauges.Render(m)
        m("TickPen") = Color.Magenta
        Dim inside, outside As Integer
        Gauges.Diff(bare, Gauges.Render(m), inside)
        m("TickLocation") = WMeter.WMeter.MeterTickLocation.Outside
        Gauges.Diff(bare, Gauges.Render(m), outside)
        Assert.True(outside > inside, "TickLocation")
        Dim ticks As Integer = Gauges.Diff(bare, Gauges.Render(m))
        m("TickLength") = 30
        Assert.True(Gauges.Diff(bare, Gauges.Render(m)) > ticks, "TickLength")
        Dim bad As Object(,) = {{"SweepAngle", 361}, {"ArcWidth", 11}, {"TickLength", 101}}
        For i As Integer = 0 To 2
            WidgetManagement.ClearLastError()
            m(CStr(bad(i, 0))) = bad(i, 1)
            Assert.Equal(Errors.ValueOutOfRange, WidgetManagement.GetLastError())
        Next
        Assert.Equal(90, m("SweepAngle"))
        Assert.Equal(10, m("ArcWidth"))
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub VerticalAndHorizontalDrawAsUpAndRightAndCenterAndLogarithmicMoveTheDial()
        Dim m As IWidget = Dial()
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
        m("FONTS") = "Sans,14"
        Assert.Equal(14.0F, CType(m, Control).Font.Size)
        Assert.StartsWith("Sans,14", CStr(m("FONTS")))
        Assert.True(text() > small)
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub AlarmRangesRaiseAnAlarmEventWhenTheValueEntersThem()
        Dim m As IWidget = Dial()
        m("AlarmRanges") = "HIGH"
        m("AlarmType") = WMeter.WMeter.MeterAlarmType.Event
        Assert.Empty(Gauges.Events(Sub() m("RVALUE") = 50.0))
        Assert.Equal(New String() {CType(m, Control).Name & " ALARM"}, Gauges.Events(Sub() m("SVALUE") = "90").ToArray())
        m("AlarmRanges") = "low, middle"
        Assert.Single(Gauges.Events(Sub() m("RVALUE") = 50.0))
        WidgetManagement.ClearLastError()
        m("AlarmRanges") = "high sideways"
        Assert.Equal(Errors.InvalidValue, WidgetManagement.GetLastError())
        Gauges.Close(m)
    End Sub

    <Fact>
    Public Sub PropertyNamesAndTheTypeDescriptorListTheMetersAttributes()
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
