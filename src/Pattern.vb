' Serves balls on a DispatcherTimer while the pattern is selected, and leaves the choice of which
' balls to add or remove to subclasses through AddOrRemoveBalls. Subclasses build services through
' NextServices and NextService, which create a ball, pick a random target on the table and an
' origin above the server's side, and wrap a net-clearing trajectory in a Hit. AddBall registers
' the ball with the game before placing it and letting the interceptor serve it. Selecting the
' pattern starts the timer and assigns strategies to players as they appear, and deselecting it
' clears every ball.
Imports System.Windows.Threading
Imports System.Windows.Media.Media3D
Public MustInherit Class Pattern
  Inherits ChoicesSelectable


  Public Sub New(disposition As Disposition, simultaneous As Integer)
    MyBase.New(disposition)
    ' The interval is read here once and is refreshed on each tick, so a changed
    ' BallCreationInterval takes effect only after one tick at the old interval.
    Timer.Interval = disposition.BallCreationInterval
    Me.Simultaneous = simultaneous

  End Sub

  ''' <summary>
  ''' WithEvents is required for the Handles Timer.Tick clause below.
  ''' </summary>
  Protected WithEvents Timer As New DispatcherTimer
  Protected MustOverride Sub AddOrRemoveBalls()

  ''' <summary>
  ''' This is the number of services each NextServices call produces; zero or a negative value
  ''' yields an empty list.
  ''' </summary>
  Public Simultaneous As Integer

  Public ReadOnly Property Disposition As Disposition
    Get
      Return CType(Parent, Disposition)
    End Get
  End Property

  Public ReadOnly Property Presentation As Presentation
    Get
      Return Game.Presentation
    End Get
  End Property

  Protected MustOverride Function NextService() As Hit
  Protected MustOverride Sub SetStrategy(player As Player)

  Private Sub AddOrRemoveBalls(sender As Object, e As EventArgs) Handles Timer.Tick
    If Timer.Interval <> Disposition.BallCreationInterval Then Timer.Interval = Disposition.BallCreationInterval
    AddOrRemoveBalls()
  End Sub

  Protected Sub AddBalls(ByVal services As List(Of Hit))
    For Each service In services
      AddBall(service)
    Next
  End Sub

  Protected Sub AddBall(service As Hit)
    ' The ball joins Game.Balls first, so Game.Balls monitors see it before its location is set
    ' and before it is served.
    Game.Balls.Add(service.Ball)
    ServeBall(service)
  End Sub

  Protected Sub ServeBall(service As Hit)
    ' The location is set before Serve, so the hit starts from the chosen service point.
    service.Ball.Location = service.Location
    service.Interceptor.Serve(service)
  End Sub

  Protected Function NextServices() As List(Of Hit)
    Dim Result = New List(Of Hit)
    ' With Simultaneous = 3, NextService is called three times, and each call yields an
    ' independent service.
    For I = 1 To Simultaneous
      Result.Add(NextService)
    Next
    Return Result
  End Function

  Protected Function GetOrigin(ball As Ball, server As Player,
                               table As Table) As Point3D
    ' The service starts 0.3 off the table on the ball's play side, whose value gives the sign.
    ' 0.3! is a Single literal, so the height is slightly above 0.3.
    Dim Height As Double = ball.Side * 0.3!
    Return table.RandomOriginLocation(ball, server.GetSide(table), Height)
  End Function

  Public Overrides Property IsSelected As Boolean
    Get
      Return MyBase.IsSelected
    End Get
    Set(value As Boolean)
      ' Deselecting, or reselecting, while already selected clears the balls and detaches the
      ' strategy handler, so it is attached only once.
      If IsSelected Then
        Game.Balls.Clear()
        Game.Players.StopMonitor(AddressOf SetStrategy)
      End If

      MyBase.IsSelected = value
      If IsSelected Then Game.Players.StartMonitor(AddressOf SetStrategy)
      ' The timer follows the new value directly, so ticks stop as soon as the pattern is
      ' deselected.
      Timer.IsEnabled = value
    End Set
  End Property

  Private Sub SetStrategy(sender As Object, e As ItemEventArgs(Of Player))
    SetStrategy(e.Item)
  End Sub

  Protected Function NextService(server As Player, table As Table, side As PlaySide) As Hit
    Dim Ball = NextBall(table.Emplacement.Referential, side)
    Return NextService(server, table, Ball)
  End Function

  Protected Function NextService(server As Player, table As Table,
                                 ball As Ball) As Hit
    ' The target side comes from what the table returns when indexed by the server, measured
    ' relative to the table.
    Dim TargetSide As TableSide = table(server).GetSide(table)
    Dim Target As Point3D = table.RandomTarget(ball, TargetSide,
                                               Table.BoardSize.Width / 4.0!,
                                               Table.MaxDistance)
    Dim Origin = GetOrigin(ball, server, table)
    ' The trajectory is scaled by the disposition's SpeedRatio and built from the origin and
    ' target computed above.
    Return New Hit(Trajectory.FromMinHeightAtNet(Disposition.SpeedRatio,
                                                 server, table, ball,
                                                 Origin, Target))
  End Function

  ''' <summary>
  ''' Subclasses can override this to supply different balls; by default the disposition creates
  ''' them.
  ''' </summary>
  Protected Overridable Function NextBall(parent As Referential, side As PlaySide) As Ball
    Return Disposition.CreateBall(parent, side)
  End Function


End Class
