Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

''' <summary>
''' Spins the camera's yaw continuously while the behavior is selected, by animating
''' FollowYawRotation's angle one full turn every RotationDuration seconds, repeating forever.
''' Deselecting freezes the yaw at its current animated angle, and the next selection resumes from
''' there.
''' </summary>
Public Class RotateBehavior
    Inherits CameraBehavior

    ''' <summary>
    ''' Seconds for one full 360 degree turn.
    ''' </summary>
    Public Const RotationDuration As Double = 20

    Public Overrides Property IsSelected As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Save the angle
            If IsSelected Then
                ' A running animation hides the stored value, so the animated angle is read first
                ' and written back once the animation is removed; otherwise the yaw would snap
                ' back.
                Dim angle = FollowYawRotation.Angle
                SetAnimation(Nothing)
                FollowYawRotation.Angle = angle
            End If
            MyBase.IsSelected = value
            If IsSelected Then
                Dim duration = TimeSpan.FromSeconds(RotationDuration)
                Dim currentAngle = FollowYawRotation.Angle
                ' Starts from the current angle, so resuming does not jump. For example, 90
                ' animates to 450 over 20 seconds and then repeats.
                Dim animation As New DoubleAnimation(currentAngle, currentAngle + 360, duration)
                animation.RepeatBehavior = RepeatBehavior.Forever
                SetAnimation(animation)
            End If
        End Set
    End Property

    Public Sub New(ByVal presentation As PerspectivePresentation)
        MyBase.New(presentation)
        Settings.Add(PitchSetting)
        Settings.Add(RollSetting)
    End Sub
    Public Overrides Function ToString() As String
        Return "Rotate"
    End Function

    ''' <summary>
    ''' Passing Nothing removes any running angle animation, and a new animation replaces the old
    ''' one.
    ''' </summary>
    Private Sub SetAnimation(ByVal animation As DoubleAnimation)
        FollowYawRotation.BeginAnimation(AxisAngleRotation3D.AngleProperty, animation)
    End Sub

    Protected Overrides Sub InitializeAnglesSettings(ByVal angles As AxisAngles)
        ' Change followCameraRotation
        FollowYawRotation.Angle = angles.Yaw.ToSetting
        MyBase.InitializeAnglesSettings(angles)
    End Sub
End Class
