''' <summary>
''' Random keep-or-change decision: Keep picks one of two shared instances with Choices.Random and
''' reports whether the keep instance was picked. Each instance offers its odds through IRandom for
''' that pick, Medium for keeping and Low for changing.
''' </summary>
Public Class NavigateDecision
    Implements IRandom

    Private Shared ReadOnly KeepDecision As New NavigateDecision(TableTennisDemo.Odds.Medium)
    Private Shared ReadOnly ChangeDecision As New NavigateDecision(TableTennisDemo.Odds.Low)

    Private Shared ReadOnly Choices() As NavigateDecision = {KeepDecision, ChangeDecision}
    Public Shared ReadOnly Property Keep As Boolean
        Get
            Return Choices.Random Is KeepDecision
        End Get
    End Property

    Private ReadOnly Property Odds As Odds Implements IRandom.Odds
        Get
            Return _Odds
        End Get
    End Property
    Private _Odds As Odds

    Private Sub New(odds As Odds)
        Me._Odds = odds
    End Sub

End Class
