''' <summary>
''' The first player serves each table in turn, stepping Gaps + 1 tables per serve; with three
''' tables and Gaps 0 the order is tables 0, 1, 2, 0. Only the server may return the ball, and only
''' to the source table, while other players get a strategy with no target.
''' </summary>
Public Class SpiralPattern : Inherits Pattern
    Public Gaps%
    Sub New(disposition As StarDisposition, gaps%, simultaneous%)
        MyBase.New(disposition, simultaneous)
        Me.Gaps = gaps
        InitializeChoicesAndSetDefault()
    End Sub
    Dim Index%
    Protected Overrides Function NextService() As Hit
        Index = 1 + (Index + Gaps) Mod Game.Tables.Count
        Dim source = Game.Players.First
        Dim table = Game.Tables(Index - 1)
        Dim target = table(source)
        Return NextService(target, table, PlaySide.Above)
    End Function
    Protected Overrides Sub SetStrategy(player As Player)
        player.Strategy = If(player Is Game.Players.First, New Strategy(Me, True, False), New Strategy(Me, False, False))
    End Sub
    Public Overrides Function ToString() As String
        Return "Spiral"
    End Function
    Protected Overrides Sub AddOrRemoveBalls()
        AddBalls(NextServices())
    End Sub
End Class
