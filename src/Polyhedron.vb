' Abstract base for polyhedron shapes whose referential may belong to a ball. In that case the
' polyhedron exposes that ball and adds the ball referential's parent to its immediate
' referentials. Its gravity follows the normalized offset instead of the fixed +Z of Shape.
' MakeRootParent wraps the current referential in a new ShapeReferential.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public MustInherit Class Polyhedron : Inherits ComposedShape
    Public TablesBrush As Media.SolidColorBrush
    Public MustOverride Overrides Function ToString() As String

    Public ReadOnly Factory As FactorySet

    Public MustOverride ReadOnly Property Tips As Polygon()
#Region "Properties"
    Public Overrides ReadOnly Property IsComponent As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Geometry As PolyhedronGeometry
        Get
            Return CType(MyBase.Geometry, PolyhedronGeometry)
        End Get
    End Property


    Public ReadOnly Property BallReferential As BallReferential
        Get
            Return CType(Referential, BallReferential)
        End Get
    End Property
    Public Overrides ReadOnly Property ImmediatesReferentials() As List(Of ShapeReferential)
        Get
            Dim referentials = MyBase.ImmediatesReferentials
            ' Inside a ball, the ball referential's parent is appended to the list the base
            ' returns; otherwise that list is returned unchanged.
            If TypeOf Referential Is BallReferential Then referentials.Add(BallReferential.Parent)
            Return referentials
        End Get
    End Property

    Public Overrides ReadOnly Property CanZoomOut As Boolean
        Get
            Return True
        End Get
    End Property
#End Region
    Public Sub New(referential As ShapeReferential, geometry As PolyhedronGeometry)
        MyBase.New(geometry, referential)
    End Sub
    Public Overrides Function CreateGravity(offset As Vector3D) As Gravity
        ' Offset is a ByVal structure, so Normalize changes only the local copy; a zero offset
        ' yields NaN components.
        offset.Normalize()
        Return New Gravity(offset)
    End Function
    Public ReadOnly Property Ball As PolyhedronBall
        Get
            ' Nothing when the referential belongs to no ball; otherwise the ball is cast to
            ' PolyhedronBall.
            If TypeOf Referential Is BallReferential Then Return CType(BallReferential.Ball, PolyhedronBall)
            Return Nothing
        End Get
    End Property
    Public Sub MakeRootParent()
        ' The new ShapeReferential is built from the current one and assigned through the
        ' Referential setter, which repoints the emplacements and child balls.
        Referential = New ShapeReferential(Referential)
    End Sub

End Class
