' Keeps a linked list of nested shapes, Path, running from the outermost root parent (first) to
' the innermost root container, Leaf (last), and keeps its length in line with the Generations
' slider. Growing adds a polyhedron ball inside the current root parent and puts that ball's new
' enclosing shape at the front. Shrinking removes the front shape and turns the next inner
' polyhedron into the root parent; each change rebuilds transforms and raises RootParentChanged.
' While selected, it adds or removes emplacements as polyhedron balls come and go, and builds the
' initial parents when the pattern serves its first ball. It then raises InitialParentsCreated,
' which NavigateBehavior waits for.
Imports System.Text
Imports System.Windows
Imports System.Windows.Threading

Public Class RecursiveDisposition
    Inherits OrbitalDisposition

    Public Event InitialParentsCreated As EventHandler
    Public Event GenerationsChanged As EventHandler
    Public Event RootParentChanged As EventHandler
    Public Event RootParentFadeInCompleted As EventHandler
    Public Event RootParentFadeOutCompleted As EventHandler
    ''' <summary>
    ''' CreateBall compares Random.NextDouble against this value, so a draw of 0.2 gives a
    ''' PolyhedronBall and a draw of 0.5 gives a base ball.
    ''' </summary>
    Public OddsOfReferentialBalls As Double = 1 / 3
    Public NavigateBehavior As NavigateBehavior = New NavigateBehavior(Presentation)
    Public WithEvents GenerationsSetting As New SliderSetting("Generations", 2, 5, 3, 1)

    Private Shared Random As New Random

    Public ReadOnly Property TargetGenerations As Integer
        Get
            ' CInt rounds to the nearest integer, with ties going to even, if the slider yields a
            ' fractional value.
            Return CInt(GenerationsSetting.Value)
        End Get
    End Property

    ''' <summary>
    ''' Path.Count is the generation count; each shape also stores its own LinkedListNode in
    ''' Shape.Node while it belongs to Path.
    ''' </summary>
    Private Path As New LinkedList(Of Shape)

    Public Property CurrentGenerations As Integer
        Get
            Return Path.Count
        End Get
        Set(value As Integer)
            ' The setter adds or removes root parents at the front of Path until its count matches
            ' TargetGenerations, then raises GenerationsChanged even when nothing changed.
            Dim generations = CurrentGenerations
            If generations < TargetGenerations Then
                CreateMissingRootParents()
            ElseIf generations > TargetGenerations Then
                DestroyExcessRootParents()
            End If
            RaiseEvent GenerationsChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Overrides ReadOnly Property RootParent As Referential
        Get
            ' With an empty Path the getter ends without a Return, so it yields Nothing.
            If Path.Any Then Return Path.First.Value.Referential
        End Get
    End Property

    Public Overrides ReadOnly Property RootContainer As Referential
        Get
            If Path.Any Then Return Path.Last.Value.Referential
        End Get
    End Property

    Public ReadOnly Property FirstVisibleLevel As Integer
        Get
            Return RootParent.Level
        End Get
    End Property

    Public ReadOnly Property LastVisibleLevel As Integer
        Get
            ' One level past the root container, which matches the level that AddLastToPath makes
            ' visible.
            Return RootContainer.Level + 1
        End Get
    End Property

    Public Overrides ReadOnly Property Shape As Shape
        Get
            Return Path.First.Value
        End Get
    End Property

    Public ReadOnly Property ReferentialsFamily As IEnumerable(Of ShapeReferential)
        Get
            ' Distinct keeps each referential once, even when several shapes in Path list it.
            Return Path.SelectMany(Function(shape) shape.ImmediatesReferentials).Distinct
        End Get
    End Property

    Public Overrides ReadOnly Property SpeedRatio As Double
        Get
            Return MyBase.SpeedRatio / 4
        End Get
    End Property

    Public Overrides ReadOnly Property DemoInterval As TimeSpan
        Get
            Return MyBase.DemoInterval.Multiply(3)
        End Get
    End Property

    Public Overrides ReadOnly Property BallCreationInterval As TimeSpan
        Get
            ' While Path is shorter than the target, balls are requested at zero interval; after
            ' that the base pacing applies.
            If CurrentGenerations < TargetGenerations Then Return TimeSpan.Zero
            Return MyBase.BallCreationInterval
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultBehavior As CameraBehavior
        Get
            Return NavigateBehavior
        End Get
    End Property

    Public ReadOnly Property Leaf As ComposedShape
        Get
            ' The cast requires the innermost shape in Path to be a ComposedShape.
            Return DirectCast(Path.Last.Value, ComposedShape)
        End Get
    End Property

    Public Overrides ReadOnly Property RequiredSize As Size
        Get
            Return Dodecahedron.DefaultSize
        End Get
    End Property

    Public ReadOnly Property Pattern As NavigatePattern
        Get
            Return DirectCast(MyBase.Pattern, NavigatePattern)
        End Get
    End Property

    Public ReadOnly Property Behavior As CameraBehavior
        Get
            Return Presentation.Behavior
        End Get
    End Property

    Public Overrides Property IsSelected As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(value As Boolean)
            ' Teardown runs while still selected: Path is collapsed to its single container, then
            ' every handler that selection added is removed.
            If IsSelected Then
                DestroyAllExceptRootContainer()
                RemoveHandler Game.Presentations.ChangingSelection, AddressOf DestroyAllExceptRootContainer
                RemoveHandler Presentation.BallReferentials.ItemAdded, AddressOf AddEmplacements
                RemoveHandler Presentation.BallReferentials.ItemRemoved, AddressOf RemoveEmplacements
                RemoveHandler Pattern.ServingFirstBall, AddressOf CreateInitialParents
                RemoveHandler GenerationsSetting.Changed, AddressOf UpdateGenerations
            End If
            MyBase.IsSelected = value
            If IsSelected Then
                AddHandler Game.Presentations.ChangingSelection, AddressOf DestroyAllExceptRootContainer
                AddHandler Presentation.BallReferentials.ItemAdded, AddressOf AddEmplacements
                AddHandler Presentation.BallReferentials.ItemRemoved, AddressOf RemoveEmplacements
                AddHandler Pattern.ServingFirstBall, AddressOf CreateInitialParents
                AddHandler GenerationsSetting.Changed, AddressOf UpdateGenerations
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DefaultBalls As Integer
        Get
            Return 6
        End Get
    End Property

    Public Overrides ReadOnly Property MaximumBalls As Integer
        Get
            Return 50
        End Get
    End Property

    Public Sub New(presentation As PerspectivePresentation)
        MyBase.New(presentation)
        ' Factories must exist before Initialize, because AddLastToPath calls GetFactories.
        Factories = FactorySet.CreateRandomChain(8)
        Initialize()
        Settings.Add(GenerationsSetting)
        InitializeChoicesAndSetDefault()
    End Sub

    Private Sub Initialize()
        ' After construction, Path holds exactly one shape, which is both RootParent and
        ' RootContainer.
        Dim root = New ShapeReferential(Me, 0, True)
        Dim rootShape As Shape = CreatePolyhedron(root)
        AddEmplacements(rootShape)
        AddLastToPath(rootShape)
    End Sub

    Private Sub DestroyAllExceptRootContainer(sender As Object, e As EventArgs)
        DestroyAllExceptRootContainer()
    End Sub

    Private Sub DestroyAllExceptRootContainer()
        While Path.Count > 1
            DestroyRootParent()
        End While
        ' Single succeeds because the loop leaves exactly one shape; RemoveChildBallsHierarchy
        ' then removes the balls nested under it.
        Dim container As Shape = Path.Single
        RemoveChildBallsHierarchy(container)
    End Sub

    Public Overrides Function CreateInitialRootModel() As Model
        Return CreateModel(RootContainer)
    End Function

    Public Function CreatePolyhedron(referential As ShapeReferential) As Polyhedron
        ' Next(2) returns 0 or 1, so dodecahedra and cubes are equally likely.
        Select Case Random.Next(2)
            Case 0
                Return New Dodecahedron(referential, New DodecahedronGeometry)
            Case 1
                Return New Cube(referential, New CubeGeometry())
        End Select
    End Function

    Public Function CreateShape(referential As ShapeReferential) As Shape
        Return CreatePolyhedron(referential)
    End Function

    Public Overrides Function CreateBall(parent As Referential, side As PlaySide, level As Integer) As Ball
        If Random.NextDouble < OddsOfReferentialBalls Then
            Return CreateReferentialBall(parent, side, level)
        End If
        Return MyBase.CreateBall(parent, side, level)
    End Function

    Public Function CreateReferentialBall(parent As Referential, side As PlaySide) As PolyhedronBall
        ' The level is one deeper than the parent's (a parent at level 2 gives level 3), and the
        ' parent is also set explicitly on the new ball's referential.
        Dim newBall As PolyhedronBall = CreateReferentialBall(parent, side, parent.Level + 1)
        newBall.Referential.Parent = parent
        Return newBall
    End Function

    Public Function CreateReferentialBall(parent As Referential, side As PlaySide, level As Integer) As PolyhedronBall
        Return New PolyhedronBall(Me, parent, AddressOf CreatePolyhedron, side, level)
    End Function

    Public Overrides Function ToString() As String
        Return "Recursive"
    End Function

    Public Overrides Function CreateModel(ball As Ball) As Model
        Dim referentialBall = TryCast(ball, PolyhedronBall)
        If referentialBall IsNot Nothing Then
            Return CreateModel(referentialBall.Referential)
        End If
        Return MyBase.CreateModel(ball)
    End Function

    Public Overloads Function CreateModel(referential As Referential) As RotatingModel
        Dim newModel As New RotatingModel
        Dim childModel = referential.Model
        ' The existing model's inner children are copied into the new model; a referential without
        ' a model gets an empty one.
        If childModel IsNot Nothing Then newModel.Inner.Children.AddRange(childModel.Inner.Children)
        Return newModel
    End Function

    Private Sub AddEmplacements(sender As Object, e As ItemEventArgs(Of BallReferential))
        AddEmplacements(e.Item)
    End Sub

    Private Sub AddEmplacements(referential As BallReferential)
        Dim referentialBall = TryCast(referential.Ball, PolyhedronBall)
        If referentialBall IsNot Nothing Then AddEmplacements(referentialBall)
    End Sub

    Private Sub AddEmplacements(ball As PolyhedronBall)
        AddEmplacements(ball.Shape)
    End Sub

    Public Sub AddEmplacements(shape As Shape)
        ' Emplacements are added only when the shape has none yet, so repeated notifications for
        ' the same shape do not duplicate tables or players.
        If shape.Emplacements.Count = 0 Then
            AddEmplacementsTo(shape)
            AddEmplacementsFrom(shape)
        End If
    End Sub

    Private Sub RemoveEmplacements(sender As Object, e As ItemEventArgs(Of BallReferential))
        Dim ballReferential = e.Item
        Dim referentialShape = ballReferential.Shape
        ' Shapes still in Path keep their tables and players; only shapes outside the chain lose
        ' them.
        If Not Path.Contains(referentialShape) Then RemoveEmplacements(e.Item)
    End Sub

    Private Sub RemoveEmplacements(referential As BallReferential)
        Dim referentialBall = TryCast(referential.Ball, PolyhedronBall)
        If referentialBall IsNot Nothing Then RemoveEmplacements(referentialBall)
    End Sub

    Private Sub RemoveEmplacements(ball As PolyhedronBall)
        RemoveEmplacements(ball.Shape)
    End Sub

    Public Sub RemoveEmplacements(shape As Shape)
        Tables.RemoveRange(shape.Tables)
        Players.RemoveRange(shape.Players)
    End Sub

    Public Overrides Sub AddBehaviors(presets As ObservableList(Of Selectable))
        MyBase.AddBehaviors(presets)
        presets.Add(NavigateBehavior)
    End Sub

    Protected Overrides Sub RemoveBehaviors(presets As ObservableList(Of Selectable))
        MyBase.RemoveBehaviors(presets)
        presets.Remove(NavigateBehavior)
    End Sub

    Protected Overrides Function CreateRandomPattern() As RandomPatternBase
        Return New NavigatePattern(Me)
    End Function

    ''' <summary>
    ''' The handler removes itself before raising its event, so each BeginFade produces exactly one
    ''' RootParentFadeInCompleted.
    ''' </summary>
    Public Sub FadeInRootParent()
        Dim fadingFactories = GetFactories(FirstVisibleLevel)
        AddHandler fadingFactories.FadeCompleted, AddressOf EndRootParentFadeIn
        fadingFactories.BeginFade(True)
    End Sub

    Private Sub EndRootParentFadeIn(sender As Object, e As EventArgs)
        RemoveHandler DirectCast(sender, FactorySet).FadeCompleted, AddressOf EndRootParentFadeIn
        RaiseEvent RootParentFadeInCompleted(Me, EventArgs.Empty)
    End Sub

    Public Sub CreateMissingRootParents()
        While CurrentGenerations < TargetGenerations
            CreateNewRootParent(True)
        End While
    End Sub

    Public Sub CreateNewRootParent(isVisible As Boolean)

        Dim oldParentModel As Model = RootParent.Model
        ' The new ball sits inside the current root parent on a random playable side, and
        ' CreateNewParent gives the referential of the shape that will enclose it.
        Dim newBall As New PolyhedronBall(RootParent, PlayableSides.Random)
        Dim newReferential As ShapeReferential = newBall.CreateNewParent
        Dim newModel As New RotatingModel
        ' The new model is attached to the old parent model's Outer and becomes the presentation's
        ' root model before the shape joins Path.
        oldParentModel.Outer.Add(newModel)

        Presentation.RootParentModel = newModel
        Dim newShape As Shape = CreateShape(newReferential)
        ' After this call, RootParent and FirstVisibleLevel refer to the new outer shape.
        AddFirstToPath(newShape, isVisible)
        ' The ball is then registered with the presentation (under the old parent model) and the
        ' game, and its shape gets emplacements before the pattern serves it.
        Presentation.Balls.Add(newBall, oldParentModel)
        Game.Balls.Add(newBall)
        AddEmplacements(newShape)

        Pattern.ServeBall(newShape.Referential, newBall)

        RaiseEvent RootParentChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub FadeOutRootParent()
        Dim fadingFactories = GetFactories(FirstVisibleLevel)
        AddHandler fadingFactories.FadeCompleted, AddressOf EndRootParentFadeOut
        fadingFactories.BeginFade(False)
    End Sub

    Private Sub EndRootParentFadeOut(sender As Object, e As EventArgs)
        RemoveHandler DirectCast(sender, FactorySet).FadeCompleted, AddressOf EndRootParentFadeOut
        RaiseEvent RootParentFadeOutCompleted(Me, EventArgs.Empty)
    End Sub

    Public Sub DestroyExcessRootParents()
        While CurrentGenerations > TargetGenerations
            DestroyRootParent()
        End While
    End Sub

    Public Sub DestroyRootParent()
        'La RootParent existe en todo momento
        'Al destruirla la convierte en MakeRootParent

        Dim oldReferential As ShapeReferential = RootParent
        ' After the front shape is removed, RootParent is the next shape inward. Its referential
        ' must be a PolyhedronBallReferential, because the cast below throws otherwise.
        RemoveFirstFromPath()
        RemoveEmplacements(oldReferential.Shape)

        Dim parentReferential = DirectCast(RootParent, PolyhedronBallReferential)
        Dim oldModel As Model = parentReferential.Model

        ' That shape's ball leaves the game, its polyhedron becomes the root parent, and its model
        ' becomes the root model; the old outer referential is destroyed last.
        Game.Balls.Remove(parentReferential.Ball)
        parentReferential.Polyhedron.MakeRootParent()
        Presentation.RootParentModel = oldModel
        oldReferential.Destroy(True)

        RaiseEvent RootParentChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Enabled from construction, so PrintDebugInfo is called every second.
    ''' </summary>
    Private WithEvents Timer As New DispatcherTimer With {
        .Interval = TimeSpan.FromSeconds(1),
        .IsEnabled = True
    }

    Public Sub PrintDebugInfo(sender As Object, e As EventArgs) Handles Timer.Tick
        PrintOpacity()
    End Sub

    Public Sub PrintPathInfo()
    End Sub

    Public Sub PrintOpacity()
        For Each factory In Factories
        Next
    End Sub

    Public Sub PrintRoll()
        If TypeOf NavigateBehavior.Orbit Is AlignedOrbit Then
            Dim child = NavigateBehavior.AlignedOrbit.Child
            If TypeOf child Is PolyhedronBall Then
                Dim followBall = DirectCast(child, PolyhedronBall)
            End If
        End If
    End Sub

    Public ReadOnly Property PathInfo As String
        Get
            Dim builder As New StringBuilder
            For Each pathShape In Path
                ' One line per shape, from the outermost to the innermost.
                builder.AppendLine(pathShape.Referential.ToString)
            Next
            Return builder.ToString
        End Get
    End Property

    ''' <summary>
    ''' Handles Pattern.ServingFirstBall: bring Path up to the target generations, then let
    ''' NavigateBehavior start.
    ''' </summary>
    Private Sub CreateInitialParents(sender As Object, e As EventArgs)
        UpdateGenerations()
        RaiseEvent InitialParentsCreated(Me, EventArgs.Empty)
    End Sub

    Public Overrides Function GetAllPolygons(side As PlaySide) As IEnumerable(Of PolygonSide)
        ' Only the innermost shape supplies polygons.
        Return Leaf.GetAllPolygons(side)
    End Function

    Public Overrides Function GetFollowableBalls(side As PlaySide) As IEnumerable(Of Ball)
        Return GetFollowableBalls(Of PolyhedronBall)(side)
    End Function

    Public Overrides Function GetFollowableBalls(Of T As Ball)(side As PlaySide) As IEnumerable(Of T)
        ' Only balls inside Leaf can be followed.
        Return GetFollowableBalls(Of T)(Leaf.ChildBalls, side)
    End Function

    Public Function GetAllFollowables(side As PlaySide) As IEnumerable(Of Followable)
        Dim balls As IEnumerable(Of Followable) = GetFollowableBalls(side)
        Dim polygons As IEnumerable(Of Followable) = GetAllPolygons(side)
        ' The result lists balls first, then polygons.
        Return balls.Concat(polygons)
    End Function

    Public Sub AddFirstToPath(shape As Shape, isVisible As Boolean)
        shape.Node = Path.AddFirst(shape)
        ' The visibility of the new outermost level follows isVisible, so callers can add a parent
        ' hidden and fade it in later.
        GetFactories(FirstVisibleLevel).IsVisible = isVisible
        InitializeTransforms()
    End Sub

    Public Sub AddLastToPath(shape As Shape)
        shape.Node = Path.AddLast(shape)
        ' The level inside a new innermost shape is always made visible.
        GetFactories(LastVisibleLevel).IsVisible = True
        InitializeTransforms()
    End Sub

    Public Sub RemoveFirstFromPath()
        Dim firstShape As Shape = Path.First.Value
        RemoveFromPath(firstShape, FirstVisibleLevel)
    End Sub

    Public Sub RemoveLastFromPath()
        Dim lastShape As Shape = Path.Last.Value
        RemoveFromPath(lastShape, LastVisibleLevel)
    End Sub

    Public Sub RemoveFromPath(shape As Shape, levelToHide As Integer)
        ' Clears Node, hides the given level, unlinks the shape and removes orphaned balls before
        ' rebuilding transforms from the new RootParent.
        shape.Node = Nothing
        GetFactories(levelToHide).IsVisible = False
        Path.Remove(shape)
        RemoveChildBallsHierarchy(shape)
        InitializeTransforms()
    End Sub

    Private Sub InitializeTransforms()
        InitializeTransforms(RootParent)
    End Sub

    Private Sub InitializeTransforms(referential As ShapeReferential)
        ' Depth-first: every nested polyhedron's transforms are initialized before its enclosing
        ' referential's own.
        For Each childBall In referential.ChildBalls.OfType(Of PolyhedronBall)()
            InitializeTransforms(childBall.Referential)
        Next
        referential.InitializeTransforms()
    End Sub

    'There could be balls left orphan when joining two parent shapes in Path into only one
    Public Sub RemoveChildBallsHierarchy(shape As Shape)
        ' Balls that carry shapes still in Path are excluded, so the links of the chain survive.
        ' All other child balls are removed, after recursing into each polyhedron ball's own
        ' children.
        Dim polyhedronBalls = Path.OfType(Of Polyhedron).Select(Function(x) x.Ball)
        Dim ballsToRemove = shape.ChildBalls.Except(polyhedronBalls).ToList
        For Each childBall In ballsToRemove.OfType(Of PolyhedronBall)()
            RemoveChildBallsHierarchy(childBall.Polyhedron)
        Next
        Game.Balls.RemoveRange(ballsToRemove)
    End Sub

    Private Sub UpdateGenerations(sender As Object, e As EventArgs)
        UpdateGenerations()
    End Sub

    Private Sub UpdateGenerations()
        ' The assignment triggers the setter's adding or removing of root parents.
        CurrentGenerations = TargetGenerations
    End Sub

    Public Overrides Function PreserveModel(ball As Ball) As Boolean
        Dim referentialBall = TryCast(ball, PolyhedronBall)
        If referentialBall IsNot Nothing Then
            Dim ballShape = referentialBall.Polyhedron
            ' Balls whose polyhedron is still part of Path always keep their model; all others are
            ' left to the base rule.
            If Path.Contains(ballShape) Then Return True
        End If
        Return MyBase.PreserveModel(ball)
    End Function
End Class
