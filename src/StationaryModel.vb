' Model with a single Model3DGroup that serves as both Inner and Outer, so UpdateTransform
' overwrites that group's own transform and there is no separate inner transform to keep.
Imports System.Windows.Media.Media3D

Public Class StationaryModel
    Inherits Model

    Public ReadOnly Property Model As Model3DGroup
        Get
            Return _Model
        End Get
    End Property
    Private _Model As Model3DGroup

    Public Overrides ReadOnly Property Inner As Model3DGroup
        Get
            Return Model
        End Get
    End Property
    Public Overrides ReadOnly Property Outer As Model3DGroup
        Get
            Return Model
        End Get
    End Property

    Public Sub New(model As Model3DGroup)
        ' The group is stored by reference, so transforms are applied to the caller's own group.
        _Model = model
    End Sub
    Public Sub New()
        Me.New(New Model3DGroup)
    End Sub

    Public Overrides Sub UpdateTransform(transform As InvertibleTransform)
        Model.Transform = transform.Value
    End Sub

End Class
