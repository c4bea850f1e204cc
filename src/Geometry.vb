''' <summary>
''' Abstract base that makes each subclass expose a numeric Side value.
''' </summary>
Public MustInherit Class Geometry
    Public MustOverride ReadOnly Property Side As Double

End Class
