' Represents one jointed segment whose Angle is an animatable dependency property. Every effective
' change of that value, each animation tick included, raises AngleChanged. Segments form a chain:
' Support is the segment it hangs from and Extension the one hanging from it. The two-argument
' constructor sets both ends of that link.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class Connector
    Inherits Animatable

    Public Event AngleChanged As EventHandler

    Public Extension As Connector
    Public Support As Connector
    Public Length As Double

    Public Shared ReadOnly AngleProperty As DependencyProperty

    ''' <summary>
    ''' Registering the property in the shared constructor ties the change callback to it before any
    ''' instance exists. The callback is shared and forwards to the instance whose value changed.
    ''' </summary>
    Shared Sub New()
        Dim metadata As New PropertyMetadata(New PropertyChangedCallback(AddressOf NotifyAngleChanged))
        AngleProperty = DependencyProperty.Register("Angle", GetType(Angle), GetType(Connector), metadata)
    End Sub

    Public Property Angle As Angle
        Get
            Return CType(GetValue(AngleProperty), Angle)
        End Get
        Set(ByVal value As Angle)
            SetValue(AngleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A zero or negative duration sets the angle at once and removes any animation, which would
    ''' otherwise keep holding its end value over it.
    ''' </summary>
    Public Sub Rotate(ByVal targetAngle As Angle, ByVal duration As TimeSpan)
        If duration <= TimeSpan.Zero Then
            Me.Angle = targetAngle
            BeginAnimation(AngleProperty, Nothing)
        Else
            Dim animation As New AngleAnimation(targetAngle, duration)
            BeginAnimation(AngleProperty, animation)
        End If
    End Sub

    Private Shared Sub NotifyAngleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        CType(sender, Connector).NotifyAngleChanged()
    End Sub

    Private Sub NotifyAngleChanged()
        RaiseEvent AngleChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub New(ByVal length As Double)
        Me.Length = length
    End Sub

    ''' <summary>
    ''' Overwrites any earlier Extension of support, so a support keeps only the last segment built
    ''' on it.
    ''' </summary>
    Public Sub New(ByVal support As Connector, ByVal length As Double)
        Me.New(length)
        Me.Support = support
        support.Extension = Me
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        ' The clone keeps its support but is not made the support's extension.
        Return New Connector(Length) With {.Support = Support}
    End Function

    Public Sub Destroy()
        ' Removing the animation makes Angle fall back to its base value, which can raise
        ' AngleChanged once more.
        BeginAnimation(AngleProperty, Nothing)
    End Sub
End Class
