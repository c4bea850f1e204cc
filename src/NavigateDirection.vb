''' <summary>
''' Way that a navigation moves between levels. Upward and Downward are numeric opposites.
''' </summary>
Public Enum NavigateDirection
    None = 0
    Upward = 1
    Downward = -1
End Enum
