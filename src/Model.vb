' Abstract 3D model that exposes an outer and an inner Model3DGroup; subclasses decide how
' UpdateTransform applies an InvertibleTransform.
Imports System.Windows.Media.Media3D

Public MustInherit Class Model
    Public MustOverride ReadOnly Property Outer As Model3DGroup
    Public MustOverride ReadOnly Property Inner As Model3DGroup

    Public MustOverride Sub UpdateTransform(transform As InvertibleTransform)

    Protected Sub New()
    End Sub

End Class
