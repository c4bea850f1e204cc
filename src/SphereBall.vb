''' <summary>
''' Ball whose referential is a new BallReferential built from the given disposition, parent and
''' level.
''' </summary>
Public Class SphereBall
    Inherits Ball

    Public Sub New(disposition As Disposition, side As PlaySide, parent As Referential, level As Integer)
        MyBase.New(side)

        Referential = New BallReferential(disposition, Me, parent, level, False)
        Referential.Parent = parent
    End Sub

End Class
