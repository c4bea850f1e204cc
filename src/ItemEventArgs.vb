''' <summary>
''' Event arguments that carry a single item of type T in a public field.
''' </summary>
Public Class ItemEventArgs(Of T)
    Inherits System.EventArgs

    Public Item As T

    Public Sub New(ByVal item As T)
        MyBase.New()
        Me.Item = item
    End Sub
End Class
