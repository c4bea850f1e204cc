''' <summary>
''' End of a table. Left and Right are numeric opposites, so negating one gives the other.
''' </summary>
Public Enum TableSide
    Left = -1
    Right = 1
End Enum
