' Shared helpers for painting WinForms controls: GDI font metrics, a cached theme border colour,
' colour and geometry arithmetic, and renderers for buttons, radio buttons, text boxes, scroll
' arrows, bars, highlights and shadows. The three Font* functions each open a Graphics on a
' control's window and go through GetFontTextMetrics, which selects a GDI font into the device
' context and reads a TEXTMETRIC. SystemBorderPen is built lazily from SystemBorderColor, which
' samples a themed text box only once, and RenderBorder shares that pen. The scaled DrawBar turns
' values into pixel offsets and then calls the plain DrawBar, DrawHighlight and DrawLimitLine. The
' theme renderers fall back to ControlPaint when visual styles are not available.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ControlPaint
Imports System.Windows.Forms.VisualStyles
Imports System.Runtime.InteropServices

Public NotInheritable Class CustomDrawing
  ''' <summary>
  ''' These lowercase string keys are only declared here; no member of this class reads them.
  ''' </summary>
  Public Const AppBackground As String = "appbackground"
  Public Const AppTbarForeground As String = "apptbarforeground"

  Public Const DialogBoxBackground As String = "dialogboxbackground"
  Public Const DialogBoxForeground As String = "dialogboxforeground"


  Public Const GraphBackground As String = "graphbackground"
  Public Const GraphTrace1 As String = "graphtrace1"
  Public Const GraphTrace2 As String = "graphtrace2"
  Public Const GraphTrace3 As String = "graphtrace3"
  Public Const GraphTrace4 As String = "graphtrace4"
  Public Const GraphTrace5 As String = "graphtrace5"
  Public Const GraphTrace6 As String = "graphtrace6"
  Public Const GraphTrace7 As String = "graphtrace7"
  Public Const GraphTrace8 As String = "graphtrace8"

  Public Const GrayForeground As String = "grayforeground"

  Public Const ListBoxBackground As String = "listboxbackground"
  Public Const ListBoxForeground As String = "listboxforeground"

  Public Const ScrollBars As String = "scrollbars"

  Public Const WidgetGreen As String = "widgetgreen"
  Public Const WidgetRed As String = "widgetred"
  Public Const WidgetYellow As String = "widgetyellow"
  Public Const WidgetWhite As String = "widgetwhite"

  Public Const WindowBackground As String = "windowbackground"
  Public Const WindowForeground As String = "windowforeground"
  Public Const WindowFrame As String = "windowframe"


  ''' <summary>
  ''' Declare Auto binds to the ANSI or Unicode entry point in the same way that CharSet.Auto on
  ''' TEXTMETRIC sizes its character fields, so the structure layout and the chosen GetTextMetrics
  ''' variant match.
  ''' </summary>
  Private Declare Auto Function SelectObject Lib "Gdi32.dll" (ByVal hdc As IntPtr, ByVal hgdiobj As IntPtr) As IntPtr

  Private Declare Auto Function GetTextMetrics Lib "Gdi32.dll" (ByVal hdc As IntPtr, ByRef lptm As TEXTMETRIC) As Boolean

  Private Declare Auto Function DeleteObject Lib "Gdi32.dll" (ByVal hdc As IntPtr) As Boolean

  ''' <summary>
  ''' The private constructor stops instances from being created; every other member is Shared.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>
  ''' While the HDC is held the Graphics is locked, so nothing may draw with it until ReleaseHdc
  ''' runs. The HFONT from ToHfont belongs to this method and has to be deleted here.
  ''' </summary>
  Public Shared Function GetFontTextMetrics(ByVal graphics As Graphics, ByVal f As Font) As TEXTMETRIC
    Dim txtm As TEXTMETRIC
    Dim hdc As IntPtr = graphics.GetHdc()
    Dim hfont As IntPtr = f.ToHfont()

    Try
      ' SelectObject returns the font that was selected before; putting it back before
      ' DeleteObject means the new font is no longer selected when it is deleted.
      Dim hfontPrev As IntPtr = SelectObject(hdc, hfont)
      GetTextMetrics(hdc, txtm)
      SelectObject(hdc, hfontPrev)
    Finally
      ' Finally runs even if a GDI call throws, so the HFONT and the HDC are always released.
      DeleteObject(hfont)
      graphics.ReleaseHdc(hdc)
    End Try
    Return txtm
  End Function

  ''' <summary>
  ''' Reading c.Handle creates the window handle if it does not exist yet. The result is the font's
  ''' average character width in device pixels for that window.
  ''' </summary>
  Public Shared Function FontWidth(ByVal c As Windows.Forms.Control, ByVal f As Font) As Integer
    Dim g As Graphics = Graphics.FromHwnd(c.Handle)
    Dim TextM As TEXTMETRIC = GetFontTextMetrics(g, f)
    Dim w As Integer = TextM.tmAveCharWidth
    g.Dispose()
    Return w
  End Function

  ''' <summary>
  ''' tmHeight is ascent plus descent, so it includes internal leading but not external leading.
  ''' </summary>
  Public Shared Function FontHeight(ByVal c As Windows.Forms.Control, ByVal f As Font) As Integer
    Dim g As Graphics = Graphics.FromHwnd(c.Handle)
    Dim TextM As TEXTMETRIC = GetFontTextMetrics(g, f)
    Dim w As Integer = TextM.tmHeight
    g.Dispose()
    Return w
  End Function

  ''' <summary>
  ''' External leading is the extra gap the font suggests between lines; add it to FontHeight to get
  ''' line spacing.
  ''' </summary>
  Public Shared Function FontExternalLeading(ByVal c As Windows.Forms.Control, ByVal f As Font) As Integer
    Dim g As Graphics = Graphics.FromHwnd(c.Handle)
    Dim TextM As TEXTMETRIC = GetFontTextMetrics(g, f)
    Dim w As Integer = TextM.tmExternalLeading
    g.Dispose()
    Return w
  End Function

  ''' <summary>
  ''' Field order and sizes must match the Win32 TEXTMETRIC exactly. Integer is 32-bit like LONG,
  ''' and each char field is one TCHAR whose width follows CharSet.Auto.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
  Public Structure TEXTMETRIC

    Public tmHeight As Integer
    Public tmAscent As Integer
    Public tmDescent As Integer
    Public tmInternalLeading As Integer
    Public tmExternalLeading As Integer
    Public tmAveCharWidth As Integer
    Public tmMaxCharWidth As Integer
    Public tmWeight As Integer
    Public tmOverhang As Integer
    Public tmDigitizedAspectX As Integer
    Public tmDigitizedAspectY As Integer
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Public tmFirstChar As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Public tmLastChar As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Public tmDefaultChar As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1)> Public tmBreakChar As String
    Public tmItalic As Byte
    Public tmUnderlined As Byte
    Public tmStruckOut As Byte
    Public tmPitchAndFamily As Byte
    Public tmCharSet As Byte
  End Structure

  ''' <summary>
  ''' One pen is shared by all callers and never disposed here, so callers must not dispose what
  ''' SystemBorderPen returns, or later RenderBorder calls would fail.
  ''' </summary>
  Private Shared m_systemBorderPen As Pen

  Private Shared m_systemBorderColor As Color
  Private Shared ReadOnly Property SystemBorderColor() As Color
    Get
      ' Color is a structure, so comparing it to Nothing tests for the default (empty) Color; the
      ' theme is sampled only until a real colour has been stored.
      If m_systemBorderColor = Nothing Then
        If VisualStyleInformation.IsEnabledByUser AndAlso VisualStyleInformation.IsSupportedByOS AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.TextBox.TextEdit.Normal) Then
          Dim b As Bitmap = Nothing
          Dim g As Graphics = Nothing
          Try
            ' A 2x2 bitmap is painted with the themed text box background, and its corner pixel is
            ' taken as the border colour.
            b = New Bitmap(2, 2)
            g = Graphics.FromImage(b)
            Dim vsr As New VisualStyleRenderer(VisualStyleElement.TextBox.TextEdit.Normal)
            vsr.DrawBackground(g, New Rectangle(0, 0, 2, 2))
            m_systemBorderColor = b.GetPixel(0, 0)
          Finally
            b.Dispose()
            g.Dispose()
          End Try
        Else
          ' This is the fallback when visual styles are off or the text box part is not defined.
          m_systemBorderColor = SystemColors.ControlDarkDark
        End If
      End If
      Return m_systemBorderColor
    End Get
  End Property

  Public Shared ReadOnly Property SystemBorderPen() As Pen
    Get
      ' The pen keeps whatever colour was current on the first call and is not rebuilt afterwards.
      If m_systemBorderPen Is Nothing Then m_systemBorderPen = New Pen(SystemBorderColor)
      Return m_systemBorderPen
    End Get
  End Property

  ''' <summary>
  ''' The transparency argument is the alpha value, so 0 is invisible and 255 is opaque; values
  ''' outside 0–255 make FromArgb throw. For example, Transparent(Color.Red, 128) gives half-opaque
  ''' red.
  ''' </summary>
  Public Shared Function Transparent(ByVal col As Color, ByVal transparency As Integer) As Color
    Return Color.FromArgb(transparency, col.R, col.G, col.B)
  End Function

  ''' <summary>
  ''' The net effect is to grow the rectangle by 2 on each side after a 1-pixel shift. (10,10,20,20)
  ''' becomes (9,9,20,20) and then (7,7,24,24). A gradient brush built on the result covers the fill
  ''' area with a margin.
  ''' </summary>
  Public Shared Function GetBrushRectangle(ByVal rect As Rectangle) As Rectangle
    Dim brect As New Rectangle(rect.X, rect.Y, rect.Width, rect.Height)
    brect.Offset(-1, -1)
    brect.Inflate(2, 2)
    Return brect
  End Function

  ''' <summary>
  ''' Each channel is reduced only when it is strictly greater than offset; smaller channels stay
  ''' unchanged rather than going to zero. With offset 50, (200,40,50) becomes (150,40,50). Alpha is
  ''' kept. A negative offset raises every channel, and FromArgb throws if one goes past 255.
  ''' </summary>
  Public Shared Function Dark(ByVal col As Color, ByVal offset As Integer) As Color
    Dim iRed As Integer = col.R
    Dim iGreen As Integer = col.G
    Dim iBlue As Integer = col.B

    If iRed > offset Then
      iRed -= offset
    End If

    If iGreen > offset Then
      iGreen -= offset
    End If

    If iBlue > offset Then
      iBlue -= offset
    End If

    Return Color.FromArgb(col.A, iRed, iGreen, iBlue)
  End Function

  ' Convert from degrees to radians
  Public Shared Function ToRadians(ByVal deg As Double) As Double
    ' For example, 180 degrees gives Math.PI.
    Return deg * Math.PI / 180
  End Function ' ToRadians

  ' Convert a vector to a point
  ' deg is degrees, length is the length of the vector,
  ' origin is the relative origin
  Public Shared Function VectorToPoint(ByVal deg As Double, ByVal length As Integer, ByVal origin As Point) As Point
    ' X extent of vector
    Dim x As Integer = CInt(Math.Cos(ToRadians(deg)) * length)
    ' Y extent of vector
    Dim y As Integer = CInt(Math.Sin(ToRadians(deg)) * length)
    ' The angle is measured from the +x axis, and screen y grows downward, so positive angles turn
    ' clockwise on screen. For example, deg 90, length 10 and origin (50,50) give (50,60).
    Dim rpoint As Point = New Point((origin.X + x), (origin.Y + y))
    Return rpoint
  End Function ' VectorToPoint

  ''' <summary>
  ''' Color.Empty selects the shared system pen; any other colour gets a temporary pen.
  ''' DrawRectangle puts its right and bottom edges at r.Right and r.Bottom, so the outline is one
  ''' pixel wider and taller than r.
  ''' </summary>
  Public Shared Sub RenderBorder(ByVal g As Graphics, ByVal r As Rectangle, ByVal c As Color)
    If c.IsEmpty Then
      'draw standard control border colour
      g.DrawRectangle(SystemBorderPen, r)
    Else
      Using p As New Pen(c)
        g.DrawRectangle(p, r)
      End Using
    End If
  End Sub
  ''' <summary>
  ''' The path is a rounded rectangle with radius 3. left and top are the straight-edge starts,
  ''' inset by radius, while right and bottom are the arc box origins, inset by the diameter. For
  ''' r=(0,0,40,20), that gives left=3, top=3, right=34 and bottom=14. The method fills the shape,
  ''' adds four edge gradients unless the state is Inactive, and then outlines it.
  ''' </summary>
  Public Shared Sub RenderButton(ByVal g As Graphics, ByVal r As Rectangle, ByVal c As Color, ByVal s As ButtonState, Optional ByVal border As Boolean = True)
    Dim radius As Single = 3

    ' The caller's SmoothingMode is changed and not restored, so later drawing on g stays
    ' antialiased.
    g.SmoothingMode = SmoothingMode.AntiAlias
    Using path As New GraphicsPath
      Dim diameter As Single = radius * 2
      Dim left As Single = r.Left + radius
      Dim top As Single = r.Top + radius
      Dim right As Single = r.Right - diameter
      Dim bottom As Single = r.Bottom - diameter
      path.AddLine(left, r.Top, right, r.Top)
      path.AddArc(right, r.Top, diameter, diameter, 270, 90)
      path.AddLine(r.Right, top, r.Right, bottom)
      path.AddArc(right, bottom, diameter, diameter, 0, 90)
      path.AddLine(right, r.Bottom, left, r.Bottom)
      path.AddArc(r.Left, bottom, diameter, diameter, 90, 90)
      path.AddLine(r.Left, bottom, r.Left, top)
      path.AddArc(r.Left, r.Top, diameter, diameter, 180, 90)
      path.CloseFigure()

      Using br As New SolidBrush(c)
        g.FillPath(br, path)
      End Using

      ' fDark is used only for the outline at the end.
      Dim fDark As Color = Windows.Forms.ControlPaint.Dark(c)

      Dim highlight As Color, shadow As Color

      ' highlight tints the bottom and right edges and shadow tints the top and left. Normal gives
      ' a light top-left (raised), Pushed reverses it (sunken), and Checked uses gold tints. Any
      ' other value, including combined flags, leaves both at the default Color, which is
      ' transparent black, so the bottom and right edges come out as black at alpha 200.
      If s = ButtonState.Pushed Then
        highlight = Windows.Forms.ControlPaint.Light(c, 1.0F)
        shadow = Windows.Forms.ControlPaint.Dark(c, 0.1F)
      ElseIf s = ButtonState.Normal Then
        highlight = Windows.Forms.ControlPaint.Dark(c, 0.1F)
        shadow = Windows.Forms.ControlPaint.Light(c, 1.0F)
      ElseIf s = ButtonState.Checked Then
        highlight = Windows.Forms.ControlPaint.Light(Color.Gold, 0.1F)
        shadow = Windows.Forms.ControlPaint.Light(Color.Gold, 1.0F)
      End If

      If s <> ButtonState.Inactive Then

        ' The bottom strip fades from alpha 200 at r.Bottom+1 to 0 at about radius+1 pixels above
        ' the bottom.
        Using path2 As New GraphicsPath
          path2.AddArc(right, bottom, diameter, diameter, 0, 90)
          path2.AddLine(right, r.Bottom, left, r.Bottom)
          path2.AddArc(r.Left, bottom, diameter, diameter, 90, 90)
          path2.CloseFigure()


          Using brush As New LinearGradientBrush(New Point(r.Left, (r.Bottom + 1)), New Point(r.Left, CInt(r.Bottom - radius - 1)), Color.FromArgb(200, highlight), Color.FromArgb(0, highlight))
            g.FillPath(brush, path2)
          End Using
        End Using


        ' The right strip fades horizontally from transparent near right-radius to alpha 200 just
        ' past r.Right.
        Using path2 As New GraphicsPath
          path2.AddArc(right, r.Top, diameter, diameter, 270, 90)
          path2.AddLine(r.Right, top, r.Right, r.Bottom - radius)
          path2.AddArc(right, bottom, diameter, diameter, 0, 90)
          path2.CloseFigure()

          Using brush As New LinearGradientBrush(New Point(CInt(r.Right - radius - 1), r.Top), New Point(r.Right + 1, r.Top), Color.FromArgb(0, highlight), Color.FromArgb(200, highlight))
            g.FillPath(brush, path2)
          End Using
        End Using

        ' The top strip runs from the shadow colour at its own alpha above r.Top to transparent at
        ' top+1.
        Using path2 As New GraphicsPath
          path2.AddLine(left, r.Top, right, r.Top)
          path2.AddArc(right, r.Top, diameter, diameter, 270, 90)
          path2.AddLine(r.Right, top, r.Left, top)
          path2.AddArc(r.Left, r.Top, diameter, diameter, 180, 90)
          path2.CloseFigure()

          Using brush As New LinearGradientBrush(New Point(r.Left, CInt(top + 1)), New Point(r.Left, r.Top - 1), Color.FromArgb(0, shadow), shadow)
            g.FillPath(brush, path2)
          End Using
        End Using

        ' The left strip mirrors the top strip, running horizontally from r.Left-1 to left+1.
        Using path2 As New GraphicsPath
          path2.AddArc(r.Left, r.Top, diameter, diameter, 180, 90)
          path2.AddLine(left, r.Top, left, r.Bottom)
          path2.AddArc(r.Left, bottom, diameter, diameter, 90, 90)
          path2.CloseFigure()

          Using brush As New LinearGradientBrush(New Point(CInt(left + 1), r.Top), New Point(r.Left - 1, r.Top), Color.FromArgb(0, shadow), shadow)
            g.FillPath(brush, path2)
          End Using
        End Using

      End If

      ' Inactive buttons get a much paler outline (LightLight of fDark); every other state uses
      ' fDark.
      If border = True Then
        If s = ButtonState.Inactive Then
          Using pen3 As New Pen(Windows.Forms.ControlPaint.LightLight(fDark))
            g.DrawPath(pen3, path)
          End Using
        Else
          Using pen2 As New Pen(fDark)
            g.DrawPath(pen2, path)
          End Using
        End If
      End If
    End Using
  End Sub
  ''' <summary>
  ''' States are matched by exact equality, so only these four values pick a themed part; Pushed and
  ''' other combinations draw as unchecked normal. CheckedNormal serves as the probe for whether the
  ''' radio button parts exist.
  ''' </summary>
  Public Shared Sub RenderRadioButton(ByVal g As Graphics, ByVal rect As Rectangle, ByVal state As ButtonState)
    If VisualStyleRenderer.IsSupported AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.Button.RadioButton.CheckedNormal) Then
      If state = (ButtonState.Inactive Or ButtonState.Checked) Then
        Dim vsr As New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.CheckedDisabled)
        vsr.DrawBackground(g, rect)
      ElseIf state = ButtonState.Checked Then
        Dim vsr As New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.CheckedNormal)
        vsr.DrawBackground(g, rect)
      ElseIf state = ButtonState.Inactive Then
        Dim vsr As New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.UncheckedDisabled)
        vsr.DrawBackground(g, rect)
      Else
        Dim vsr As New VisualStyleRenderer(VisualStyleElement.Button.RadioButton.UncheckedNormal)
        vsr.DrawBackground(g, rect)
      End If
    Else
      ControlPaint.DrawRadioButton(g, rect, state)
    End If
  End Sub
  ''' <summary>
  ''' borderStyle is used only in the non-themed fallback.
  ''' </summary>
  Public Shared Sub RenderTextBox(ByVal g As Graphics, ByVal rect As Rectangle, ByVal borderStyle As Border3DStyle)
    If VisualStyleRenderer.IsSupported AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.TextBox.TextEdit.Normal) Then
      Dim vsr As New VisualStyleRenderer(VisualStyleElement.TextBox.TextEdit.Normal)
      vsr.DrawBackground(g, rect)
    Else
      ControlPaint.DrawBorder3D(g, rect, borderStyle)
    End If
  End Sub

  ''' <summary>
  ''' Checked maps to the Hot (hover) part, Pushed to Pressed and anything else to Normal. Any
  ''' button value other than Up, Down or Left is drawn as Right. UpNormal serves as the probe for
  ''' the whole family of arrow parts.
  ''' </summary>
  Public Shared Sub RenderArrowButton(ByVal g As Graphics, ByVal rect As Rectangle, ByVal button As ScrollButton, ByVal state As ButtonState)
    If VisualStyleRenderer.IsSupported AndAlso VisualStyleRenderer.IsElementDefined(VisualStyleElement.ScrollBar.ArrowButton.UpNormal) Then
      Dim vsr As VisualStyleRenderer = Nothing
      If button = ScrollButton.Up Then
        If state = ButtonState.Checked Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.UpHot)
        ElseIf state = ButtonState.Pushed Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.UpPressed)
        Else
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.UpNormal)
        End If
      ElseIf button = ScrollButton.Down Then
        If state = ButtonState.Checked Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.DownHot)
        ElseIf state = ButtonState.Pushed Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.DownPressed)
        Else
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.DownNormal)
        End If
      ElseIf button = ScrollButton.Left Then
        If state = ButtonState.Checked Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.LeftHot)
        ElseIf state = ButtonState.Pushed Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.LeftPressed)
        Else
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.LeftNormal)
        End If
      Else
        If state = ButtonState.Checked Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.RightHot)
        ElseIf state = ButtonState.Pushed Then
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.RightPressed)
        Else
          vsr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.RightNormal)
        End If
      End If
      vsr.DrawBackground(g, rect)
    Else
      ControlPaint.DrawScrollButton(g, rect, button, state)
    End If
  End Sub

  ''' <summary>
  ''' An empty rectangle draws nothing. Any exception raised while drawing is caught and dropped.
  ''' </summary>
  Public Shared Sub DrawBar(ByVal g As Graphics, ByVal rect As Rectangle, ByVal c As Color, ByVal orientation As BarOrientation, ByVal border As VisibleBorderEdge, Optional ByVal appearance As Appearance = appearance.Standard)
    Try
      If rect.Height > 0 AndAlso rect.Width > 0 Then

        If appearance = appearance.Standard Then

          ' Light resolves to ControlPaint.Light through the Imports of ControlPaint. The Right
          ' orientation gets a vertical gradient; every other orientation gets a horizontal one.
          Using br As LinearGradientBrush = If(orientation = BarOrientation.Right, New LinearGradientBrush(rect, Windows.Forms.ControlPaint.Dark(c, 0.1F), Light(c, 0.01F), LinearGradientMode.Vertical), New LinearGradientBrush(rect, Windows.Forms.ControlPaint.Dark(c, 0.1F), Light(c, 0.01F), LinearGradientMode.Horizontal))
            ' The bell shape with focus 0.5 puts the lighter end colour at the centre, fading to
            ' the darker colour at both edges.
            br.SetSigmaBellShape(0.5F, 0.6F)
            ' Height+1 makes the fill reach the bottom border line, which is drawn at rect.Bottom.
            g.FillRectangle(br, New Rectangle(rect.X, rect.Y, rect.Width, rect.Height + 1))
          End Using

        Else

          Using br As New SolidBrush(c)
            g.FillRectangle(br, New Rectangle(rect.X, rect.Y, rect.Width, rect.Height + 1))
          End Using

        End If


        ' Each flag in border draws one edge, half as dark again as c. The edges sit at Right and
        ' Bottom, which lie one pixel outside the filled width.
        Using p2 As New Pen(Windows.Forms.ControlPaint.Dark(c, 0.5F))
          If (border And VisibleBorderEdge.Top) = VisibleBorderEdge.Top Then g.DrawLine(p2, rect.Left, rect.Top, rect.Right, rect.Top)
          If (border And VisibleBorderEdge.Bottom) = VisibleBorderEdge.Bottom Then g.DrawLine(p2, rect.Left, rect.Bottom, rect.Right, rect.Bottom)
          If (border And VisibleBorderEdge.Left) = VisibleBorderEdge.Left Then g.DrawLine(p2, rect.Left, rect.Top, rect.Left, rect.Bottom)
          If (border And VisibleBorderEdge.Right) = VisibleBorderEdge.Right Then g.DrawLine(p2, rect.Right, rect.Top, rect.Right, rect.Bottom)
        End Using
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' A bar barWidth thick, centred across rect, from origin to value on the min..max scale (values
  ''' are clamped to the scale). It is drawn in highPen above highLimit, lowPen below lowLimit and
  ''' middlePen between, with a line at each limit when limitsLine is set.
  ''' </summary>
  Public Shared Sub DrawBar(ByVal g As Graphics, ByVal rect As Rectangle, ByVal highPen As Color, ByVal middlePen As Color, ByVal lowPen As Color, ByVal barWidth As Integer, ByVal max As Double, ByVal min As Double, ByVal value As Double, ByVal origin As Double, ByVal highLimit As Double, ByVal lowLimit As Double, ByVal orientation As BarOrientation, ByVal limitsLine As Boolean, ByVal appearance As Appearance)
    ' Requiring max > min prevents division by zero in position.
    If max <= min OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
    Dim vertical As Boolean = (orientation = BarOrientation.Vertical)
    Dim length As Integer = If(vertical, rect.Height, rect.Width)
    Dim thickness As Integer = Math.Min(barWidth, If(vertical, rect.Width, rect.Height))
    ' Offset along the bar from its start (bottom or left) for a value on the scale.
    Dim position As Func(Of Double, Integer) = Function(v As Double) CInt((Math.Max(min, Math.Min(max, v)) - min) / (max - min) * length)
    ' The bar runs from origin to value, so values below origin extend the other way. With min
    ' -50, max 50 and length 100, origin 0 gives 50 and value -20 gives 30, a 20-pixel bar.
    Dim p1 As Integer = position(origin)
    Dim p2 As Integer = position(value)
    Dim c As Color = middlePen
    ' The unclamped value picks the colour, and the comparisons are strict, so a value equal to a
    ' limit gets middlePen.
    If value > highLimit Then
      c = highPen
    ElseIf value < lowLimit Then
      c = lowPen
    End If
    Dim bar As Rectangle
    If vertical Then
      ' Vertical offsets are measured upward from rect.Bottom, and the bar is centred across the
      ' width. For rect (0,0,30,100) with thickness 10, x is 10.
      bar = New Rectangle(rect.X + (rect.Width - thickness) \ 2, rect.Bottom - Math.Max(p1, p2), thickness, Math.Abs(p2 - p1))
    Else
      bar = New Rectangle(rect.X + Math.Min(p1, p2), rect.Y + (rect.Height - thickness) \ 2, Math.Abs(p2 - p1), thickness)
    End If
    ' The plain DrawBar fills the bar and draws all four edges; a zero-length bar, where value
    ' equals origin, draws nothing there.
    DrawBar(g, bar, c, orientation, VisibleBorderEdge.Top Or VisibleBorderEdge.Bottom Or VisibleBorderEdge.Left Or VisibleBorderEdge.Right, appearance)
    If appearance = Appearance.Standard Then DrawHighlight(g, bar, orientation)
    If limitsLine Then
      ' Limit lines use clamped positions, so a limit outside the scale is drawn at the edge of
      ' rect.
      DrawLimitLine(g, rect, vertical, position(lowLimit), lowPen)
      DrawLimitLine(g, rect, vertical, position(highLimit), highPen)
    End If
  End Sub

  ''' <summary>
  ''' The limit line is 2 pixels wide and spans the whole rect, perpendicular to the bar, at offset
  ''' at from its start.
  ''' </summary>
  Private Shared Sub DrawLimitLine(ByVal g As Graphics, ByVal rect As Rectangle, ByVal vertical As Boolean, ByVal at As Integer, ByVal c As Color)
    Using p As New Pen(c, 2)
      If vertical Then
        g.DrawLine(p, rect.X, rect.Bottom - at, rect.Right, rect.Bottom - at)
      Else
        g.DrawLine(p, rect.X + at, rect.Y, rect.X + at, rect.Bottom)
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Up gives a strip over the top third of rect, inset by 1. Any other orientation gives the right
  ''' third at full height. Only Right gets a horizontal white fade (0 to alpha 200, rightward); all
  ''' others fade vertically from alpha 220 down to 0. CInt rounds the third, so a height of 10
  ''' gives 3.
  ''' </summary>
  Public Shared Sub DrawHighlight(ByVal g As Graphics, ByVal rect As Rectangle, ByVal orientation As BarOrientation)
    Try
      Dim up As Boolean = (orientation = BarOrientation.Up)

      Dim r As Rectangle = CType(IIf(up, New Rectangle(rect.Left + 1, rect.Top + 1, rect.Width - 1, CInt(rect.Height / 3)), New Rectangle(rect.Right - CInt(rect.Width / 3), rect.Top + 1, CInt(rect.Width / 3), rect.Height)), Rectangle)
      Dim br As Rectangle = r
      ' Inflate followed by Offset gives the same rectangle as GetBrushRectangle: 3 pixels further
      ' out on the left and top and 4 pixels larger overall.
      br.Inflate(2, 2)
      br.Offset(-1, -1)

      Using lineBrush As LinearGradientBrush = If(orientation = BarOrientation.Right, New LinearGradientBrush(br, Color.FromArgb(0, 255, 255, 255), Color.FromArgb(200, 255, 255, 255), LinearGradientMode.Horizontal), New LinearGradientBrush(br, Color.FromArgb(220, 255, 255, 255), Color.FromArgb(0, 255, 255, 255), LinearGradientMode.Vertical))
        g.FillRectangle(lineBrush, r)
      End Using

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Width and height are forced to at least 1 so the gradient path is not degenerate. GDI+ reports
  ''' some invalid geometry as OutOfMemoryException, and only that exception is caught.
  ''' </summary>
  Public Shared Sub DrawShadow(ByVal g As Graphics, ByVal rect As Rectangle)
    Try

      If rect.Height < 1 Then rect.Height = 1
      If rect.Width < 1 Then rect.Width = 1

      Dim p0 As Point = New Point(rect.Left, rect.Top)
      Dim p1 As Point = New Point(rect.Right, rect.Top)
      Dim p2 As Point = New Point(rect.Right, rect.Bottom)
      Dim p3 As Point = New Point(rect.Left, rect.Bottom)

      Dim points() As Point = New Point(3) {}
      points(0) = p0
      points(1) = p1
      points(2) = p2
      points(3) = p3

      Using brush As New PathGradientBrush(points)
        Dim blend As ColorBlend = New ColorBlend(3)
        ' For a PathGradientBrush, position 0 is the boundary and 1 the centre. The edges are
        ' transparent, and grey at alpha 180 starts 10% of the way in and holds to the centre.
        blend.Colors = New Color() {Color.Transparent, Color.FromArgb(180, Color.DarkGray), Color.FromArgb(180, Color.DarkGray)}
        blend.Positions = New Single() {0.0F, 0.1F, 1.0F}
        brush.InterpolationColors = blend
        g.FillRectangle(brush, rect)
      End Using
    Catch ex As OutOfMemoryException
    End Try
  End Sub

  ''' <summary>
  ''' Clamps value into min..max (note that max comes first), then converts it implicitly to Integer
  ''' with half-to-even rounding. With max 10 and min 0, 12.7 gives 10 and 4.5 gives 4.
  ''' </summary>
  Private Shared Function Normalize(ByVal max As Integer, ByVal min As Integer, ByVal value As Double) As Integer
    Dim v As Double = value
    If v > max Then
      v = max
    ElseIf v < min Then
      v = min
    End If
    Return v
  End Function

End Class
