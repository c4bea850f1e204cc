''' <summary>
''' Weight of an <see cref="IRandom"/> item: it is repeated this many times before a random pick.
''' </summary>
Public Enum Odds
    Low = 1
    Medium = 2
    High = 3
    VeryHigh = 4
End Enum
