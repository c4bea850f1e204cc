''' <summary>
''' A camera behavior whose yaw comes from a slider running from -180 to 180 and starting at 0. Each
''' change of the slider goes straight into FollowYawRotation's angle. Initial angles seed the yaw
''' slider before the base class handles the rest.
''' </summary>
Public Class ManualBehavior : Inherits CameraBehavior
    Public Sub New(presentation As PerspectivePresentation)
        MyBase.New(presentation)
        Settings.Add(YawSetting)
        Settings.Add(PitchSetting)
        Settings.Add(RollSetting)
    End Sub

    Public Overrides Function ToString() As String
        Return "Manual"
    End Function

    Private WithEvents YawSetting As SliderSetting = New SliderSetting("Yaw", -180, 180, 0)

    Private Sub UpdateAngle(sender As Object, e As EventArgs) Handles YawSetting.Changed
        FollowYawRotation.Angle = YawSetting.Value
    End Sub

    Protected Overrides Sub InitializeAnglesSettings(angles As AxisAngles)
        YawSetting.Value = angles.Yaw.ToSetting
        MyBase.InitializeAnglesSettings(angles)
    End Sub

End Class
