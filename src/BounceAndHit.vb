''' <summary>
''' Pairs a planned bounce with the hit that follows it; ordering and sorting go entirely by the
''' hits, through Hit.CompareTo.
''' </summary>
Public Class BounceAndHit
    Implements IComparable(Of BounceAndHit)

    Sub New(bounce As Bounce, hit As Hit)
        Me.Bounce = bounce
        Me.Hit = hit
    End Sub

    Public Bounce As Bounce,
           Hit As Hit

    Public Function CompareTo(other As BounceAndHit) As Integer _
        Implements IComparable(Of BounceAndHit).CompareTo

        Return Hit.CompareTo(other.Hit)

    End Function

End Class
