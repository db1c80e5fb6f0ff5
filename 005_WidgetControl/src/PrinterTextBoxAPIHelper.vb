''' <summary>
''' Line indexing and scrolling for the text widgets (Printer and String), done with the text
''' box's own managed members. Scrolling brings text into view through the caret, so the caret
''' ends on the line (or character) scrolled to.
''' </summary>
Public NotInheritable Class PrinterTextBoxAPIHelper

   ''' <summary>
   ''' Index of the first character of the zero-based line; -1 past the last line.
   ''' </summary>
   Public Shared Function GetLineIndex(ByVal box As TextBoxBase, ByVal line As Integer) As Integer
      Return box.GetFirstCharIndexFromLine(line)
   End Function

   ''' <summary>
   ''' Zero-based line holding the character, counted from the line starts (Mono's TextBox counts
   ''' its own GetLineFromCharIndex from 1).
   ''' </summary>
   Public Shared Function GetLineFromCharIndex(ByVal box As TextBoxBase, ByVal index As Integer) As Integer
      Dim line As Integer = 0
      While box.GetFirstCharIndexFromLine(line + 1) >= 0 AndAlso box.GetFirstCharIndexFromLine(line + 1) <= index
         line += 1
      End While
      Return line
   End Function

   ''' <summary>
   ''' How far the view is scrolled from the start of the text. The first character sits at the top
   ''' left of an unscrolled view; Mono's TextBox reports its position moved the other way from
   ''' the box's, so the distance is taken.
   ''' </summary>
   Private Shared Function ViewOffset(ByVal box As TextBoxBase, ByVal first As Integer) As Point
      Dim p As Point = box.GetPositionFromCharIndex(first)
      Return New Point(Math.Abs(p.X - 1), Math.Abs(p.Y - 1))
   End Function

   ''' <summary>
   ''' Scrolls the view down (positive) or up (negative) by whole lines' worth of pixels.
   ''' </summary>
   Public Shared Sub ScrollVertically(ByVal box As TextBoxBase, ByVal pixels As Integer)
      Dim lineHeight As Integer = Math.Max(1, box.Font.Height)
      Dim rows As Integer = Math.Max(1, box.ClientSize.Height \ lineHeight)
      Dim lastLine As Integer = GetLineFromCharIndex(box, box.TextLength)
      Dim top As Integer = CInt(Math.Round(ViewOffset(box, 0).Y / lineHeight))
      Dim target As Integer = Math.Max(0, Math.Min(top + pixels \ lineHeight, lastLine - rows + 1))
      ' Going down, the line that must come into view is the new bottom line.
      If target > top Then target += rows - 1
      box.SelectionStart = box.GetFirstCharIndexFromLine(target)
      box.ScrollToCaret()
   End Sub

   ''' <summary>
   ''' Scrolls the caret's line right (positive) or left (negative) by the pixels.
   ''' </summary>
   Public Shared Sub ScrollHorizontally(ByVal box As TextBoxBase, ByVal pixels As Integer)
      Dim line As Integer = GetLineFromCharIndex(box, box.SelectionStart)
      Dim first As Integer = box.GetFirstCharIndexFromLine(line)
      Dim last As Integer = box.GetFirstCharIndexFromLine(line + 1)
      If last < 0 Then last = box.TextLength Else last -= 1
      ' The edge that must come into view, measured from the line's start: going right, the right
      ' edge of the scrolled view.
      Dim edge As Integer = Math.Max(0, ViewOffset(box, first).X + pixels)
      If pixels > 0 Then edge += box.ClientSize.Width
      Dim target As Integer = first
      While target < last AndAlso box.GetPositionFromCharIndex(target).X - box.GetPositionFromCharIndex(first).X < edge
         target += 1
      End While
      box.SelectionStart = target
      box.ScrollToCaret()
   End Sub

End Class
