' Builds a non-component shape from concentric layers: the first Layer comes from the polygon
' geometry and each further Layer is built from the one before it.
Imports System.Windows
Public Class HexagonalGrid : Inherits ComposedShape
    Public Layers As Integer

    Public Overrides ReadOnly Property Zoom As Double?
        Get
            ' Four per layer: 3 layers give a zoom of 12, which Shape.RequiredSize multiplies by
            ' the geometry side.
            Return 4 * Layers
        End Get
    End Property
    Public Overrides ReadOnly Property IsComponent As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(geometry As PolygonGeometry, layers As Integer, referential As ShapeReferential)
        MyBase.New(geometry, referential)
        referential.Shape = Me

        Me.Layers = layers
        Dim first = New Layer(geometry, referential)
        ChildShapes.Add(first)

        ' For a layer count of 1 or less the loop is skipped and only the first layer exists;
        ' ChildShapes.Last must be the newest Layer.
        For c = 1 To layers - 1
            Dim previous As Layer = ChildShapes.Last
            ChildShapes.Add(New Layer(previous))
        Next
    End Sub

End Class
