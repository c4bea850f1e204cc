' Holds a point of view whose distance and play side are fixed when it is built. The angles go to
' the base, and both overrides return the stored values.
Imports System.Windows.Media.Media3D

Public Class StaticPointOfView : Inherits PointOfView

    Private _Distance As Double
    Private _Side As PlaySide

    Public Overrides ReadOnly Property Distance As Double
        Get
            Return _Distance
        End Get
    End Property

    Public Overrides ReadOnly Property Side As PlaySide
        Get
            Return _Side
        End Get
    End Property

    Public Sub New(angles As AxisAngles, distance As Double, side As PlaySide)
        MyBase.New(angles)
        Me._Distance = distance
        Me._Side = side
    End Sub

End Class
