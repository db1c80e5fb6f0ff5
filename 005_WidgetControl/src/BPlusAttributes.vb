''' <summary>
''' Enumerations for appearance, bar orientation and dialog justification; Up aliases Vertical,
''' Right aliases Horizontal.
''' </summary>
Public Enum Appearance
   Legacy
   Standard
End Enum
Public Enum BarOrientation
   Horizontal = 1
   Vertical = 0
   Up = Vertical
   Right = Horizontal
End Enum
Public Enum DialogJustification
   Left = 1
   Center = 0
End Enum
