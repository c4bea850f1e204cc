' A hexagonal cell that creates neighbours across its sides. It places player spots on its six
' corners and table spots on its six edge midpoints. Side k faces side k + 3 on the neighbour
' across it. AddEmplacements reuses spots a connected neighbour already owns, so a corner or edge
' shared by several cells holds one object; this reuse depends on neighbours being connected
' first.
Imports System.Windows.Media.Media3D

Public Class Hexagon
	Inherits Polygon

#Region "Child Management"

	Function CreateNeighbour(ByVal side As Integer) As [Hexagon]
		Dim Angle As Angle = Me.Geometry.GetAngle(side)
		' Centres of adjacent hexagons are two apothems apart along the side's direction.
		Dim Distance As Double = 2 * Me.Geometry.Apothem
		Dim Location As Point3D = Me.Center + Me.Geometry.GetOffset(Angle, Distance, 0)
		Dim New_Neighbour As New [Hexagon](Me.Geometry, Location, Me.Referential)
		Me.ConnectTo(New_Neighbour, side)
		Return New_Neighbour
	End Function

	Function FindPlayerMatch(ByVal side As Integer) As PlayerEmplacement
		For Edge As Integer = 0 To 1
			' Corner side lies between edges side - 1 and side, and the neighbour across either
			' edge may already own it.
			Dim Match As PlayerEmplacement = Me.FindPlayerMatch(side - Edge, side)
			If Match IsNot Nothing Then
				Return Match
			End If
		Next
		Return Nothing
	End Function

	Function FindPlayerMatch(ByVal edge As Integer, ByVal side As Integer) As PlayerEmplacement
		Dim Neighbour As [Hexagon] = Neighbours(edge)
		If Neighbour IsNot Nothing Then
			' Across edge e the neighbour's facing corner is e + 3, or e + 4 when e is the edge
			' starting at this corner. For side 2 that is corner 4 via edge 1 and corner 6 via
			' edge 2.
			Dim Index As Integer = edge + 3
			If edge = side Then Index += 1
			Return Neighbour.Players(Index)
		End If
		Return Nothing
	End Function

	Function FindTableMatch(ByVal edge As Integer) As TableEmplacement
		Dim Neighbour As [Hexagon] = Neighbours(edge)
		If Neighbour IsNot Nothing Then
			Return Neighbour.Tables(edge + 3)
		End If
		Return Nothing
	End Function

	Public Overrides Sub AddEmplacements()
		For Side As Integer = 0 To 5
			Dim Player As PlayerEmplacement = Me.FindPlayerMatch(Side)
			If Player Is Nothing Then
				Player = Me.CreatePlayerEmplacement(Side)
			End If
			Me.Players(Side) = Player
		Next

		' All players are filled first because each new table links the two corners bounding its
		' edge, side and side + 1. A table taken over from a neighbour is already linked.
		For Side As Integer = 0 To 5
			Dim Table As TableEmplacement = Me.FindTableMatch(Side)
			If Table Is Nothing Then
				Table = Me.CreateTableEmplacement(Side)
				Table.Connect(Me.Players(Side), Me.Players(Side + 1))
			End If
			Me.Tables(Side) = Table
		Next
	End Sub

	Private Function CreatePlayerEmplacement(ByVal side As Integer) As PlayerEmplacement
		' Corners sit half a side step before the edge direction, at the full radius rather than
		' the apothem.
		Dim Angle As Angle = Me.Geometry.GetAngle(side - 0.5)
		Dim Location As Point3D = Me.Center + Me.Geometry.GetOffset(Angle, Me.Geometry.Radius, 0)
		Return New PlayerEmplacement(Me.Referential, Location)
	End Function

	Private Function CreateTableEmplacement(ByVal edge As Integer) As TableEmplacement
		Dim Angle As Angle = Me.Geometry.GetAngle(edge)
		Dim Location As Point3D = Me.Center + Me.Geometry.GetOffset(Angle, Me.Geometry.Apothem, 0)
		' The quarter turn swings the table's angle from the outward edge direction to lie along
		' the edge.
		Return New TableEmplacement(Me.Referential, Location, Angle + TableTennisDemo.Angle.PI / 2)
	End Function

	Overloads Sub ConnectTo(ByVal [extension] As [Hexagon], ByVal side As Integer)
		Me.ConnectTo([extension], side, side + 3)
	End Sub

#End Region

#Region "Operations"

    Sub New(ByVal geometry As PolygonGeometry, ByVal center As Point3D, ByVal referential As ShapeReferential)
        MyBase.New(geometry, center, referential)
    End Sub

#End Region

End Class
