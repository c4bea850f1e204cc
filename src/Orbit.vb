' Animates a point of view from its current yaw and pitch toward target angles derived from the
' Offset a subclass provides, keeping roll unchanged. BeginRotate fixes the sweep direction and
' animates RotationProgress from 0 to 1 with a quartic ease-in-out. Each value change raises Moved
' through the dependency property callback, and completion raises Aligned. CurrentAngles blends
' between the origin's angles and the target by that progress, so listeners read it on each Moved.
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

Public MustInherit Class Orbit : Inherits Animatable
    Public Event Aligned As EventHandler
    Public Event Moved As EventHandler
    Public ReadOnly Origin As PointOfView

#Region "Fields"
    Public IsDestroyed As Boolean
    Public RotationDuration As TimeSpan
    Public CurrentDirection As SweepDirection
    ''' <summary>
    ''' Shared by every orbit; the quartic ease-in-out starts and ends slowly.
    ''' </summary>
    Protected Shared EasingFunction As New QuarticEase() With {.EasingMode = EasingMode.EaseInOut}
    ''' <summary>
    ''' Registered with the shared NotifyMoved as its change callback, so each animated change of
    ''' the value raises Moved.
    ''' </summary>
    Private Shared ReadOnly RotationProgressProperty As DependencyProperty = DependencyProperty.Register("RotationProgress", GetType(Double), GetType(Orbit), New PropertyMetadata(AddressOf NotifyMoved))
#End Region
#Region "Properties"
    Public MustOverride ReadOnly Property Offset As Vector3D
    Public ReadOnly Property ClosestDirection As SweepDirection
        Get
            Return Angle.GetDirection(Origin.Angles.Yaw, TargetYaw)
        End Get
    End Property
    Public ReadOnly Property Roll As Angle
        Get
            Return Origin.Angles.Roll
        End Get
    End Property
    Public ReadOnly Property IsInstant As Boolean
        Get
            Return RotationDuration = TimeSpan.Zero
        End Get
    End Property
    Public Overridable ReadOnly Property Sign As Integer
        Get
            ' Sign multiplies Offset before yaw and pitch are taken, so a negative side reverses
            ' the target direction.
            Return Origin.Side
        End Get
    End Property
    Public Overridable ReadOnly Property TargetYaw As Angle
        Get
            Return Angle.GetYaw(Sign * Offset)
        End Get
    End Property
    Public Overridable ReadOnly Property TargetPitch As Angle
        Get
            Return Angle.GetPitch(Sign * Offset)
        End Get
    End Property
#End Region
#Region "Subs"
    Public Sub New(origin As PointOfView, isInstant As Boolean)
        Me.Origin = origin
        ' Instant orbits keep TimeSpan.Zero, which IsInstant reports; all others take two seconds.
        If Not isInstant Then RotationDuration = TimeSpan.FromSeconds(2)
    End Sub

    Protected Shared Sub NotifyMoved(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The shared callback casts the owner to Orbit and calls the overridable instance method,
        ' so subclasses can extend the Moved notification.
        CType(d, Orbit).NotifyMoved(d, EventArgs.Empty)
    End Sub

    Protected Overridable Sub NotifyMoved(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub
#End Region
#Region "Rotation"
    Public Property RotationProgress As Double
        Get
            Return GetValue(RotationProgressProperty)
        End Get
        Set(ByVal Value As Double)
            SetValue(RotationProgressProperty, Value)
        End Set
    End Property
    Public Overridable ReadOnly Property DeltaYaw As Angle
        Get
            ' Uses CurrentDirection, not ClosestDirection, so the offset stays on the sweep fixed
            ' at BeginRotate even if the closest way changes during the move.
            Return Angle.GetOffset(Origin.Angles.Yaw, TargetYaw, CurrentDirection)
        End Get
    End Property
    Public ReadOnly Property DeltaPitch As Angle
        Get
            ' Pitch uses a plain difference with no direction choice.
            Return TargetPitch - Origin.Angles.Pitch
        End Get
    End Property
    Public ReadOnly Property TargetAngles As AxisAngles
        Get
            Return New AxisAngles(TargetYaw, TargetPitch, Roll)
        End Get
    End Property
    Public ReadOnly Property CurrentAngles As AxisAngles
        Get
            ' Linear in progress, e.g. origin yaw 10 degrees, delta 40 and progress 0.5 give 30.
            ' The easing shapes progress over time, not this blend.
            Dim yaw = Origin.Angles.Yaw + DeltaYaw * RotationProgress
            Dim pitch = Origin.Angles.Pitch + DeltaPitch * RotationProgress
            Return New AxisAngles(yaw, pitch, Roll)
        End Get
    End Property
    Public Sub BeginRotate()
        ' The direction is frozen here, so DeltaYaw keeps the same sweep for the whole animation.
        CurrentDirection = ClosestDirection
        Dim progress As New DoubleAnimation(0, 1, RotationDuration) With {.EasingFunction = EasingFunction}
        AddHandler progress.Completed, AddressOf NotifyAligned
        ' Starting a new animation on the property replaces a running one, and From = 0 restarts
        ' the progress.
        BeginAnimation(RotationProgressProperty, progress)
    End Sub

    Private Sub NotifyAligned(sender As Object, e As EventArgs)
        RemoveHandler CType(sender, AnimationClock).Completed, AddressOf NotifyAligned
        NotifyAligned()
    End Sub

    Private Sub NotifyAligned()
        RaiseEvent Aligned(Me, EventArgs.Empty)
    End Sub

    Public Overridable Sub Destroy()
        IsDestroyed = True
    End Sub

    Public Overridable ReadOnly Property NextDistance As Double
        Get
            ' By default the orbit keeps the origin's current distance.
            Return Origin.Distance
        End Get
    End Property


#End Region
End Class
