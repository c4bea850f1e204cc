Imports System.Windows.Media.Media3D

Public Class PolygonSide : Inherits Followable

    ''' <summary>
    ''' Gets the reference to the parent <see cref="Polygon"/>
    ''' </summary>
    Public Polygon As Polygon

    ''' <inheritdoc/>
    Public Overrides Property Location As Point3D
        Get
            ' The location is the polygon's centre, so setting it moves the polygon.
            Return Polygon.Center
        End Get
        Set(value As Point3D)
            Polygon.Center = value
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property ParentReferential As Referential
        Get
            Return Polygon.Referential
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonSide"/> is a in a <see cref="TableTennisDemo.Odds.Low"/> odds to be follow on from an <see cref="AlignedOrbit.Aligned"/> event
    ''' </summary>
    Public Overrides ReadOnly Property Odds As Odds
        Get
            ' Low weight, so faces are picked less often than balls.
            Return TableTennisDemo.Odds.Low
        End Get
    End Property

    ''' <summary>
    ''' Gets the current level of the <see cref="PolygonSide"/> that matches the level of the <see cref="Polygon"/>
    ''' </summary>
    Public Overrides ReadOnly Property Level As Integer
        Get
            Return Polygon.Level
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Game"/> that contains the parent <see cref="Referential"/> of the <see cref="PolygonSide"/>
    ''' </summary>
    Public Overrides ReadOnly Property Game As Game
        Get
            Return ParentReferential.Game
        End Get
    End Property

    ''' <summary>
    ''' Indicates that the <see cref="PolygonSide"/> do not have a moving direction
    ''' </summary>
    Public Overrides ReadOnly Property Direction As SweepDirection
        Get
            ' A face does not travel, so it has no sweep direction.
            Return SweepDirection.None
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of a <see cref="PolygonSide"/> for the specified <paramref name="polygon"/>
    ''' </summary>
    Public Sub New(polygon As Polygon, side As PlaySide)
        MyBase.New(side)
        Me.Polygon = polygon
    End Sub

    Public Overrides Function GetPossibilitiesAfterFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        ' The polygon decides which navigation actions apply.
        Return Polygon.GetPossibilitiesAfterFollow(behavior)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Return all balls of the specified <see cref="PlaySide"/> so the <see cref="Ball.Polyhedron"/> can be access from the <see cref="RootParent"/></remarks>
    Public Overrides Function GetFollowablesAfterZoom(disposition As RecursiveDisposition, side As PlaySide) As IEnumerable(Of Followable)
        ' After a zoom, only balls on the requested side can be followed.
        Return disposition.GetFollowableBalls(side)
    End Function

End Class
