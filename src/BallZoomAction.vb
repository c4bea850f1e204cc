''' <summary>
''' Zoom action whose child is a PolyhedronBall. Derived classes supply an instant level and build
''' an aligned orbit from it, and ChangeReferential makes that orbit the behavior's orbit. The event
''' form of ChangeReferential and zoom completion both act only while the ball is still in
''' Game.Balls, so a ball that has left the game neither changes the orbit nor completes the zoom.
''' </summary>
Public MustInherit Class BallZoomAction
    Inherits ZoomAction

    Public Shadows ReadOnly Property Child As PolyhedronBall
        Get
            Return CType(MyBase.Child, PolyhedronBall)
        End Get
    End Property

    Public MustOverride ReadOnly Property InstantLevel As OrbitLevel

    Public ReadOnly Property InstantPointOfView As OrbitPointOfView
        Get
            Return New OrbitPointOfView(Behavior.FollowAngles, InstantLevel)
        End Get
    End Property

    Public ReadOnly Property InstantOrbit As AlignedOrbit
        Get
            Return CreateInstantOrbit(InstantPointOfView)
        End Get
    End Property

    Protected MustOverride Function CreateInstantOrbit(ByVal pointOfView As OrbitPointOfView) As AlignedOrbit

    Public Sub New(ByVal behavior As NavigateBehavior, ByVal child As PolyhedronBall)
        MyBase.New(behavior, child)
    End Sub

    Protected Overridable Sub ChangeReferential()
        Behavior.Orbit = InstantOrbit
    End Sub

    Protected Overridable Sub ChangeReferential(ByVal sender As Object, ByVal e As EventArgs)
        If Game.Balls.Contains(Child) Then
            ChangeReferential()
        End If
    End Sub

    Protected Overrides Sub OnZoomCompleted(ByVal sender As Object, ByVal e As EventArgs)
        If Game.Balls.Contains(Child) Then
            MyBase.OnZoomCompleted(sender, e)
        End If
    End Sub
End Class
