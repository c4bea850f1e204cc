' Represents a seat position that keeps its occupant's Opponents in step with the tables it is
' connected to. Each TableEmplacement links two player positions, and whoever occupies the
' position across a table counts as an opponent. Tables is filled from outside by
' TableEmplacement.Connect, and the Occupant setter reads it only at assignment time.
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

Public Class PlayerEmplacement
    Inherits Emplacement

    Private _Occupant As Player
    Public WithEvents Tables As ObservableList(Of TableEmplacement)
    ''' <summary> The <see cref="Player"/> which should be located at this emplacement. </summary>
    Public Property Occupant As Player
        Get
            Return _Occupant
        End Get
        Set(value As Player)
            ' Remove previous Opponents
            If Me.Occupant IsNot Nothing Then
                ' Runs while _Occupant still holds the old player, unlinking it and each opposite
                ' occupant from each other's Opponents in both directions.
                For Each table In Tables
                    Dim opponent = GetOpponent(table).Occupant
                    If opponent IsNot Nothing Then
                        Me.Occupant.Opponents.Remove(opponent)
                        opponent.Opponents.Remove(Me.Occupant)
                    End If
                Next
            End If

            ' Set Occupant
            _Occupant = value

            ' Add new Opponents
            If Me.Occupant IsNot Nothing Then
                ' Links the new player and each occupied opposite position both ways, so assigning
                ' the same player again unlinks and then relinks it.
                For Each table In Tables
                    Dim opponent = GetOpponent(table).Occupant
                    If opponent IsNot Nothing Then
                        Me.Occupant.Opponents.Add(opponent)
                        opponent.Opponents.Add(Me.Occupant)
                    End If
                Next
            End If
        End Set
    End Property
    ''' <summary> Gets all <see cref="PlayerEmplacement">Player positions</see> opposed to this one. </summary>
    Public ReadOnly Property Opponents As IEnumerable(Of PlayerEmplacement)
        Get
            ' Evaluated lazily on each enumeration, yielding one entry per connected table, so a
            ' position reached through two tables appears twice.
            Return Tables.Select(Function(table) GetOpponent(table))
        End Get
    End Property

    Public Sub New(ByVal referential As Referential, ByVal matrix As Matrix3D)
        MyBase.New(referential, matrix)
        Tables = New ObservableList(Of TableEmplacement)
    End Sub
    Public Sub New(ByVal referential As Referential, ByVal location As Point3D)
        MyBase.New(referential, location, Angle.Zero)
        Tables = New ObservableList(Of TableEmplacement)
    End Sub

    Public Function GetOpponent(ByVal table As TableEmplacement) As PlayerEmplacement
        Return table.GetOpponent(Me)
    End Function
End Class
