''' <summary>
''' Way round that a sweep turns; None for what does not travel.
''' </summary>
Public Enum SweepDirection
    None
    Clockwise
    Counterclockwise
End Enum
