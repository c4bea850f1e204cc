Imports System.Windows.Media.Media3D

''' <summary>
''' Zooms from far orbit down to the centre of a polygon face. It is the mirror of
''' PolygonZoomOutAction.
''' </summary>
Public Class PolygonZoomInAction : Inherits PolygonZoomAction

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomInAction"/> zooms downward
    ''' </summary>
    Public Overrides ReadOnly Property Direction As NavigateDirection
        Get
            Return NavigateDirection.Downward
        End Get
    End Property

    ''' <summary>
    ''' Indicate that this <see cref="PolygonZoomInAction"/> finaly aligns with its <see cref="Behavior">Behavior's</see> parent
    ''' </summary>
    Public Overrides ReadOnly Property FinalAlignment As AlignmentType
        Get
            Return AlignmentType.Parent
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomInAction"/> starts from a <see cref="FarOrbitLevel"/> on the <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property OriginZoomLevel As OrbitLevel
        Get
            ' A new level is built on every access, so two reads never return the same
            ' instance.
            Return New FarOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomInAction"/> end on a <see cref="CenterOrbitLevel"/> on the <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property TargetZoomLevel As OrbitLevel
        Get
            ' Ending at the face centre puts the distance at zero, as CenterOrbitLevel defines
            ' it.
            Return New CenterOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PolygonZoomInAction"/> class
    ''' </summary>
    ''' <param name="behavior">The <see cref="NavigateBehavior"/> to navigate</param>
    Public Sub New(behavior As NavigateBehavior)
        MyBase.New(behavior)
    End Sub

End Class
