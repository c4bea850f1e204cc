''' <summary>
''' Zoom action on the navigation behavior's own child. It begins zooming as soon as it starts,
''' reports the origin zoom level as its origin, rates its odds low and completes when the zoom
''' ends.
''' </summary>
Public MustInherit Class PolygonZoomAction
    Inherits ZoomAction

    Public Sub New(ByVal behavior As NavigateBehavior)
        MyBase.New(behavior, behavior.Child)
    End Sub

    Public Overrides ReadOnly Property Odds As Odds
        Get
            Return Odds.Low
        End Get
    End Property

    Public Overrides Sub Start()
        BeginZoom()
    End Sub

    Public Overrides ReadOnly Property OriginLevel As OrbitLevel
        Get
            Return OriginZoomLevel
        End Get
    End Property

    Protected Overrides Sub OnZoomCompleted()
        NotifyCompleted()
    End Sub

End Class
