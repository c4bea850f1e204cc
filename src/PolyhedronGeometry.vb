''' <summary>
''' Adds polyhedron measurements to a polygon face geometry. It derives the dihedral angle from q
''' and h, then the inradius from the side length, that angle and the side count. A signed height
''' places a face above or below the center.
''' </summary>
Public MustInherit Class PolyhedronGeometry : Inherits PolygonGeometry

    Public MustOverride ReadOnly Property q As Integer
    Public MustOverride ReadOnly Property h As Integer
    Public MustOverride ReadOnly Property Roll As Angle
    Public MustOverride ReadOnly Property CircumscribedRadius As Double
    Public ReadOnly Property DihedralAngle As Angle
        Get
            ' 2·atan(cos(PI/q) / sin(PI/h)); e.g. q = 3 and h = 5 give 2·atan(0.5 / 0.588), about
            ' 80.6 degrees.
            Return 2 * Angle.Atan((Angle.PI / q).Cos / (Angle.PI / h).Sin)
        End Get
    End Property

    Public ReadOnly Property Inradius As Double
        Get
            Return Side / 2 * (DihedralAngle / 2).Tan / (Angle.PI / Sides).Tan
        End Get
    End Property

    Public Function GetHeight(isFlipped As Boolean) As Double
        Dim height As Double = Inradius
        ' Flipped faces get the negated inradius, so they sit below the center by the same
        ' distance.
        If isFlipped Then height = -height
        Return height
    End Function

    Public Sub New(radius As Double, sides As Integer)
        MyBase.New(radius, sides)
    End Sub

    Public Sub New(sides As Integer)
        MyBase.New(sides)
    End Sub

End Class
