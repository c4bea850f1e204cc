' Finds the wrist angle a player needs to send a hit on. Origin, hit point and target are
' projected by the interceptor, and the wrist is set a quarter turn off the bisector of the
' incoming and outgoing directions.
Imports System.Windows.Media.Media3D

Public Class Reflection
    Public Hit As Hit
    Default Public ReadOnly Property WristAngle(player As Player) As Angle
        Get
            Return MiddleAngle - Angle.PI / 2
        End Get
    End Property
    ''' <summary>
    ''' For example, an origin at 0° and a target at 90° from the hit point give 45°, so the wrist
    ''' angle is -45°.
    ''' </summary>
    Private ReadOnly Property MiddleAngle As Angle
        Get
            Dim originAngle = Angle.FromVector(Origin - Location)
            Dim targetAngle = Angle.FromVector(Target - Location)
            Return (targetAngle + originAngle) / 2
        End Get
    End Property
    Public ReadOnly Property Location As Vector3D
        Get
            Return Project(Hit.Location)
        End Get
    End Property
    Public ReadOnly Property Origin As Vector3D
        Get
            Return Project(Hit.PreviousLocation.Value)
        End Get
    End Property
    Public ReadOnly Property Target As Vector3D
        Get
            Return Project(Hit.Effect.Target.Location)
        End Get
    End Property
    Sub New(hit As Hit)
        Me.Hit = hit
    End Sub
    Private Function Project(offset As Vector3D) As Vector3D
        Return Hit.Interceptor.Project(offset)
    End Function
End Class
