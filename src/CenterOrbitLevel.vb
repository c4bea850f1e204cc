Public Class CenterOrbitLevel : Inherits UnderOrbitLevel

    ''' <summary>
    ''' Gets the distance of this <see cref="CenterOrbitLevel"/> which is null
    ''' </summary>
    Public Overrides ReadOnly Property Distance As Double
        Get
            ' Zero puts the camera on the child itself.
            Return 0
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

    ''' <summary>
    ''' Gets the <see cref="NavigateAction"/> available for the <see cref="PolygonSide"/> that has a <see cref="FarOrbitLevel"/>
    ''' </summary>
    Public Overrides Function GetPossibilitiesAfterPolygonFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        ' From a face centre, the only move is back out.
        Return New NavigateAction() {New PolygonZoomOutAction(behavior)}
    End Function

    ''' <summary>
    ''' Gets the <see cref="NavigateAction"/> available for the <see cref="PolyhedronBall"/> the <see cref="FarOrbitLevel"/> under which is the <see cref="Child"/>
    ''' </summary>
    ''' <remarks>
    ''' If the <see cref="OrbitalDisposition.RootParent"/> is not yet destroyed, return a <see cref="BallZoomInAction"/> without dependencies.
    ''' </remarks>
    Public Overrides Function GetPossibilitiesAfterBallFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        ' From a ball centre, the only move is a further zoom in.
        Return New NavigateAction() {New UnderBallZoomInAction(behavior)}
    End Function

End Class
