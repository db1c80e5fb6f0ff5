' Reads and writes X window dump images that use a colour map of at most 256 entries.
' read_xwd_file opens the file three times: first to read and check the 25-value header, then to
' seek to header_size and load the colour map, then from where the map ended to fill a 32-bit
' bitmap pixel by pixel. A nonzero error code from any stage skips the later stages, and Nothing
' is returned. Write_XWD_File goes the other way: it turns the image into an 8-bit indexed bitmap
' through an in-memory GIF, then writes a fixed 100-byte header, one 12-byte entry per palette
' colour and one byte per pixel. Both directions pass every multi-byte value through SwapBytes,
' since BinaryReader and BinaryWriter work little-endian while these files hold big-endian values.
Imports System.Drawing
Imports System.IO

Public Class XWDLibrary

#Region "Private Const"
  ''' <summary>
  ''' Upper limit for colormap_entries and ncolors in the reader's header check, so every colour
  ''' index fits in one byte.
  ''' </summary>
  Private Const CMAP_ENTRIES As UInt32 = 256
  Private Const XWD_FILE_VERSION As UInt32 = 7
  ''' <summary>
  ''' The reader requires these pixmap format and byte/bit order values after swapping, and the
  ''' writer stamps them into the header.
  ''' </summary>
  Private Const ZPixmap As UInt32 = 2
  Private Const MSBFirst As UInt32 = 1
#End Region

