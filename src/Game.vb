''' <summary>
''' Root of the selectable tree: it passes Nothing to the base, is its own Game, and holds
''' observable lists of balls, players and tables plus one Presentations choice. The constructor
''' creates Presentations before calling InitializeChoicesAndSetDefault, because the Initializing
''' handler adds the flat and perspective presets to it and registers it in Choices. GetDefault
''' names the perspective preset, and Presentation and Disposition read through the current
''' selection. Start only marks the game selected. Each ball added to Balls has its Lost event wired
''' to LoseBall, which removes it from the list, and ItemRemoved unhooks that handler again.
''' </summary>
Public Class Game
    Inherits ChoicesSelectable

#Region "Parameters"

    Public WithEvents Balls As ObservableList(Of Ball)
    Public Players As ObservableList(Of Player)
    Public Tables As ObservableList(Of Table)

    Public Presentations As MultipleChoices
    Public FlatPresentation As FlatPresentation
    Public PerspectivePresentation As PerspectivePresentation

#End Region

#Region "Features"

    Public ReadOnly Property Presentation As Presentation
        Get
            Return Me.Presentations.Selection
        End Get
    End Property

    Public ReadOnly Property Disposition As Disposition
        Get
            Return Me.Presentation.Disposition
        End Get
    End Property

    Public Overrides ReadOnly Property Game As Game
        Get
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "Game"
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New(Nothing)

        'Parameters
        Me.Balls = New ObservableList(Of Ball)
        Me.Players = New ObservableList(Of Player)
        Me.Tables = New ObservableList(Of Table)

        'Choices
        Me.Presentations = New MultipleChoices("Presentations")
        Me.InitializeChoicesAndSetDefault()

    End Sub

#End Region

#Region "Init"

    Private Sub InitializeChoices(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Initializing

        'Presentation
        Dim presets As ObservableList(Of Selectable) = Me.Presentations.Presets
        Me.FlatPresentation = New FlatPresentation(Me)
        presets.Add(Me.FlatPresentation)
        Me.PerspectivePresentation = New PerspectivePresentation(Me)
        presets.Add(Me.PerspectivePresentation)
        Me.Choices.Add(Me.Presentations)

    End Sub

    Public Overrides Function GetDefault(ByVal choice As MultipleChoices) As Selectable
        If choice Is Me.Presentations Then
            Return Me.PerspectivePresentation
        End If
        Return Nothing
    End Function

#End Region

#Region "Select"

    Sub Start()
        Me.IsSelected = True
    End Sub

#End Region

#Region "Balls"

    Private Sub AddBall(ByVal sender As Object, ByVal e As ItemEventArgs(Of Ball)) Handles Balls.ItemAdded
        AddHandler e.Item.Lost, AddressOf Me.LoseBall
    End Sub

    Private Sub RemoveBall(ByVal sender As Object, ByVal e As ItemEventArgs(Of Ball)) Handles Balls.ItemRemoved
        RemoveHandler e.Item.Lost, AddressOf Me.LoseBall
    End Sub

    Private Sub LoseBall(ByVal sender As Object, ByVal e As EventArgs)
        Me.Balls.Remove(CType(sender, Ball))
    End Sub

#End Region

End Class
