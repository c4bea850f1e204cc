' Builds one level of a pentagon-faced polyhedron as a top pentagon plus five side pentagons
' placed by Origins, joined to the top and to each other in a closed ring. Emplacements are then
' handled in phases: adding them to the sides, connecting them, and adding and connecting an outer
' ring. ConnectEmplacements calls ConnectTables, which reads the sides' tables and players, so it
' relies on emplacements already added.
Imports System.Windows
Imports System.Windows.Media.Media3D
Public Class Level : Inherits ComposedShape
    Public Top As Pentagon
    Public Sides As New CircularArray(Of Pentagon)(5)
    Public IsFlipped As Boolean
    Public Overrides ReadOnly Property IsComponent As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property Height As Double
        Get
            ' Positive inradius normally, negated when flipped, so the top pentagon sits above or
            ' below the center.
            Return Geometry.GetHeight(IsFlipped)
        End Get
    End Property
    Public Shadows ReadOnly Property Geometry As PolyhedronGeometry
        Get
            Return CType(MyBase.Geometry, PolyhedronGeometry)
        End Get
    End Property
    Public Sub New(dodecahedron As Dodecahedron, isFlipped As Boolean)
        MyBase.New(dodecahedron.Geometry, dodecahedron)

        Me.IsFlipped = isFlipped
        ' Top is created first because each Origins reads Top's geometry, center and flip state.
        Top = New Pentagon(Me, New Point3D(0, 0, Height))
        ChildShapes.Add(Top)

        For i = 0 To 4
            Dim origins = New Origins(Top, i)
            Dim side = New Pentagon(Me, origins)
            ' Edge 0 of the side attaches to edge i of the top, and edge 1 of each side meets edge
            ' 4 of the previous side.
            side.ConnectTo(Top, 0, i)
            If i > 0 Then
                Dim previous = Sides(i - 1)
                side.ConnectTo(previous, 1, 4)
            End If
            Sides(i) = side
            ChildShapes.Add(side)
        Next
        ' Closes the ring: side 4 did not exist yet when side 0 was built, so this link is made
        ' after the loop.
        Sides(0).ConnectTo(Sides(4), 1, 4)
    End Sub


    ''' <summary>
    ''' Only the five sides get emplacements here; Top is skipped.
    ''' </summary>
    Protected Overrides Sub AddEmplacementsToChilds()
        For Each side As Pentagon In Sides
            side.AddEmplacements()
        Next
    End Sub
    Public Sub ConnectEmplacements()
        For Each side As Pentagon In Sides
            side.ConnectToFollowing()
            side.ConnectToOpposite()
            side.ConnectTables(IsFlipped)
        Next
        Top.ConnectToSides()
    End Sub

    Public Sub AddRing()
        For Each side As Pentagon In Sides
            side.AddRing()
            ' Each side's new ring emplacements are collected right after that side adds them.
            AddEmplacementsFrom(side)
        Next

    End Sub
    Public Sub ConnectRing()
        For Each side As Pentagon In Sides
            side.ConnectRing()
        Next
    End Sub

End Class
