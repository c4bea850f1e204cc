' Orbit that follows a Followable child, using the child's location as its offset, and can zoom
' toward a target orbit level. BeginZoom stores the target level and animates the Zoom dependency
' property from 0 to 1 over ZoomDuration. Each change of Zoom calls NotifyMoved, and NextDistance
' blends the base distance toward the target distance by the Zoom fraction. StartedToZoom is
' raised before the animation starts and ZoomCompleted when its clock completes. Game,
' Disposition, Presentation and ParentReferential all read through Child, so Child must be set
' before any of them is used.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

Public MustInherit Class AlignedOrbit
    Inherits Orbit

    Private Shared _ZoomDuration As TimeSpan = TimeSpan.FromSeconds(2)

    Public Event StartedToZoom As EventHandler
    Public Event ZoomCompleted As EventHandler

    Public Overrides ReadOnly Property DeltaYaw As Angle
        Get
            ' Whenever the current direction differs from the closest one, it is reset to the
            ' child's direction before the base yaw delta is computed, so reading this property
            ' changes state.
            If CurrentDirection <> ClosestDirection Then
                CurrentDirection = Child.Direction
            End If

            Return MyBase.DeltaYaw
        End Get
    End Property

    Public Child As Followable

    Public ReadOnly Property Game As Game
        Get
            Return Child.Game
        End Get
    End Property

    Public ReadOnly Property Disposition As OrbitalDisposition
        Get
            Return Game.Disposition
        End Get
    End Property
    Public ReadOnly Property Presentation As PerspectivePresentation
        Get
            Return Game.Presentation
        End Get
    End Property

    Public Overrides ReadOnly Property Offset As Vector3D
        Get
            Return Child.Location
        End Get
    End Property
    Public ReadOnly Property ParentReferential As ShapeReferential
        Get
            Return Child.ParentReferential
        End Get
    End Property

    Public TargetLevel As OrbitLevel
    Public ReadOnly Property Target As OrbitPointOfView
        Get
            ' Built fresh on each read from TargetAngles and TargetLevel, and Nothing until
            ' BeginZoom sets a level.
            Return If(TargetLevel Is Nothing, Nothing, New OrbitPointOfView(TargetAngles, TargetLevel))
        End Get
    End Property
    Public Overrides ReadOnly Property NextDistance As Double
        Get
            Dim distance = MyBase.NextDistance
            If Target IsNot Nothing Then
                ' Linear blend: with a base of 10, a target of 4 and Zoom 0.25, the result is
                ' 10*0.75 + 4*0.25 = 8.5; at Zoom 1 it equals the target distance.
                distance = distance * (1 - Zoom) + (Target.Distance * Zoom)
            End If
            Return distance
        End Get
    End Property
    Public Property Zoom As Double
        Get
            Return GetValue(ZoomProperty)
        End Get
        Set(value As Double)
            SetValue(ZoomProperty, value)
        End Set
    End Property
    Private Shared ReadOnly ZoomProperty As DependencyProperty = DependencyProperty.Register(
        "Zoom", GetType(Double), GetType(AlignedOrbit), New PropertyMetadata(AddressOf NotifyMoved))
    Public Shared ReadOnly Property ZoomDuration As TimeSpan
        Get
            Return _ZoomDuration
        End Get
    End Property

    Public Sub New(child As Followable, origin As PointOfView, isInstant As Boolean)
        MyBase.New(origin, isInstant)

        Me.Child = child
    End Sub

    Public Function BeginZoom(targetLevel As OrbitLevel) As DoubleAnimation
        RaiseEvent StartedToZoom(Me, EventArgs.Empty)
        ' The event is raised before TargetLevel changes, so handlers still see the previous
        ' target.
        Me.TargetLevel = targetLevel

        Dim animation As New DoubleAnimation(0, 1, ZoomDuration)
        animation.EasingFunction = EasingFunction
        AddHandler animation.Completed, AddressOf EndZoom
        ' Starting a new Zoom animation replaces any that is already running on this property.
        BeginAnimation(ZoomProperty, animation)

        Return animation
    End Function
    Private Sub EndZoom(sender As Object, e As EventArgs)
        Dim clock = DirectCast(sender, AnimationClock)
        ' The sender is the animation's clock, and removing the handler from it keeps the callback
        ' to one run per zoom.
        RemoveHandler clock.Completed, AddressOf EndZoom
        RaiseEvent ZoomCompleted(Me, EventArgs.Empty)
    End Sub

    Public Overrides Function ToString() As String
        ' Appends the hash code and level of the child's referential model, then those of its
        ' parent, skipping any part that has no model.
        Dim builder As New StringBuilder(MyBase.ToString)

        With ParentReferential
            If .Model IsNot Nothing Then
                builder.Append(" Child.Model: " & .Model.GetHashCode)
                builder.Append(" Child.Level: " & .Level)
            End If

            If .Parent IsNot Nothing Then
                With .Parent
                    If .Model IsNot Nothing Then
                        builder.Append(" Parent.Model: " & .Model.GetHashCode)
                        builder.Append(" Parent.Level: " & .Level)
                    End If
                End With
            End If
        End With

        Return builder.ToString
    End Function
End Class
