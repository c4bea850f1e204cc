' Builds the concentric rings of a hexagonal grid. The first layer is one hexagon at the origin.
' Each later layer walks the six sides of the previous one, creating outward neighbours and
' linking each new hexagon to the one added before it. It then closes the ring from last to first.
' Layer n holds 6 × n hexagons, n per side, in walking order.
Imports System.Windows.Media.Media3D

Public Class Layer
    Inherits ComposedShape

#Region "Parameters"

    Public Previous As Layer
    Public Number As Integer

#End Region

#Region "Features"

	Public Overrides ReadOnly Property IsComponent As Boolean
		Get
			Return True
		End Get
	End Property

	Default Public ReadOnly Property Vertices(ByVal side As Integer) As [Hexagon]
		Get
			' A side's corner hexagon is the first one created for it; on layer 2, side 3 starts
			' at index 6. On the first layer Number is 0, so every side returns the single centre
			' hexagon.
			Return Me.ChildShapes(side * Number)
		End Get
	End Property

#End Region

#Region "Constructors"

	Public Sub New(ByVal geometry As PolygonGeometry, ByVal referential As ShapeReferential)
		MyBase.New(geometry, referential)
		Me.ChildShapes.Add(New [Hexagon](geometry, New Point3D(0, 0, 0), referential))
    End Sub

	Public Sub New(ByVal previous As Layer)
		MyBase.New(previous.Geometry, previous.Referential)
		Me.Previous = previous
		Me.Number = previous.Number + 1
		For Side As Integer = 0 To 5
			Me.CreateSide(Side)
		Next
        Dim NewLayer_bottomleft As [Hexagon] = Me.ChildShapes.First
        CType(Me.ChildShapes.Last, [Hexagon]).ConnectTo(NewLayer_bottomleft, 1)
    End Sub

	Private Sub CreateSide(ByVal side As Integer)
		Dim Previous_Current As [Hexagon] = Me.Previous(side)
		Dim Current As [Hexagon] = Previous_Current.CreateNeighbour(side)
		Me.ConnectToLast(Current, side + 4)

		' Runs Number - 1 times, so with the first hexagon each side gets Number cells. The
		' previous-layer cursor steps in direction side + 2 to sit behind the next cell.
		For Count As Integer = 0 To Me.Number - 2
			Current = Previous_Current.CreateNeighbour(side + 1)
			Previous_Current = Previous_Current.Neighbours(side + 2)
			Previous_Current.ConnectTo(Current, side)
			Me.ConnectToLast(Current, side + 5)
		Next
	End Sub

	Private Sub ConnectToLast(ByVal [extension] As [Hexagon], ByVal side As Integer)
		If Me.ChildShapes.Count > 0 Then
			Dim LastShape As [Hexagon] = Me.ChildShapes.Last
			[extension].ConnectTo(LastShape, side)
		End If
		Me.ChildShapes.Add([extension])
	End Sub

#End Region

End Class
