''' <summary>
''' Point of view whose distance and side come from an orbit level; the level is read on each
''' access, so replacing it changes both.
''' </summary>
Public Class OrbitPointOfView
    Inherits PointOfView

    Public Overrides ReadOnly Property Distance As Double
        Get
            Return Level.Distance
        End Get
    End Property
    Public Overrides ReadOnly Property Side As PlaySide
        Get
            Return Level.Side
        End Get
    End Property

    Public Level As OrbitLevel

    Public Sub New(angles As AxisAngles, level As OrbitLevel)
        MyBase.New(angles)

        Me.Level = level
    End Sub

End Class
