''' <summary>
''' Bit flags for border edges; combine them with Or, None is zero.
''' </summary>
<Flags()> Public Enum VisibleBorderEdge
   None = &H0
   Top = &H1
   Left = &H2
   Bottom = &H4
   Right = &H8
End Enum
