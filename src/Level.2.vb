' Defines event payloads for hits and intercepts, and Origins, which computes two base placement
' matrices for a polygon next to a polyhedron's tip. Player origins use the angle half an edge
' further on at the geometry radius, and table origins use the edge's own angle at the apothem.
' For a flipped tip, Flip mirrors both the roll and the edge angles.
Imports System.Windows
Imports System.Windows.Media.Media3D
Public Class HitEventArgs : Inherits EventArgs
    Public Hit As Hit
    Public Sub New(hit As Hit)
        Me.Hit = hit
    End Sub
End Class
Public Class InterceptEventArgs : Inherits EventArgs
    Public Previous As Hit, Bounce As Bounce, Hit As Hit
    ''' <summary>
    ''' Only Previous is set here; Bounce and Hit are left Nothing by the constructor.
    ''' </summary>
    Public Sub New(previous As Hit)
        Me.Previous = previous
    End Sub

End Class
Public Class Origins
    Public Tip As Polygon, Edge As Integer
    Private ReadOnly Property Geometry As PolyhedronGeometry
        Get
            Return CType(Tip.Geometry, PolyhedronGeometry)
        End Get
    End Property
    Public Players, Tables As Matrix3D
    Public Sub New(tip As Polygon, edge As Integer)
        Me.Tip = tip
        Me.Edge = edge
        Players = CreateOrigin(GetAngle(edge + 0.5), Geometry.Radius)
        Tables = CreateOrigin(GetAngle(edge), Geometry.Apothem)
    End Sub
    Private Function CreateOrigin(angle As Angle, distance As Double) As Matrix3D
        ' The default Matrix3D value is the identity, so the rotations start from no transform.
        Dim origin As Matrix3D
        Dim pentagonAngle = Flip(Geometry.Roll)
        origin.Rotate(pentagonAngle.ToQuaternion(New Vector3D(1, 0, 0)))
        origin.Rotate((angle + Angle.PI / 2).ToQuaternion(New Vector3D(0, 0, 1)))
        Dim height = Geometry.GetHeight(Tip.IsFlipped)
        ' Translate is appended after both rotations, so the offset is applied in the unrotated
        ' frame and is not turned by them.
        origin.Translate(Geometry.GetOffset(angle, distance, height))
        Return origin
    End Function
    Private Function GetAngle(edge As Double) As Angle
        Return Flip(Geometry.GetAngle(edge))
    End Function
    ''' <summary>
    ''' For a flipped tip the angle becomes PI minus itself, e.g. PI/5 turns into 4PI/5.
    ''' </summary>
    Private Function Flip(angle As Angle) As Angle
        Dim res = angle
        If Tip.IsFlipped Then
            res = Angle.PI - res
        End If
        Return res
    End Function
    Public Function GetCenter() As Point3D
        ' The supplement of the dihedral angle tilts the tip center: z takes its cosine and the
        ' radial distance its sine, then the point is placed along this edge's angle.
        Dim dihedral = Angle.PI - Geometry.DihedralAngle
        Dim z = Tip.Center.Z * dihedral.Cos
        Dim r = Math.Abs(Tip.Center.Z) * dihedral.Sin
        Return GetAngle(Edge).ToVector(r).To3D(z)
    End Function
End Class
