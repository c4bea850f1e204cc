''' <summary>
''' Supplies a perspective presentation's disposition whose selection adds a FollowBehavior to the
''' camera presets and re-picks the default behavior, and whose deselection removes it again. While
''' selected, it watches Game.Balls so that every ball added or removed is put into, or taken out
''' of, the ChildBalls of the shape that owns the ball's parent referential. The base selection
''' events drive the behavior changes, and the IsSelected setter drives ball monitoring. A single
''' FollowBehavior instance is reused, so Remove finds the same object that Add inserted.
''' DemoInterval is four times the base interval.
''' </summary>
Public MustInherit Class OrbitalDisposition
  Inherits ShapeDisposition

  Public Overloads ReadOnly Property Presentation As PerspectivePresentation
    Get
      Return CType(MyBase.Presentation, PerspectivePresentation)
    End Get
  End Property

  Public Overrides ReadOnly Property DemoInterval As TimeSpan
    Get
      Return MyBase.DemoInterval.Multiply(4.0)
    End Get
  End Property

  Public Overrides Property IsSelected As Boolean
    Get
      Return MyBase.IsSelected
    End Get
    Set(value As Boolean)
      If IsSelected Then Game.Balls.StopMonitor(AddressOf AddBall, AddressOf RemoveBall)
      MyBase.IsSelected = value
      If IsSelected Then Game.Balls.StartMonitor(AddressOf AddBall, AddressOf RemoveBall)
    End Set
  End Property

  Protected Sub New(presentation As Presentation)
    MyBase.New(presentation)
  End Sub

  Public Overrides Function ToString() As String
    Return Shape.ToString
  End Function

  Dim FollowBehavior As New FollowBehavior(Presentation)

  Private Sub AddBehaviors(sender As Object, e As EventArgs) Handles MyBase.Selected
    AddBehaviors(Presentation.Behaviors.Presets)
    SelectDefault(Presentation.Behaviors)
  End Sub

  Private Sub RemoveBehaviors(sender As Object, e As EventArgs) Handles MyBase.Unselected
    RemoveBehaviors(Presentation.Behaviors.Presets)
    SelectDefault(Presentation.Behaviors)
  End Sub

  Public Overridable Sub AddBehaviors(ByVal presets As ObservableList(Of Selectable))
    presets.Add(FollowBehavior)
  End Sub

  Protected Overridable Sub RemoveBehaviors(ByVal presets As ObservableList(Of Selectable))
    presets.Remove(FollowBehavior)
  End Sub

  Protected Overridable Sub AddBall(sender As Object, e As ItemEventArgs(Of Ball))
    GetParent(e.Item).ChildBalls.Add(e.Item)
  End Sub

  Protected Overridable Sub RemoveBall(sender As Object, e As ItemEventArgs(Of Ball))
    GetParent(e.Item).ChildBalls.Remove(e.Item)
  End Sub

  Protected Overridable Function GetParent(ball As Ball) As Shape
    Return CType(ball.Referential.Parent, ShapeReferential).Shape
  End Function


End Class
