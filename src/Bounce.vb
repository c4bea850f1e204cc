''' <summary>
''' A Collision subclass that only forwards its trajectory and previous hit.
''' </summary>
Public Class Bounce
    Inherits Collision

    Public Sub New(effect As Trajectory, previous As Hit)
        MyBase.New(effect, previous)
    End Sub
End Class
