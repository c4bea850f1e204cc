''' <summary>
''' Camera behavior that follows an orbit around a followable. When selected, it picks a random
''' followable ball on the Above side and starts an aligned orbit on it. When unselected, it clears
''' the orbit. On every Moved event from the orbit, it copies the orbit's current angles into
''' FollowAngles and reapplies the camera transforms. Assigning Orbit first unhooks and destroys the
''' previous orbit, then hooks and starts rotating the new one, so only the latest orbit drives the
''' camera. Distance comes from the orbit while one exists.
''' </summary>
Public MustInherit Class OrbitalBehavior
    Inherits CameraBehavior

    Private _Orbit As Orbit
    Public Overridable Property Orbit As Orbit
        Get
            Return _Orbit
        End Get

        Set(value As Orbit)
            ' Unhooking before Destroy stops the replaced orbit from pushing transforms; assigning
            ' Nothing only tears the old orbit down.
            If Not Orbit Is Nothing Then
                RemoveHandler Me.Orbit.Moved, AddressOf Me.UpdateTransforms
                Me.Orbit.Destroy()
            End If
            _Orbit = value

            If Not Me.Orbit Is Nothing Then

                AddHandler Me.Orbit.Moved, AddressOf Me.UpdateTransforms
                Me.Orbit.BeginRotate()

            End If
        End Set
    End Property

    Public ReadOnly Property AlignedOrbit As AlignedOrbit
        Get
            ' Stays Nothing for any other orbit type or no orbit, so Child needs an aligned orbit
            ' to be set.
            Dim result As AlignedOrbit
            If TypeOf Me.Orbit Is AlignedOrbit Then
                result = Me.Orbit
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property Child As Followable
        Get
            Return Me.AlignedOrbit.Child
        End Get
    End Property

    Public ReadOnly Property RootParent As ShapeReferential
        Get
            Return Me.Disposition.RootParent
        End Get
    End Property

    Public ReadOnly Property Disposition As OrbitalDisposition
        Get
            Return CType(Me.Presentation.Disposition, OrbitalDisposition)
        End Get
    End Property

    Public Overrides ReadOnly Property Distance As Double
        Get
            If Me.Orbit Is Nothing Then
                Return MyBase.Distance
            End If
            Return Me.Orbit.NextDistance
        End Get
    End Property

    Public Sub New(presentation As PerspectivePresentation)
        MyBase.New(presentation)
    End Sub

    Private Sub UpdateTransforms(sender As Object, e As EventArgs)

        FollowAngles = Me.Orbit.CurrentAngles
        SetCameraTransforms()

    End Sub

    Private Sub SetOrbit(sender As Object, e As EventArgs) Handles MyBase.Selected
        ' When no ball is found, the orbit is left as it was.
        Dim ball = Me.Disposition.GetFollowableBalls(PlaySide.Above).Random

        If Not ball Is Nothing Then

            Me.Orbit = New ChildAlignedOrbit(ball, CreatePointOfView(ball.Side), True)

        End If
    End Sub

    Private Sub ResetOrbit(sender As Object, e As EventArgs) Handles MyBase.Unselected
        Me.Orbit = Nothing
    End Sub

    Public Overloads Function CreatePointOfView(level As OrbitLevel) As OrbitPointOfView
        ' Needs a current orbit, since the new point of view starts from that orbit's current
        ' angles at the given level.
        Return New OrbitPointOfView(Me.Orbit.CurrentAngles, level)
    End Function
End Class
