''' <summary>
''' Base for one camera navigation step driven by a NavigateBehavior. It keeps the behavior and the
''' followable child, and records an origin point of view when it is built. It reaches the game,
''' presentation, disposition and pattern through the behavior. Subclasses supply the direction,
''' levels, alignment and odds and implement Start. When they finish they call NotifyCompleted,
''' which marks the action done and raises Completed only while the behavior is selected.
''' GetNextPossibilities chains a single follow action onto a random followable other than the
''' current child.
''' </summary>
Public MustInherit Class NavigateAction
    Implements IRandom

    Public Behavior As NavigateBehavior
    Public Child As Followable
    Public IsCompleted As Boolean
    Public OriginPointOfView As PointOfView
    Public MustOverride ReadOnly Property Direction As NavigateDirection

    Public MustOverride ReadOnly Property FinalAlignment As AlignmentType
    Public MustOverride ReadOnly Property OriginLevel As OrbitLevel
    Public MustOverride ReadOnly Property FinalLevel As OrbitLevel
    Public MustOverride ReadOnly Property Odds As Odds Implements IRandom.Odds

    Public Sub New(behavior As NavigateBehavior, child As Followable)
        Me.Behavior = behavior
        Me.Child = child

        ' With no action yet in progress on the behavior, the origin is taken from the child's
        ' side; otherwise it comes from the subclass's OriginLevel override, read here during
        ' construction.
        If behavior.Action Is Nothing Then
            OriginPointOfView = behavior.CreatePointOfView(child.Side)
        Else
            OriginPointOfView = behavior.CreatePointOfView(OriginLevel)
        End If
    End Sub

    Public ReadOnly Property Opposite As NavigateDirection
        Get
            Return -Direction
        End Get
    End Property

    Public ReadOnly Property ParentReferential As ShapeReferential
        Get
            Return Child.ParentReferential
        End Get
    End Property

    ''' <summary>
    ''' Subclasses may override Target; GetNextPossibilities searches from Target, not Child, for
    ''' the next followable.
    ''' </summary>
    Public Overridable ReadOnly Property Target As Followable
        Get
            Return Child
        End Get
    End Property

    Protected ReadOnly Property Game As Game
        Get
            Return Behavior.Game
        End Get
    End Property

    Protected ReadOnly Property Presentation As PerspectivePresentation
        Get
            Return Behavior.Presentation
        End Get
    End Property

    Protected ReadOnly Property Disposition As RecursiveDisposition
        Get
            Return Behavior.Disposition
        End Get
    End Property

    Protected ReadOnly Property Pattern As NavigatePattern
        Get
            Return Me.Disposition.Pattern
        End Get
    End Property

    Public MustOverride Sub Start()

    Public Event Completed As EventHandler

    Protected Overridable Sub NotifyCompleted()
        ' IsCompleted is set even when the event is suppressed, so code that polls it sees
        ' completion whether or not the behavior is selected.
        IsCompleted = True
        If Behavior.IsSelected Then
            RaiseEvent Completed(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Event-handler signature, so a subclass can subscribe this directly to another object's
    ''' completion event.
    ''' </summary>
    Protected Overridable Sub NotifyCompleted(sender As Object, e As EventArgs)
        NotifyCompleted()
    End Sub

    Public Overridable Function GetNextPossibilities() As IEnumerable(Of NavigateAction)
        ' Asks the target for followables reachable after zooming to the final level's side, then
        ' picks one at random while excluding the current child.
        Dim next_child = Target.GetFollowablesAfterZoom(Disposition, FinalLevel.Side).RandomExcept(Child)

        Return {New FollowAction(Behavior, next_child)}
    End Function

End Class
