' Builds one sphere mesh for a ball colour and returns it inside a new Model3DGroup on each
' CreateModel call. The constructor tessellates a latitude/longitude grid and wraps it in a
' diffuse material made from the given brush. It then registers that material with the base class,
' whose Materials list keeps the material's opacity in step with the owning FactorySet.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Public Class BallFactory
    Inherits ModelFactory

    Public ReadOnly Brush As SolidColorBrush
    Public ReadOnly Radius As Double = Ball.Radius
    ''' <summary>
    ''' Passed to Tessellate's Integer parameters for both angles, giving a grid of 8 by 8 cells.
    ''' </summary>
    Public ReadOnly Divisions As Double = 8
    Public ReadOnly Sphere As GeometryModel3D

    Public Sub New(factorySet As FactorySet, brush As SolidColorBrush)
        MyBase.New(factorySet)
        Me.Brush = brush

        Sphere = New GeometryModel3D
        Sphere.Geometry = Tessellate(Divisions, Divisions, Radius)
        Dim material As New DiffuseMaterial(brush)
        Sphere.Material = material
        ' Adding the material raises the base list's ItemAdded event, so its brush may be replaced
        ' at once by a copy that carries the set's current opacity.
        Materials.Add(material)
    End Sub

    Public Overrides Function CreateModel() As Model3DGroup
        Dim result As New Model3DGroup
        ' Every group holds the same Sphere instance, so an opacity change applied through
        ' Materials reaches every model created so far.
        result.Add(Sphere)
        Return result
    End Function

    Private Function GetPosition(
       theta As Double,
       phi As Double,
       radius As Double) As Point3D

        ' Y is the polar axis: phi 0 gives (0, radius, 0), phi π gives the bottom pole, and theta
        ' sweeps around Y starting from +Z.
        Dim x = radius * Math.Sin(theta) * Math.Sin(phi)
        Dim y = radius * Math.Cos(phi)
        Dim z = radius * Math.Cos(theta) * Math.Sin(phi)

        Return New Point3D(x, y, z)
    End Function

    Private Function GetNormal(
       theta As Double,
       phi As Double) As Vector3D

        ' For a sphere centred on the origin, the position at unit radius is also the outward
        ' normal.
        Return GetPosition(theta, phi, 1)
    End Function

    Private Function GetTextureCoordinate(
       theta As Double,
       phi As Double) As Point

        ' Maps theta 0..2π and phi 0..π onto texture u and v in 0..1.
        Return New Point(theta / (2 * Math.PI), phi / Math.PI)
    End Function

    Private Function Tessellate(
       tDiv As Integer,
       pDiv As Integer,
       radius As Double) As MeshGeometry3D

        Dim tStep As Double = 2 * Math.PI / tDiv
        Dim pStep As Double = Math.PI / pDiv

        Dim result As New MeshGeometry3D

        ' The bounds are inclusive, so the seam column appears twice, at theta 0 and 2π, with
        ' texture u 0 and 1; 8 divisions give 9 × 9 = 81 vertices.
        For i As Integer = 0 To pDiv
            Dim phi = i * pStep

            For j As Integer = 0 To tDiv
                Dim theta = j * tStep
                result.Positions.Add(GetPosition(theta, phi, radius))
                result.Normals.Add(GetNormal(theta, phi))
                result.TextureCoordinates.Add(GetTextureCoordinate(theta, phi))
            Next
        Next

        For i = 0 To pDiv - 1
            For j = 0 To tDiv - 1
                Dim i0 As Integer = j
                Dim i1 As Integer = j + 1
                ' j0 and j1 are the first vertex indices of ring i and ring i+1, each ring being
                ' tDiv+1 long; each cell emits two triangles, so 8 × 8 cells give 384 indices.
                Dim j0 As Integer = i * (tDiv + 1)
                Dim j1 As Integer = (i + 1) * (tDiv + 1)
                result.TriangleIndices.Add(i0 + j0)
                result.TriangleIndices.Add(i0 + j1)
                result.TriangleIndices.Add(i1 + j0)
                result.TriangleIndices.Add(i1 + j0)
                result.TriangleIndices.Add(i0 + j1)
                result.TriangleIndices.Add(i1 + j1)
            Next
        Next

        ' Freezing makes the mesh read-only, so it can be shared without raising change
        ' notifications.
        result.Freeze()
        Return result
    End Function
End Class
