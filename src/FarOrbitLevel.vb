Imports System.Windows.Media.Media3D

Public Class FarOrbitLevel : Inherits AboveOrbitLevel

    ''' <summary>
    ''' Gets the distance of this <see cref="FarOrbitLevel"/> relatively to the center of the <see cref="ParentReferential"/>
    ''' </summary>
    Public Overrides ReadOnly Property Distance As Double
        Get
            Return FarDistance
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

    ''' <summary>
    ''' Gets all the <see cref="NavigateAction"/> available for a <see cref="PolyhedronBall"/> the <see cref="FarOrbitLevel"/> under which is the <see cref="Child"/>
    ''' </summary>
    ''' <remarks>
    ''' If the <see cref="OrbitalDisposition.RootParent"/> is not yet destroyed, return a <see cref="BallZoomInAction"/> without dependencies.
    ''' </remarks>
    Public Overrides Function GetPossibilitiesAfterBallFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        Dim ball = CType(Child, PolyhedronBall)
        ' The zoom out choice depends on the side of the ball's parent.
        Return GetPossibilitiesAfterFollow(behavior, New AboveBallZoomInAction(behavior), ball.Parent)
    End Function

    ''' <summary>
    ''' Gets all the <see cref="NavigateAction"/> available for the <see cref="PolygonSide"/> under a <see cref="FarOrbitLevel"/>
    ''' </summary>
    Public Overrides Function GetPossibilitiesAfterPolygonFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        Dim childReferential = CType(CType(Child, PolygonSide).Polygon.Referential, PolyhedronBallReferential)
        ' For a polygon, the ball is the one whose referential holds the polygon.
        Return GetPossibilitiesAfterFollow(behavior, New PolygonZoomInAction(behavior), childReferential.Ball)
    End Function

    Private Function GetPossibilitiesAfterFollow(behavior As NavigateBehavior, zoomInPossibility As ZoomAction, ball As PolyhedronBall) As IEnumerable(Of NavigateAction)
        ' Zooming in is always offered and is always the first entry.
        Dim actions = New List(Of NavigateAction) From {zoomInPossibility}

        ' Zooming out is offered only when the root parent's shape allows it. A side other
        ' than Under or Above adds nothing.
        If behavior.RootParent.Shape.CanZoomOut Then
            Select Case ball.Side
                Case PlaySide.Under : actions.Add(New UnderBallZoomOutAction(behavior, ball))
                Case PlaySide.Above : actions.Add(New AboveBallZoomOutAction(behavior, ball))
            End Select
        End If

        Return actions
    End Function

End Class
