Option Explicit On
Option Strict On

''' <summary>
''' Holds one axis's origin, range and pixel size, and rebuilds its scale ratio, tick spacing and
''' tick positions whenever one of them is set.
''' </summary>
Friend Class StripChartAxis
    Private Const MAJOR_TICK_PIXEL_SPACING As Integer = 40

    Public AutoScaleInitialized As Boolean

    Private m_AutoScale As Boolean
    Private m_autoTick As Boolean = True

    Public AxisLabel As String = String.Empty
    Public Digits As Integer = 6
    Public LogTicks As Short = 4

    Private m_logarithmic As Boolean
    Private m_minorTickCount As Short = 1
    Private m_numberFormat As StripChartNumberFormat = StripChartNumberFormat.Auto

    Private m_origin As Double
    ''' <summary>
    ''' In logarithmic mode this holds a count of decades (an exponent), not data units; GetRange
    ''' converts it back.
    ''' </summary>
    Private m_range As Double = 1.0#

    Public ShowNumbering As Boolean = True
    Public ShowTicks As Boolean = True
    Private m_tickOrigin As Double
    Private m_tickSpacing As Double = 1.0#

    Private m_Size As Point
    Private m_tickHeight As Integer
    Private m_ratio As Double

    Private m_majorTicks() As Double
    Private m_minorTicks() As Double

    Public Property AutoScale() As Boolean
        Get
            Return m_AutoScale
        End Get
        Set(ByVal Value As Boolean)
            m_AutoScale = Value
        End Set
    End Property


    Public Property AutoTick() As Boolean
        Get
            Return m_autoTick
        End Get
        Set(ByVal Value As Boolean)
            m_autoTick = Value
            If Value Then
                CalculateAutoTick()
            End If
            UpdateTicks()
        End Set
    End Property


    Public Property Logarithmic() As Boolean
        Get
            Return m_logarithmic
        End Get
        Set(ByVal Value As Boolean)
            m_logarithmic = Value
            If Value Then
                m_tickSpacing = 1.0#
                ' Log10 of a zero or negative origin gives no usable decade, so the origin is
                ' forced to 1.
                If m_origin <= 0.0# Then
                    m_origin = 1.0#
                End If
            End If
            m_tickOrigin = 0.0#
            UpdateRatio()
            UpdateTicks()
        End Set
    End Property


    Public Property MinorTicks() As Short
        Get
            Return m_minorTickCount
        End Get
        Set(ByVal Value As Short)
            m_minorTickCount = Value
            UpdateTicks()
        End Set
    End Property


    Public Property NumberFormat() As StripChartNumberFormat
        Get
            Return m_numberFormat
        End Get
        Set(ByVal Value As StripChartNumberFormat)
            m_numberFormat = Value
            UpdateTicks()
        End Set
    End Property


    Public Property Origin() As Double
        Get
            Return m_origin
        End Get
        Set(ByVal Value As Double)
            m_origin = Value
            UpdateTicks()
        End Set
    End Property


    Public Property Range() As Double
        Get
            Return m_range
        End Get
        Set(ByVal Value As Double)
            ' The ratio and the auto spacing must be current before UpdateTicks lays out ticks
            ' with them.
            m_range = Value
            UpdateRatio()
            If AutoTick Then
                CalculateAutoTick()
            End If
            UpdateTicks()
        End Set
    End Property


    Public Function SetRange(ByVal value As Double) As Double
        If Logarithmic Then
            ' In log mode this only widens the range, to log10(value) decades; in linear mode
            ' value is added to the range.
            If Math.Log10(value) > Range Then Range = Math.Log10(value)
        Else
            Range += value
        End If
    End Function

    Public Function GetRange() As Double
        If Logarithmic Then
            Return Math.Pow(10, m_range)
        Else
            Return m_range
        End If
    End Function


    Public Property TickOrigin() As Double
        Get
            Return m_tickOrigin
        End Get
        Set(ByVal Value As Double)
            ' Log ticks always start on decades, so a tick origin is ignored there.
            If Not Logarithmic Then
                m_tickOrigin = Value
                UpdateTicks()
            End If
        End Set
    End Property


    Public Property TickSpacing() As Double
        Get
            Return m_tickSpacing
        End Get
        Set(ByVal Value As Double)
            If Not m_logarithmic Then
                m_tickSpacing = Value
            Else
                m_tickSpacing = 1.0#
            End If
            UpdateTicks()
        End Set
    End Property


    Public Property Size() As Point
        Get
            Return m_Size
        End Get
        Set(ByVal Value As Point)
            m_Size = Value
            UpdateRatio()
            If AutoTick Then
                CalculateAutoTick()
            End If
            UpdateTicks()
        End Set
    End Property


    Public Property TickHeight() As Integer
        Get
            Return m_tickHeight
        End Get
        Set(ByVal Value As Integer)
            m_tickHeight = Value
            UpdateRatio()
        End Set
    End Property


    Private Sub UpdateTicks()
        Try
            If m_logarithmic Then
                '    Update axis ticks for logarithmic axes
                Dim logBase As Double = System.Math.Floor(System.Math.Log10(m_origin)) - 1.0#
                ' Example: origin 1 and range 2 decades give logTop = log10(101), about 2.004, so
                ' decades -1 to 2 are laid out. The base is a whole decade, so an origin of 5
                ' starts at decade -1 too and the ticks fall on 1, 10, 100 and so on.
                Dim logTop As Double = System.Math.Log10(m_origin + GetRange())
                Dim majorTicks As New List(Of Double)
                Dim minorTicks As New List(Of Double)
                ' A zero origin makes logBase negative infinity, and adding 1 would never move it,
                ' so the loop stops there. A range past about 308 decades (a linear range kept
                ' when the axis turns logarithmic) makes logTop infinite, which no count reaches.
                Do While logBase <= logTop AndAlso Not Double.IsNegativeInfinity(logBase) AndAlso Not Double.IsInfinity(logTop)
                    Dim power As Double = Math.Pow(10, logBase)
                    For Each tick As Double In GetMajorLogTicks(Me.LogTicks)
                        majorTicks.Add(tick * power)
                    Next
                    For Each tick As Double In GetMinorLogTicks(Me.LogTicks)
                        minorTicks.Add(tick * power)
                    Next
                    logBase += 1.0#
                Loop
                ReDim Me.m_majorTicks(majorTicks.Count - 1)
                majorTicks.ToArray.CopyTo(Me.m_majorTicks, 0)

                ' With MinorTicks at 0, the log branch leaves m_minorTicks as it was.
                If m_minorTickCount <> 0 Then
                    ReDim Me.m_minorTicks(minorTicks.Count - 1)
                    minorTicks.ToArray.CopyTo(Me.m_minorTicks, 0)
                End If
            Else
                ' Only a capacity hint: the number of spacings in the range. An exception raised
                ' while the lists are built leaves the previous arrays unchanged.
                Dim majorTicks As New List(Of Double)(CInt(Math.Abs(m_range / m_tickSpacing)) + 1)
                Dim minorTicks As New List(Of Double)(majorTicks.Capacity * m_minorTickCount)
                Dim minorSpacing As Double = m_tickSpacing / (m_minorTickCount + 1)
                ' The start aligns ticks to tickOrigin plus multiples of the spacing. Example:
                ' origin 7, spacing 5, tickOrigin 0 gives -7 Mod 5 = -2, so ticks fall at 5, 10,
                ' 15.
                For unrangeTicks As Double = -m_origin Mod m_tickSpacing + m_tickOrigin Mod m_tickSpacing To m_range Step m_tickSpacing
                    Dim value As Double = unrangeTicks + m_origin
                    majorTicks.Add(value)
                    For i As Integer = 1 To m_minorTickCount
                        ' Minor ticks sit below each major tick. Example: spacing 10 with one
                        ' minor gives a minor at value - 5, and none above the last major.
                        minorTicks.Add(value - i * minorSpacing)
                    Next
                Next
                ReDim Me.m_majorTicks(majorTicks.Count - 1)
                majorTicks.ToArray.CopyTo(Me.m_majorTicks, 0)
                ReDim Me.m_minorTicks(minorTicks.Count - 1)
                minorTicks.ToArray.CopyTo(Me.m_minorTicks, 0)
            End If
        Catch ex As Exception
            ' If we generate an overflow exception, the ticks are not valid.  So we just
            ' ignore the problem until we can handle it later
        End Try
    End Sub

    Private Sub CalculateAutoTick()
        '    Update the tick spacing

        If Logarithmic Then
            ' A log axis always has one major tick per decade.
            m_tickSpacing = 1
            Exit Sub
        End If
        ' An axis with no pixel length yet keeps its spacing until the Size setter runs.
        If m_Size.Y = 0 Then Exit Sub

        Dim optimalTickSpacing As Double
        ' This is data units per 40-pixel slot. Example: range 1000 over 400 pixels gives 100.
        Dim tickPixels As Double = m_range / (m_Size.Y / MAJOR_TICK_PIXEL_SPACING)

        ' Example: 100 has 3 digits, so powerOfTen is 100. Below 0.5 it rounds to 0, which gives
        ' 1, and the loop below scales it.
        Dim powerOfTen As Double = Math.Pow(10, (CInt(tickPixels)).ToString.Length - 1)   '    found 1, 10, 100 etc.

        Dim optimalTickMultiplier As Double = tickPixels / powerOfTen
        Dim fraction As Double = 1
        ' Example: 0.002 becomes multiplier 2 with fraction 0.001.
        Do While optimalTickMultiplier < 1        '    get to an int
            ' Zero or negative infinity times 10 stays the same, so this guard stops the loop.
            If Double.IsNegativeInfinity(optimalTickMultiplier) OrElse optimalTickMultiplier = 0 Then Exit Do
            optimalTickMultiplier *= 10
            fraction /= 10
        Loop
        Do While optimalTickMultiplier > 10 AndAlso Not Double.IsInfinity(optimalTickMultiplier)         '    get to an int
            optimalTickMultiplier /= 10
            optimalTickMultiplier *= 10
        Loop

        ' Snaps to 1, 2, 5 or 10. Example: 250 gives 2.5, then 2, so the spacing is 200.
        If optimalTickMultiplier < 0.5 Then
            optimalTickMultiplier = 0.1
        ElseIf optimalTickMultiplier > 0.5 AndAlso optimalTickMultiplier < 1.5 Then
            optimalTickMultiplier = 1
        ElseIf optimalTickMultiplier >= 1.5 AndAlso optimalTickMultiplier < 3.5 Then
            optimalTickMultiplier = 2
        ElseIf optimalTickMultiplier >= 3.5 AndAlso optimalTickMultiplier < 7.5 Then
            optimalTickMultiplier = 5
        Else
            optimalTickMultiplier = 10
        End If

        '    the original variables should be named better really but the
        '    idea is thus
        '    optimalTickMultiplier is set to the first non zero number in the
        '    scale (e.g 2 for a scale between 180 and 250)
        '    powerOfTen is there to compensate for where this number actually
        '    occurs (e.g the hundreds column)
        '    fraction is used for ranges < 1 to calculate where the first
        '    non-zero number is (e.g. in the range 0.001 to 0.003, fraction
        '    will end up as 0.001
        '    multiply these three together and you should get your optimal
        '    tick spacing

        m_tickSpacing = optimalTickMultiplier * powerOfTen * fraction
    End Sub

    Private Sub UpdateRatio()
        '    Update the conversion ratio

        If Logarithmic Then
            ' Pixels per decade after a tick height is taken off each end. Example: 420 pixels,
            ' tick height 10 and 2 decades give 200.
            m_ratio = (m_Size.Y - m_tickHeight * 2) / Math.Log10(Math.Abs(GetRange()))
        Else
            ' A zero range gives an infinite ratio, not an exception, since this is Double
            ' division.
            m_ratio = (m_Size.Y - (m_tickHeight * 2)) / Math.Abs(m_range)
        End If
    End Sub

    Public Function Ratio() As Double
        '    Accessor method for m_ratio
        '    Required so that the  management of the scaling ratio
        '    can be controlled by the axis
        Return m_ratio
    End Function

    Public Function GetMajorTicks() As Double()
        Return m_majorTicks
    End Function

    Public Function GetMinorTicks() As Double()
        Return m_minorTicks
    End Function

    ''' <summary>
    ''' These multiply each decade's power, so 10 falls on the next decade.
    ''' </summary>
    Private Shared Function GetMajorLogTicks(ByVal style As Short) As Double()
        '    Returns what tick values are required after a multiple of 10
        '    According to the selected style
        Select Case style
            Case 1
                Return New Double() {10}
            Case 2
                Return New Double() {10}
            Case 3
                Return New Double() {10}
            Case 4
                Return New Double() {3, 10}
            Case Else
                Return New Double() {2, 5, 10}
        End Select
    End Function

    Private Shared Function GetMinorLogTicks(ByVal style As Short) As Double()
        '    Returns what minor tick values are required after a multiple of 10
        '    According to the selected style
        Select Case style
            Case 1
                Return New Double() {3}
            Case 2
                Return New Double() {2, 5}
            Case 3
                Return New Double() {2, 3, 4, 5, 6, 7, 8, 9}
            Case 4
                Return New Double() {1.5, 2, 2.5, 4, 5, 6, 7, 8, 9}
            Case Else
                Return New Double() {1.5, 3, 4, 6, 7, 8, 9}
        End Select
    End Function
End Class
