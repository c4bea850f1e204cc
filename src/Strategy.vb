''' <summary>
''' Rule for where a player sends the ball back: to the table it came from, to the player's other
''' tables, to any of them, or nowhere, with ToString naming the case. ChooseTable applies the rule
''' to the player's tables.
''' </summary>
Public Class Strategy : Inherits Selectable
    Public CanTargetSource, CanTargetOthers As Boolean
    Public ReadOnly Property Pattern As Pattern
        Get
            Return Parent
        End Get
    End Property
    Public ReadOnly Property HasNoTarget As Boolean
        Get
            Return Not (CanTargetSource Or CanTargetOthers)
        End Get
    End Property
    Public Sub New(pattern As Pattern, canTargetSource As Boolean, canTargetOthers As Boolean)
        MyBase.New(pattern)
        Me.CanTargetSource = canTargetSource
        Me.CanTargetOthers = canTargetOthers
    End Sub
    Public Overrides Function ToString() As String
        If CanTargetOthers Then
            If CanTargetSource Then
                Return "Anyone"
            Else
                Return "Except source"
            End If
        ElseIf CanTargetSource Then
            Return "Source only"
        Else
            Return "None"
        End If
    End Function
    Public Function ChooseTable(player As Player, source As Table) As Table
        Return ChooseTable(player.Tables, source)
    End Function
    ''' <summary>
    ''' For example, with tables A, B and C and source B, Except source picks A or C, Anyone picks
    ''' any of the three, and Source only returns B. With no target, it throws
    ''' InvalidOperationException.
    ''' </summary>
    Private Function ChooseTable(choices As IEnumerable(Of Table), source As Table) As Table
        If CanTargetOthers Then
            If CanTargetSource = False Then choices = choices.Except({source})
            Return choices.Random
        ElseIf CanTargetSource Then
            Return source
        Else
            Throw New InvalidOperationException
        End If
    End Function
End Class
