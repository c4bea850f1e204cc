' Represents a player that serves and returns balls by reacting to its opponents' hits. It
' subscribes to the HitBall event of each opponent. When a hit names this player as defender and
' the strategy allows interception, the player plans a bounce and hit, stores the plan in
' PendingHits if it is within reach, and moves the arm toward the earliest pending hit. When the
' ball bounces, SetInterception supplies the planned bounce and arms StrikeBack, or else supplies
' a default one-second bounce. StrikeBack performs the hit and raises HitBall, so the opponents
' react in turn.
Partial Public Class Player
  Inherits Occupant

  Sub New(game As Game, emplacement As PlayerEmplacement,
          gravity As Dictionary(Of PlaySide, Gravity))
    MyBase.New(game, emplacement, gravity)
    ' The player registers itself as its emplacement's occupant.
    emplacement.Occupant = Me
  End Sub

  Public Event HitBall As EventHandler(Of HitEventArgs)


  Public Body As New Body(Me)
  Public Strategy As Strategy

  Public Const ServicesHeight As Double = 0.3

  Private Sub AddOpponent(sender As Object, e As ItemEventArgs(Of Player)) Handles Opponents.ItemAdded
    AddHandler e.Item.HitBall, AddressOf CheckTarget
  End Sub

  Private Sub RemoveOpponent(sender As Object, e As ItemEventArgs(Of Player)) Handles Opponents.ItemRemoved
    RemoveHandler e.Item.HitBall, AddressOf CheckTarget
  End Sub

  Private Shared Random As New Random

  Public Sub Serve(service As Hit)
    service.Ball.Hit(service)
    RaiseEvent HitBall(Me, New HitEventArgs(service))
  End Sub

  Private Shared HitStrategy As New HitStrategy

  Private Sub StrikeBack(sender As Object, e As EventArgs)
    Dim Ball = CType(sender, Ball)
    ' The handler is removed first, so each ball triggers StrikeBack only once.
    RemoveHandler Ball.ReachedPlayer, AddressOf StrikeBack
    ' The hit is read before the entry is removed, because removal also drops the ball's Destroyed
    ' handler.
    Dim Hit = PendingHits(Ball).Hit
    RemovePendingHit(Ball)
    Ball.Hit(Hit)
    RaiseEvent HitBall(Me, New HitEventArgs(Hit))
    ' NextHit takes the minimum of the pending plans, which would fail on an empty set; the count
    ' check prevents that.
    If PendingHits.Count > 0 Then PositionArm(NextHit.Hit)
  End Sub

  Private Sub RemovePendingHit(sender As Object, e As EventArgs)
    RemovePendingHit(CType(sender, Ball))
  End Sub

  Private Sub RemovePendingHit(Ball As Ball)
    RemoveHandler Ball.Destroyed, AddressOf RemovePendingHit
    PendingHits.Remove(Ball)
  End Sub

  Public ReadOnly Property Arm As Arm
    Get
      Return Body.Arm
    End Get
  End Property

  Public Shadows ReadOnly Property Emplacement As PlayerEmplacement
    Get
      Return CType(MyBase.Emplacement, PlayerEmplacement)
    End Get
  End Property


  Public ReadOnly Property Tables As IEnumerable(Of Table)
    Get
      Return Emplacement.Tables.Select(Function(emplacement) emplacement.Occupant)
    End Get
  End Property

  Private Sub PositionArm(hit As Hit)
    Dim ServiceVector = hit.Location - Emplacement.Location
    Dim Projected = Project(ServiceVector)
    Dim MaxReach = Me.Body.MaxReach
    Dim RadialDistance =
      Projected.To2D.Length / MaxReach
    ' The projected vector is scaled by its own length over MaxReach; for example, length 0.5 with
    ' reach 1 gives a ratio of 0.5 and a vector of length 0.25.
    Dim RelativeVector = Projected.To2D * RadialDistance
    Dim Reflected = New Reflection(hit)
    Dim Angle = Reflected(Me)
    Dim Posture As New Posture(Body, Projected, Angle, RelativeVector)
    ' The arm animation lasts as long as the hit effect's storyboard.
    Posture.BeginAnimation(hit.Effect.Storyboard.Duration.TimeSpan)
  End Sub

  Public Sub CheckTarget(sender As Object, e As HitEventArgs)
    ' Hits aimed at another defender are ignored.
    If e.Hit.Effect.Defender IsNot Me Then Return
    Dim Ball = e.Hit.Ball
    If ShouldIntercept(e.Hit) Then
      ' The strategy plans nothing when the ball's line misses the defender's reach.
      Dim BounceAndHit = CreateBounceAndHit(e.Hit), Bounce = BounceAndHit?.Bounce
      If Bounce IsNot Nothing AndAlso CheckWithinReach(Bounce) Then
        PendingHits.Add(Ball, BounceAndHit)
        AddHandler Ball.Destroyed, AddressOf RemovePendingHit
        ' The arm moves only if the new plan is now the earliest pending hit.
        If BounceAndHit Is NextHit Then PositionArm(BounceAndHit.Hit)
      End If
    End If
    ' The Bouncing handler is attached even when no hit was planned, so SetInterception can still
    ' supply a default bounce.
    AddHandler Ball.Bouncing, AddressOf SetInterception
  End Sub

  Private PendingHits As New Dictionary(Of Ball, BounceAndHit)

  Private ReadOnly Property NextHit As BounceAndHit
    Get
      Return PendingHits.Values.Min
    End Get
  End Property

  Public Const MaxInterceptHeight As Double = 10.0

  Public Function CheckWithinReach(bounce As Bounce) As Boolean
    ' Because And does not short-circuit, both tests run; the target must be at most 10 high and
    ' within the body's reach.
    Return bounce.Effect.Target.AbsHeight <= MaxInterceptHeight And
           bounce.Effect.DefenderDistance <= Body.MaxReach
  End Function

  Private Function CreateBounceAndHit(previous As Hit) As BounceAndHit
    Dim Table = Strategy.ChooseTable(Me, previous.Table)
    Return HitStrategy.CreateBounceAndHit(Game.Disposition.SpeedRatio, previous, Table)
  End Function

  Private Sub SetInterception(sender As Object, e As InterceptEventArgs)
    Dim Ball = CType(sender, Ball)
    RemoveHandler Ball.Bouncing, AddressOf SetInterception
    If PendingHits.ContainsKey(Ball) Then
      e.Hit = PendingHits(Ball).Hit
      e.Bounce = PendingHits(Ball).Bounce
      AddHandler Ball.ReachedPlayer, AddressOf StrikeBack
    Else
      Dim BounceTrajectory =
                Trajectory.FromImpulsion(Game.Disposition.SpeedRatio, Me, e.Previous.Table, Ball, e.Previous.Effect.Target.Location, e.Previous.Reflexion, TimeSpan.FromSeconds(1.0!))
      e.Bounce = New Bounce(BounceTrajectory, e.Previous)
    End If

  End Sub

  Public WithEvents Opponents As New ObservableList(Of Player)

  Public Function GetSide(table As Table) As TableSide
    Return table.Emplacement.GetSide(Emplacement)
  End Function

  Public Function GetNetOffset(table As Table) As Double
    ' The numeric value of the side enum multiplies the net distance, so the side gives the
    ' offset's sign.
    Return Game.Disposition.NetDistance * CInt(GetSide(table))
  End Function

  Private Function ShouldIntercept(hit As Hit) As Boolean
    If Strategy.HasNoTarget Then Return False
    ' Without tables, or once the ball has left the game, no interception is planned.
    If Tables.Count = 0 Then Return False
    Return Game.Balls.Contains(hit.Ball)
  End Function

  Public Sub Destroy()
    Body.Destroy()
  End Sub

End Class
