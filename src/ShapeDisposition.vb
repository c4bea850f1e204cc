' A disposition built around a single shape: its root referential, geometry, required size and
' polygons all come from that shape. The net distance is half the geometry side, and the default
' ball count is a third of the base one. AddEmplacements first has the shape create its
' emplacements, then copies the shape's players and tables into the disposition's own lists.
Imports System.Windows
Public MustInherit Class ShapeDisposition : Inherits Disposition
    Public MustOverride ReadOnly Property Shape As Shape
    Public Overrides ReadOnly Property RootParent As Referential
        Get
            Return Shape.Referential
        End Get
    End Property

    Public ReadOnly Property Geometry As Geometry
        Get
            Return Shape.Geometry
        End Get
    End Property
    Public Overrides ReadOnly Property RequiredSize As Size
        Get
            Return Shape.RequiredSize
        End Get
    End Property
    Public Overrides ReadOnly Property DefaultBalls As Integer
        Get
            ' CInt rounds to the nearest integer: a base of 10 gives 3.33, so 3, and a base of 8
            ' gives 2.67, so 3.
            Return CInt(MyBase.DefaultBalls / 3)
        End Get
    End Property
    Public Overrides ReadOnly Property NetDistance As Double
        Get
            Return Geometry.Side / 2
        End Get
    End Property
    Public Sub New(presentation As Presentation)
        MyBase.New(presentation)
    End Sub
    Public Sub AddEmplacements(shape As Shape)
        AddEmplacementsTo(shape)
        ' Must follow AddEmplacementsTo, because the shape's Players and Tables are only filled by
        ' its own AddEmplacements.
        AddEmplacementsFrom(shape)
    End Sub
    Protected Sub AddEmplacementsTo(shape As Shape)
        shape.AddEmplacements()
    End Sub
    Protected Sub AddEmplacementsFrom(shape As Shape)
        Players.AddRange(shape.Players)
        Tables.AddRange(shape.Tables)
    End Sub
    Public Overrides Function GetAllPolygons(side As PlaySide) As IEnumerable(Of PolygonSide)
        Return Shape.GetAllPolygons(side)
    End Function
End Class
