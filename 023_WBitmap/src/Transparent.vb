Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms

Public Partial Class Transparent : Inherits Form
    Dim loaded As Boolean = False
	Dim rect, prevRect As Rectangle
	Dim start As Point
	Dim g As Graphics
	Dim bitmapPen As Pen
	Dim inversePen As Pen
	Dim prevCursor As Cursor

	Public Sub New()
        InitializeComponent()
        AddHandler MouseDown, AddressOf Transparent_MouseDown
        AddHandler MouseMove, AddressOf Transparent_MouseMove
    End Sub

    Public ReadOnly Property ResultRectangle() As Rectangle
        Get
		Return rect
        End Get
    End Property

    ''' <summary>
    ''' OnLoad runs before the form is first shown, so the copied screen does not contain this form.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
		'
		' Change cursor
		' 
		prevCursor = Cursor
		Cursor = Cursors.Cross
		'
        ' Take a screenshot and use it as background
		'
		Dim screenshot As Bitmap = New Bitmap(Width, Height)
		Dim temp As Graphics = Graphics.FromImage(screenshot)
		temp.CopyFromScreen(0, 0, 0, 0, screenshot.Size)
		Dim textureBrush As TextureBrush = New TextureBrush(screenshot)
		' Drawing with this pen paints the original screen pixels, so redrawing an old rectangle
		' erases it.
		bitmapPen = New Pen(textureBrush, 3)
		textureBrush.Dispose()
		temp.Dispose()
		'
		' create a negative color matrix
		'
		Dim colorMatrix As ColorMatrix = New ColorMatrix(New Single()() {New Single() {-1, 0, 0, 0, 0}, New Single() {0, -1, 0, 0, 0}, New Single() {0, 0, -1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {1, 1, 1, 0, 1}})
		Dim attributes As ImageAttributes = New ImageAttributes()
		attributes.SetColorMatrix(colorMatrix)
		'
		' Convert to inverse image (which is used as brush)
		' 
        Dim inverse As Bitmap = New Bitmap(Width, Height)
        temp = Graphics.FromImage(inverse)
        ' This local shadows the field, so ResultRectangle is unaffected.
        Dim rect As Rectangle = New Rectangle(0, 0, Width, Height)
        temp.DrawImage(screenshot, rect, 0, 0, Width, Height, GraphicsUnit.Pixel, attributes)
        screenshot.Dispose()
        temp.Dispose()

        textureBrush = New TextureBrush(inverse)
        inverse.Dispose()
        ' A dashed line in inverted colours stays visible over any background.
        inversePen = New Pen(textureBrush, 1)
        inversePen.DashStyle = DashStyle.Dash
		textureBrush.Dispose()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

	''' <summary>
	''' The drag starts at the pressed point, with an empty rectangle (screen coordinates).
	''' </summary>
	Private Sub Transparent_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
		start = PointToScreen(e.Location)
		rect = New Rectangle(start, Size.Empty)
		prevRect = rect
		g = CreateGraphics()
	End Sub

	''' <summary>
	''' While the button is held, the rectangle spans the start point and the pointer, in either
	''' direction. The previous outline is painted over with the screen pixels and the new one is
	''' drawn in inverted colours.
	''' </summary>
	Private Sub Transparent_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
		If g Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
		Dim p As Point = PointToScreen(e.Location)
		rect = Rectangle.FromLTRB(Math.Min(start.X, p.X), Math.Min(start.Y, p.Y), Math.Max(start.X, p.X), Math.Max(start.Y, p.Y))
		g.DrawRectangle(bitmapPen, RectangleToClient(prevRect))
		g.DrawRectangle(inversePen, RectangleToClient(rect))
		prevRect = rect
	End Sub

	Private Sub Transparent_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
		Cursor = prevCursor
		Me.Close()
	End Sub
End Class
