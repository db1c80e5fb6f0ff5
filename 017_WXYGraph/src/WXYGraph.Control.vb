Imports System.ComponentModel

<ToolboxBitmap(GetType(WXYGraph), "XYGraph.ico")> _
Partial Public Class WXYGraph
    Inherits System.Windows.Forms.UserControl

#Region "Fields"
    Private m_border As Boolean = True
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String

    '*****************************************************************************************
    '*****************************************************************************************
    'NOTE:  DEFINE YOUR WIDGET SPECIFIC VERSION NUMBER HERE
    '*****************************************************************************************
    '*****************************************************************************************
    '
    Private Const m_Version As String = "10.0"

    'Declare your class specific variables here.

    Private m_XAxis As New XYGraphAxis
    Private m_YAxis As New XYGraphAxis

    Private m_LabelFont As New System.Drawing.Font("Consolas", 11, FontStyle.Regular)

    Private m_appearance As WidgetControl.Appearance = WidgetControl.Appearance.Standard

    Private m_currentAxis As XYGraphAxis = m_XAxis
    Private m_traces As New List(Of XYGraphTrace)(4)
    Private m_currentTrace As XYGraphTrace

    Private m_GridPen As System.Drawing.Color = Drawing.Color.Black

    Private m_Marker As XYGraphGraphMarker = XYGraphGraphMarker.None
    Private m_Marker1Trace As Integer = 1
    Private m_Marker2Trace As Integer = 1

    Private m_Marker1X As Double
    Private m_Marker1Y As Double
    Private m_Marker2X As Double
    Private m_Marker2Y As Double

    Private m_Orientation As XYGraphOrientation = XYGraphOrientation.Up
    Private m_horizontal As Boolean = True

    Private m_SharedX As Boolean

    Private m_ShowGrid As XYGraphShowGrid = XYGraphShowGrid.Minor

    Private m_TraceBackground As System.Drawing.Color = Drawing.Color.White
    
    Private m_Pen As System.Drawing.Color = Drawing.Color.Black
    Private m_truePen As New System.Drawing.Pen(Drawing.Color.Black)
    Private m_trueBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
    Private m_minimumScroll As Integer = 5

    Private chosenFormat As XYGraphNumberFormat

    Private m_fullRect As System.Drawing.Rectangle
    Private m_leftAxisRect As System.Drawing.Rectangle
    Private m_bottomAxisRect As System.Drawing.Rectangle
    Private m_topTickBarRect As System.Drawing.Rectangle
    Private m_bottomTickBarRect As System.Drawing.Rectangle
    Private m_leftTickBarRect As System.Drawing.Rectangle
    Private m_leftLabelRect As System.Drawing.Rectangle
    Private m_bottomLabelRect As System.Drawing.Rectangle
    Private m_rightTickBarRect As System.Drawing.Rectangle
    Private m_markerRect As System.Drawing.Rectangle
    Private m_marker1Rect As System.Drawing.Rectangle
    Private m_marker2Rect As System.Drawing.Rectangle
    Private m_marker3Rect As System.Drawing.Rectangle
    Private m_gridRect As System.Drawing.Rectangle
    Private m_traceLabelRect As System.Drawing.Rectangle
    Private m_bottomScrollRect As System.Drawing.Rectangle
    Private m_rightScrollRect As System.Drawing.Rectangle
    Private m_dataRect As System.Drawing.Rectangle

    Private m_traceLines As Integer
    Private m_traceLabels As Integer
    Private m_textBoxHeight As Integer
    Private m_fontWidth As Integer
    Private Const m_padding As Integer = 2
    Private Const m_tickHeight As Integer = 6

    Private m_selectedMarker As Integer = 2

    Private Const Marker1MovedEvent As Integer = 0
    Private Const Marker2MovedEvent As Integer = 1
    Private Const ScrolledEvent As Integer = 2
