Imports System.Windows.Media.Media3D

''' <summary>
''' Represents a <see cref="Collision"/> to which a <see cref="Camera"/> can follow
''' </summary>
Public MustInherit Class Followable : Implements IRandom

    ''' <summary>
    ''' Raised through NotifyMoved, always with this object as sender.
    ''' </summary>
    Public Event Moved As EventHandler

    ''' <summary>
    ''' The real location of this <see cref="Followable"/> relatively to its <see cref="ParentReferential"/>
    ''' </summary>
    Public MustOverride Property Location As Point3D

    ''' <summary>
    ''' Gets the parent referential that contains this <see cref="Followable"/>
    ''' </summary>
    Public MustOverride ReadOnly Property ParentReferential As Referential

    ''' <summary>
    ''' Indicate the <see cref="SweepDirection"/> of this <see cref="Followable"/> object
    ''' </summary>
    Public MustOverride ReadOnly Property Direction As SweepDirection

    ''' <summary>
    ''' Indicate the <see cref="PlaySide"/> in which is located this <see cref="Followable"/>
    ''' </summary>
    Public ReadOnly Side As PlaySide

    ''' <summary>
    ''' Create a new instance of <see cref="Followable"/>
    ''' </summary>
    Public Sub New(side As PlaySide)
        ' The side is fixed at construction and never changes afterwards.
        Me.Side = side
    End Sub

    ''' <summary>
    ''' Raises the <see cref="Moved"/> event
    ''' </summary>
    Protected Sub NotifyMoved(sender As Object, e As EventArgs)
        ' Ignores the incoming sender and reports this object instead. That lets it be
        ' attached to another object's events and forward them.
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Weight used when this object is picked at random among other IRandom candidates.
    ''' </summary>
    Public MustOverride ReadOnly Property Odds As Odds Implements IRandom.Odds

    ''' <summary>
    ''' Gets all the possible <see cref="NavigateAction"/> for a <see cref="NavigateBehavior"/> after this <see cref="Followable"/> has been followed
    ''' </summary>
    Public MustOverride Function GetPossibilitiesAfterFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)

    ''' <summary>
    ''' Gets the <see cref="Game"/> that contains the <see cref="ParentReferential"/> of this <see cref="Followable"/>
    ''' </summary>
    Public MustOverride ReadOnly Property Game As Game

    ''' <summary>
    ''' Gets the current level of this <see cref="Followable"/> in the <see cref="Referential"/> lineage
    ''' </summary>
    Public MustOverride ReadOnly Property Level As Integer

    ''' <summary>
    ''' Enumerates all the <see cref="Followable"/> that can be follow after this <see cref="Followable"/> is zoomed on
    ''' </summary>
    Public MustOverride Function GetFollowablesAfterZoom(disposition As RecursiveDisposition, side As PlaySide) As IEnumerable(Of Followable)

End Class
