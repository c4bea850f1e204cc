' Base for things placed on an emplacement: it keeps the game, the emplacement and a gravity per
' play side. It forwards its referential, its level and vector projection in both directions to
' the current emplacement.
Imports System.Windows

Public MustInherit Class Occupant

    Public ReadOnly Property Referential As Referential
        Get
            ' Read through Emplacement on each access, so the value follows any reassignment of
            ' Emplacement.
            Return Emplacement.Referential
        End Get
    End Property
    Public ReadOnly Property Level As Integer
        Get
            Return Referential.Level
        End Get
    End Property
    Public WithEvents Emplacement As Emplacement
    Public Game As Game
    Public Gravity As New Dictionary(Of PlaySide, Gravity)



    Public Sub New(game As Game, emplacement As Emplacement, gravity As Dictionary(Of PlaySide, Gravity))
        Me.Game = game
        Me.Emplacement = emplacement
        ' Replaces the field's initial empty dictionary with the caller's own instance, so both
        ' share later changes.
        Me.Gravity = gravity
    End Sub
    Public Function Project(offset As Windows.Media.Media3D.Vector3D) As Windows.Media.Media3D.Vector3D
        Return Emplacement.Project(offset)
    End Function
    Public Function Reverse(offset As Windows.Media.Media3D.Vector3D) As Windows.Media.Media3D.Vector3D
        Return Emplacement.Reverse(offset)
    End Function
End Class
