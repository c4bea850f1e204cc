''' <summary>
''' A ball containing a polyhedron: Shape and Polyhedron read and write the shape stored on the
''' ball's own referential. One constructor builds a new polyhedron from a factory for a fresh ball
''' referential. The other takes an existing referential's shape and re-parents that polyhedron's
''' child balls to the new referential.
''' </summary>
Public Class PolyhedronBall : Inherits Ball
    Public Overloads Property Shape As Shape
        Get
            Return Referential.Shape
        End Get
        Set(value As Shape)
            Referential.Shape = value
        End Set
    End Property
    Public Overloads Property Polyhedron As Polyhedron
        Get
            ' Narrowing conversion from Shape to Polyhedron; it fails at run time if the stored
            ' shape is another kind.
            Return Shape
        End Get
        Set(value As Polyhedron)
            Shape = value
        End Set
    End Property
    Public Const Ratio As Double = 0.025R
    Public Sub New(disposition As Disposition, parent As Referential, factory As ShapeFactory, side As TableSide, level As Integer)
        MyBase.New(side)
        Referential = New PolyhedronBallReferential(disposition, Me, parent, level)
        ' The referential must exist before the factory runs, because the factory is called with
        ' it.
        Initialize(factory(Referential))
    End Sub

    Public Sub New(previous As ShapeReferential, side As TableSide)
        MyBase.New(side)
        Referential = New PolyhedronBallReferential(previous, Me)
        Initialize(previous.Shape)
        For Each ball In Polyhedron.ChildBalls
            ball.Referential.Parent = Referential
        Next
    End Sub

    Private Sub Initialize(polyhedron As Polyhedron)
        ' The polyhedron's referential is set first, repointing its emplacements and child balls.
        ' The ball's referential then records the polyhedron as its shape.
        polyhedron.Referential = Referential
        Me.Polyhedron = polyhedron
    End Sub

    Public Function CreateNewParent() As ShapeReferential
        Return Referential.CreateNewParent
    End Function

End Class
