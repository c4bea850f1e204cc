' Orbit whose offset is always CameraBehavior.Axis; the stored referential is used only so that
' CreateInstanceCore can clone the orbit with the same arguments.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class StaticOrbit
    Inherits Orbit

    Private Referential As ShapeReferential

    Public Sub New(referential As ShapeReferential, origin As PointOfView, isInstant As Boolean)
        MyBase.New(origin, isInstant)

        Me.Referential = referential
    End Sub

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New StaticOrbit(Referential, Origin, IsInstant)
    End Function

    Public Overrides ReadOnly Property Offset As Vector3D
        Get
            Return CameraBehavior.Axis
        End Get
    End Property

End Class
