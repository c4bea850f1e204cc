' Model with an inner group nested inside an outer group. UpdateTransform sets only the outer
' transform, so content in Inner moves with it while Inner keeps its own transform.
Imports System.Windows.Media.Media3D

Public Class RotatingModel
    Inherits Model

    Public Overrides ReadOnly Property Inner As Model3DGroup
        Get
            Return _Inner
        End Get
    End Property
    Public Overrides ReadOnly Property Outer As Model3DGroup
        Get
            Return _Outer
        End Get
    End Property
    Private _Inner As New Model3DGroup
    Private _Outer As New Model3DGroup

    Public Sub New()
        Outer.Children.Add(Inner)
    End Sub

    Public Overrides Sub UpdateTransform(transform As InvertibleTransform)
        Outer.Transform = transform.Value
    End Sub

End Class
