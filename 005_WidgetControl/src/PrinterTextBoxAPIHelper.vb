''' <summary>
''' Line indexing and scrolling for the text widgets (Printer and String), done with the text
''' box's own managed members. Scrolling brings the text into view through the caret, so the caret
''' ends on the line (or character) scrolled to.
''' </summary>
Public NotInheritable Class PrinterTextBoxAPIHelper

   ''' <summary>
   ''' Index of the first character of the zero-based line.
   ''' </summary>
   Public Shared Function GetLineIndex(ByVal box As TextBoxBase, ByVal line As Integer) As Integer
      Return box.GetFirstCharIndexFromLine(line)
   End Function

   ''' <summary>
   ''' Scrolls the view down (positive) or up (negative) by whole lines' worth of pixels.
   ''' </summary>
   Public Shared Sub ScrollVertically(ByVal box As TextBoxBase, ByVal pixels As Integer)
      Dim lineHeight As Integer = Math.Max(1, box.Font.Height)
      Dim lines As Integer = pixels \ lineHeight
      Dim lastLine As Integer = box.GetLineFromCharIndex(box.TextLength)
      Dim top As Integer = box.GetLineFromCharIndex(box.GetCharIndexFromPosition(New Point(1, 1)))
      Dim target As Integer = top + lines
      ' Going down, the line that must come into view is the new bottom line.
      If lines > 0 Then target += Math.Max(1, box.ClientSize.Height \ lineHeight) - 1
      target = Math.Max(0, Math.Min(target, lastLine))
      box.SelectionStart = box.GetFirstCharIndexFromLine(target)
      box.ScrollToCaret()
   End Sub

   ''' <summary>
   ''' Scrolls the caret's line right (positive) or left (negative) by the pixels.
   ''' </summary>
   Public Shared Sub ScrollHorizontally(ByVal box As TextBoxBase, ByVal pixels As Integer)
      Dim line As Integer = box.GetLineFromCharIndex(box.SelectionStart)
      Dim first As Integer = box.GetFirstCharIndexFromLine(line)
      Dim last As Integer = box.GetFirstCharIndexFromLine(line + 1)
      If last < 0 Then last = box.TextLength Else last -= 1
      ' Going right, the character that must come into view lies past the right edge.
      Dim edge As Integer = pixels
      If pixels > 0 Then edge += box.ClientSize.Width
      Dim target As Integer = first
      While target < last AndAlso box.GetPositionFromCharIndex(target).X < edge
         target += 1
      End While
      box.SelectionStart = target
      box.ScrollToCaret()
   End Sub

End Class