#Region "File Structures"
  ' The header of an X window dump, in file order: 25 values of four bytes, big-endian on disk.
  Private Structure XWDFileHeader
    ''' <summary>
    ''' Count of bytes before the colour map; the reader seeks here, so any bytes beyond the fixed
    ''' 100 are skipped.
    ''' </summary>
    Public header_size As UInt32
    Public file_version As UInt32
    Public pixmap_format As UInt32
    Public pixmap_depth As UInt32
    Public pixmap_width As UInt32
    Public pixmap_height As UInt32
    Public xoffset As UInt32
    Public byte_order As UInt32
    Public bitmap_unit As UInt32
    Public bitmap_bit_order As UInt32
    Public bitmap_pad As UInt32
    Public bits_per_pixel As UInt32
    ''' <summary>
    ''' Row stride of the pixel data; after each row the reader skips bytes_per_line minus
    ''' pixmap_width bytes.
    ''' </summary>
    Public bytes_per_line As UInt32
    Public visual_class As UInt32
    Public red_mask As UInt32
    Public green_mask As UInt32
    Public blue_mask As UInt32
    Public bits_per_rgb As UInt32
    Public colormap_entries As UInt32
    ''' <summary>
    ''' Number of colour entries that the reader loads into cmap; pixel bytes index into that table.
    ''' </summary>
    Public ncolors As UInt32
    Public window_width As UInt32
    Public window_height As UInt32
    Public window_x As UInt32
    Public window_y As UInt32
    Public window_bdrwidth As UInt32
  End Structure

  ' One colour table entry: 12 bytes on disk.
  Private Structure XWDColor
    ''' <summary>
    ''' The reader skips these four bytes, and the writer stores the palette index here.
    ''' </summary>
    Public EntryNumber As UInt32
    Public Red As UInt16
    Public Green As UInt16
    Public Blue As UInt16
    ''' <summary>
    ''' The reader's flip correction compares Flags and Padding against the first entry's values.
    ''' </summary>
    Public Flags As Byte
    Public Padding As Byte
  End Structure
#End Region

#Region "METHODS"
  ''' <summary>
  ''' Returns the image, or Nothing when the file is missing, the header fails the checks,
  ''' bits_per_pixel is 1, the data are too short, or any read throws; no exception escapes to the
  ''' caller.
  ''' </summary>
  Public Shared Function read_xwd_file(fileName As String) As Image
    Dim xwd_header As XWDFileHeader
    Dim first_flags, first_padding As Byte
    Dim flags As Byte
    Dim blue, green, red As Integer
    Dim base_address As Long
    Dim bitmap_base As Long
    Dim cmap() As Color
    ' Zero while every stage so far has succeeded; a failed check or any Catch sets it, and the
    ' later stages are then skipped.
    Dim error_code As Integer
    Dim fp_xwd As FileStream
    Dim pic As Image = Nothing

    If Not System.IO.File.Exists(fileName) Then Return Nothing

    error_code = 0
    base_address = 0
    bitmap_base = 0

    Try

      Using brFile As System.IO.BinaryReader = New System.IO.BinaryReader(System.IO.File.OpenRead(fileName))

        xwd_header.header_size = SwapBytes(brFile.ReadUInt32())
        xwd_header.file_version = SwapBytes(brFile.ReadUInt32())
        xwd_header.pixmap_format = SwapBytes(brFile.ReadUInt32())
        xwd_header.pixmap_depth = SwapBytes(brFile.ReadUInt32())
        xwd_header.pixmap_width = SwapBytes(brFile.ReadUInt32())
        xwd_header.pixmap_height = SwapBytes(brFile.ReadUInt32())
        xwd_header.xoffset = SwapBytes(brFile.ReadUInt32())
        xwd_header.byte_order = SwapBytes(brFile.ReadUInt32())
        xwd_header.bitmap_unit = SwapBytes(brFile.ReadUInt32())
        xwd_header.bitmap_bit_order = SwapBytes(brFile.ReadUInt32())
        xwd_header.bitmap_pad = SwapBytes(brFile.ReadUInt32())
        xwd_header.bits_per_pixel = SwapBytes(brFile.ReadUInt32())
        xwd_header.bytes_per_line = SwapBytes(brFile.ReadUInt32())
        xwd_header.visual_class = SwapBytes(brFile.ReadUInt32())
        xwd_header.red_mask = SwapBytes(brFile.ReadUInt32())
        xwd_header.green_mask = SwapBytes(brFile.ReadUInt32())
        xwd_header.blue_mask = SwapBytes(brFile.ReadUInt32())
        xwd_header.bits_per_rgb = SwapBytes(brFile.ReadUInt32())
        xwd_header.colormap_entries = SwapBytes(brFile.ReadUInt32())
        xwd_header.ncolors = SwapBytes(brFile.ReadUInt32())
        xwd_header.window_width = SwapBytes(brFile.ReadUInt32())
        xwd_header.window_height = SwapBytes(brFile.ReadUInt32())
        xwd_header.window_x = SwapBytes(brFile.ReadUInt32())
        xwd_header.window_y = SwapBytes(brFile.ReadUInt32())
        xwd_header.window_bdrwidth = SwapBytes(brFile.ReadUInt32())

        ' After the 25 four-byte reads this is 100, the fixed header length that header_size is
        ' checked against.
        base_address = brFile.BaseStream.Position

        brFile.Close()

      End Using

      ' Fields are already swapped here; the dump must be version 7 ZPixmap, MSB-first in byte and
      ' bit order, depth at most 8, 1 or 8 bits per pixel and at most 256 colours, and a
      ' header_size below 100 would place the colour map inside the fixed header.
      If (xwd_header.header_size < base_address OrElse _
          xwd_header.file_version <> XWD_FILE_VERSION OrElse _
          xwd_header.pixmap_format <> ZPixmap OrElse _
          xwd_header.pixmap_depth > 8 OrElse _
          xwd_header.byte_order <> MSBFirst OrElse _
          xwd_header.bitmap_bit_order <> MSBFirst) OrElse _
          (xwd_header.bits_per_pixel <> 8 And _
          xwd_header.bits_per_pixel <> 1) OrElse _
          xwd_header.colormap_entries > CMAP_ENTRIES OrElse _
          xwd_header.ncolors > CMAP_ENTRIES Then
        error_code = 58
      End If

    Catch ex As Exception

      ' A short file or I/O failure while reading the header is handled the same way as a rejected
      ' header.
      error_code = 58

    End Try

    If error_code = 0 Then

      ' One slot per colour entry; the pixel stage uses each pixel byte directly as an index into
      ' this array.
      ReDim cmap(xwd_header.ncolors - 1)

      Try
        fp_xwd = System.IO.File.OpenRead(fileName)
        ' Skips any header bytes beyond the fixed 100 and lands on the first 12-byte colour entry.
        fp_xwd.Seek(xwd_header.header_size, SeekOrigin.Begin)

        Using brDataRef As New BinaryReader(fp_xwd)

          For index As Integer = 0 To cmap.Length - 1
            brDataRef.ReadUInt32()
            ' Each 16-bit component is swapped to its big-endian value; for example bytes C8 C8
            ' give 51400, which keeps 200 after the shift below.
            red = SwapBytes(brDataRef.ReadUInt16())
            green = SwapBytes(brDataRef.ReadUInt16())
            blue = SwapBytes(brDataRef.ReadUInt16())
            flags = brDataRef.ReadByte()
            Dim padding = brDataRef.ReadByte()

            ' NOTE: Flip correction
            If index = 0 Then
              first_padding = padding
              first_flags = flags
            End If

            ' When both padding and flags differ from entry 0, the entry is taken as misaligned:
            ' stepping back 11 of its 12 bytes restarts one byte later, and index -= 1 makes the
            ' loop read the same slot again. A change in only one of the two bytes does not
            ' trigger it.
            If padding <> first_padding AndAlso flags <> first_flags Then
              fp_xwd.Seek(-11, SeekOrigin.Current)
              index -= 1
            Else
              ' Color.FromArgb needs values from 0 to 255, so each 16-bit component keeps its
              ' high byte, which carries the intensity.
              cmap(index) = Color.FromArgb((red >> 8), _
                                           (green >> 8), _
                                           (blue >> 8))
            End If
          Next

          ' This is where the colour map ended, including any bytes that the flip correction
          ' skipped, and the pixel stage starts reading here.
          bitmap_base = fp_xwd.Position

        End Using
      Catch ex As Exception
        error_code = 58
      End Try

      If error_code = 0 Then

        ' WARNING 48: begin of XWD file pixmap data (where to load it)
        Try
          Dim fp_pixmap As System.IO.FileStream
          fp_pixmap = System.IO.File.OpenRead(fileName)
          fp_pixmap.Seek(bitmap_base, SeekOrigin.Begin)

          Using brPixelData As New BinaryReader(fp_pixmap)

            ' Only 8 bits per pixel is decoded, so a 1-bit dump passes the check above but returns
            ' Nothing. The product is taken as Long so large dimensions cannot overflow. Each row
            ' is bytes_per_line long, its Width pixel bytes followed by padding.
            If xwd_header.bits_per_pixel = 8 AndAlso _
               CLng(xwd_header.pixmap_width) * CLng(xwd_header.pixmap_height) <= fp_pixmap.Length - bitmap_base Then
              ' Format32bppRgb lets SetPixel take any colour map entry directly.
              Dim bmPic = New System.Drawing.Bitmap(CInt(xwd_header.pixmap_width), _
                                          CInt(xwd_header.pixmap_height), _
                                          System.Drawing.Imaging.PixelFormat.Format32bppRgb)

              For row As Integer = 0 To xwd_header.pixmap_height - 1
                For col As Integer = 0 To xwd_header.pixmap_width - 1
                  ' A byte beyond the colour map throws; the Catch then sets the error code, and
                  ' pic stays Nothing because it is assigned only after every row is read.
                  bmPic.SetPixel(col, _
                                 row, _
                                 cmap(CInt(brPixelData.ReadByte())))
                Next
                ' Skips the row padding; for example width 10 with bytes_per_line 12 skips 2 bytes
                ' per row.
                brPixelData.ReadBytes(CInt(xwd_header.bytes_per_line - xwd_header.pixmap_width))
              Next
              pic = bmPic
            End If

          End Using
          fp_pixmap.Close()

        Catch ex As Exception
          error_code = 58
        End Try

      End If

    End If

    Return pic

  End Function

  ''' <summary>
  ''' Returns False when picture is Nothing or the GIF round trip does not give an 8-bit indexed
  ''' bitmap. File errors are not caught and reach the caller. On success it writes the header, then
  ''' the colour map, then the pixels, creating or overwriting fileName.
  ''' </summary>
  Public Shared Function Write_XWD_File(picture As System.Drawing.Image, fileName As String) As Boolean

    Dim bmPic As Bitmap = Nothing

    ' First we Have to save the picture to disk
    ' because the format needs lots of information 
    ' that I haven't the knowledge to make use of other
    ' than what was obtained by Saving a pixmap to disk.
    ' Bummer... I'll save to xwd format manually, but for three 
    ' numbers I can't figure out the meaning of I'll 
    ' cheat the file.
    ' ==============================================================
    If Not picture Is Nothing Then
      ' The bitmap reads from this stream for as long as it lives, so the stream stays open.
      Dim ms As New System.IO.MemoryStream
      ' Only an 8-bit indexed result of this round trip passes the PixelFormat check below.
      picture.Save(ms, System.Drawing.Imaging.ImageFormat.Gif)
      bmPic = New System.Drawing.Bitmap(ms)

    End If

    With bmPic
      If bmPic IsNot Nothing AndAlso .PixelFormat = System.Drawing.Imaging.PixelFormat.Format8bppIndexed Then

        ' =======================================================================
        ' Setup the file header:
        ' =======================================================================
        Dim xwd_header As XWDFileHeader
        ' Each field is swapped as it is set, so BinaryWriter's little-endian output puts
        ' big-endian values in the file; for example 7 is held as &H07000000 and written as 00 00
        ' 00 07.
        xwd_header.file_version = SwapBytes(XWD_FILE_VERSION)
        xwd_header.pixmap_format = SwapBytes(ZPixmap)
        xwd_header.pixmap_depth = SwapBytes(System.Convert.ToUInt32(8))
        xwd_header.pixmap_width = SwapBytes(System.Convert.ToUInt32(.Width))
        xwd_header.pixmap_height = SwapBytes(System.Convert.ToUInt32(.Height))
        ' 0US selects the UInt16 overload, and its zero result widens unchanged into the UInt32
        ' field.
        xwd_header.xoffset = SwapBytes(0US)
        xwd_header.byte_order = SwapBytes(MSBFirst)
        xwd_header.bitmap_unit = SwapBytes(System.Convert.ToUInt32(32))
        xwd_header.bitmap_bit_order = SwapBytes(MSBFirst)
        xwd_header.bitmap_pad = SwapBytes(System.Convert.ToUInt32(32))
        xwd_header.bits_per_pixel = SwapBytes(System.Convert.ToUInt32(8))
        ' No row padding is written, so the stride equals the width at one byte per pixel.
        xwd_header.bytes_per_line = SwapBytes(System.Convert.ToUInt32(.Width))
        xwd_header.visual_class = SwapBytes(System.Convert.ToUInt32(3))
        xwd_header.red_mask = SwapBytes(0US)
        xwd_header.green_mask = SwapBytes(0US)
        xwd_header.blue_mask = SwapBytes(0US)
        xwd_header.bits_per_rgb = SwapBytes(System.Convert.ToUInt32(8))
        xwd_header.colormap_entries = SwapBytes(System.Convert.ToUInt32(.Palette.Entries.Length))
        xwd_header.ncolors = SwapBytes(System.Convert.ToUInt32(.Palette.Entries.Length))
        xwd_header.window_height = SwapBytes(System.Convert.ToUInt32(.Height))
        xwd_header.window_width = SwapBytes(System.Convert.ToUInt32(.Width))
        xwd_header.window_x = SwapBytes(0US)
        xwd_header.window_y = SwapBytes(0US)
        xwd_header.window_bdrwidth = SwapBytes(0US)
        ' 100 is 25 fields of four bytes, so the colour map follows the header directly.
        xwd_header.header_size = SwapBytes(System.Convert.ToUInt32(100))

        ' ==========================================================================
        ' Find all of the colors in the image and their
        ' usage frequency. Palette color data is in 
        ' rgb32 format but we need to disentangle it.
        ' ==========================================================================
        Dim loopIndex32 As Int32
        Dim loopIndex8 As Int32

        ' Maps each distinct palette colour to the first index that holds it; the ContainsKey
        ' check keeps duplicates from making Add throw, and pixels of a duplicated colour are
        ' written with the first index.
        Dim colors As New Dictionary(Of Color, Byte)()
        Dim myColors As System.Drawing.Color() = .Palette.Entries

        For colorIndex As Int32 = 0 To myColors.Length - 1
          ' Count the number of used RGBs 
          ' to fill the color dictionary
          If colors.ContainsKey(myColors(colorIndex)) = False Then
            colors.Add(myColors(colorIndex), CByte(colorIndex))
          End If
        Next

        ' Write the Xwindows Color map next
        ' ======================================================================
        Dim xwColors As New List(Of XWDColor)

        For loopIndex32 = 0 To myColors.Length - 1
          Dim col32 As Color = myColors(loopIndex32)
          Dim ent As XWDColor = Nothing
          With ent
            ' The format's colour values are 16-bit (0..65535): v * 257 scales 0..255 to them,
            ' and the reader's high byte gives v back.
            .EntryNumber = SwapBytes(System.Convert.ToUInt32(loopIndex32))
            ' For example 200 * 257 = 51400 (&HC8C8), whose high byte gives 200 back.
            .Blue = SwapBytes(System.Convert.ToUInt16(col32.B * 257))
            .Red = SwapBytes(System.Convert.ToUInt16(col32.R * 257))
            .Green = SwapBytes(System.Convert.ToUInt16(col32.G * 257))
            .Flags = 7
            .Padding = 0
          End With
          xwColors.Add(ent)
        Next

        ' FileMode.Create truncates an existing file of that name.
        Using bwOutput As New System.IO.BinaryWriter(System.IO.File.Open(fileName, System.IO.FileMode.Create))

          bwOutput.Write(xwd_header.header_size)
          bwOutput.Write(xwd_header.file_version)
          bwOutput.Write(xwd_header.pixmap_format)
          bwOutput.Write(xwd_header.pixmap_depth)
          bwOutput.Write(xwd_header.pixmap_width)
          bwOutput.Write(xwd_header.pixmap_height)
          bwOutput.Write(xwd_header.xoffset)
          bwOutput.Write(xwd_header.byte_order)
          bwOutput.Write(xwd_header.bitmap_unit)
          bwOutput.Write(xwd_header.bitmap_bit_order)
          bwOutput.Write(xwd_header.bitmap_pad)
          bwOutput.Write(xwd_header.bits_per_pixel)
          bwOutput.Write(xwd_header.bytes_per_line)
          bwOutput.Write(xwd_header.visual_class)
          bwOutput.Write(xwd_header.red_mask)
          bwOutput.Write(xwd_header.green_mask)
          bwOutput.Write(xwd_header.blue_mask)
          bwOutput.Write(xwd_header.bits_per_rgb)
          ' Both fields hold the palette length, so the order of these two writes gives the same
          ' bytes.
          bwOutput.Write(xwd_header.ncolors)
          bwOutput.Write(xwd_header.colormap_entries)
          bwOutput.Write(xwd_header.window_width)
          bwOutput.Write(xwd_header.window_height)
          bwOutput.Write(xwd_header.window_x)
          bwOutput.Write(xwd_header.window_y)
          bwOutput.Write(xwd_header.window_bdrwidth)

          ' Each entry is 4 + 2 + 2 + 2 + 1 + 1 = 12 bytes, which matches what the reader consumes
          ' per colour.
          For Each entry As XWDColor In xwColors
            bwOutput.Write(entry.EntryNumber)
            bwOutput.Write(entry.Red)
            bwOutput.Write(entry.Green)
            bwOutput.Write(entry.Blue)
            bwOutput.Write(entry.Flags)
            bwOutput.Write(entry.Padding)
          Next

          For loopIndex32 = 0 To .Height - 1

            For loopIndex8 = 0 To .Width - 1
              ' GetPixel returns the palette colour, and the dictionary turns it back into its
              ' one-byte index.
              bwOutput.Write(colors(.GetPixel(loopIndex8, loopIndex32)))
            Next

          Next

        End Using

        Return True
      End If

      ' Reached when the image was Nothing or not 8-bit indexed.
      Return False

    End With

  End Function
#End Region

#Region "Private Methods"
  ''' <summary>
  ''' Reverses the four bytes; for example &amp;H00000064 becomes &amp;H64000000. Applying it twice
  ''' restores the value, so the same function serves both reading and writing.
  ''' </summary>
  Private Shared Function SwapBytes(value As UInt32) As UInt32
    Return System.Convert.ToUInt32(((value And 255) << 24 Or (value And 65280) << 8 Or (value And 16711680) >> 8) Or (value And &HFF000000) >> 24)
  End Function

  ''' <summary>
  ''' Two-byte form, used for the colour components; for example &amp;H00C8 becomes &amp;HC800.
  ''' </summary>
  Private Shared Function SwapBytes(value As UInt16) As UInt16
    Return System.Convert.ToUInt16(((value And 255) << 8 Or (value And 65280) >> 8))
  End Function

#End Region

End Class
