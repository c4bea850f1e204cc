''' <summary>
''' Nearer (Front) or farther (Back) crossing of the ball's line with the defender's reach.
''' </summary>
Public Enum InterceptionPoint
    Front
    Back
End Enum
