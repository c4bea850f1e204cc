' Base for a view of a game. While selected it follows the game's ball, player and table lists and
' the disposition choice, and it unsubscribes on deselection. Each ball has its referential
' tracked and its translation registered by name on Element, and every body move of a player is
' forwarded to UpdatePlayer. Initialization offers classic, star and hexagonal dispositions.
Imports System.Windows

Public MustInherit Class Presentation : Inherits ChoicesSelectable
    Public WithEvents BallReferentials As New ObservableList(Of BallReferential)
    Public WithEvents Dispositions As New MultipleChoices("Dispositions")
    Public Overrides Property IsSelected As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(value As Boolean)
            If IsSelected Then
                Game.Balls.StopMonitor(AddressOf AddBall, AddressOf RemoveBall)
                Game.Players.StopMonitor(AddressOf AddPlayer, AddressOf RemovePlayer)
                Game.Tables.StopMonitor(AddressOf AddTable, AddressOf RemoveTable)
                RemoveHandler Dispositions.SelectionChanged, AddressOf ZoomToContent
            End If
            MyBase.IsSelected = value
            If IsSelected Then
                Game.Balls.StartMonitor(AddressOf AddBall, AddressOf RemoveBall)
                Game.Players.StartMonitor(AddressOf AddPlayer, AddressOf RemovePlayer)
                Game.Tables.StartMonitor(AddressOf AddTable, AddressOf RemoveTable)
                AddHandler Dispositions.SelectionChanged, AddressOf ZoomToContent
            End If
        End Set
    End Property
    Public ReadOnly Property Disposition As Disposition
        Get
            Return Dispositions.Selection
        End Get
    End Property
    Public Sub New(game As Game)
        MyBase.New(game)
    End Sub
    ''' <summary>
    ''' Draws the body once now, then again on each Moved event until RemovePlayer detaches the
    ''' handler.
    ''' </summary>
    Protected Overridable Sub AddPlayer(sender As Object, e As ItemEventArgs(Of Player))
        UpdatePlayer(e.Item.Body)
        AddHandler e.Item.Body.Moved, AddressOf UpdatePlayer
    End Sub
    Protected Overridable Sub RemovePlayer(sender As Object, e As ItemEventArgs(Of Player))
        RemoveHandler e.Item.Body.Moved, AddressOf UpdatePlayer
    End Sub
    Public MustOverride ReadOnly Property Element As FrameworkElement
    ''' <summary>
    ''' Runs on Selected, and on disposition changes only while the setter above has it attached.
    ''' </summary>
    Private Sub ZoomToContent(sender As Object, e As EventArgs) Handles MyBase.Selected
        ZoomToContent()
    End Sub
    Public MustOverride Sub ZoomToContent()
    ''' <summary>
    ''' The referential is added first so the ItemAdded handler below can initialize its transforms
    ''' before Transform.Translation is read and registered under the ball's name.
    ''' </summary>
    Protected Overridable Sub AddBall(sender As Object, e As ItemEventArgs(Of Ball))
        Dim ball = e.Item
        Dim referential = ball.Referential
        BallReferentials.Add(referential)
        Dim translation = referential.Transform.Translation
        Element.RegisterName(ball.RegisteredName, translation)
    End Sub
    ''' <summary>
    ''' Undoes AddBall: the referential leaves the list, subclasses clean up through OnRemoveBall,
    ''' then the ball is destroyed and its name freed.
    ''' </summary>
    Private Sub RemoveBall(sender As Object, e As ItemEventArgs(Of Ball))
        Dim ball = e.Item
        BallReferentials.Remove(ball.Referential)
        OnRemoveBall(ball)
        ball.Destroy()
        Element.UnregisterName(ball.RegisteredName)
    End Sub
    Protected Overridable Sub OnRemoveBall(ball As Ball)
    End Sub
    Private Sub UpdatePlayer(sender As Object, e As EventArgs)
        UpdatePlayer(sender)
    End Sub
    Protected MustOverride Sub UpdatePlayer(body As Body)
    Private Sub InitializeChoices(sender As Object, e As EventArgs) Handles MyBase.Initializing
        With Dispositions.Presets
            .Add(New ClassicDisposition(Me, 1))
            .Add(New StarDisposition(Me, 1, 3))
            .Add(New HexagonalDisposition(Me, 2))
        End With
        Choices.Add(Dispositions)
    End Sub
    Protected MustOverride Sub AddTable(sender As Object, e As ItemEventArgs(Of Table))
    Protected MustOverride Sub RemoveTable(sender As Object, e As ItemEventArgs(Of Table))
    Private Sub InitializeNewBallTransforms(sender As Object, e As ItemEventArgs(Of BallReferential)) Handles BallReferentials.ItemAdded
        e.Item.InitializeTransforms()
    End Sub
End Class
