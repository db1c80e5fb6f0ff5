''' <summary>
''' The host's client window. Level-0 windows are placed relative to its client area, and widgets
''' created without a window are docked into it.
''' </summary>
Public Class WidgetClientWindow
   Inherits Form

   Public Sub New()
      Me.Text = "Client"
      Me.StartPosition = FormStartPosition.Manual
      Me.Location = New Point(0, 0)
      Me.Size = New Size(640, 480)
   End Sub
End Class
