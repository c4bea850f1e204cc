' Aligned orbit around a PolyhedronBall whose target angles are measured in the child's own axis
' frame. The offset is scaled by the side sign and then rotated back through the inverse of the
' child's axis rotation before yaw and pitch are taken. The orbit listens to the parent
' referential's Moved event from construction until Destroy and forwards it to NotifyMoved.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class ParentAlignedOrbit
    Inherits AlignedOrbit

    Private ReadOnly Property ChildAxisRotationTransform As RotateTransform3D
        Get
            Return Child.Referential.Transform.AxisRotation
        End Get
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        ' Freezable cloning builds a new orbit on the same child, origin and instant flag, and the
        ' clone also subscribes to the parent's Moved event.
        Return New ParentAlignedOrbit(Child, Origin, IsInstant)
    End Function

    Public Shadows ReadOnly Property Child As PolyhedronBall
        Get
            ' The cast holds because the constructors only accept a PolyhedronBall.
            Return MyBase.Child
        End Get
    End Property

    Public Sub New(origin As OrbitPointOfView, isInstant As Boolean)
        ' The child is taken from the origin's level, so that level must be set.
        Me.New(origin.Level.Child, origin, isInstant)
    End Sub
    Public Sub New(child As PolyhedronBall, origin As PointOfView, isInstant As Boolean)
        MyBase.New(child, origin, isInstant)

        AddHandler ParentReferential.Moved, AddressOf NotifyMoved
    End Sub

    Public Overrides Sub Destroy()
        ' Removing the same handler that the constructor added stops the parent referential from
        ' keeping this orbit alive.
        RemoveHandler ParentReferential.Moved, AddressOf NotifyMoved

        MyBase.Destroy()
    End Sub

    Private ReadOnly Property ParentOffset As Vector3D
        Get
            ' Sign is the child's Side as an integer and scales the offset before the inverse axis
            ' rotation.
            Return ChildAxisRotationTransform.Inverse.Transform(Sign * Offset)
        End Get
    End Property
    Public Overrides ReadOnly Property TargetYaw As Angle
        Get
            Return Angle.GetYaw(ParentOffset)
        End Get
    End Property
    Public Overrides ReadOnly Property TargetPitch As Angle
        Get
            Return Angle.GetPitch(ParentOffset)
        End Get
    End Property

    Public Overrides ReadOnly Property Sign As Integer
        Get
            Return Child.Side
        End Get
    End Property
    Protected Overrides Sub NotifyMoved(sender As Object, e As EventArgs)
        MyBase.NotifyMoved(sender, e)
    End Sub
End Class
