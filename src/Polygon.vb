' A regular polygon tile of a layout. Each of its sides carries one player slot, one table slot
' and one neighbouring polygon, and all three arrays are sized from the geometry's side count.
' Tiles are linked pairwise through ConnectTo, and as a shape the tile reports only itself when
' asked for its polygons.
Imports System.Windows.Media.Media3D

Public MustInherit Class Polygon : Inherits Shape
    Public Center As Point3D
    Public Neighbours As CircularArray(Of Polygon)
    Public Shadows Property Players As CircularArray(Of PlayerEmplacement)
        Get
            Return MyBase.Players
        End Get
        Set(value As CircularArray(Of PlayerEmplacement))
            MyBase.Players = value
        End Set
    End Property
    Public Shadows Property Tables As CircularArray(Of TableEmplacement)
        Get
            Return MyBase.Tables
        End Get
        Set(value As CircularArray(Of TableEmplacement))
            MyBase.Tables = value
        End Set
    End Property
    Public Overridable ReadOnly Property IsFlipped As Boolean
        Get
            Return False
        End Get
    End Property
    Public Shadows ReadOnly Property Geometry As PolygonGeometry
        Get
            Return MyBase.Geometry
        End Get
    End Property
    Public Sub New(geometry As PolygonGeometry, center As Point3D, referential As ShapeReferential)
        MyBase.New(geometry, referential)
        Initialize(center)
    End Sub
    ''' <summary>
    ''' Tile inside a composed shape: it reuses the parent's geometry and takes the parent as its
    ''' referential.
    ''' </summary>
    Public Sub New(center As Point3D, parent As ComposedShape)
        MyBase.New(parent.Geometry, parent)
        Initialize(center)
    End Sub
    Private Sub Initialize(center As Point3D)
        Me.Center = center
        Players = New CircularArray(Of PlayerEmplacement)(Geometry.Sides)
        Tables = New CircularArray(Of TableEmplacement)(Geometry.Sides)
        Neighbours = New CircularArray(Of Polygon)(Geometry.Sides)
    End Sub
    ''' <summary>
    ''' Links both ways, so side baseSide of this tile and side extensionSide of the extension point
    ''' at each other. A Nothing extension changes neither tile, and an existing link on those sides
    ''' is overwritten.
    ''' </summary>
    Public Sub ConnectTo(extension As Polygon, baseSide%, extensionSide%)
        If extension IsNot Nothing Then
            Neighbours(baseSide) = extension
            extension.Neighbours(extensionSide) = Me
        End If
    End Sub
    Public Function GetPossibilitiesAfterFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        Return behavior.GetPossibilitiesAfterPolygonFollow
    End Function
    Public Overrides Function GetAllPolygons(side As PlaySide) As IEnumerable(Of PolygonSide)
        Return {New PolygonSide(Me, side)}
    End Function
End Class
