' Measurements of a regular polygon derived from its circumradius and side count; for example,
' radius 2 and 6 sides give side 2, apothem about 1.732, central angle 60° and inner angle 120°.
Imports System.Windows.Media.Media3D

Public Class PolygonGeometry : Inherits Geometry
    Public Const DefaultRadius# = 2
    ''' <summary>
    ''' Sum of circumradius and apothem; for radius 2 with 6 sides this is 2 + 1.732 ≈ 3.732.
    ''' </summary>
    Public ReadOnly Property Diagonal As Double
        Get
            Return Radius + Apothem
        End Get
    End Property
    Public Overrides ReadOnly Property Side As Double
        Get
            Return GetSide(Radius, Sides)
        End Get
    End Property
    Public Shared Function GetSide(radius#, sides%) As Double
        Return 2 * radius * Math.Sin(Math.PI / sides)
    End Function
    Public Shared Function GetSide(sides%) As Double
        Return GetSide(DefaultRadius, sides)
    End Function
    Public ReadOnly Property TriangleTip As Angle
        Get
            Return 2 * Angle.PI / Sides
        End Get
    End Property
    Public ReadOnly Property InnerAngle As Angle
        Get
            Return (Sides - 2) * Angle.PI / Sides
        End Get
    End Property
    Public ReadOnly Property Apothem As Double
        Get
            Return Side / (2 * Math.Tan(Math.PI / Sides))
        End Get
    End Property
    Public Radius#
    Public Sides%
    Sub New(radius#, sides%)
        Me.Radius = radius
        Me.Sides = sides
    End Sub
    Sub New(sides%)
        Me.New(DefaultRadius, sides)
    End Sub
    ''' <summary>
    ''' Polar-to-Cartesian offset: distance along the angle in the XY plane, with height as Z.
    ''' </summary>
    Public Function GetOffset(angle As Angle, distance#, height#) As Vector3D
        Return New Point3D(distance * angle.Cos, distance * angle.Sin, height)
    End Function
    ''' <summary>
    ''' Counts edges in central angles, so on a hexagon 1.5 edges gives 90°.
    ''' </summary>
    Public Function GetAngle(edge#) As Angle
        Return edge * TriangleTip
    End Function
End Class
