''' <summary>
''' The button row of WidgetDialog: a FlowLayoutPanel whose children are all Buttons.
''' </summary>
Public Class CustomFlowLayoutPanel
   Inherits FlowLayoutPanel
End Class
