' Base for navigation actions that zoom the aligned orbit towards a target level. BeginZoom starts
' the orbit's zoom animation and keeps it in a WithEvents field, so that its Completed event
' reaches OnZoomCompleted. Both steps do nothing while the behavior is not selected.
Imports System.Windows.Media.Animation

Public MustInherit Class ZoomAction
    Inherits NavigateAction

    ''' <summary>
    ''' Assigning a new animation moves the Completed handler to it, so only the latest zoom can
    ''' complete the action.
    ''' </summary>
    Protected WithEvents ZoomAnimation As DoubleAnimation

    Public MustOverride ReadOnly Property OriginZoomLevel As OrbitLevel
    Public MustOverride ReadOnly Property TargetZoomLevel As OrbitLevel
    Protected MustOverride Sub OnZoomCompleted()
    Public Shared ReadOnly Duration As TimeSpan = TimeSpan.FromSeconds(1)

    Public Overrides ReadOnly Property FinalLevel As OrbitLevel
        Get
            Return TargetZoomLevel
        End Get
    End Property

    Public Function GetDistance(ByVal level As OrbitLevel) As Double
        Return level.Distance
    End Function

    Public Sub New(ByVal behavior As NavigateBehavior, ByVal child As Followable)
        MyBase.New(behavior, child)
    End Sub

    Protected Sub BeginZoom()
        If Behavior.IsSelected Then
            ZoomAnimation = Behavior.AlignedOrbit.BeginZoom(TargetZoomLevel)
        End If
    End Sub

    Protected Overridable Sub BeginZoom(ByVal sender As Object, ByVal e As EventArgs)
        BeginZoom()
    End Sub

    Protected Overridable Sub OnZoomCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles ZoomAnimation.Completed
        ' Checked again at completion because the behavior may have been deselected while the zoom
        ' ran.
        If Behavior.IsSelected Then
            OnZoomCompleted()
        End If
    End Sub

End Class
