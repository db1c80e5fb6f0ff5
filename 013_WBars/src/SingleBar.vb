' One bar of a WBars display, painted with its label and value panels. Max, Min, the size, show
' flags, appearance and background and text colours are Shared, so every SingleBar uses the same
' values, while the alarm settings, limits, pens and label belong to each bar. Setting Value
' checks the logarithmic rule, raises any configured alarms and repaints. OnPaint maps the numbers
' to log10 or linear space, carves the label and value slots out of the client area, and passes
' the rest to CustomDrawing.DrawBar. The owner supplies LimitsLine for drawing and serves as the
' source of logged alarms.
Partial Public Class SingleBar

    ''' <summary>
    ''' Owner passed to the constructor; OnPaint reads its LimitsLine and alarm events are logged
    ''' against it.
    ''' </summary>
    Dim bars As WBars

    ''' <summary>
    ''' owner is the WBars the bar belongs to; alarms are logged in its name.
    ''' </summary>
    Public Sub New(ByVal owner As WBars)
        bars = owner
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Shared by all bars, so changing one of these here or through Logarithmic affects every
    ''' SingleBar.
    ''' </summary>
    Friend Shared Max As Double = 100, Min As Double = 0, SingleBarWidth As Integer = 50, _
        ShowLabels As Boolean = True, ShowValues As Boolean = True, Background As Color = SystemColors.Window, _
        Appearance As WidgetControl.Appearance = WidgetControl.Appearance.Standard, LabelBackground As Color = SystemColors.Window, ValueBackground As Color = SystemColors.Window, _
        LabelPen As Color = SystemColors.WindowText, ValuePen As Color = SystemColors.WindowText
    ''' <summary>
    ''' Per-bar settings. AlarmRanges is matched by substring in the Value setter.
    ''' </summary>
    Friend AlarmRanges As String = String.Empty, AlarmType As WBars.BarsAlarmType, BarLabel As String, HighLimit As Double, _
        HighPen As Color = Color.Red, LowLimit As Double, LowPen As Color = Color.LimeGreen, MiddlePen As Color = Color.Yellow, Origin As Double, OriginPen As Color

    Friend m_Logarithmic As Boolean

    ''' <summary>
    ''' Turning it on raises any value below 1 to 1, so the later Log10 calls get positive inputs.
    ''' The shared Min and Max are raised for every bar as well.
    ''' </summary>
    Friend Property Logarithmic() As Boolean
        Get
            Return m_Logarithmic
        End Get
        Set(ByVal value As Boolean)
            m_Logarithmic = value
            If value Then
                If Min < 1 Then Min = 1
                If Max < 1 Then Max = 1
                If Origin < 1 Then Origin = 1
                If LowLimit < 1 Then LowLimit = 1
                If HighLimit < 1 Then HighLimit = 1
            End If
        End Set
    End Property

    Private m_value As WidgetControl.NumberOrString
    Friend Property Value() As WidgetControl.NumberOrString
        Get
            Return m_value
        End Get
        Set(ByVal value As WidgetControl.NumberOrString)
            ' A non-positive value on a log scale is rejected after reporting the error; the old
            ' value stays and no repaint happens.
            If Logarithmic AndAlso value.n <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
                Exit Property
            End If
            m_value = value
            'Raise Alarm if necessary
            If AlarmRanges.Length > 0 Then
                ' Each range is tested separately and case-insensitively, so one value can trigger
                ' more than one alarm. With LowLimit 20, HighLimit 80 and ranges "High,Low", a
                ' value of 85 beeps or logs once, and 50 does nothing.
                If AlarmRanges.ToLower.Contains("high") Then
                    If value.n >= HighLimit Then
                        If AlarmType = WBars.BarsAlarmType.Beep Then
                            Beep()
                        Else
                            WidgetControl.WidgetManagement.BPW_log_event(bars, 0, "ALARM")
                        End If
                    End If
                End If
                If AlarmRanges.ToLower.Contains("low") Then
                    If value.n <= LowLimit Then
                        If AlarmType = WBars.BarsAlarmType.Beep Then
                            Beep()
                        Else
                            WidgetControl.WidgetManagement.BPW_log_event(bars, 0, "ALARM")
                        End If
                    End If
                End If
                If AlarmRanges.ToLower.Contains("middle") Then
                    ' Both bounds are exclusive, so values equal to a limit fall in the high or
                    ' low range, not the middle.
                    If value.n > LowLimit AndAlso value.n < HighLimit Then
                        If AlarmType = WBars.BarsAlarmType.Beep Then
                            Beep()
                        Else
                            WidgetControl.WidgetManagement.BPW_log_event(bars, 0, "ALARM")
                        End If
                    End If
                End If
            End If
            'Only invalidate when the value is changed programatically so otherwise no unnecesary flickering
            Invalidate()
        End Set
    End Property

    Private m_orientation As WidgetControl.BarOrientation
    Public Property Orientation() As WidgetControl.BarOrientation
        Get
            Return m_orientation
        End Get
        Set(ByVal value As WidgetControl.BarOrientation)
            m_orientation = value
        End Set
    End Property


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Background is shared, so every bar gets the same fill before anything else is drawn.
        Using backPenBrush As New SolidBrush(SingleBar.Background)
            e.Graphics.FillRectangle(backPenBrush, Me.ClientRectangle)
        End Using
        Dim valueNr As Double
        Dim minNr As Double
        Dim maxNr As Double
        Dim originNr As Double
        Dim lowestNr As Double, highestNr As Double
        Dim rectBar As Rectangle
        Dim rectLabel As Rectangle, rectValue As Rectangle

        If m_Logarithmic Then
            ' If any input is non-positive, the error is reported and all mapped numbers keep
            ' their default of 0 for the drawing below.
            If Min <= 0 OrElse Max <= 0 OrElse LowLimit <= 0 OrElse HighLimit <= 0 OrElse Value.n <= 0 OrElse Origin <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
            Else
                ' Everything is mapped into log10 space. With Min 1 and Max 1000 the range is 0 to
                ' 3, so a value of 10 maps to 1, a third of the way along.
                minNr = System.Math.Log10(Min)
                maxNr = System.Math.Log10(Max)
                lowestNr = System.Math.Log10(LowLimit)
                highestNr = System.Math.Log10(HighLimit)
                valueNr = System.Math.Log10(Value.n)
                originNr = System.Math.Log10(Origin)
            End If
        Else
            minNr = Min
            maxNr = Max
            lowestNr = LowLimit
            highestNr = HighLimit
            valueNr = Value.n
            originNr = Origin
        End If

        If Me.m_orientation = WidgetControl.BarOrientation.Vertical Then
            rectBar = New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Me.ClientRectangle.Height)

            If ShowLabels Then
                ' Labels take the leftmost slot and values the next. With a font height of 14 the
                ' slot is 21: the label sits at x 0 with width 19, the value at x 21, and the bar
                ' starts at 42.
                rectBar = New Rectangle(rectBar.Left + CInt(Me.Font.Height * 1.5), rectBar.Y, rectBar.Width - CInt(Me.Font.Height * 1.5), rectBar.Height)
                rectLabel = New Rectangle(rectBar.Left - (2 + (CInt(Me.Font.Height * 1.5) - 2)), Me.ClientRectangle.Y + 1, CInt(Me.Font.Height * 1.5) - 2, Me.ClientRectangle.Height - 2)
            End If
            If ShowValues Then
                rectBar = New Rectangle(rectBar.Left + CInt(Me.Font.Height * 1.5), rectBar.Y, rectBar.Width - CInt(Me.Font.Height * 1.5), rectBar.Height)
                rectValue = New Rectangle(rectBar.Left - (2 + (CInt(Me.Font.Height * 1.5) - 2)), Me.ClientRectangle.Y + 1, _
                                          CInt(Me.Font.Height * 1.5) - 2, Me.ClientRectangle.Height - 2)
            End If
        Else
            rectBar = New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            If ShowLabels Then
                ' Each slot is cut from the bottom, so the value panel ends up between the bar and
                ' the label. With height 200 and slot 21, the label is at y 181 and the value at
                ' 160.
                rectBar.Height = rectBar.Height - CInt(Me.Font.Height * 1.5)
                rectLabel = New Rectangle(Me.ClientRectangle.X + 1, rectBar.Bottom + 2, Me.ClientRectangle.Width - 2, CInt(Me.Font.Height * 1.5) - 2)
            End If
            If ShowValues Then
                rectBar.Height = rectBar.Height - CInt(Me.Font.Height * 1.5)
                rectValue = New Rectangle(Me.ClientRectangle.X + 1, rectBar.Bottom + 2, _
                                          Me.ClientRectangle.Width - 2, CInt(Me.Font.Height * 1.5) - 2)
            End If
        End If

        ' The bars' Orientation is the way the bars are stacked, so each bar grows across it:
        ' vertically stacked bars grow to the right, side by side bars grow upward.
        WidgetControl.CustomDrawing.DrawBar(e.Graphics, rectBar, HighPen, MiddlePen, LowPen, _
                                     SingleBarWidth, maxNr, minNr, valueNr, originNr, _
                                     highestNr, lowestNr, If(m_orientation = WidgetControl.BarOrientation.Vertical, WidgetControl.BarOrientation.Horizontal, WidgetControl.BarOrientation.Vertical), bars.LimitsLine, Appearance)

        'text drawing
        If ShowLabels OrElse ShowValues Then
            Using sf As New StringFormat(StringFormatFlags.NoWrap)

                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                If m_orientation = WidgetControl.BarOrientation.Vertical Then
                    sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                End If
                ' Labels and values have separate pens, so each brush is built and disposed
                ' separately.
                Using brush As New SolidBrush(LabelPen)
                    If ShowLabels Then
                        WidgetControl.CustomDrawing.RenderButton(e.Graphics, rectLabel, LabelBackground, ButtonState.Normal, True)
                        e.Graphics.DrawString(BarLabel, Me.Font, brush, rectLabel, sf)
                    End If
                End Using

                Using brush As New SolidBrush(ValuePen)
                    If ShowValues Then
                        WidgetControl.CustomDrawing.RenderButton(e.Graphics, rectValue, ValueBackground, ButtonState.Normal, True)
                        ' A value whose t is the String type shows its s text. Otherwise n is
                        ' shown with one decimal, so 42.37 appears as "42.4".
                        e.Graphics.DrawString(IIf(Value.t Is GetType(String), Value.s, Value.n.ToString("F1")).ToString(), Me.Font, brush, rectValue, sf)
                    End If
                End Using
            End Using
        End If

    End Sub

End Class
