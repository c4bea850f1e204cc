''' <summary>
''' Base for orbit levels whose Side is always PlaySide.Under; the followed child passes straight to
''' OrbitLevel.
''' </summary>
Public MustInherit Class UnderOrbitLevel
    Inherits OrbitLevel

    Public Overrides ReadOnly Property Side As PlaySide
        Get
            Return PlaySide.Under
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

End Class
