Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection

''' <summary>
''' The BITMAP widget (023), created through the system widget on a panel.
''' </summary>
Public Class WBitmapTests

    Private ReadOnly s As WSystemWidget.WSystemWidget = StartTests.NewSystem()
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), StartTests.Unique("bm"))).FullName

    Private Function Make() As Control
        Dim top As String = StartTests.Unique("b")
        StartTests.Create(s, top, "PANEL")
        Dim c As Control = StartTests.Create(s, top & "/pic", "BITMAP")
        s("Width") = 200
        s("Height") = 150
        Return c
    End Function

    ''' <summary>A 40x30 picture: red, with a blue left half of the top row.</summary>
    Private Function Picture(ByVal name As String, ByVal format As ImageFormat) As String
        Dim file As String = Path.Combine(dir, name)
        Using bmp As New Bitmap(40, 30, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
                g.FillRectangle(Brushes.Blue, 0, 0, 20, 1)
            End Using
            bmp.Save(file, format)
        End Using
        Return file
    End Function

    ''' <summary>GIF (and XWD, which is written through GIF) keeps colours to within a few steps.</summary>
    Private Shared Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) + Math.Abs(CInt(a.G) - b.G) + Math.Abs(CInt(a.B) - b.B) < 24
    End Function

    Private Shared Function Snap(ByVal c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    Private Shared Function Count(ByVal c As Control, ByVal r As Rectangle, ByVal match As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        Using shot As Bitmap = Snap(c)
            For x As Integer = r.Left To r.Right - 1
                For y As Integer = r.Top To r.Bottom - 1
                    If match(shot.GetPixel(x, y)) Then n += 1
                Next
            Next
        End Using
        Return n
    End Function

    Private Shared Sub Invoke(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Private Shared Function Header(ByVal file As String, ByVal field As Integer) As Long
        Dim b() As Byte = System.IO.File.ReadAllBytes(file)
        Return CLng(b(field * 4)) << 24 Or CLng(b(field * 4 + 1)) << 16 Or CLng(b(field * 4 + 2)) << 8 Or b(field * 4 + 3)
    End Function

    <Fact>
    Public Sub BitmapFileShowsBmpPngGifAndXwd()
        Dim c As Control = Make()
        For Each f In {Picture("p.bmp", ImageFormat.Bmp), Picture("p.png", ImageFormat.Png), Picture("p.gif", ImageFormat.Gif)}
            s("BitmapFile") = f
            Using shot As Bitmap = Snap(c)
                ' Unframed, the image fills the widget one pixel inside its edge.
                Assert.True(Near(Color.Red, shot.GetPixel(100, 100)))
            End Using
        Next
        Dim xwd As String = Path.Combine(dir, "p.xwd")
        Using img As Image = Image.FromFile(Picture("q.bmp", ImageFormat.Bmp))
            Assert.True(WBitmap.XWDLibrary.Write_XWD_File(img, xwd))
        End Using
        ' The header has window_width (field 20) before window_height (21), as the format has.
        Assert.Equal({40L, 30L}, {Header(xwd, 20), Header(xwd, 21)})
        s("BitmapFile") = xwd
        Assert.Equal(xwd, s("BitmapFile"))
        Using shot As Bitmap = Snap(c)
            Assert.True(Near(Color.Red, shot.GetPixel(100, 100)))
            Assert.True(Near(Color.Blue, shot.GetPixel(20, 3)))
        End Using
        ' Rows longer than the width are read without their padding: here the width (field 4)
        ' becomes 38 while bytes_per_line stays 40, and each row's last two bytes take the
        ' top-left pixel's colour.
        Dim b() As Byte = File.ReadAllBytes(xwd)
        Dim start As Integer = b.Length - 40 * 30
        b(4 * 4 + 3) = 38
        For row As Integer = 0 To 29
            b(start + row * 40 + 38) = b(start)
            b(start + row * 40 + 39) = b(start)
        Next
        ' The colour table's low bytes become 0, as in a dump that keeps each colour's intensity
        ' in the high byte.
        For entry As Integer = 0 To CInt(Header(xwd, 19)) - 1
            b(100 + entry * 12 + 5) = 0
            b(100 + entry * 12 + 7) = 0
            b(100 + entry * 12 + 9) = 0
        Next
        File.WriteAllBytes(xwd, b)
        Using img As Bitmap = CType(WBitmap.XWDLibrary.read_xwd_file(xwd), Bitmap)
            Assert.True(Near(Color.Red, img.GetPixel(0, 1)))
        End Using
        ' A file that another reader holds open, letting nobody write, still loads.
        Dim heldFile As String = Path.Combine(dir, "h.bmp")
        Using small As New Bitmap(10, 20)
            small.Save(heldFile, ImageFormat.Bmp)
        End Using
        Using held As New FileStream(heldFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            s("BitmapFile") = heldFile
            Assert.Equal(10, s("BitmapWidth"))
        End Using
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub BitmapWidthHeightAndPensNeededDescribeTheImage()
        Make()
        Assert.Equal({0, 0, 0}, {s("BitmapWidth"), s("BitmapHeight"), s("PensNeeded")})
        s("BitmapFile") = Picture("p.bmp", ImageFormat.Bmp)
        Assert.Equal({40, 30, 0}, {s("BitmapWidth"), s("BitmapHeight"), s("PensNeeded")})
        ' A GIF has a palette; its entries are the pens the image needs.
        s("BitmapFile") = Picture("p.gif", ImageFormat.Gif)
        Assert.InRange(CInt(s("PensNeeded")), 2, 256)
    End Sub

    <Fact>
    Public Sub ANonPictureBitmapFileKeepsTheShownPicture()
        Dim c As Control = Make()
        s("BitmapFile") = Picture("p.bmp", ImageFormat.Bmp)
        Dim text As String = Path.Combine(dir, "note.txt")
        System.IO.File.WriteAllText(text, "not a picture")
        s("BitmapFile") = text
        Assert.Equal({40, 30}, {s("BitmapWidth"), s("BitmapHeight")})
        ' Repainting still draws the picture (a disposed one would throw in OnPaint).
        Using shot As Bitmap = Snap(c)
            Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(100, 100).ToArgb())
        End Using
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub AutoSizeFitsTheWidgetToTheImageWithAndWithoutFrame()
        Dim c As Control = Make()
        s("BitmapFile") = Picture("p.bmp", ImageFormat.Bmp)
        s("AutoSize") = True
        Assert.Equal({42, 32}, {s("Width"), s("Height")})
        s("Width") = 300
        Assert.Equal(42, s("Width"))
        s("Frame") = True
        Dim bottom As Integer = 4
        Assert.Equal({56, 30 + 8 + 2 * bottom}, {s("Width"), s("Height")})
        Using shot As Bitmap = Snap(c)
            ' The image sits inside two frame bands of 4 pixels each, unscaled.
            Assert.Equal(Color.Blue.ToArgb(), shot.GetPixel(8, 8).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(8 + 39, 8 + 29).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), shot.GetPixel(8 + 40, 8 + 29).ToArgb())
        End Using
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub FrameShowsTheLabelInPenAndFontsWhileBorderAndBackgroundGoUnframed()
        Dim c As Control = Make()
        s("Background") = Color.FromArgb(0, 0, 255)
        s("Border") = True
        Using shot As Bitmap = Snap(c)
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), shot.GetPixel(100, 75).ToArgb())
            Assert.NotEqual(Color.FromArgb(0, 0, 255).ToArgb(), shot.GetPixel(0, 0).ToArgb())
        End Using
        s("BitmapFile") = Picture("p.png", ImageFormat.Png)
        s("Frame") = True
        s("FONTS") = "Sans,14"
        Assert.Equal("Sans,14", s("FONTS"))
        s("Label") = "MMMM"
        ' The caption box is centred on the top edge of the 10-pixel bottom band: y = 149 - 10.
        Dim caption As New Rectangle(85, 134, 30, 10)
        ' Its text is drawn in the default pen (the text colour) before any Pen is set.
        Assert.True(Count(c, caption, Function(p) p.GetBrightness() < 0.3) > 5)
        s("Pen") = Color.FromArgb(0, 200, 0)
        Assert.True(Count(c, caption, Function(p) p.ToArgb() = Color.FromArgb(0, 200, 0).ToArgb()) > 5)
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub ClickOnTheImageStoresMouseClickAndLogsMouseClicked()
        Dim c As Control = Make()
        Dim seen As New List(Of String)
        Dim handler As WidgetManagement.EventLoggedEventHandler = Sub(w, n, e) seen.Add(e)
        AddHandler WidgetManagement.EventLogged, handler
        Try
            Invoke(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 20, 30, 0))
            Assert.Empty(seen)
            s("BitmapFile") = Picture("p.bmp", ImageFormat.Bmp)
            Invoke(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 20, 30, 0))
            Assert.Equal({20, 30}, CType(s("MouseClick"), Integer()))
            s("Frame") = True
            Invoke(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 20, 30, 0))
            Assert.Equal({12, 22}, CType(s("MouseClick"), Integer()))
        Finally
            RemoveHandler WidgetManagement.EventLogged, handler
        End Try
        Assert.Equal({"MOUSE CLICKED", "MOUSE CLICKED"}, seen.ToArray())
        c.FindForm().Close()
    End Sub

    ''' <summary>Sets DumpArea while a timer drags from (10, 20) to (60, 45) on the selection form.</summary>
    Private Sub DragDump(ByVal file As String)
        Dim t As New Timer() With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim f As Form = Application.OpenForms.OfType(Of WBitmap.Transparent)().FirstOrDefault()
                               If f Is Nothing Then Return
                               t.Stop()
                               Invoke(f, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 20, 0))
                               Invoke(f, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 40, 30, 0))
                               Invoke(f, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 60, 45, 0))
                               Invoke(f, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 60, 45, 0))
                           End Sub
        t.Start()
        s("DumpArea") = file
        t.Dispose()
    End Sub

    <Fact>
    Public Sub DumpFormatTakesXwdOrBmpAndBmpDumpsAreBmp()
        Dim c As Control = Make()
        s("DumpFormat") = "bmp"
        s("DumpFormat") = "png"
        Assert.Equal("BMP", s("DumpFormat"))
        Dim file As String = Path.Combine(dir, "area")
        DragDump(file)
        Assert.Equal("BM", System.Text.Encoding.ASCII.GetString(System.IO.File.ReadAllBytes(file), 0, 2))
        s("DumpFormat") = "Xwd"
        Assert.Equal("XWD", s("DumpFormat"))
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub DumpAreaSavesTheDraggedRectangleAsXwd()
        Dim c As Control = Make()
        s("DumpFormat") = "XWD"
        Dim file As String = Path.Combine(dir, "area.xwd")
        DragDump(file)
        ' Each colour map entry (12 bytes from offset 100) holds its index as a 32-bit value and
        ' 16-bit colour values (v * 257: high byte equals low byte).
        Dim b() As Byte = System.IO.File.ReadAllBytes(file)
        Dim ncolors As Integer = CInt(Header(file, 19))
        Assert.InRange(ncolors, 2, 256)
        For i As Integer = 0 To ncolors - 1
            Dim e As Integer = 100 + 12 * i
            Assert.Equal(CLng(i), CLng(b(e)) << 24 Or CLng(b(e + 1)) << 16 Or CLng(b(e + 2)) << 8 Or b(e + 3))
            Assert.Equal({b(e + 4), b(e + 6), b(e + 8)}, {b(e + 5), b(e + 7), b(e + 9)})
        Next
        s("BitmapFile") = file
        Assert.Equal({50, 25}, {s("BitmapWidth"), s("BitmapHeight")})
        c.FindForm().Close()
    End Sub

    <Fact>
    Public Sub DumpWindowSavesTheWindowUnderThePointer()
        Dim c As Control = Make()
        s("BitmapFile") = Picture("p.bmp", ImageFormat.Bmp)
        c.Refresh()
        Application.DoEvents()
        Cursor.Position = c.PointToScreen(New Point(100, 75))
        s("DumpFormat") = "BMP"
        Dim file As String = Path.Combine(dir, "window.bmp")
        s("DumpWindow") = file
        Dim until As Date = Date.Now.AddSeconds(5)
        While Not System.IO.File.Exists(file) AndAlso Date.Now < until
            Application.DoEvents()
        End While
        Using saved As New Bitmap(file)
            Assert.Equal(c.Size, saved.Size)
            ' The window's pixels as shown: the red picture with its blue top row.
            Assert.True(Near(Color.Red, saved.GetPixel(100, 100)))
            Assert.True(Near(Color.Blue, saved.GetPixel(20, 3)))
        End Using
        c.FindForm().Close()
    End Sub

End Class
