''' <summary>
''' Serves start from a random player toward a random table of that player, on an alternating side.
''' Strategies come from the disposition, the selected one is pushed to every player, and layout
''' changes reset the settings.
''' </summary>
Public MustInherit Class RandomPatternBase : Inherits Pattern
    Dim CurrentSide As PlaySide = PlaySide.Under
    Private WithEvents Strategies As New MultipleChoices("Strategies")
    Public ReadOnly Property Strategy As Strategy
        Get
            Return Strategies.Selection
        End Get
    End Property
    Public Sub New(disposition As Disposition)
        MyBase.New(disposition, 1)
        AddHandler disposition.LayoutChanged, AddressOf ResetSettings
    End Sub
    Protected Overrides Function NextService() As Hit
        Dim source = Game.Players.Random
        Dim table = source.Tables.Random
        Dim side = GetNextSide(table)
        Return NextService(source, table, side)
    End Function
    ''' <summary>
    ''' Serves from the occupant of a random player slot of this shape, toward a random table of
    ''' that player.
    ''' </summary>
    Protected Overloads Function NextService(referential As ShapeReferential, ball As Ball) As Hit
        Dim player = referential.Shape.Players.Random.Occupant
        Return NextService(player, player.Tables.Random, ball)
    End Function
    Private Overloads Sub SetStrategy(sender As Object, e As EventArgs) Handles Strategies.SelectionChanged
        For Each player In Game.Players
            SetStrategy(player)
        Next
    End Sub
    Protected Overrides Sub SetStrategy(player As Player)
        player.Strategy = Strategy
    End Sub
    Private Sub InitializeChoices(sender As Object, e As EventArgs) Handles MyBase.Initializing
        Strategies.Presets.AddRange(Disposition.CreateStrategies(Me))
        Choices.Add(Strategies)
    End Sub
    ''' <summary>
    ''' Prefers the single preset that targets others but not the source, such as StarDisposition's
    ''' Except source; SingleOrDefault throws if several presets match.
    ''' </summary>
    Public Overrides Function GetDefault(choice As MultipleChoices) As Selectable
        Return If(choice.Presets.Cast(Of Strategy).SingleOrDefault(Function(x) x.CanTargetOthers And Not x.CanTargetSource), MyBase.GetDefault(choice))
    End Function
    Private Overloads Sub ResetSettings(sender As Object, e As EventArgs)
        ResetSettings()
    End Sub
    ''' <summary>
    ''' Asks the table for a playable side other than CurrentSide, then flips CurrentSide. The first
    ''' call, starting from Under, avoids Under, and the next call avoids its opposite.
    ''' </summary>
    Private Function GetNextSide(table As Table) As PlaySide
        Dim playside = table.GetRandomPlayableSide(CurrentSide)
        CurrentSide = CurrentSide.GetOpposite
        Return playside
    End Function
End Class
