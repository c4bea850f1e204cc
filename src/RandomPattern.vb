''' <summary>
''' Keeps the game's ball count at a value set by a slider between 1 and the disposition's
''' MaximumBalls. Each AddOrRemoveBalls call either serves new balls or removes only the oldest ball
''' at index 0, so an excess shrinks by one per call.
''' </summary>
Public Class RandomPattern : Inherits RandomPatternBase
  Public Sub New(ByVal disposition As Disposition)
    MyBase.New(disposition)
    Balls = disposition.DefaultBalls
    BallsSetting = New SliderSetting("Balls", 1, disposition.MaximumBalls, disposition.DefaultBalls, 1)
    Settings.Add(BallsSetting)
    InitializeChoicesAndSetDefault()
  End Sub
  Public Balls As Integer
  Protected Overrides Sub AddOrRemoveBalls()
    Dim count As Integer = Game.Balls.Count
    If count < Me.Balls Then
      AddBalls(NextServices)
    ElseIf count > Me.Balls Then
      Game.Balls.RemoveAt(0)
    End If
  End Sub
  Public Overrides Function ToString() As String
    Return "Random"
  End Function
  Private Sub UpdateBalls(ByVal sender As Object, ByVal e As EventArgs) Handles BallsSetting.Changed
    Balls = CInt(BallsSetting.Value)
  End Sub
  Public WithEvents BallsSetting As SliderSetting
  Protected Overrides Sub ResetSettings()
    ' The limits are updated before the base reset, which presumably resets the value, so it uses
    ' the current disposition's range.
    BallsSetting.Maximum = Disposition.MaximumBalls
    BallsSetting.DefaultValue = Disposition.DefaultBalls
    MyBase.ResetSettings()
  End Sub
  Public Overrides Function ShowFeature() As Boolean
    ' If only have a few balls move into the scene, add some
    If BallsSetting.Value < 3 Then
      ' Raises the slider by one per call below 3, returning True to report that a feature was
      ' shown.
      BallsSetting.Value += 1
      Return True
    Else
      Return MyBase.ShowFeature
    End If
  End Function
End Class
