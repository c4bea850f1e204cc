' Models a three-segment arm (upper arm, forearm, hand) as chained Connectors with an animatable
' Height. Every angle change of any segment becomes one Moved event, so a listener can redraw the
' whole arm. Destroy stops the animations and detaches those handlers.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class Arm
    Inherits Animatable

    Public Event Moved As EventHandler

    Public Body As Body
    Public UpperArm, ForeArm, Hand As Connector
    Public Members As List(Of Connector)

    Public Shared ReadOnly HeightProperty As DependencyProperty =
        DependencyProperty.Register("Height", GetType(Double), GetType(Posture))

    ''' <summary>
    ''' Segment lengths in chain order; with the constructor defaults this is {0.2, 0.2, 0.1}.
    ''' </summary>
    Public ReadOnly Property Size As Double()
        Get
            Return New Double() {UpperArm.Length, ForeArm.Length, Hand.Length}
        End Get

    End Property

    Public Property Height As Double
        Get
            Return CDbl(GetValue(HeightProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(HeightProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Both reaches are fractions of upper arm plus forearm, with the hand left out: with the
    ''' defaults 0.2 + 0.2, FarReach is 0.32 and MaxReach is 0.36.
    ''' </summary>
    Private Const FarReachFraction As Double = 0.8
    Private Const MaxReachFraction As Double = 0.9

    Public ReadOnly Property FarReach As Double
        Get
            Return (UpperArm.Length + ForeArm.Length) * FarReachFraction
        End Get
    End Property

    Public ReadOnly Property MaxReach As Double
        Get
            Return (UpperArm.Length + ForeArm.Length) * MaxReachFraction
        End Get
    End Property

    Public Sub New(ByVal body As Body)
        Me.Body = body
        Height = 0.3
        UpperArm = New Connector(0.2)
        ' Each segment is built on the previous one, which links the pair both ways through
        ' Support and Extension.
        ForeArm = New Connector(UpperArm, 0.2)
        Hand = New Connector(ForeArm, 0.1)
        Members = New List(Of Connector) From {UpperArm, ForeArm, Hand}

        For Each connector As Connector In Members
            AddHandler connector.AngleChanged, AddressOf NotifyMoved
        Next
    End Sub

    Private Sub NotifyMoved(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New Arm(Body)
    End Function

    Public Sub Elevate(ByVal height As Double, ByVal duration As TimeSpan)
        ' Only the target is given, so the animation starts from the current height, and a second
        ' call continues from wherever the first one had reached.
        BeginAnimation(Arm.HeightProperty, New DoubleAnimation(height, duration))
    End Sub

    Public Sub Destroy()
        BeginAnimation(Arm.HeightProperty, Nothing)
        ' Each handler is removed before its connector drops its animation, so the angle change
        ' that removal may cause raises no Moved.
        For Each connector As Connector In Members
            RemoveHandler connector.AngleChanged, AddressOf NotifyMoved
            connector.Destroy()
        Next
    End Sub
End Class
