' Abstract camera position made of yaw and pitch angles, with side and distance supplied by
' subclasses; ToVector turns them into a 3D offset.
Imports System.Windows.Media.Media3D

Public MustInherit Class PointOfView

    Public MustOverride ReadOnly Property Side As PlaySide

    Public Angles As AxisAngles
    Public MustOverride ReadOnly Property Distance As Double

    Public Sub New(angles As AxisAngles)
        Me.Angles = angles
    End Sub

    Public Function ToVector() As Vector3D
        Dim vector As Vector3D
        Dim vector2 = Angles.Yaw.ToVector(Distance)

        ' Spherical conversion: the horizontal yaw vector is shortened by cos(pitch), and Z is
        ' sin(pitch) times the distance, so a pitch of 90° gives (0, 0, Distance).
        vector.X = vector2.X * Angles.Pitch.Cos
        vector.Y = vector2.Y * Angles.Pitch.Cos
        vector.Z = Angles.Pitch.Sin * Distance

        Return vector
    End Function

End Class
