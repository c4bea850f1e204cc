Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

''' <summary>
''' Zooms out from the centre of a polygon face to far orbit. It is the mirror of
''' PolygonZoomInAction.
''' </summary>
Public Class PolygonZoomOutAction : Inherits PolygonZoomAction

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomOutAction"/> zooms upward
    ''' </summary>
    Public Overrides ReadOnly Property Direction As NavigateDirection
        Get
            Return NavigateDirection.Upward
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomOutAction"/> finally aligns with its <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property FinalAlignment As AlignmentType
        Get
            Return AlignmentType.Child
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomOutAction"/> starts from a <see cref="CenterOrbitLevel"/> on the <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property OriginZoomLevel As OrbitLevel
        Get
            ' A new level is built on every access, so two reads never return the same
            ' instance.
            Return New CenterOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="PolygonZoomOutAction"/> finish on a <see cref="FarOrbitLevel"/> on the <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property TargetZoomLevel As OrbitLevel
        Get
            ' Ending at far orbit on the same child undoes a PolygonZoomInAction.
            Return New FarOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PolygonZoomOutAction"/> class
    ''' </summary>
    ''' <param name="behavior">The <see cref="NavigateBehavior"/> to navigate</param>
    Public Sub New(behavior As NavigateBehavior)
        MyBase.New(behavior)
    End Sub

End Class
