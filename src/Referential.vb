' Represents a frame of reference inside a Disposition. It holds an OriginalTransforms, builds an
' InvertibleTransform from its Transformer's transforms, and pushes every change of that transform
' to its Model. InitializeTransforms wires this up, and Destroy unwires it, raises Destroyed and
' may run only once. The copy constructor hands the previous referential's transform to the new
' one and destroys the previous referential without stopping its axis rotation. Subclasses
' override Transformer, IsInverted, Scale and the ball, gravity and polygon queries.
Imports System.Windows.Media.Media3D

Public Class Referential

    Public Event Moved As EventHandler
    Public Event Destroyed As EventHandler

    Public ReadOnly Level As Integer
    Public ReadOnly Disposition As Disposition
    Public ReadOnly Transform As OriginalTransforms
    Public AppliedTransform As InvertibleTransform
    Public IsDestroyed As Boolean

    ''' <summary>
    ''' The referential whose Transform is applied; the base uses its own, while subclasses may
    ''' return another.
    ''' </summary>
    Public Overridable ReadOnly Property Transformer As Referential
        Get
            Return Me
        End Get
    End Property

    Public Property Location As Point3D
        Set(value As Point3D)
            Transform.Location = value
        End Set
        Get
            Return Transform.Location
        End Get
    End Property

    Public Overridable ReadOnly Property IsInverted As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property Scale As Double
        Get
            Return 1
        End Get
    End Property

    Public Overridable ReadOnly Property ChildBalls As IEnumerable(Of Ball)
        Get
            ' The base referential sees every ball in the game.
            Return Game.Balls
        End Get
    End Property

    Public ReadOnly Property Game As Game
        Get
            Return Disposition.Game
        End Get
    End Property

    Public Overridable ReadOnly Property Model As Model
        Get
            Return PerspectivePresentation.RootParentModel
        End Get
    End Property

    Public ReadOnly Property Presentation As Presentation
        Get
            Return Disposition.Presentation
        End Get
    End Property

    Public ReadOnly Property PerspectivePresentation As PerspectivePresentation
        Get
            ' Converts Presentation implicitly, so the presentation must be a
            ' PerspectivePresentation.
            Return Presentation
        End Get
    End Property

    Public Sub New(disposition As Disposition, level As Integer)
        Me.Disposition = disposition
        Me.Level = level
        Transform = New OriginalTransforms
    End Sub

    Public Sub New(previous As Referential)
        Me.New(
            previous.Disposition,
            previous.Level,
            previous.Transform)

        ' Predecessors that are already destroyed are skipped, because Destroy throws on a second
        ' call; passing False keeps their axis rotation running.
        If previous.IsDestroyed Then
            Exit Sub
        End If

        previous.Destroy(False)
    End Sub

    Public Sub New(
        disposition As Disposition,
        level As Integer,
        transforms As OriginalTransforms)

        Me.Disposition = disposition
        Me.Level = level
        Me.Transform = transforms
    End Sub

    Public Overridable Function CreateGravity(offset As Point3D) As Gravity
        ' The default gravity points along +Z whatever the offset.
        Return New Gravity(New Vector3D(0, 0, 1))
    End Function

    Public Overridable Function GetAllPolygons(
        side As PlaySide) As IEnumerable(Of PolygonSide)

        Return Enumerable.Empty(Of PolygonSide)()
    End Function

    Private Sub UpdateTransform(sender As Object, e As EventArgs)
        UpdateTransform()
    End Sub

    Private Sub UpdateTransform()
        If Model IsNot Nothing Then
            Model.UpdateTransform(AppliedTransform)
        End If
    End Sub

    Public Sub InitializeTransforms()
        ' Unhooking the previous applied transform first means repeated calls leave only the
        ' newest one driving the model.
        StopMonitorInvertibleTransform()

        ' Transformer can be Nothing when a subclass returns an absent container; the transform is
        ' then built from IsInverted alone.
        If Transformer Is Nothing Then
            AppliedTransform = New InvertibleTransform(
                IsInverted)
        Else
            AppliedTransform = New InvertibleTransform(
                Transformer.Transform,
                IsInverted)

            Dim isContainer As Boolean = (Disposition.RootContainer Is Me)
            ' The transformer's transforms are initialised with this referential's scale and
            ' inversion, and a flag for whether it is the disposition's root container.
            Transformer.Transform.InitializeTransforms(Scale, isContainer, IsInverted)
        End If

        ' Applies the new transform once now, then again on each Changed event.
        UpdateTransform()
        AddHandler AppliedTransform.Changed, AddressOf UpdateTransform
    End Sub

    Public Overridable Sub Destroy(stopAxisRotation As Boolean)

        If IsDestroyed Then
            ' Calling Destroy a second time is an error.
            Throw New InvalidOperationException
        End If

        StopMonitorInvertibleTransform()

        If stopAxisRotation Then
            Transform.StopAxisRotation(True)
        End If

        IsDestroyed = True
        RaiseEvent Destroyed(Me, EventArgs.Empty)
    End Sub

    Private Sub StopMonitorInvertibleTransform()
        If AppliedTransform Is Nothing Then
            Exit Sub
        End If

        RemoveHandler AppliedTransform.Changed, AddressOf UpdateTransform
    End Sub

    Public Sub NotifyMoved()
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub
End Class
