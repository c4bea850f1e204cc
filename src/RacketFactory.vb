' Builds a racket model from WPF 3D meshes: a flat pallet in the given brush and a dark slate gray
' handle. Each part is a cylinder assembled from two capping discs and a side ring. The handle is
' turned 90 degrees about Y and moved 0.1 along X, so it extends out from the pallet's side. Both
' parts and their materials are built once in the constructor and registered in the base factory's
' Materials. Every group CreateModel returns reuses those same part instances.
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Public Class RacketFactory
    Inherits ModelFactory
    Public Sub New(factorySet As FactorySet, brush As Brush)
        MyBase.New(factorySet)

        Me.Brush = brush
        Dim palletMaterial = New DiffuseMaterial(brush)
        Dim handleMaterial = New DiffuseMaterial(Brushes.DarkSlateGray)

        ' The handle cylinder uses 0.01 and PalletRadius in the reverse order of the pallet, with
        ' 8 divisions instead of 16.
        Dim palletCylinder As New Cylinder(PalletRadius, 0.01, 16, palletMaterial)
        Dim handleCylinder As New Cylinder(0.01, PalletRadius, 8, handleMaterial)

        Materials.Add(palletMaterial)
        Materials.Add(handleMaterial)

        Pallet = CreateCylinder(palletCylinder)
        Handle = CreateCylinder(handleCylinder)

        ' Transform3DGroup applies its children in order, so the handle is rotated about its own
        ' center first and then shifted 0.1 along X. The reverse order would swing the shift
        ' around the origin.
        Dim handleTransform3D As New Media3D.Transform3DGroup
        Dim handleRotation3D As New Media3D.AxisAngleRotation3D(New Vector3D(0, 1, 0), 90)
        handleTransform3D.Children.Add(New Media3D.RotateTransform3D(handleRotation3D))
        handleTransform3D.Children.Add(New Media3D.TranslateTransform3D(0.1, 0, 0))
        Me.Handle.Transform = handleTransform3D
    End Sub

    Public Readonly Pallet As Model3dGroup

    Public Readonly Handle As Model3DGroup

    Public Readonly Brush As Brush

    Public Overrides Function CreateModel() As Media3D.Model3DGroup
        Dim group = New Media3D.Model3DGroup

        ' Pallet and Handle are the same instances in every returned group, so changing their
        ' transforms or materials affects all models from this factory.
        With group.Children
            .Add(Me.Pallet)
            .Add(Me.Handle)
        End With

        Return group
    End Function

    Private Function CreateRing(cylinder As Cylinder) As GeometryModel3D

        Dim model As New MeshGeometry3D

        ' Each step adds a bottom and a top vertex at the same division and two triangles joining
        ' this pair to the next pair. For example, index 1 adds triangles (2,4,3) and (3,4,5).
        For index = 0 To cylinder.Divisions
            With model.Positions
                .Add(cylinder.GetPosition(index, -cylinder.Height / 2))
                .Add(cylinder.GetPosition(index, cylinder.Height / 2))
            End With

            With model.TriangleIndices
                .Add(2 * index + 0)
                .Add(2 * index + 2)
                .Add(2 * index + 1)
                .Add(2 * index + 1)
                .Add(2 * index + 2)
                .Add(2 * index + 3)
            End With
        Next
        Return New GeometryModel3D(model, cylinder.Material)
    End Function

    Private Function CreateCircle(cylinder As Cylinder) As GeometryModel3D
        Dim model As New MeshGeometry3D

        ' Position 0 is the disc center and rim vertices start at position 1. Each triangle fans
        ' from the center to two consecutive rim points; index 0 gives (0,2,1).
        model.Positions.Add(New Point3D(0, 0, 0))
        For index = 0 To cylinder.Divisions
            model.Positions.Add(cylinder.GetPosition(index, 0))
            With model.TriangleIndices
                .Add(0)
                .Add(index + 2)
                .Add(index + 1)
            End With
        Next

        Return New GeometryModel3D(model, cylinder.Material)
    End Function

    Private Function CreateCylinder(cylinder As Cylinder) As Media3D.Model3D
        Dim group As New Media3D.Model3DGroup

        With group.Children
            ' The caps sit at minus and plus half the height. Only the top cap is flipped, so the
            ' two discs face opposite ways.
            .Add(CreateCircle(cylinder, -cylinder.Height / 2, False))
            .Add(CreateCircle(cylinder, cylinder.Height / 2, True))
            .Add(CreateRing(cylinder))
        End With

        Return group
    End Function

    Private Function CreateCircle(cylinder As Cylinder, offsetZ As Double, flip As Boolean) As Media3D.Model3D

        Dim circleModel As GeometryModel3D = CreateCircle(cylinder)

        Dim circleTransform As New Media3D.Transform3DGroup
        ' The flip is applied while the disc still lies at Z 0, so it turns the disc in place
        ' before the Z offset moves it.
        If flip Then
            Dim circleRotation As New Media3D.AxisAngleRotation3D(New Vector3D(1, 0, 0), 180)
            circleTransform.Children.Add(New Media3D.RotateTransform3D(circleRotation))
        End If
        circleTransform.Children.Add(New Media3D.TranslateTransform3D(0, 0, offsetZ))

        circleModel.Transform = circleTransform

        Return circleModel
    End Function

    ''' <summary>
    ''' 7.5/100 gives 0.075 units. It is the pallet cylinder's first size argument and the handle
    ''' cylinder's second.
    ''' </summary>
    Public Const PalletRadius As Double = 7.5 / 100

End Class
