' Base for table and player layouts. It keeps observable lists of player and table emplacements
' and, while selected, mirrors their additions and removals into the game as Player and Table
' objects, each with a gravity for both sides. Derived layouts supply the root referential, net
' distance and required size. They can also override ball creation, models, strategies and timing.
' Selecting a layout resets the perspective root models and zooms the presentation before
' monitoring begins, and deselecting stops the monitoring.
Imports System.Windows
Imports System.Windows.Media

Public MustInherit Class Disposition
    Inherits ChoicesSelectable


    Public Event LayoutChanged As EventHandler
    Public Event ZoomRequired As EventHandler

    ''' <summary>
    ''' Holds the pattern choices; the random pattern preset is added to it when the instance raises
    ''' Initializing.
    ''' </summary>
    Public Patterns As New MultipleChoices("Patterns")

    Public MustOverride ReadOnly Property RootContainer As Referential

    Public MustOverride ReadOnly Property NetDistance As Double

    Public Players As New ObservableList(Of PlayerEmplacement)
    Public Tables As New ObservableList(Of TableEmplacement)
    ''' <summary>
    ''' Derived layouts may add sets; GetFactories picks one per ball level.
    ''' </summary>
    Public Factories As New List(Of FactorySet) From {
        New FactorySet(Brushes.Green, Brushes.Red, Brushes.Blue, True)
    }

    Public MustOverride ReadOnly Property RequiredSize As Size

    Public Overridable ReadOnly Property Zoom As Double
        Get
            Return 1
        End Get
    End Property

    Public Overridable ReadOnly Property RootParent() As Referential
        Get
            Return RootContainer
        End Get
    End Property

    ''' <summary>
    ''' Both sides are playable, and this same array is handed to every new Table.
    ''' </summary>
    Private _PlayableSides() As PlaySide = {PlaySide.Above, PlaySide.Under}
    Public ReadOnly Property PlayableSides As PlaySide()
        Get
            Return _PlayableSides
        End Get
    End Property

    Public Overridable ReadOnly Property SpeedRatio() As Double
        Get
            Return 1
        End Get
    End Property

    Public Overridable ReadOnly Property DemoInterval() As TimeSpan
        Get
            Return TimeSpan.FromSeconds(5)
        End Get
    End Property

    Public Overridable ReadOnly Property BallCreationInterval() As TimeSpan
        Get
            Return TimeSpan.FromMilliseconds(100)
        End Get
    End Property

    Public ReadOnly Property Pattern As Pattern
        Get
            Return Patterns.Selection
        End Get
    End Property

    ''' <summary>
    ''' One ball per table by default and at most three times that, so a single table gives 1 and 3.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultBalls As Integer
        Get
            Return Tables.Count
        End Get
    End Property

    Public Overridable ReadOnly Property MaximumBalls As Integer
        Get
            Return 3 * DefaultBalls
        End Get
    End Property

    Public ReadOnly Property Presentation As Presentation
        Get
            Return Parent
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the presentation is of another kind, such as FlatPresentation.
    ''' </summary>
    Public ReadOnly Property PerspectivePresentation As PerspectivePresentation
        Get
            If TypeOf Presentation Is PerspectivePresentation Then
                Return Presentation
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Overrides Property IsSelected() As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Monitoring is stopped before the flag changes and started again afterwards. Setting
            ' True on a layout that is already selected therefore restarts the monitors rather
            ' than adding a second pair, and a layout that is deselected stops mirroring.
            If IsSelected Then
                Players.StopMonitor(AddressOf AddPlayer, AddressOf RemovePlayer)
                Tables.StopMonitor(AddressOf AddTable, AddressOf RemoveTable)
            End If

            MyBase.IsSelected = value

            ' Root models and zoom are set before monitoring starts, so emplacements turned into
            ' game objects meet a presentation already sized for this layout.
            If IsSelected Then
                ResetRootReferentials()
                Presentation.ZoomToContent()
                Players.StartMonitor(AddressOf AddPlayer, AddressOf RemovePlayer)
                Tables.StartMonitor(AddressOf AddTable, AddressOf RemoveTable)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A full turn in radians unless a layout overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property ActionField(ByVal Emplacement As Emplacement) As Double
        Get
            Return 2 * Math.PI
        End Get
    End Property

    ''' <summary>
    ''' Rotation is about the z axis unless a layout overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property AxisOfRotation(ByVal Emplacement As Emplacement) As Media3D.Vector3D
        Get
            Return New Media3D.Vector3D(0, 0, 1)
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultBehavior() As CameraBehavior
        Get
            Return PerspectivePresentation.RotateBehavior
        End Get
    End Property

    Public Sub New(ByVal presentation As Presentation)
        MyBase.New(presentation)

    End Sub

    ''' <summary>
    ''' Each added emplacement becomes a Player with gravities for both sides.
    ''' </summary>
    Private Sub AddPlayer(ByVal sender As Object, ByVal e As ItemEventArgs(Of PlayerEmplacement))
        Game.Players.Add(New Player(Game, e.Item, CreateGravity(e.Item)))
    End Sub

    ''' <summary>
    ''' The player is found through the emplacement's Occupant, taken out of the game and then
    ''' destroyed.
    ''' </summary>
    Private Sub RemovePlayer(ByVal sender As Object, ByVal e As ItemEventArgs(Of PlayerEmplacement))
        Dim player As Player = e.Item.Occupant
        Game.Players.Remove(player)
        player.Destroy()
    End Sub

    Private Sub AddTable(ByVal sender As Object, ByVal e As ItemEventArgs(Of TableEmplacement))
        Game.Tables.Add(New Table(Game, e.Item, CreateGravity(e.Item), PlayableSides))
    End Sub

    Private Sub RemoveTable(ByVal sender As Object, ByVal e As ItemEventArgs(Of TableEmplacement))
        Game.Tables.Remove(e.Item.Occupant)
    End Sub

    Public Shared Function CreateSize(ByVal side As Double) As Size
        Return New Size(side, side)
    End Function

    ''' <summary>
    ''' Three strategies over the same pattern that differ only in their two flags.
    ''' </summary>
    Public Overridable Function CreateStrategies(ByVal pattern As RandomPatternBase) As Strategy()
        Return New Strategy() {
            New Strategy(pattern, False, True),
            New Strategy(pattern, True, True),
            New Strategy(pattern, True, False)}
    End Function

    Protected Sub NotifyLayoutChanged()
        RaiseEvent LayoutChanged(Me, EventArgs.Empty)
    End Sub

    Public Function CreateGravity(ByVal Emplacement As Emplacement) As Dictionary(Of PlaySide, Gravity)
        ' One gravity object serves the Above side, and its Opposite serves the Under side.
        Dim gravity As Gravity = Emplacement.CreateGravity
        Return New Dictionary(Of PlaySide, Gravity) From {
            {PlaySide.Above, gravity},
            {PlaySide.Under, gravity.Opposite}}
    End Function

    ''' <summary>
    ''' Creates the ball one level below parent, so a parent at level 0 yields a level 1 ball. It
    ''' then attaches the ball's referential to parent, which the three-argument overload does not
    ''' do.
    ''' </summary>
    Public Function CreateBall(ByVal parent As Referential, ByVal side As PlaySide) As Ball
        Dim result As Ball = CreateBall(parent, side, parent.Level + 1)
        result.Referential.Parent = parent
        Return result
    End Function

    Public Overridable Function CreateBall(ByVal parent As Referential, ByVal side As PlaySide, ByVal level As Integer) As Ball
        Return New SphereBall(Me, side, parent, level)
    End Function

    ''' <summary>
    ''' The model comes from the factory set chosen for the ball's level.
    ''' </summary>
    Public Overridable Function CreateModel(ByVal ball As Ball) As Model
        Return New StationaryModel(GetFactories(ball.Level).Ball.CreateModel)
    End Function

    Protected Sub ClearEmplacements()
        Game.Balls.Clear()
        Players.Clear()
        Tables.Clear()
    End Sub

    Public Overridable Function GetFollowableBalls(ByVal side As PlaySide) As IEnumerable(Of Ball)
        Return GetFollowableBalls(Of Ball)(side)
    End Function

    Public Overridable Function GetFollowableBalls(Of T As Ball)(ByVal side As PlaySide) As IEnumerable(Of T)
        Return GetFollowableBalls(Of T)(Game.Balls, side)
    End Function

    ''' <summary>
    ''' The query is deferred, so it filters Game.Balls as they are when enumerated, not when this
    ''' is called.
    ''' </summary>
    Protected Function GetFollowableBalls(Of T As Ball)(ByVal balls As IEnumerable(Of Ball), ByVal side As PlaySide) As IEnumerable(Of T)
        Return From ball In balls.OfType(Of T)()
               Where side = ball.Side
    End Function

    ''' <summary>
    ''' Runs on the instance's own Initializing event. CreateRandomPattern is overridable, so a
    ''' derived layout decides what kind of preset is registered.
    ''' </summary>
    Private Sub InitializeChoices(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initializing
        Patterns.Presets.Add(CreateRandomPattern)
        Choices.Add(Patterns)
    End Sub

    Protected Overridable Function CreateRandomPattern() As RandomPatternBase
        Return New RandomPattern(Me)
    End Function

    ''' <summary>
    ''' Wraps the level onto the factory list with Modulo, so levels beyond the list's length reuse
    ''' its sets.
    ''' </summary>
    Public Function GetFactories(ByVal level As Integer) As FactorySet
        Return Factories(level.Modulo(Factories.Count))
    End Function

    Public Overridable Function GetAllPolygons(ByVal side As PlaySide) As IEnumerable(Of PolygonSide)
        Return Enumerable.Empty(Of PolygonSide)()
    End Function

    Public Overridable Function CreateInitialRootModel() As Model
        Return New StationaryModel()
    End Function

    ''' <summary>
    ''' A ball keeps its model only while its referential has no container.
    ''' </summary>
    Public Overridable Function PreserveModel(ByVal ball As Ball) As Boolean
        Return ball.Referential.Container Is Nothing
    End Function

    Protected Sub NotifyZoomRequired()
        RaiseEvent ZoomRequired(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Only perspective presentations hold root models. One fresh model serves as both the root
    ''' parent model and the root container model.
    ''' </summary>
    Public Sub ResetRootReferentials()
        If TypeOf Presentation Is PerspectivePresentation Then
            Dim model As Model = CreateInitialRootModel()
            PerspectivePresentation.RootParentModel = model
            PerspectivePresentation.RootContainerModel = model
        End If
    End Sub

End Class
