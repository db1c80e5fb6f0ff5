''' <summary>
''' The designer the widgets name in their Designer attributes; design-time only.
''' </summary>
Public Class CustomControlDesigner
   Inherits System.Windows.Forms.Design.ControlDesigner
End Class

''' <summary>
''' The same designer under the name widget designers derive from.
''' </summary>
Public Class CustomWidgetDesigner
   Inherits CustomControlDesigner
End Class
