''' <summary>
''' Fixed-size array whose indexer wraps any integer, negatives included, onto a slot, so index -1
''' reaches the last item. Enumeration and IndexOf see the plain slot order, and Shuffle swaps in a
''' reordered backing array.
''' </summary>
Public Class CircularArray(Of T)
    Implements IEnumerable(Of T)

    Private Items As T()

    Public Sub New(ByVal count As Integer)
        ReDim Items(count - 1)
    End Sub

    Default Public Property Item(ByVal index As Integer) As T
        Get
            Return Items(Modulo(index))
        End Get
        Set(ByVal value As T)
            Items(Modulo(index)) = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a multiple of the length large enough to make the sum non-negative before Mod: for -1
    ''' with 4 items, (4 + -1) Mod 4 = 3, and for 5, (20 + 5) Mod 4 = 1.
    ''' </summary>
    Private Function Modulo(ByVal value As Integer) As Integer
        Return (Math.Abs(value * Items.Count) + value) Mod Items.Count
    End Function

    Public Function GetGenericEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return Items.Cast(Of T).GetEnumerator
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetGenericEnumerator()
    End Function

    Public Function IndexOf(ByVal item As T) As Integer
        Return Array.IndexOf(Items, item)
    End Function

    Public Sub Shuffle()
        Items = Items.Shuffle.ToArray
    End Sub
End Class
