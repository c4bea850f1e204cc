' Observable collection that splits each change into per-item ItemAdded and ItemRemoved events,
' and adds FirstAdded and LastRemoved when the list leaves or reaches empty. OnCollectionChanged
' records the action, raises removals for old items and then additions for new items, and only
' then lets the base raise CollectionChanged. The recorded action lets NotifyFirstAdded tell an
' Add from a Replace. Sort and Shuffle rebuild the inner Items directly, so they raise no events.
' StartMonitor replays existing items to a new handler before subscribing it, and the two-handler
' StopMonitor replays removals before unsubscribing.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Linq

<DebuggerStepThrough()>
Public Class ObservableList(Of T)
    Inherits ObservableCollection(Of T)

    ''' <summary>
    ''' One generator is shared by every list with the same T.
    ''' </summary>
    Private Shared Random As Random = New Random

    Public Event ItemAdded As ItemEventHandler(Of T)
    Public Event ItemRemoved As ItemEventHandler(Of T)
    Public Event ItemReplaced As EventHandler
    Public Event FirstAdded As ItemEventHandler(Of T)
    Public Event LastRemoved As ItemEventHandler(Of T)
    Private CurrentAction As NotifyCollectionChangedAction

    Public Sub New()
    End Sub
    Public Sub New(size As Integer)
        ' Fills the list with default values of T without raising events, so a size of 3 gives
        ' three empty slots.
        For counter = 0 To size - 1
            Items.Add(Nothing)
        Next
    End Sub

    Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
        CurrentAction = e.Action
        For Each item As T In FilterItems(e.OldItems)
            RaiseEvent ItemRemoved(Me, New ItemEventArgs(Of T)(item))
        Next

        For Each item As T In FilterItems(e.NewItems)
            RaiseEvent ItemAdded(Me, New ItemEventArgs(Of T)(item))
        Next

        MyBase.OnCollectionChanged(e)
    End Sub

    Public Sub Sort(comparer As System.Collections.Generic.IComparer(Of T))
        Dim sortedList = New List(Of T)(Items)
        sortedList.Sort(comparer)

        ' Items is changed directly, so observers are not told about the new order.
        Items.Clear()
        For Each item As T In sortedList
            Items.Add(item)
        Next
    End Sub
    Public Sub Shuffle()
        Dim remaining = New List(Of T)(Items)
        Items.Clear()

        Do Until remaining.Count = 0
            Dim index = Random.Next(remaining.Count)
            ' Each item goes in at a random position within the part of the list built so far;
            ' Random.Next(0) returns 0, so the first item goes in at index 0.
            Items.Insert(Random.Next(Items.Count), remaining(index))
            remaining.RemoveAt(index)
        Loop
    End Sub

    Private Function FilterItems(source As System.Collections.IList) As IEnumerable(Of T)
        ' Reset events carry no item lists, so Nothing becomes an empty sequence, and OfType also
        ' drops entries that are not a T, including Nothing.
        If source Is Nothing Then Return Enumerable.Empty(Of T)
        Return source.OfType(Of T)
    End Function

    ''' <summary>
    ''' A clear raises a Reset with no old items, so ItemRemoved is raised here for each item first,
    ''' once it is out of the list. The last one therefore also raises LastRemoved.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        Do While Items.Count > 0
            Dim item As T = Items(0)
            Items.RemoveAt(0)
            RaiseEvent ItemRemoved(Me, New ItemEventArgs(Of T)(item))
        Loop

        ' The base Reset is raised only once the list is already empty.
        MyBase.ClearItems()
    End Sub

    Public Sub StartMonitor(itemAdded As ItemEventHandler(Of T))
        For Each item As T In Items
            ' Existing items are replayed before subscribing, so the handler sees each current
            ' item exactly once.
            itemAdded(Me, New ItemEventArgs(Of T)(item))
        Next

        AddHandler Me.ItemAdded, itemAdded
    End Sub
    Public Sub StartMonitor(itemAdded As ItemEventHandler(Of T), itemRemoved As ItemEventHandler(Of T))
        StartMonitor(itemAdded)
        AddHandler Me.ItemRemoved, itemRemoved
    End Sub
    Public Sub StopMonitor(itemAdded As ItemEventHandler(Of T))
        RemoveHandler Me.ItemAdded, itemAdded
    End Sub
    Public Sub StopMonitor(itemAdded As ItemEventHandler(Of T), itemRemoved As ItemEventHandler(Of T))
        For Each item As T In Items
            ' A removal is replayed for each remaining item, so the handler can undo what it did
            ' for them when they were added.
            itemRemoved(Me, New ItemEventArgs(Of T)(item))
        Next

        RemoveHandler Me.ItemRemoved, itemRemoved

        StopMonitor(itemAdded)
    End Sub

    ''' <summary>
    ''' Runs after the item is in the list, so a Count of 1 after an Add means it was the first. A
    ''' replace or a move leaves the count as it was.
    ''' </summary>
    Private Sub NotifyFirstAdded(sender As Object, e As ItemEventArgs(Of T)) Handles Me.ItemAdded
        If Count = 1 And CurrentAction = NotifyCollectionChangedAction.Add Then
            RaiseEvent FirstAdded(Me, e)
        End If
    End Sub
    Private Sub NotifyLastRemoved(sender As Object, e As ItemEventArgs(Of T)) Handles Me.ItemRemoved
        ' Count is read after the removal, so it is 0 only when this item was the last one in the
        ' list.
        If Count = 0 Then
            RaiseEvent LastRemoved(Me, e)
        End If
    End Sub
End Class
