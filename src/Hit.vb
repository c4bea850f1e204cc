' A collision struck by a player's trajectory: the interceptor is that trajectory's attacker, and
' the reflected velocity is computed by the table from this hit.
Imports System.Windows.Media.Media3D

Public Class Hit : Inherits Collision
    Public ReadOnly Property Interceptor As Player
        Get
            Return Effect.Attacker
        End Get
    End Property
    Shared Counter%
    Public Horizontal, Vertical As Vector3D
    Public ReadOnly Property Reflexion As Vector3D
        Get
            Return Table.GetReflexion(Me)
        End Get
    End Property
    Sub New(effect As Trajectory)
        MyBase.New(effect)
    End Sub
    Sub New(effect As Trajectory, previous As Bounce)
        MyBase.New(effect, previous)
    End Sub
End Class