#End Region

    ''' <summary>
    ''' Lays out the drawing areas: the trace-label legend at the top, the marker panel (one row
    ''' per marker area) at the bottom, and around the grid the tick bars, the numbering bands and
    ''' the axis label bands of the axis drawn on each side. The axes take their pixel lengths
    ''' from the grid.
    ''' </summary>
    Private Sub CreateRectangles()
        m_fullRect = New Rectangle(0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
        Dim left As Integer = m_fullRect.Left + m_padding
        Dim top As Integer = m_fullRect.Top + m_padding
        Dim right As Integer = m_fullRect.Right - m_padding
        Dim bottom As Integer = m_fullRect.Bottom - m_padding

        'Trace labels, up to 4 to a row, each row 1.5 font heights
        m_traceLabels = 0
        For Each trace As XYGraphTrace In m_traces
            If Not String.IsNullOrEmpty(trace.TraceLabel) Then m_traceLabels += 1
        Next
        m_traceLines = CInt(Math.Ceiling(m_traceLabels / 4))
        m_traceLabelRect = New Rectangle(left, top, right - left, m_traceLines * m_textBoxHeight)
        If m_traceLines > 0 Then top = m_traceLabelRect.Bottom + m_padding

        'Marker panel: marker 1, marker 2 and the delta or ratio readout stacked in rows
        Dim markerRows As Integer = 0
        Select Case m_Marker
            Case XYGraphGraphMarker.One
                markerRows = 1
            Case XYGraphGraphMarker.Two
                markerRows = 2
            Case XYGraphGraphMarker.Delta, XYGraphGraphMarker.Ratio
                markerRows = 3
        End Select
        Dim rowHeight As Integer = m_textBoxHeight + 2 * m_padding
        m_markerRect = New Rectangle(left, bottom - markerRows * rowHeight, right - left, markerRows * rowHeight)
        m_marker1Rect = New Rectangle(left, m_markerRect.Top, right - left, rowHeight)
        m_marker2Rect = New Rectangle(left, m_marker1Rect.Bottom, right - left, rowHeight)
        m_marker3Rect = New Rectangle(left, m_marker2Rect.Bottom, right - left, rowHeight)
        If markerRows > 0 Then bottom = m_markerRect.Top - m_padding

        'The axis laid across the screen is numbered at the bottom, the other on the left
        Dim acrossAxis As XYGraphAxis = If(m_horizontal, m_XAxis, m_YAxis)
        Dim sideAxis As XYGraphAxis = If(m_horizontal, m_YAxis, m_XAxis)
        Dim halfFont As Integer = CInt(FontHeight / 2) + 1
        Dim sideTicks As Integer = If(sideAxis.ShowTicks, m_tickHeight, 0)
        Dim endTicks As Integer = If(acrossAxis.ShowTicks, m_tickHeight, 0)
        Dim sideNumbers As Integer = If(sideAxis.ShowNumbering, sideAxis.Digits * m_fontWidth, 0)
        Dim acrossNumbers As Integer = If(acrossAxis.ShowNumbering, acrossAxis.Digits * m_fontWidth, 0)
        Dim sideLabel As Integer = If(sideAxis.AxisLabel.Length > 0, m_textBoxHeight, 0)
        Dim acrossLabel As Integer = If(acrossAxis.AxisLabel.Length > 0, m_textBoxHeight, 0)

        Dim gridLeft As Integer = left + sideLabel + sideNumbers + sideTicks
        Dim gridTop As Integer = top + Math.Max(endTicks, If(sideAxis.ShowNumbering, halfFont, 0))
        Dim gridRight As Integer = right - Math.Max(sideTicks, If(acrossAxis.ShowNumbering, halfFont, 0))
        Dim gridBottom As Integer = bottom - acrossLabel - acrossNumbers - endTicks
        m_gridRect = New Rectangle(gridLeft, gridTop, gridRight - gridLeft, gridBottom - gridTop)

        m_leftTickBarRect = If(sideAxis.ShowTicks, New Rectangle(gridLeft - m_tickHeight, gridTop, m_tickHeight, m_gridRect.Height), Rectangle.Empty)
        m_rightTickBarRect = If(sideAxis.ShowTicks, New Rectangle(gridRight, gridTop, m_tickHeight, m_gridRect.Height), Rectangle.Empty)
        m_topTickBarRect = If(acrossAxis.ShowTicks, New Rectangle(gridLeft, gridTop - m_tickHeight, m_gridRect.Width, m_tickHeight), Rectangle.Empty)
        m_bottomTickBarRect = If(acrossAxis.ShowTicks, New Rectangle(gridLeft, gridBottom, m_gridRect.Width, m_tickHeight), Rectangle.Empty)
        'Numbering bands reach half a font height past the grid ends, so end labels fit
        m_leftAxisRect = If(sideAxis.ShowNumbering, New Rectangle(gridLeft - sideTicks - sideNumbers, gridTop - halfFont, sideNumbers, m_gridRect.Height + 2 * halfFont), Rectangle.Empty)
        m_bottomAxisRect = If(acrossAxis.ShowNumbering, New Rectangle(gridLeft - halfFont, gridBottom + endTicks, m_gridRect.Width + 2 * halfFont, acrossNumbers), Rectangle.Empty)
        m_leftLabelRect = If(sideLabel > 0, New Rectangle(left, gridTop, sideLabel, m_gridRect.Height), Rectangle.Empty)
        m_bottomLabelRect = If(acrossLabel > 0, New Rectangle(gridLeft, gridBottom + endTicks + acrossNumbers, m_gridRect.Width, acrossLabel), Rectangle.Empty)

        m_dataRect = m_gridRect
        For Each r As Rectangle In New Rectangle() {m_leftTickBarRect, m_rightTickBarRect, m_topTickBarRect, m_bottomTickBarRect, m_leftAxisRect, m_bottomAxisRect}
            If Not r.IsEmpty Then m_dataRect = Rectangle.Union(m_dataRect, r)
        Next

        'Axis length: the grid extent along the axis plus a tick height at each end
        If m_horizontal Then
            m_XAxis.Size = New Point(0, m_gridRect.Width + 2 * m_XAxis.TickHeight)
            m_YAxis.Size = New Point(0, m_gridRect.Height + 2 * m_YAxis.TickHeight)
        Else
            m_XAxis.Size = New Point(0, m_gridRect.Height + 2 * m_XAxis.TickHeight)
            m_YAxis.Size = New Point(0, m_gridRect.Width + 2 * m_YAxis.TickHeight)
        End If
        Invalidate()
    End Sub

#Region "Dispose"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'Implemt traces to dispose.
        For Each Trace As XYGraphTrace In m_traces
            Trace.Dispose()
        Next

        If m_truePen IsNot Nothing Then
            m_truePen.Dispose()
        End If
        If m_trueBrush IsNot Nothing Then
            m_trueBrush.Dispose()
        End If

        If m_LabelFont IsNot Nothing AndAlso Not m_LabelFont.IsSystemFont Then
            m_LabelFont.Dispose()
        End If
        If Me.Font IsNot Nothing AndAlso Not Me.Font.IsSystemFont Then
            Me.Font.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Initialize"
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        Me.Title = "XYGraph"
    End Sub
#End Region

#Region "ImmediateParentForm"
    Private ReadOnly Property ImmediateParentForm() As System.Windows.Forms.Form
        Get
            Return Me.FindForm
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        Me.SetStyle( _
 ControlStyles.OptimizedDoubleBuffer Or _
 ControlStyles.ResizeRedraw Or _
 ControlStyles.AllPaintingInWmPaint Or _
 ControlStyles.UserPaint, True)

        Me.Font = New Drawing.Font("Consolas", 8, FontStyle.Regular)
        Me.DoubleBuffered = True

        m_textBoxHeight = Me.FontHeight * 1.5
        m_fontWidth = WidgetControl.CustomDrawing.FontWidth(Me, Me.Font)

        UpdatePerpAxisTickHeight()

        TraceCount = 4

        m_currentAxis = m_YAxis
        NumberFormat = XYGraphNumberFormat.Auto
        m_currentAxis = m_XAxis
        NumberFormat = XYGraphNumberFormat.Auto

        For i As Integer = 1 To TraceCount
            m_traces.Item(i - 1).TracePen = WidgetControl.WidgetManagement.pen_color(WidgetControl.Configuration.LogicalPen("GraphTrace" & (i).ToString, 256))
        Next

        m_currentTrace = m_traces.Item(0)
        TraceBackground = Drawing.SystemColors.ControlDark
        Height = 300
        Width = 400
        Title = "XYGraph"
    End Sub
#End Region

    'WARNING:
    'DO NOT EDIT THE METHODS IN THIS REGION. These are used as entry points into the 188 compiled library. Therefore any changes
    'you make will have no affect at runtime and you will not be able to trace through your widget.
#Region "ICustomTypeDescriptor"

    '********************************************************
    ' Get/Set Methods
    '********************************************************
    Public Property ID() As Short Implements WidgetControl.IWidget.ID

        Get
            Return m_ID
        End Get

        Set(ByVal Value As Short)
            m_ID = Value
        End Set

    End Property

    Public Property SysID() As Short Implements WidgetControl.IWidget.SysID

        Get
            Return m_SysID
        End Get

        Set(ByVal Value As Short)
            m_SysID = Value
        End Set

    End Property

    '********************************************************
    ' Managed Widget Subs
    '********************************************************
    ' Define member of IGenericAttributes 
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property
    Public ReadOnly Property AttributeType(ByVal name As String) As Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region

#Region "Widget Specific Methods And Subs - Dialogs"

#End Region

#Region "Internal Markers"
    Private WriteOnly Property InternalMarker1X() As Double
        Set(ByVal value As Double)
            m_Marker1X = value
        End Set
    End Property

    Private WriteOnly Property InternalMarker1Y() As Double
        Set(ByVal value As Double)
            m_Marker1Y = value
            RaiseHTBEvent(Marker1MovedEvent, "MARKER1_MOVED")
        End Set
    End Property

    Private WriteOnly Property InternalMarker2X() As Double
        Set(ByVal value As Double)
            m_Marker2X = value
        End Set
    End Property

    Private WriteOnly Property InternalMarker2Y() As Double
        Set(ByVal value As Double)
            m_Marker2Y = value
            RaiseHTBEvent(Marker2MovedEvent, "MARKER2_MOVED")
        End Set
    End Property

    Friend Sub InvalidateGrid()
        Invalidate(m_dataRect)
    End Sub

    Private Sub UpdatePerpAxisTickHeight()
        If m_XAxis.ShowTicks Then
            m_YAxis.TickHeight = m_tickHeight
        Else
            m_YAxis.TickHeight = 0
        End If
        If m_YAxis.ShowTicks Then
            m_XAxis.TickHeight = m_tickHeight
        Else
            m_XAxis.TickHeight = 0
        End If
    End Sub
#End Region

#Region "Number Formatting"
    Private Shared Function ToEngineeringString(ByVal input As Double) As String
        Dim exponent As Double = Math.Log10(Math.Abs(input))
        Dim result As String = "0"

        If Math.Abs(input) >= 1 Then
            Select Case CInt(Math.Floor(exponent))
                Case 0 To 2
                    result = input.ToString()
                Case 3 To 5
                    result = (input / 1000.0).ToString() & "K"
                Case 6 To 8
                    result = (input / 1000000.0).ToString() & "M"
                Case 9 To 11
                    result = (input / 1000000000.0).ToString() & "G"
                Case 12 To 14
                    result = (input / 1.0E+12).ToString() & "T"
                Case 15 To 17
                    result = (input / 1.0E+15).ToString() & "P"
                Case 18 To 20
                    result = (input / 1.0E+18).ToString() & "E"
                Case 21 To 23
                    result = (input / 1.0E+21).ToString() & "Z"
                Case Else
                    result = (input / 1.0E+24).ToString() & "Y"
            End Select
        ElseIf Math.Abs(input) > 0 Then
            Select Case CInt(Math.Floor(exponent))
                Case -3 To -1
                    result = (input * 1000.0).ToString() & "m"
                Case -6 To -4
                    result = (input * 1000000.0).ToString() & "u"
                Case -9 To -7
                    result = (input * 1000000000.0).ToString() & "n"
                Case -12 To -10
                    result = (input * 1.0E+12).ToString() & "p"
                Case -15 To -13
                    result = (input * 1.0E+15).ToString() & "f"
                Case -18 To -16
                    result = (input * 1.0E+18).ToString() & "a"
                Case -21 To -19
                    result = (input * 1.0E+21).ToString() & "z"
                Case Else
                    result = (input * 1.0E+24).ToString() & "y"
            End Select
        End If

        Return result
    End Function

    Public Function GetTickLabel(ByVal d As Double, ByVal numFormat As XYGraphNumberFormat, Optional ByVal logFlag As Boolean = False) As String
        Dim decimalPlaces As Integer
        Dim label As String = String.Empty
        decimalPlaces = DecimalPoints(TickSpacing)
        label = FormatToString(d, If(numFormat = XYGraphNumberFormat.Auto, chosenFormat, numFormat), decimalPlaces)
        Return label
    End Function

    Private Function FormatToString(ByVal d As Double, ByVal numFormat As XYGraphNumberFormat, ByVal decimalPlaces As Integer) As String
        Select Case numFormat
            Case XYGraphNumberFormat.Fixed
                Return d.ToString("F" & decimalPlaces.ToString())
            Case XYGraphNumberFormat.Scientific
                Return d.ToString("E" & decimalPlaces.ToString())
            Case XYGraphNumberFormat.Engineering
                Return ToEngineeringString(d)
            Case XYGraphNumberFormat.Minutes
                Dim minuteSpan As TimeSpan = TimeSpan.FromSeconds(d)
                Return CInt(Math.Floor(minuteSpan.TotalMinutes)).ToString() & ":" & minuteSpan.Seconds.ToString()
            Case XYGraphNumberFormat.Hours
                Dim hourSpan As TimeSpan = TimeSpan.FromSeconds(d)
                Return CInt(Math.Floor(hourSpan.TotalHours)).ToString() & ":" & hourSpan.Minutes.ToString() & ":" & hourSpan.Seconds.ToString()
            Case XYGraphNumberFormat.Days
                Dim daySpan As TimeSpan = TimeSpan.FromSeconds(d)
                Return CInt(Math.Floor(daySpan.TotalDays)).ToString() & ":" & daySpan.Hours.ToString() & ":" & daySpan.Minutes.ToString() & ":" & daySpan.Seconds.ToString()
            Case XYGraphNumberFormat.Clock12
                Dim clock12 As New DateTime
                clock12 = clock12.AddSeconds(d)
                Return clock12.ToString("h:mm:ss tt")
            Case XYGraphNumberFormat.Clock24
                Dim clock24 As New DateTime
                clock24 = clock24.AddSeconds(d)
                Return clock24.ToString("HH:mm:ss")
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Function FindBestFitFormat(ByVal n As Double, ByVal logFlag As Boolean, ByVal decimalPlaces As Integer) As XYGraphNumberFormat
        Dim bestFormat As Integer = 0
        Dim shortestLength As Integer = 1000
        Dim length As Integer
        For format As Integer = 1 To CInt(XYGraphNumberFormat.Scientific)
            length = FormatToString(n, CType(format, XYGraphNumberFormat), decimalPlaces).Length
            If length < shortestLength Then
                shortestLength = length
                bestFormat = format
            End If
        Next
        Return CType(bestFormat, XYGraphNumberFormat)
    End Function

    Private Shared Function DecimalPoints(ByVal number As Double) As Integer
        Dim text As String = number.ToString("0.##########", System.Globalization.CultureInfo.InvariantCulture)
        If text.IndexOf("."c) <> -1 Then
            Return text.Length - text.IndexOf("."c) - 1
        End If
        Return 0
    End Function

    Private Shared Function GetYOrientation(ByVal xOrientation As XYGraphOrientation) As XYGraphOrientation
        Dim result As XYGraphOrientation
        Select Case xOrientation
            Case XYGraphOrientation.Up
                Return XYGraphOrientation.Right
            Case XYGraphOrientation.Down
                Return XYGraphOrientation.Left
            Case XYGraphOrientation.Left
                Return XYGraphOrientation.Up
            Case XYGraphOrientation.Right
                Return XYGraphOrientation.Down
            Case Else
                Return result
        End Select
    End Function
#End Region

#Region "Drawing"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim horzMajor As List(Of Integer)
        Dim horzMinor As List(Of Integer)
        Dim horzText As List(Of String)
        Dim screenPoint As Point
        Dim vertMajor As List(Of Integer)
        Dim vertMinor As List(Of Integer)
        Dim vertText As List(Of String)

        Try
            If m_fullRect.Width > 0 AndAlso m_fullRect.Height > 0 Then
                Using backgroundBrush As New SolidBrush(Background)
                    e.Graphics.FillRectangle(backgroundBrush, m_fullRect)
                End Using

                If m_horizontal Then
                    horzMajor = New List(Of Integer)(m_XAxis.GetMajorTicks().Length)
                    horzText = New List(Of String)(m_XAxis.GetMajorTicks().Length)
                    horzMinor = New List(Of Integer)(m_XAxis.GetMinorTicks().Length)
                    vertMajor = New List(Of Integer)(m_YAxis.GetMajorTicks().Length)
                    vertText = New List(Of String)(m_YAxis.GetMajorTicks().Length)
                    vertMinor = New List(Of Integer)(m_YAxis.GetMinorTicks().Length)

                    For Each tick As Double In m_XAxis.GetMajorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(CSng(tick), 1.0F))
                        horzMajor.Add(screenPoint.X)
                        horzText.Add(GetTickLabel(tick, m_XAxis.NumberFormat, False))
                    Next
                    For Each tick As Double In m_XAxis.GetMinorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(CSng(tick), 1.0F))
                        horzMinor.Add(screenPoint.X)
                    Next
                    For Each tick As Double In m_YAxis.GetMajorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(1.0F, CSng(tick)))
                        vertMajor.Add(screenPoint.Y)
                        vertText.Add(GetTickLabel(tick, m_YAxis.NumberFormat, False))
                    Next
                    For Each tick As Double In m_YAxis.GetMinorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(1.0F, CSng(tick)))
                        vertMinor.Add(screenPoint.Y)
                    Next

                    Using labelBrush As New SolidBrush(Pen)
                        Using labelFormat As New StringFormat(StringFormatFlags.NoWrap)
                            labelFormat.Alignment = StringAlignment.Center
                            labelFormat.LineAlignment = StringAlignment.Center
                            labelFormat.Trimming = StringTrimming.EllipsisWord
                            If m_XAxis.AxisLabel.Length > 0 Then
                                e.Graphics.DrawString(m_XAxis.AxisLabel, Me.Font, labelBrush, m_bottomLabelRect, labelFormat)
                            End If
                            If m_YAxis.AxisLabel.Length > 0 Then
                                labelFormat.FormatFlags = labelFormat.FormatFlags Or StringFormatFlags.DirectionVertical
                                e.Graphics.DrawString(m_YAxis.AxisLabel, Me.Font, labelBrush, m_leftLabelRect, labelFormat)
                            End If
                        End Using
                    End Using
                Else
                    horzMajor = New List(Of Integer)(m_YAxis.GetMajorTicks().Length)
                    horzText = New List(Of String)(m_YAxis.GetMajorTicks().Length)
                    horzMinor = New List(Of Integer)(m_YAxis.GetMinorTicks().Length)
                    vertMajor = New List(Of Integer)(m_XAxis.GetMajorTicks().Length)
                    vertText = New List(Of String)(m_XAxis.GetMajorTicks().Length)
                    vertMinor = New List(Of Integer)(m_XAxis.GetMinorTicks().Length)

                    For Each tick As Double In m_YAxis.GetMajorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(1.0F, CSng(tick)))
                        horzMajor.Add(screenPoint.X)
                        horzText.Add(GetTickLabel(tick, m_YAxis.NumberFormat, False))
                    Next
                    For Each tick As Double In m_YAxis.GetMinorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(1.0F, CSng(tick)))
                        horzMinor.Add(screenPoint.X)
                    Next
                    For Each tick As Double In m_XAxis.GetMajorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(CSng(tick), 1.0F))
                        vertMajor.Add(screenPoint.Y)
                        vertText.Add(GetTickLabel(tick, m_XAxis.NumberFormat, False))
                    Next
                    For Each tick As Double In m_XAxis.GetMinorTicks()
                        screenPoint = GraphPointToScreenPoint(New PointF(CSng(tick), 1.0F))
                        vertMinor.Add(screenPoint.Y)
                    Next

                    Using labelBrush As New SolidBrush(Pen)
                        Using labelFormat As New StringFormat(StringFormatFlags.NoWrap)
                            labelFormat.Alignment = StringAlignment.Center
                            labelFormat.LineAlignment = StringAlignment.Center
                            labelFormat.Trimming = StringTrimming.EllipsisWord
                            If m_YAxis.AxisLabel.Length > 0 Then
                                e.Graphics.DrawString(m_YAxis.AxisLabel, m_LabelFont, labelBrush, m_bottomLabelRect, labelFormat)
                            End If
                            If m_XAxis.AxisLabel.Length > 0 Then
                                labelFormat.FormatFlags = labelFormat.FormatFlags Or StringFormatFlags.DirectionVertical
                                e.Graphics.DrawString(m_XAxis.AxisLabel, m_LabelFont, labelBrush, m_leftLabelRect, labelFormat)
                            End If
                        End Using
                    End Using
                End If

                If e.ClipRectangle.IntersectsWith(m_leftTickBarRect) OrElse _
                   e.ClipRectangle.IntersectsWith(m_rightTickBarRect) OrElse _
                   e.ClipRectangle.IntersectsWith(m_topTickBarRect) OrElse _
                   e.ClipRectangle.IntersectsWith(m_bottomTickBarRect) Then
                    DrawTicks(e.Graphics, horzMajor, horzMinor, vertMajor, vertMinor)
                End If
                If e.ClipRectangle.IntersectsWith(m_leftAxisRect) OrElse e.ClipRectangle.IntersectsWith(m_bottomAxisRect) Then
                    DrawAxis(e.Graphics, horzMajor, horzText, vertMajor, vertText)
                End If
                DrawGrid(e.Graphics, horzMajor, horzMinor, vertMajor, vertMinor)
                If e.ClipRectangle.IntersectsWith(m_traceLabelRect) Then
                    DrawTraceLabels(e.Graphics)
                End If
                If e.ClipRectangle.IntersectsWith(m_markerRect) Then
                    DrawMarkers(e.Graphics)
                End If
                WidgetControl.CustomDrawing.RenderBorder(e.Graphics, m_fullRect, Color.Empty)
            End If
        Catch ex As Exception
            ' Painting errors are ignored.
        End Try
    End Sub

    Private Sub DrawTicks(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzMinor As List(Of Integer), ByVal vertMajor As List(Of Integer), ByVal vertMinor As List(Of Integer))
        Dim oldClip As RectangleF = g.ClipBounds

        If m_horizontal Then
            If m_YAxis.ShowTicks Then
                g.SetClip(inflateRect(m_leftTickBarRect))
                g.SetClip(inflateRect(m_rightTickBarRect), System.Drawing.Drawing2D.CombineMode.Union)
                For Each tick As Integer In vertMajor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left, tick, m_leftTickBarRect.Right, tick)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left, tick, m_rightTickBarRect.Right, tick)
                Next
                For Each tick As Integer In vertMinor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left + 2, tick, m_leftTickBarRect.Right - 2, tick)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left + 2, tick, m_rightTickBarRect.Right - 2, tick)
                Next
                g.DrawRectangle(Pens.Black, m_leftTickBarRect)
                g.DrawRectangle(Pens.Black, m_rightTickBarRect)
            End If
            If m_XAxis.ShowTicks Then
                g.SetClip(inflateRect(m_topTickBarRect))
                g.SetClip(inflateRect(m_bottomTickBarRect), System.Drawing.Drawing2D.CombineMode.Union)
                For Each tick As Integer In horzMajor
                    g.DrawLine(m_truePen, tick, m_topTickBarRect.Top, tick, m_topTickBarRect.Bottom)
                    g.DrawLine(m_truePen, tick, m_bottomTickBarRect.Top, tick, m_bottomTickBarRect.Bottom)
                Next
                For Each tick As Integer In horzMinor
                    g.DrawLine(m_truePen, tick, m_topTickBarRect.Top + 2, tick, m_topTickBarRect.Bottom - 2)
                    g.DrawLine(m_truePen, tick, m_bottomTickBarRect.Top + 2, tick, m_bottomTickBarRect.Bottom - 2)
                Next
                g.DrawRectangle(Pens.Black, m_topTickBarRect)
                g.DrawRectangle(Pens.Black, m_bottomTickBarRect)
            End If
        Else
            If m_YAxis.ShowTicks Then
                g.SetClip(inflateRect(m_topTickBarRect))
                g.SetClip(inflateRect(m_bottomTickBarRect), System.Drawing.Drawing2D.CombineMode.Union)
                For Each tick As Integer In horzMajor
                    g.DrawLine(m_truePen, tick, m_topTickBarRect.Top, tick, m_topTickBarRect.Bottom)
                    g.DrawLine(m_truePen, tick, m_bottomTickBarRect.Top, tick, m_bottomTickBarRect.Bottom)
                Next
                For Each tick As Integer In horzMinor
                    g.DrawLine(m_truePen, tick, m_topTickBarRect.Top + 2, tick, m_topTickBarRect.Bottom - 2)
                    g.DrawLine(m_truePen, tick, m_bottomTickBarRect.Top + 2, tick, m_bottomTickBarRect.Bottom - 2)
                Next
                g.DrawRectangle(Pens.Black, m_topTickBarRect)
                g.DrawRectangle(Pens.Black, m_bottomTickBarRect)
            End If
            If m_XAxis.ShowTicks Then
                g.SetClip(inflateRect(m_leftTickBarRect))
                g.SetClip(inflateRect(m_rightTickBarRect), System.Drawing.Drawing2D.CombineMode.Union)
                For Each tick As Integer In vertMajor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left, tick, m_leftTickBarRect.Right, tick)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left, tick, m_rightTickBarRect.Right, tick)
                Next
                For Each tick As Integer In vertMinor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left + 2, tick, m_leftTickBarRect.Right - 2, tick)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left + 2, tick, m_rightTickBarRect.Right - 2, tick)
                Next
                g.DrawRectangle(Pens.Black, m_leftTickBarRect)
                g.DrawRectangle(Pens.Black, m_rightTickBarRect)
            End If
        End If

        g.SetClip(oldClip)
    End Sub

    Private Sub DrawAxis(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzText As List(Of String), ByVal vertMajor As List(Of Integer), ByVal vertText As List(Of String))
        Dim halfFont As Integer
        Dim oldClip As RectangleF = g.ClipBounds
        g.SetClip(inflateRect(m_leftAxisRect))
        g.SetClip(inflateRect(m_bottomAxisRect), System.Drawing.Drawing2D.CombineMode.Union)
        halfFont = CInt(Me.FontHeight / 2) + 1

        If m_horizontal Then
            Using textFormat As New StringFormat(StringFormatFlags.NoWrap)
                textFormat.Alignment = StringAlignment.Center
                textFormat.LineAlignment = StringAlignment.Center
                If m_YAxis.ShowNumbering Then
                    For i As Integer = 0 To vertMajor.Count - 1
                        g.DrawString(vertText(i), Me.Font, m_trueBrush, New Rectangle(m_leftAxisRect.Left, vertMajor(i) - halfFont, m_leftAxisRect.Width, Me.FontHeight), textFormat)
                    Next
                    g.DrawRectangle(m_truePen, m_leftAxisRect)
                End If
                textFormat.FormatFlags = textFormat.FormatFlags Or StringFormatFlags.DirectionVertical
                If m_XAxis.ShowNumbering Then
                    For i As Integer = 0 To horzMajor.Count - 1
                        g.DrawString(horzText(i), Me.Font, m_trueBrush, New Rectangle(horzMajor(i) - halfFont, m_bottomAxisRect.Top, Me.FontHeight, m_bottomAxisRect.Height), textFormat)
                    Next
                    g.DrawRectangle(m_truePen, m_bottomAxisRect)
                End If
            End Using
        Else
            Using textFormat As New StringFormat(StringFormatFlags.NoWrap)
                textFormat.Alignment = StringAlignment.Center
                textFormat.LineAlignment = StringAlignment.Center
                If m_XAxis.ShowNumbering Then
                    For i As Integer = 0 To vertMajor.Count - 1
                        g.DrawString(vertText(i), Me.Font, m_trueBrush, New Rectangle(m_leftAxisRect.Left, vertMajor(i) - halfFont, m_leftAxisRect.Width, Me.FontHeight), textFormat)
                    Next
                    g.DrawRectangle(m_truePen, m_leftAxisRect)
                End If
                textFormat.FormatFlags = textFormat.FormatFlags Or StringFormatFlags.DirectionVertical
                If m_YAxis.ShowNumbering Then
                    For i As Integer = 0 To horzMajor.Count - 1
                        g.DrawString(horzText(i), Me.Font, m_trueBrush, New Rectangle(horzMajor(i) - halfFont, m_bottomAxisRect.Top, Me.FontHeight, m_bottomAxisRect.Height), textFormat)
                    Next
                    g.DrawRectangle(m_truePen, m_bottomAxisRect)
                End If
            End Using
        End If

        g.SetClip(oldClip)
    End Sub

    Private Sub DrawGrid(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzMinor As List(Of Integer), ByVal vertMajor As List(Of Integer), ByVal vertMinor As List(Of Integer))
        Dim oldClip As RectangleF = g.ClipBounds
        g.SetClip(inflateRect(m_gridRect))

        If m_appearance = WidgetControl.Appearance.Standard Then
            Using gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(m_gridRect, ControlPaint.LightLight(m_TraceBackground), m_TraceBackground, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(gradientBrush, m_gridRect)
            End Using
        Else
            Using solidBrush As New SolidBrush(m_TraceBackground)
                g.FillRectangle(solidBrush, m_gridRect)
            End Using
        End If

        If ShowGrid <> XYGraphShowGrid.None Then
            Using majorPen As New System.Drawing.Pen(GridPen, 1)
                For Each position As Integer In horzMajor
                    g.DrawLine(majorPen, position, m_gridRect.Top, position, m_gridRect.Bottom)
                Next
                For Each position As Integer In vertMajor
                    g.DrawLine(majorPen, m_gridRect.Left, position, m_gridRect.Right, position)
                Next
            End Using
        End If

        If ShowGrid = XYGraphShowGrid.Minor Then
            Using minorPen As New System.Drawing.Pen(ControlPaint.Light(GridPen), 1)
                minorPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                For Each position As Integer In horzMinor
                    g.DrawLine(minorPen, position, m_gridRect.Top, position, m_gridRect.Bottom)
                Next
                For Each position As Integer In vertMinor
                    g.DrawLine(minorPen, m_gridRect.Left, position, m_gridRect.Right, position)
                Next
            End Using
        End If

        For Each graphTrace As XYGraphTrace In m_traces
            If graphTrace.TraceVisible Then DrawTrace(g, graphTrace)
        Next

        DrawMarkerPointers(g)
        g.DrawRectangle(Pens.Black, m_gridRect)
        g.SetClip(oldClip)
    End Sub

    Private Sub DrawTrace(ByVal g As Graphics, ByVal t As XYGraphTrace)
        Dim current As Point
        Dim previous As Point
        Dim bounds As Size = t.GetStartEndPoint(m_XAxis.GetRange(), m_XAxis.Origin)

        If bounds.Width <> -1 Then
            If t.PointSymbol > -1 Then
                If bounds.Width > 0 Then
                    previous = GraphPointToScreenPoint(t.Values(bounds.Width - 1))
                Else
                    previous = GraphPointToScreenPoint(t.Values(bounds.Width))
                End If
                For i As Integer = bounds.Width To bounds.Height
                    current = GraphPointToScreenPoint(t.Values(i))
                    g.DrawLine(t.TrueTracePen, previous, current)
                    previous = current
                Next
            End If

            If t.PointImage IsNot Nothing Then
                Dim imageAttr As New System.Drawing.Imaging.ImageAttributes
                Dim colorMap As New System.Drawing.Imaging.ColorMap
                colorMap.OldColor = Color.Black
                colorMap.NewColor = t.TracePen
                imageAttr.SetRemapTable(New System.Drawing.Imaging.ColorMap() {colorMap})
                For i As Integer = bounds.Width To bounds.Height
                    current = GraphPointToScreenPoint(t.Values(i))
                    g.DrawImage(t.PointImage, New Rectangle(current.X - 2, current.Y - 2, 6, 6), 0, 0, t.PointImage.Width, t.PointImage.Height, GraphicsUnit.Pixel, imageAttr)
                Next
            End If
        End If
    End Sub

    Private Sub DrawTraceLabels(ByVal g As Graphics)
        If m_traceLines > 0 Then
            Dim row As Integer
            Dim column As Integer
            Dim labelRect As Rectangle
            Dim perLine As Integer

            If m_appearance = WidgetControl.Appearance.Standard Then
                Using gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(m_traceLabelRect, ControlPaint.LightLight(m_TraceBackground), m_TraceBackground, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                    g.FillRectangle(gradientBrush, m_traceLabelRect)
                End Using
            Else
                Using solidBrush As New SolidBrush(m_TraceBackground)
                    g.FillRectangle(solidBrush, m_traceLabelRect)
                End Using
            End If

            perLine = CInt(m_traceLabels / m_traceLines)
            row = 0
            column = 0

            Using labelFormat As New StringFormat(StringFormatFlags.NoWrap)
                labelFormat.Alignment = StringAlignment.Center
                For Each graphTrace As XYGraphTrace In m_traces
                    If Not String.IsNullOrEmpty(graphTrace.TraceLabel) Then
                        labelRect = New Rectangle(m_traceLabelRect.Left + column * CInt(m_traceLabelRect.Width / perLine), _
                                                  m_traceLabelRect.Top + CInt(row * Me.FontHeight * 1.5), _
                                                  CInt(m_traceLabelRect.Width / perLine), _
                                                  CInt(Me.FontHeight * 1.5))
                        g.DrawString(graphTrace.TraceLabel, m_LabelFont, graphTrace.TrueTraceBrush, labelRect, labelFormat)

                        If column < perLine - 1 Then
                            column += 1
                        Else
                            column = 0
                            row += 1
                        End If

                        If graphTrace.PointSymbol > -1 Then
                            g.DrawLine(graphTrace.TrueTracePen, labelRect.Left + 5, labelRect.Bottom - 3, labelRect.Right - 5, labelRect.Bottom - 3)
                        End If

                        If graphTrace.PointImage IsNot Nothing Then
                            Dim imageAttr As New System.Drawing.Imaging.ImageAttributes
                            Dim colorMap As New System.Drawing.Imaging.ColorMap
                            colorMap.OldColor = Color.Black
                            colorMap.NewColor = graphTrace.TracePen
                            imageAttr.SetRemapTable(New System.Drawing.Imaging.ColorMap() {colorMap})
                            ' The step is at least 1, so a label of 10 to 12 pixels still ends.
                            For left As Integer = labelRect.Left + 5 To labelRect.Right - 5 Step Math.Max(1, CInt((labelRect.Width - 10) / 4))
                                g.DrawImage(graphTrace.PointImage, New Rectangle(left, labelRect.Bottom - 5, 6, 6), 0, 0, 6, 6, GraphicsUnit.Pixel, imageAttr)
                            Next
                        End If
                    End If
                Next
            End Using

            g.DrawRectangle(Pens.Black, m_traceLabelRect)
        End If
    End Sub

    Private Sub DrawMarkerPointers(ByVal g As Graphics)
        If Marker <> XYGraphGraphMarker.None Then
            If Marker = XYGraphGraphMarker.One Then
                DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CSng(m_Marker1X), CSng(m_Marker1Y))), True)
            Else
                DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CSng(m_Marker1X), CSng(m_Marker1Y))), True)
                DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CSng(m_Marker2X), CSng(m_Marker2Y))), False)
            End If
        End If
    End Sub

    Private Sub DrawMarkers(ByVal g As Graphics)
        If Marker <> XYGraphGraphMarker.None Then
            Using markerPen As New System.Drawing.Pen(Pen)
                Select Case Marker
                    Case XYGraphGraphMarker.One
                        DrawMarker(g, m_markerRect, 1)
                    Case XYGraphGraphMarker.Two
                        DrawMarker(g, m_marker1Rect, 1)
                        DrawMarker(g, m_marker2Rect, 2)
                    Case XYGraphGraphMarker.Delta
                        DrawMarker(g, m_marker1Rect, 1)
                        DrawMarker(g, m_marker2Rect, 2)
                        DrawMarker(g, m_marker3Rect, 3)
                    Case XYGraphGraphMarker.Ratio
                        DrawMarker(g, m_marker1Rect, 1)
                        DrawMarker(g, m_marker2Rect, 2)
                        DrawMarker(g, m_marker3Rect, 3)
                End Select
            End Using
        End If
    End Sub

    Private Shared Function inflateRect(ByVal rect As Rectangle) As Rectangle
        Return New Rectangle(rect.X, rect.Y, rect.Width + 1, rect.Height + 1)
    End Function

    Private Sub DrawMarker(ByVal g As Graphics, ByVal rect As Rectangle, ByVal position As Integer)
        Dim textRect As Rectangle
        Dim pointerRect As Rectangle
        Dim buttonRect As New Rectangle(rect.X + 2, rect.Y + 2, m_fontWidth * 6, rect.Height - 4)
        pointerRect = New Rectangle(buttonRect.X + 4, buttonRect.Y + 4, m_fontWidth, buttonRect.Height - 8)
        textRect = New Rectangle(pointerRect.Right, buttonRect.Top, buttonRect.Width - (pointerRect.Width + 2), buttonRect.Height)
        Dim xRect As New Rectangle(buttonRect.Right + 2, rect.Y + 2, CInt((rect.Width - buttonRect.Right - 6) / 2), rect.Height - 4)
        Dim yRect As New Rectangle(xRect.Right + 2, rect.Y + 2, rect.Right - 2 - xRect.Right - 2, rect.Height - 4)

        Using backgroundBrush As New SolidBrush(m_TraceBackground)
            If m_selectedMarker = position Then
                WidgetControl.CustomDrawing.RenderButton(g, buttonRect, m_TraceBackground, ButtonState.Pushed, True)
            Else
                WidgetControl.CustomDrawing.RenderButton(g, buttonRect, m_TraceBackground, ButtonState.Normal, True)
            End If
        End Using

        g.DrawRectangles(m_truePen, New Rectangle() {xRect, yRect})

        Using textFormat As New StringFormat(StringFormatFlags.NoWrap)
            textFormat.LineAlignment = StringAlignment.Center

            If position = 1 Then
                textFormat.Alignment = StringAlignment.Center
                DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, pointerRect, True)
                Using traceBrush As New SolidBrush(m_traces(m_Marker1Trace - 1).TracePen)
                    g.DrawString(" " & m_Marker1Trace.ToString(), Me.Font, traceBrush, textRect, textFormat)
                End Using
                textFormat.Alignment = StringAlignment.Near
                g.DrawString("X1 : " & m_Marker1X.ToString(), Me.Font, m_trueBrush, xRect, textFormat)
                g.DrawString("Y1 : " & m_Marker1Y.ToString(), Me.Font, m_trueBrush, yRect, textFormat)
                Return
            End If

            If position = 2 Then
                textFormat.Alignment = StringAlignment.Center
                DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, pointerRect, False)
                Using traceBrush As New SolidBrush(m_traces(m_Marker2Trace - 1).TracePen)
                    g.DrawString(" " & m_Marker2Trace.ToString(), Me.Font, traceBrush, textRect, textFormat)
                End Using
                textFormat.Alignment = StringAlignment.Near
                g.DrawString("X2 : " & m_Marker2X.ToString(), Me.Font, m_trueBrush, xRect, textFormat)
                g.DrawString("Y2 : " & m_Marker2Y.ToString(), Me.Font, m_trueBrush, yRect, textFormat)
                Return
            End If

            If position = 3 Then
                Dim signRect As New Rectangle(pointerRect.Right + 4, buttonRect.Top, m_fontWidth, buttonRect.Height)
                Dim pointer2Rect As New Rectangle(signRect.Right + 4, buttonRect.Y + 4, m_fontWidth, buttonRect.Height - 8)
                Using traceBrush As New SolidBrush(m_traces(m_Marker1Trace - 1).TracePen)
                    textFormat.Alignment = StringAlignment.Center
                    textFormat.LineAlignment = StringAlignment.Center
                    DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, pointerRect, True)
                    DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, pointer2Rect, False)
                    If Marker = XYGraphGraphMarker.Delta Then
                        g.DrawString("-", Me.Font, traceBrush, signRect, textFormat)
                        textFormat.Alignment = StringAlignment.Near
                        g.DrawString("DX : " & (m_Marker1X - m_Marker2X).ToString(), Me.Font, m_trueBrush, xRect, textFormat)
                        g.DrawString("D2 : " & (m_Marker1Y - m_Marker2Y).ToString(), Me.Font, m_trueBrush, yRect, textFormat)
                    Else
                        g.DrawString("\", Me.Font, traceBrush, signRect, textFormat)
                        textFormat.Alignment = StringAlignment.Near
                        If m_Marker2X <> 0 Then
                            g.DrawString("RX : " & (m_Marker1X / m_Marker2X).ToString(), Me.Font, m_trueBrush, xRect, textFormat)
                        Else
                            g.DrawString("RX : ********", Me.Font, m_trueBrush, xRect, textFormat)
                        End If
                        If m_Marker2Y <> 0 Then
                            g.DrawString("RY : " & (m_Marker1Y / m_Marker2Y).ToString(), Me.Font, m_trueBrush, yRect, textFormat)
                        Else
                            g.DrawString("RY : ********", Me.Font, m_trueBrush, yRect, textFormat)
                        End If
                    End If
                End Using
            End If
        End Using
    End Sub

    Private Sub DrawPointer(ByVal g As Graphics, ByVal p As System.Drawing.Pen, ByVal pnt As Point, ByVal up As Boolean)
        Dim pointerRect As Rectangle
        If Not up Then
            pointerRect = New Rectangle(pnt.X - CInt(m_fontWidth / 2), pnt.Y - Me.FontHeight, m_fontWidth, Me.FontHeight)
        Else
            pointerRect = New Rectangle(pnt.X - CInt(m_fontWidth / 2), pnt.Y, m_fontWidth, Me.FontHeight)
        End If
        DrawPointer(g, p, pointerRect, up)
    End Sub

    Private Shared Sub DrawPointer(ByVal g As Graphics, ByVal p As System.Drawing.Pen, ByVal rect As Rectangle, ByVal up As Boolean)
        Dim middle As Integer = rect.X + CInt(rect.Width / 2)
        If up Then
            g.DrawLines(p, New Point() {New Point(middle, rect.Top), _
                                        New Point(rect.Right, rect.Bottom), _
                                        New Point(rect.Left, rect.Bottom), _
                                        New Point(middle, rect.Top)})
        Else
            g.DrawLines(p, New Point() {New Point(middle, rect.Bottom), _
                                        New Point(rect.Right, rect.Top), _
                                        New Point(rect.Left, rect.Top), _
                                        New Point(middle, rect.Bottom)})
        End If
    End Sub
#End Region

#Region "Coordinates"
    Private Function ChooseMarker(ByVal clickPoint As Point, Optional ByVal Closest As Boolean = True) As Integer
        Dim marker1Point As Point
        Dim marker2Point As Point
        If m_Marker = XYGraphGraphMarker.One Then
            Return 1
        End If

        marker1Point = GraphPointToScreenPoint(New PointF(CSng(m_Marker1X), CSng(m_Marker1Y)))
        marker2Point = GraphPointToScreenPoint(New PointF(CSng(m_Marker2X), CSng(m_Marker2Y)))
        If SquaredDistance(clickPoint, marker1Point) > SquaredDistance(clickPoint, marker2Point) Then
            If Closest Then
                Return 2
            End If
            Return 1
        End If
        If Closest Then
            Return 1
        End If
        Return 2
    End Function

    Private Function ClosestTracePoint(ByVal clickPoint As Point, ByVal markerNumber As Integer) As PointF
        Dim closestIndex As Integer
        Dim selectedTrace As XYGraphTrace = Nothing
        If markerNumber = 1 Then
            selectedTrace = m_traces(m_Marker1Trace - 1)
        Else
            selectedTrace = m_traces(m_Marker2Trace - 1)
        End If
        ' As with the Home key, a trace with no points sends the marker to the origin.
        If selectedTrace.ValidPoints = 0 Then Return New PointF(CSng(m_XAxis.Origin), CSng(m_YAxis.Origin))

        closestIndex = 0
        For Each index As Integer In selectedTrace.GetVisiblePoints(m_XAxis.GetRange(), m_XAxis.Origin)
            If SquaredDistance(clickPoint, GraphPointToScreenPoint(selectedTrace.Values(index))) < SquaredDistance(clickPoint, GraphPointToScreenPoint(selectedTrace.Values(closestIndex))) Then
                closestIndex = index
            End If
        Next
        Return selectedTrace.Values(closestIndex)
    End Function

    Private Function ClosestTraceIndex(ByVal markerNumber As Integer) As Integer
        Dim closestIndex As Integer
        Dim markerPoint As PointF
        Dim selectedTrace As XYGraphTrace = Nothing
        If markerNumber = 1 Then
            selectedTrace = m_traces(m_Marker1Trace - 1)
            markerPoint = New PointF(CSng(m_Marker1X), CSng(m_Marker1Y))
        Else
            selectedTrace = m_traces(m_Marker2Trace - 1)
            markerPoint = New PointF(CSng(m_Marker2X), CSng(m_Marker2Y))
        End If

        closestIndex = 0
        For Each index As Integer In selectedTrace.GetVisiblePoints(m_XAxis.GetRange(), m_XAxis.Origin)
            If SquaredDistance(markerPoint, selectedTrace.Values(index)) < SquaredDistance(markerPoint, selectedTrace.Values(closestIndex)) Then
                closestIndex = index
            End If
        Next
        Return closestIndex
    End Function

    Private Shared Function SquaredDistance(ByVal point1 As Point, ByVal point2 As Point) As Double
        Return Math.Abs(Math.Pow(point2.X - point1.X, 2) + Math.Pow(point2.Y - point1.Y, 2))
    End Function

    Private Shared Function SquaredDistance(ByVal point1 As PointF, ByVal point2 As PointF) As Double
        Return Math.Abs(Math.Pow(point2.X - point1.X, 2) + Math.Pow(point2.Y - point1.Y, 2))
    End Function

    Private Function GraphPointToScreenPoint(ByVal graphPoint As PointF) As Point
        Dim xValue As Double
        Dim yValue As Double
        Dim xOrigin As Double
        If m_XAxis.Logarithmic Then
            xOrigin = Math.Log10(m_XAxis.Origin)
            xValue = Math.Log10(graphPoint.X)
        Else
            xOrigin = m_XAxis.Origin
            xValue = graphPoint.X
        End If

        Dim yOrigin As Double
        If m_YAxis.Logarithmic Then
            yOrigin = Math.Log10(m_YAxis.Origin)
            yValue = Math.Log10(graphPoint.Y)
        Else
            yOrigin = m_YAxis.Origin
            yValue = graphPoint.Y
        End If

        Dim result As Point
        If Orientation = XYGraphOrientation.Up Then
            result = New Point(CInt((xValue - xOrigin) * m_XAxis.Ratio() + m_gridRect.Left), CInt(m_gridRect.Bottom - (yValue - yOrigin) * m_YAxis.Ratio()))
            Return result
        End If
        If Orientation = XYGraphOrientation.Down Then
            result = New Point(CInt(m_gridRect.Right - (xValue - xOrigin) * m_XAxis.Ratio()), CInt(m_gridRect.Top + (yValue - yOrigin) * m_YAxis.Ratio()))
            Return result
        End If
        If Orientation = XYGraphOrientation.Left Then
            result = New Point(CInt(m_gridRect.Right - (yValue - yOrigin) * m_YAxis.Ratio()), CInt(m_gridRect.Bottom - (xValue - xOrigin) * m_XAxis.Ratio()))
            Return result
        End If
        result = New Point(CInt((yValue - yOrigin) * m_YAxis.Ratio() + m_gridRect.Left), CInt(m_gridRect.Top + (xValue - xOrigin) * m_XAxis.Ratio()))
        Return result
    End Function

    Private Function ScreenPointToGraphPoint(ByVal screenPoint As Point) As PointF
        Dim result As PointF
        Dim xOrigin As Double
        If m_XAxis.Logarithmic Then
            xOrigin = Math.Log10(m_XAxis.Origin)
        Else
            xOrigin = m_XAxis.Origin
        End If

        Dim yOrigin As Double
        If m_YAxis.Logarithmic Then
            yOrigin = Math.Log10(m_YAxis.Origin)
        Else
            yOrigin = m_YAxis.Origin
        End If

        If Orientation = XYGraphOrientation.Up Then
            result = New PointF(CSng((screenPoint.X - m_gridRect.Left) / m_XAxis.Ratio() + xOrigin), CSng((m_gridRect.Bottom - screenPoint.Y) / m_YAxis.Ratio() + yOrigin))
        ElseIf Orientation = XYGraphOrientation.Down Then
            result = New PointF(CSng((m_gridRect.Right - screenPoint.X) / m_XAxis.Ratio() + xOrigin), CSng((screenPoint.Y - m_gridRect.Top) / m_YAxis.Ratio() + yOrigin))
        ElseIf Orientation = XYGraphOrientation.Left Then
            result = New PointF(CSng((m_gridRect.Bottom - screenPoint.Y) / m_XAxis.Ratio() + xOrigin), CSng((m_gridRect.Right - screenPoint.X) / m_YAxis.Ratio() + yOrigin))
        Else
            result = New PointF(CSng((screenPoint.Y - m_gridRect.Top) / m_XAxis.Ratio() + xOrigin), CSng((screenPoint.X - m_gridRect.Left) / m_YAxis.Ratio() + yOrigin))
        End If

        If m_XAxis.Logarithmic Then
            result = New PointF(CSng(Math.Pow(10, result.X)), result.Y)
        End If
        If m_YAxis.Logarithmic Then
            result = New PointF(result.X, CSng(Math.Pow(10, result.Y)))
        End If
        Return result
    End Function
#End Region

#Region "Event Handlers"
    Private Sub WXYGraph_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnF1() Then
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        ElseIf (e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Space) Or e.KeyCode = Keys.Return Then
            Select Case m_selectedMarker
                Case 1
                    If m_Marker1Trace < m_traces.Count Then
                        m_Marker1Trace += 1
                    Else
                        m_Marker1Trace = 1
                    End If
                    If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                    End If
                    Invalidate()
                Case 2
                    If m_Marker2Trace < m_traces.Count Then
                        m_Marker2Trace += 1
                    Else
                        m_Marker2Trace = 1
                    End If
                    If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                    End If
                    Invalidate()
                Case 3
                    If m_Marker = XYGraphGraphMarker.Delta Then
                        m_Marker = XYGraphGraphMarker.Ratio
                        Invalidate()
                    Else
                        m_Marker = XYGraphGraphMarker.Delta
                        Invalidate()
                    End If
            End Select
        ElseIf e.KeyCode = Keys.Home Then
            Select Case m_selectedMarker
                Case 1
                    If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                    Else
                        InternalMarker1X = m_XAxis.Origin
                        InternalMarker1Y = m_YAxis.Origin
                    End If
                Case 2
                    If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                    Else
                        InternalMarker2X = m_XAxis.Origin
                        InternalMarker2Y = m_YAxis.Origin
                    End If
            End Select
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        ElseIf e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Down Then
            Dim pointIndex As Integer
            Select Case m_selectedMarker
                Case 1
                    pointIndex = ClosestTraceIndex(1)
                    If pointIndex > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(pointIndex - 1).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(pointIndex - 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
                Case 2
                    pointIndex = ClosestTraceIndex(2)
                    If pointIndex > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(pointIndex - 1).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(pointIndex - 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
            End Select
        ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Up Then
            Dim pointIndex As Integer
            Select Case m_selectedMarker
                Case 1
                    pointIndex = ClosestTraceIndex(1)
                    If pointIndex < m_traces(m_Marker1Trace - 1).ValidPoints - 1 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(pointIndex + 1).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(pointIndex + 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
                Case 2
                    pointIndex = ClosestTraceIndex(2)
                    If pointIndex < m_traces(m_Marker2Trace - 1).ValidPoints - 1 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(pointIndex + 1).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(pointIndex + 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
            End Select
        End If
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Right OrElse keyData = Keys.Left OrElse keyData = Keys.Up OrElse keyData = Keys.Down OrElse keyData = Keys.Home Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Private Sub WXYGraph_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If m_gridRect.Contains(e.Location) Then
            If e.Button = MouseButtons.Left OrElse e.Button = MouseButtons.Right Then
                Dim markerNumber As Integer = ChooseMarker(e.Location, e.Button = MouseButtons.Left)
                Dim closestPoint As PointF = ClosestTracePoint(e.Location, markerNumber)
                If markerNumber = 1 Then
                    InternalMarker1X = closestPoint.X
                    InternalMarker1Y = closestPoint.Y
                Else
                    InternalMarker2X = closestPoint.X
                    InternalMarker2Y = closestPoint.Y
                End If
                Invalidate()
            End If
        ElseIf m_markerRect.Contains(e.Location) Then
            If e.Location.X > m_markerRect.X + 2 AndAlso e.Location.X < m_markerRect.X + 2 + m_fontWidth * 6 Then
                If e.Button = MouseButtons.Right AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() Then
                    WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
                ElseIf Marker = XYGraphGraphMarker.One Then
                    If m_marker1Rect.Contains(e.Location) Then
                        m_selectedMarker = 1
                        If m_Marker1Trace < m_traces.Count Then
                            m_Marker1Trace += 1
                        Else
                            m_Marker1Trace = 1
                        End If
                        If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                            m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                            m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    End If
                ElseIf Marker = XYGraphGraphMarker.Two Then
                    If m_marker1Rect.Contains(e.Location) Then
                        m_selectedMarker = 1
                        If m_Marker1Trace < m_traces.Count Then
                            m_Marker1Trace += 1
                        Else
                            m_Marker1Trace = 1
                        End If
                        If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                            m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                            m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    ElseIf m_marker2Rect.Contains(e.Location) Then
                        m_selectedMarker = 2
                        If m_Marker2Trace < m_traces.Count Then
                            m_Marker2Trace += 1
                        Else
                            m_Marker2Trace = 1
                        End If
                        If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                            m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                            m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    End If
                ElseIf Marker = XYGraphGraphMarker.Delta Then
                    If m_marker1Rect.Contains(e.Location) Then
                        m_selectedMarker = 1
                        If m_Marker1Trace < m_traces.Count Then
                            m_Marker1Trace += 1
                        Else
                            m_Marker1Trace = 1
                        End If
                        If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                            m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                            m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    ElseIf m_marker2Rect.Contains(e.Location) Then
                        m_selectedMarker = 2
                        If m_Marker2Trace < m_traces.Count Then
                            m_Marker2Trace += 1
                        Else
                            m_Marker2Trace = 1
                        End If
                        If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                            m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                            m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    ElseIf m_marker3Rect.Contains(e.Location) Then
                        m_selectedMarker = 3
                        m_Marker = XYGraphGraphMarker.Ratio
                        Invalidate()
                    End If
                ElseIf Marker = XYGraphGraphMarker.Ratio Then
                    If m_marker1Rect.Contains(e.Location) Then
                        m_selectedMarker = 1
                        If m_Marker1Trace < m_traces.Count Then
                            m_Marker1Trace += 1
                        Else
                            m_Marker1Trace = 1
                        End If
                        Invalidate()
                        If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                            m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                            m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                        End If
                    ElseIf m_marker2Rect.Contains(e.Location) Then
                        m_selectedMarker = 2
                        If m_Marker2Trace < m_traces.Count Then
                            m_Marker2Trace += 1
                        Else
                            m_Marker2Trace = 1
                        End If
                        If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                            m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                            m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                        End If
                        Invalidate()
                    ElseIf m_marker3Rect.Contains(e.Location) Then
                        m_selectedMarker = 3
                        m_Marker = XYGraphGraphMarker.Delta
                        Invalidate()
                    End If
                End If
            End If
        ElseIf e.Button = MouseButtons.Right AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WXYGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        CreateRectangles()
    End Sub

    Private Sub RaiseHTBEvent(ByVal eventNum As Short, ByVal eventName As String)
        WidgetControl.WidgetManagement.BPW_log_event(Me, eventNum, eventName)
    End Sub
#End Region


End Class
