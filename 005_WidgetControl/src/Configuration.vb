''' <summary>
''' The host's configuration: logical pen names and the auto-repeat delays.
''' </summary>
Public NotInheritable Class Configuration

   ''' <summary>
   ''' Delay before auto-repeat starts, and between repeats, in milliseconds. They differ, since
   ''' WSlider tells the first interval from the later ones by its value.
   ''' </summary>
   Public Shared InitialDelay As Integer = 500
   Public Shared RepeatDelay As Integer = 50

   ''' <summary>
   ''' Pen number of each logical pen name (the CustomDrawing constants).
   ''' </summary>
   Private Shared ReadOnly s_logicalPens As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
      {CustomDrawing.AppBackground, 1}, {CustomDrawing.AppTbarForeground, 0},
      {CustomDrawing.DialogBoxBackground, 15}, {CustomDrawing.DialogBoxForeground, 0},
      {CustomDrawing.GraphBackground, 0},
      {CustomDrawing.GraphTrace1, 4}, {CustomDrawing.GraphTrace2, 3}, {CustomDrawing.GraphTrace3, 5},
      {CustomDrawing.GraphTrace4, 7}, {CustomDrawing.GraphTrace5, 2}, {CustomDrawing.GraphTrace6, 6},
      {CustomDrawing.GraphTrace7, 9}, {CustomDrawing.GraphTrace8, 1},
      {CustomDrawing.GrayForeground, 8},
      {CustomDrawing.ListBoxBackground, 1}, {CustomDrawing.ListBoxForeground, 0},
      {CustomDrawing.ScrollBars, 15},
      {CustomDrawing.WidgetGreen, 4}, {CustomDrawing.WidgetRed, 2}, {CustomDrawing.WidgetYellow, 3},
      {CustomDrawing.WidgetWhite, 1},
      {CustomDrawing.WindowBackground, 1}, {CustomDrawing.WindowForeground, 0},
      {CustomDrawing.WindowFrame, 0}}

   Private Sub New()
   End Sub

   ''' <summary>
   ''' The pen number of a logical pen name, case ignored; defaultPen when the name is unknown.
   ''' </summary>
   Public Shared Function LogicalPen(ByVal name As String, ByVal defaultPen As Integer) As Integer
      Dim pen As Integer
      If name IsNot Nothing AndAlso s_logicalPens.TryGetValue(name, pen) Then Return pen
      Return defaultPen
   End Function
End Class
