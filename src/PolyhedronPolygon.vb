' A polygon face whose emplacements are copies of the Origins matrices, each rotated about the
' face center by its edge's angle. AddEmplacements creates tables on edges 0 to InitialTables - 1
' and players on edges 1 and 2. ConnectTables then joins each table to the players at its edge and
' the next one. Origins must be set before emplacements are added.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public MustInherit Class PolyhedronPolygon : Inherits Polygon
    Protected ReadOnly Property InitialPlayers As Integer
        Get
            Return 2
        End Get
    End Property
    Protected MustOverride ReadOnly Property InitialTables As Integer
    Public Origins As Origins
    Public Sub New(parent As ComposedShape, center As Point3D)
        MyBase.New(center, parent)

    End Sub

    Public Overrides Sub AddEmplacements()
        For edge = 0 To InitialTables - 1
            AddTable(edge)
        Next
        For edge = 1 To InitialPlayers
            AddPlayer(edge)
        Next
    End Sub

    Protected Sub AddTable(edge As Integer)
        Tables(edge) = New TableEmplacement(Referential, CreateMatrix(Origins.Tables, edge))
    End Sub
    Protected Sub AddPlayer(edge As Integer)
        Players(edge) = New PlayerEmplacement(Referential, CreateMatrix(Origins.Players, edge))
    End Sub

    Private Function CreateMatrix(origin As Matrix3D, edge As Integer) As Matrix3D
        ' Matrix3D is a structure passed by value, so RotateAt changes only this copy and the
        ' Origins matrix stays unrotated for the next edge.
        origin.RotateAt(Geometry.GetAngle(edge).ToQuaternion(Center), Center)
        Return origin
    End Function
    Public Sub ConnectTables(isFlipped As Boolean)
        For edge = 0 To InitialTables - 1
            If isFlipped Then
                ' A flipped face passes the players at edge and edge + 1 in the reverse order of
                ' an unflipped one.
                Tables(edge).Connect(Players(edge), Players(edge + 1))
            Else
                Tables(edge).Connect(Players(edge + 1), Players(edge))
            End If
        Next
    End Sub
End Class
