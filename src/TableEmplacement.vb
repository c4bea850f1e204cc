' Describes a table position linking a left and a right player position, and answers which side a
' player sits on and who sits opposite.
Imports System.Windows.Media.Media3D

Public Class TableEmplacement
    Inherits Emplacement

    ''' <summary> The <see cref="Table"/> which should be located at this emplacement. </summary>
    Public Occupant As Table
    Public Left As PlayerEmplacement
    Public Right As PlayerEmplacement

    Public Sub New(ByVal referential As Referential, ByVal matrix As Matrix3D)
        MyBase.New(referential, matrix)
    End Sub
    Public Sub New(ByVal referential As Referential, ByVal location As Point3D, ByVal angle As Angle)
        MyBase.New(referential, location, angle)
    End Sub

    Public Sub Connect(ByVal leftPlayer As PlayerEmplacement, ByVal rightPlayer As PlayerEmplacement)
        Me.Left = leftPlayer
        Me.Right = rightPlayer
        ' Registers this table with both players so their Opponents logic can reach it; earlier
        ' pairings are not detached.
        leftPlayer.Tables.Add(Me)
        rightPlayer.Tables.Add(Me)
    End Sub
    Public Function GetPlayer(ByVal side As TableSide) As PlayerEmplacement
        If side = TableSide.Left Then
            Return Me.Left
        Else
            Return Me.Right
        End If
    End Function
    Public Function GetSide(ByVal player As PlayerEmplacement) As TableSide
        ' Any player other than Left, including one not at this table, is reported as Right.
        If player Is Me.Left Then
            Return TableSide.Left
        Else
            Return TableSide.Right
        End If
    End Function
    Public Function GetOpponent(ByVal player As PlayerEmplacement) As PlayerEmplacement
        ' Negates the side's numeric value and casts it back; GetPlayer returns Left only for a
        ' result equal to TableSide.Left, else Right.
        Return GetPlayer(CType(0 - GetSide(player), TableSide))
    End Function
End Class
