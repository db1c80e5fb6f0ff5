''' <summary>
''' The converter and editor the colour properties name for the designer's property grid.
''' </summary>
Public Class ColorNameTypeConverter
    Inherits ColorConverter
End Class

Public Class PhysicalPenColorUITypeEditor
    Inherits System.Drawing.Design.UITypeEditor
End Class
