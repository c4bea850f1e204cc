Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

Public Class KinematicAnimation : Inherits DoubleAnimationBase

    ''' <summary>
    ''' Acceleration about time
    ''' </summary>
    Public Acceleration As Double

    ''' <summary>
    ''' Initial speed at time 0
    ''' </summary>
    Public InitialSpeed As Double

    Public Sub New(acceleration As Double, initialSpeed As Double, duration As Duration)
        Me.Acceleration = acceleration
        Me.InitialSpeed = initialSpeed
        Me.Duration = duration
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New KinematicAnimation(Acceleration, InitialSpeed, Duration)
    End Function

    Protected Overrides Function GetCurrentValueCore(defaultOriginValue As Double, defaultDestinationValue As Double, animationClock As AnimationClock) As Double
        ' The animation's To value is ignored. The result depends only on the origin, the
        ' speed, the acceleration and the elapsed time.
        Return PredictValue(defaultOriginValue, animationClock.CurrentTime.Value)
    End Function

    ''' <summary>
    ''' Predict the value at the specified <paramref name="delay"/>
    ''' </summary>
    Public Function PredictValue(origin As Double, delay As TimeSpan) As Double
        Return KinematicAnimation.PredictValue(Acceleration, InitialSpeed, origin, delay)
    End Function

    ''' <summary>
    ''' Predict the value after an <paramref name="acceleration"/> and <paramref name="speed"/> during the specified <paramref name="delay"/>
    ''' </summary>
    Public Shared Function PredictValue(acceleration As Double, speed As Double, origin As Double, delay As TimeSpan) As Double
        Dim time = delay.TotalSeconds
        ' Acceleration here is half the physical acceleration, because the speed is 2·a·t + v.
        ' For example, a = 1, v = 2, t = 3 s gives 9 + 6 + origin.
        Return acceleration * time ^ 2 + speed * time + origin
    End Function

    ''' <summary>
    ''' Predict the speed to the specified <paramref name="delay"/> time
    ''' </summary>
    Public Function PredictSpeed(delay As TimeSpan) As Double
        ' Derivative of PredictValue. With a = 1, v = 2 and t = 3 s, the speed is 8.
        Return 2 * Acceleration * delay.TotalSeconds + InitialSpeed
    End Function
End Class
