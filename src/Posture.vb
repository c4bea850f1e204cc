' A target pose for a player's hand: its total offset and height, the wrist angle, and how far the
' body moves first. BeginAnimation moves the body by BodyOffset, then solves upper arm, forearm
' and hand as a planar chain with the laws of cosines and sines so that the hand reaches
' ArmOffset. Every joint is animated over one duration.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class Posture
    Public Body As Body
    Public WristAngle As Angle
    Public ReadOnly Property ArmOffset As Vector
        Get
            Return TotalOffset - BodyOffset
        End Get
    End Property
    Public ReadOnly Property Arm As Arm
        Get
            Return Body.Arm
        End Get
    End Property
    ''' <summary>
    ''' Starting from identity, it rotates 90° about X, then by the wrist angle about Z, then moves
    ''' to TotalOffset at the arm's height.
    ''' </summary>
    Public ReadOnly Property Matrix As Matrix3D
        Get
            Dim result As Matrix3D
            result.Rotate(New Quaternion(New Vector3D(1, 0, 0), 90))
            result.Rotate(WristAngle.ToQuaternion(New Vector3D(0, 0, 1)))
            result.Translate(TotalOffset.To3D(Arm.Height))
            Return result
        End Get
    End Property
    Public Sub New(body As Body, totalOffset As Vector, wristAngle As Angle, bodyOffset As Vector, height#)
        Me.Body = body
        Me.TotalOffset = totalOffset
        Me.WristAngle = wristAngle
        Me.Height = height
        Me.BodyOffset = bodyOffset
    End Sub
    Public Sub New(body As Body, totalOffset As Vector3D, wristAngle As Angle, bodyOffset As Vector)
        Me.New(body, totalOffset.To2D, wristAngle, bodyOffset, totalOffset.Z)
    End Sub
    Public Height#
    Public BodyOffset As Vector
    Public TotalOffset As Vector
    ''' <summary>
    ''' For example, with arm segments of length 1 and the wrist √2 away, SSS gives 90° at the
    ''' elbow, SSA gives 45° at the shoulder, and the forearm rotation is -90°. When the wrist lies
    ''' beyond both lengths combined, Math.Acos returns NaN.
    ''' </summary>
    Public Sub BeginAnimation(duration As TimeSpan)
        Body.Translate(BodyOffset, duration)
        Dim wristOffset = WristAngle.ToVector(Arm.Hand.Length)
        Dim locationOffset = ArmOffset - wristOffset
        Dim locationDistance# = Math.Sqrt(Math.Pow(locationOffset.X, 2) + Math.Pow(locationOffset.Y, 2))
        Dim sss = GetAngleSSS(Arm.UpperArm.Length, Arm.ForeArm.Length, locationDistance)
        Dim ssa = GetAngleSSA(Arm.ForeArm.Length, locationDistance, sss)
        Dim upperArmAngle = Arm.UpperArm.Angle
        Dim newUpperArmAngle = GetClosestAngle(upperArmAngle, ssa + Angle.FromVector(locationOffset))
        Dim newForeArm = sss - Angle.PI
        Dim newHand = WristAngle - (newUpperArmAngle + newForeArm)
        Arm.UpperArm.Rotate(newUpperArmAngle, duration)
        Arm.ForeArm.Rotate(newForeArm, duration)
        Arm.Hand.Rotate(newHand, duration)
        Arm.Elevate(Height, duration)
    End Sub
    ''' <summary>
    ''' Adds the change from the normalised old angle to the old angle itself, so any full turns
    ''' already in oldAngle are kept; a change of π or more goes through ToAcute first.
    ''' </summary>
    Private Function GetClosestAngle(oldAngle As Angle, newAngle As Angle) As Angle
        Dim deltaAngle = newAngle - oldAngle.Normal
        Dim result As Angle
        If Math.Abs(deltaAngle.Radians) < Math.PI Then
            result = oldAngle + deltaAngle
        Else
            result = oldAngle + deltaAngle.ToAcute
        End If
        Return result
    End Function
    Private Function GetAngleSSS(a#, b#, c#) As Angle
        Return Angle.FromRadians(Math.Acos((a ^ 2 + b ^ 2 - c ^ 2) / (2 * a * b)))
    End Function
    Private Function GetAngleSSA(a#, b#, angle As Angle) As Angle
        Return Angle.FromRadians(Math.Asin(a * angle.Sin / b))
    End Function
End Class
