' Wraps an OriginalTransforms and exposes its value, inverted when IsInverted was set at
' construction. Each Changed event of the wrapped transform is raised again as this object's
' Changed, so listeners only need to subscribe here.
Imports System.Windows.Media.Media3D

Public Class InvertibleTransform

    Public Event Changed As EventHandler

    Public WithEvents OriginalTransform As OriginalTransforms

    Public ReadOnly IsInverted As Boolean

    Public ReadOnly Property Value As GeneralTransform3D
        Get
            ' Computed on each read, so the inverse always follows the current original value.
            Dim result As GeneralTransform3D = OriginalTransform.Value
            If IsInverted Then
                result = result.Inverse
            End If
            Return result
        End Get
    End Property

    Public Sub New(isInverted As Boolean)
        Me.New(New OriginalTransforms, isInverted)
    End Sub
    Public Sub New(originalTransform As OriginalTransforms, isInverted As Boolean)
        Me.OriginalTransform = originalTransform
        Me.IsInverted = isInverted
    End Sub

    Private Sub NotifyChanged(sender As Object, e As EventArgs) Handles OriginalTransform.Changed
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

End Class
