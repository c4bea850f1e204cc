' Drives the camera automatically through the recursive disposition by chaining NavigateAction
' instances. When selected, it places a static orbit above the root parent, then follows a ball
' once balls exist or once the disposition raises InitialParentsCreated. Each action's Completed
' event starts a 500 ms timer, and each tick replaces the action with a random pick from that
' action's next possibilities, filtered by Direction. Always assign actions through the Action
' property, because it moves the Completed handler and starts the action.
Imports System.Windows.Threading

Public Class NavigateBehavior
    Inherits OrbitalBehavior

    ''' <summary>
    ''' Shared by all instances; nothing in this class reads it.
    ''' </summary>
    Private Shared Random As New Random
    ''' <summary>
    ''' Last non-None direction taken from an assigned action; FilterDirection uses it to drop
    ''' possibilities that would reverse the previous move.
    ''' </summary>
    Public Direction As NavigateDirection

    Private WithEvents Timer As New DispatcherTimer With {
        .Interval = TimeSpan.FromMilliseconds(500)
    }

    Private _Action As NavigateAction

    Public Shadows ReadOnly Property BallZoomAction As BallZoomAction
        Get
            Return Action
        End Get
    End Property

    Public Shadows ReadOnly Property Disposition As RecursiveDisposition
        Get
            Return DirectCast(MyBase.Disposition, RecursiveDisposition)
        End Get
    End Property

    Public ReadOnly Property Pattern As NavigatePattern
        Get
            Return Disposition.Pattern
        End Get
    End Property

    Public Shadows Property Action As NavigateAction
        Get
            Return _Action
        End Get
        Set(value As NavigateAction)
            ' The old action is unhooked first, so a late Completed from it cannot restart the
            ' timer after it has been replaced.
            If Action IsNot Nothing Then RemoveHandler Action.Completed, AddressOf OnActionCompleted
            _Action = value
            If Action IsNot Nothing Then
                If Action.Direction <> NavigateDirection.None Then Direction = Action.Direction
                AddHandler Action.Completed, AddressOf OnActionCompleted
                Action.Start()
            End If
        End Set
    End Property


    Public Overrides Property IsSelected As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(value As Boolean)
            ' This test runs before the base assignment, so it sees the old selection state and
            ' removes the handler only if an earlier selection added it.
            If IsSelected Then RemoveHandler Disposition.InitialParentsCreated, AddressOf SetAction
            MyBase.IsSelected = value
            If IsSelected Then
                AddHandler Disposition.InitialParentsCreated, AddressOf SetAction
                Orbit = New StaticOrbit(RootParent, CreatePointOfView(PlaySide.Above), True)
                ' With no balls yet, navigation waits for InitialParentsCreated to call SetAction.
                If Game.Balls.Count > 0 Then SetInitialChangeBallAction()
            Else
                ' Stopping the timer before clearing Action keeps a pending tick from creating a
                ' new FollowAction after deselection.
                Timer.Stop()
                Action = Nothing
            End If
        End Set
    End Property

    Public Sub New(presentation As PerspectivePresentation)
        MyBase.New(presentation)
    End Sub

    Public Overrides Function ToString() As String
        Return "Navigate"
    End Function

    Private Sub SetInitialChangeBallAction()
        Dim availableBalls = Disposition.GetFollowableBalls(PlaySide.Above)
        Dim followBall As PolyhedronBall
        If availableBalls.Any Then
            ' A random followable ball is preferred; if there is none, the pattern adds a
            ' polyhedron ball to the root container, so there is always something to follow.
            followBall = DirectCast(availableBalls.Random, PolyhedronBall)
        Else
            followBall = Pattern.AddPolyhedronBallToRootContainer
        End If
        Action = New FollowAction(Me, followBall)
    End Sub

    ''' <summary>
    ''' Runs on InitialParentsCreated and on every timer tick. If the current action offers no
    ''' possibilities, the timer keeps running and the query is retried every 500 ms.
    ''' </summary>
    Private Sub SetAction(sender As Object, e As EventArgs) Handles Timer.Tick
        If Action Is Nothing Then
            SetInitialChangeBallAction()
        Else
            Dim possibilities = Action.GetNextPossibilities
            Dim count = possibilities.Count
            If count > 0 Then
                Timer.Stop()
                Action = FilterDirection(possibilities).Random()
            End If
        End If
    End Sub

    Private Function FilterDirection(possibilities As IEnumerable(Of NavigateAction)) As IEnumerable(Of NavigateAction)
        If Direction <> NavigateDirection.None Then
            ' Possibilities whose Opposite equals Direction would undo the last move; they are
            ' removed only when at least one exists and NavigateDecision.Keep is true.
            Dim possibles = possibilities.Where(Function(p) p.Opposite = Direction)
            If possibles.Any AndAlso NavigateDecision.Keep Then possibilities = possibilities.Except(possibles)
        End If
        Return possibilities
    End Function

    Private Sub OnActionCompleted(sender As Object, e As EventArgs)
        Timer.Start()
    End Sub

    Public Function GetPossibilitiesAfterPolygonFollow() As IEnumerable(Of NavigateAction)
        Return Action.FinalLevel.GetPossibilitiesAfterPolygonFollow(Me)
    End Function

    Public Function GetPossibilitiesAfterBallFollow() As IEnumerable(Of NavigateAction)
        Return Action.FinalLevel.GetPossibilitiesAfterBallFollow(Me)
    End Function

End Class
