''' <summary>
''' Builds an aligned orbit tied to a followable child whose Moved event is hooked to NotifyMoved in
''' the constructor and unhooked in Destroy. The short constructor takes the child from the point of
''' view's orbit level.
''' </summary>
Public Class ChildAlignedOrbit : Inherits AlignedOrbit

    Public Sub New(origin As OrbitPointOfView, isInstant As Boolean)
        Me.New(origin.Level.Child, origin, isInstant)
    End Sub

    Public Sub New(child As Followable, origin As PointOfView, isInstant As Boolean)
        MyBase.New(child, origin, isInstant)
        AddHandler child.Moved, AddressOf NotifyMoved
    End Sub

    Protected Overrides Function CreateInstanceCore() As System.Windows.Freezable
        Return New ChildAlignedOrbit(Child, Origin, IsInstant)
    End Function

    Public Overrides Sub Destroy()
        RemoveHandler Child.Moved, AddressOf NotifyMoved
        MyBase.Destroy()
    End Sub

End Class
