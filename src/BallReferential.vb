''' <summary>
''' Binds a Ball to a ShapeReferential within a chain of parent referentials, created either from an
''' explicit disposition, parent, level and rotation flag or by copying a previous referential. Its
''' Model comes from the perspective presentation's ball table and is Nothing under any other
''' presentation or for a ball not listed there.
''' </summary>
Public Class BallReferential
    Inherits ShapeReferential

    Public WithEvents Ball As Ball

    Sub New(disposition As Disposition,
            ball As Ball,
            parent As Referential,
            level As Integer,
            isRotating As Boolean)

        MyBase.New(disposition, parent, level, isRotating)
        Me.Ball = ball

    End Sub

    Sub New(previous As ShapeReferential, ball As Ball)
        MyBase.New(previous)
        Me.Ball = ball
    End Sub

    ''' <summary>
    ''' Walks up through BallReferential ancestors, adding each one's ball; the ancestor whose Level
    ''' reaches topLevel is still added before the walk stops, and the walk also ends at the first
    ''' parent that is not a BallReferential.
    ''' </summary>
    Private Sub AddParents(family As IList(Of Ball), topLevel As Integer)

        If TypeOf Parent Is BallReferential Then

            Dim withBallParent = DirectCast(Parent, BallReferential)
            family.Add(withBallParent.Ball)

            If withBallParent.Level < topLevel Then
                withBallParent.AddParents(family, topLevel)
            End If

        End If

    End Sub

    Public Function CreateNewParent() As ShapeReferential

        Parent = New ShapeReferential(Disposition, Level - 1, True)
        Return DirectCast(Parent, ShapeReferential)

    End Function

    Public Overrides ReadOnly Property IsInverted As Boolean
        Get
            Return Container IsNot Parent
        End Get
    End Property

    Public Overrides ReadOnly Property Model As Model
        Get

            Dim result As Model = Nothing

            If TypeOf Presentation Is PerspectivePresentation AndAlso
                    PerspectivePresentation.Balls.ContainsKey(Ball) Then
                result = PerspectivePresentation.Balls(Ball)
            End If

            Return result

        End Get
    End Property

End Class
