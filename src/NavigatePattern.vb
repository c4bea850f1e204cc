''' <summary>
''' Serves balls in a nested layout where each shape referential can hold up to MaxBallsPerSide
''' balls per playable side. A refill happens only while some referential in the family is below its
''' total cap, which is the number of playable sides times MaxBallsPerSide; for two sides that is 8.
''' A service chooses such a referential at random, a random player occupant, one of that player's
''' tables, and a side that still has room. When a side reaches exactly MinReferentialsPerSide free
''' slots while holding fewer polyhedron balls than that, the next ball is a referential ball rather
''' than the base class's ball: for example, two plain balls and no polyhedron balls leave 2 free
''' slots, so a referential ball is created. ServingFirstBall is raised just before serving into an
''' empty game.
''' </summary>
Public Class NavigatePattern : Inherits RandomPatternBase
  Public Overrides Function ToString() As String
    Return "Navigate"
  End Function
  Public Shared ReadOnly MaxBallsPerSide As Integer = 4
  Private Function GetReferentialToPopulate() As IEnumerable(Of ShapeReferential)
    ' The maximum number of balls in the ContainerReferential (= top level)
    Dim maximumBalls As Integer = (Disposition.PlayableSides.Length * MaxBallsPerSide)
    Return Disposition.ReferentialsFamily.Where(Function(ByVal referential As ShapeReferential) _
      referential.Shape.ChildBalls.Count < maximumBalls)
  End Function
  Private Function GetSideToPopulate(ByVal referential As ShapeReferential) As PlaySide
    Return Disposition.PlayableSides.Where(Function(ByVal side As PlaySide) _
      referential.Shape.GetChildBalls(side).Count < MaxBallsPerSide).Random
  End Function
  Public Event ServingFirstBall As EventHandler
  Public Sub New(ByVal disposition As RecursiveDisposition)
    MyBase.New(disposition)
    InitializeChoicesAndSetDefault()
  End Sub
  Private Shadows ReadOnly Property Disposition() As RecursiveDisposition
    Get
      Return CType(MyBase.Disposition, RecursiveDisposition)
    End Get
  End Property
  Private Shadows ReadOnly Property Behavior() As NavigateBehavior
    Get
      Return CType(Presentation.Behavior, NavigateBehavior)
    End Get
  End Property
  Private Shadows ReadOnly Property Presentation() As PerspectivePresentation
    Get
      Return CType(MyBase.Presentation, PerspectivePresentation)
    End Get
  End Property
  Protected Overrides Sub AddOrRemoveBalls()
    If GetReferentialToPopulate.Count > 0 Then
      If Game.Balls.Count = 0 Then RaiseEvent ServingFirstBall(Me, EventArgs.Empty)
      AddBalls(NextServices)
    End If
  End Sub
  Public Overloads Sub ServeBall(ByVal referential As ShapeReferential, ByVal ball As Ball)
    Dim launch As Hit = NextService(referential, ball)
    ServeBall(launch)
  End Sub
  Public Function AddPolyhedronBallToRootContainer() As PolyhedronBall
    Dim parent As Referential = Disposition.RootContainer
    Dim newBall As PolyhedronBall = Disposition.CreateReferentialBall(parent, PlaySide.Above)
    Dim service As Hit = NextService(Disposition.RootContainer, newBall)
    AddBall(service)
    Return CType(service.Ball, PolyhedronBall)
  End Function
  Protected Overloads Function NextService(ByVal referential As ShapeReferential) As Hit
    Dim player As Player = referential.Shape.Players.Random.Occupant
    Dim target As Table = player.Tables.Random
    Dim side As PlaySide = GetSideToPopulate(referential)
    Return NextService(player, target, side)
  End Function
  Protected Overrides Function NextService() As Hit
    Return NextService(GetReferentialToPopulate.Random)
  End Function
  Protected Overrides Function NextBall(ByVal parent As Referential, ByVal side As PlaySide) As Ball
    Dim children As IEnumerable(Of Ball) = CType(parent, ShapeReferential).Shape.GetChildBalls(side)
    Dim referentialsOnSide As Integer = children.OfType(Of PolyhedronBall).Count
    Dim freeSlotsOnSide As Integer = (MaxBallsPerSide - children.Count)
    If referentialsOnSide < MinReferentialsPerSide And freeSlotsOnSide = MinReferentialsPerSide Then
      Return Disposition.CreateReferentialBall(parent, side)
    Else
      Return MyBase.NextBall(parent, side)
    End If
  End Function
  Public Shared ReadOnly MinReferentialsPerSide As Integer = 2
End Class
