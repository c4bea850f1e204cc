''' <summary>
''' Face of a table on which a ball is played. The value is used as a sign, and converts to and from
''' <see cref="TableSide"/>.
''' </summary>
Public Enum PlaySide
    Above = 1
    Under = -1
End Enum
