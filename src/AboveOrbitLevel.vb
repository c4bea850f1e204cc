''' <summary>
''' Base for orbit levels whose Side is always PlaySide.Above; the followed child passes straight to
''' OrbitLevel.
''' </summary>
Public MustInherit Class AboveOrbitLevel
    Inherits OrbitLevel

    Public Overrides ReadOnly Property Side As PlaySide
        Get
            Return PlaySide.Above
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

End Class
