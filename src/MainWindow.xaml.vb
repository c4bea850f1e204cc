Imports System.Windows.Input

''' <summary>
''' Shows the game's selected presentation. In the normal start it offers a ChoicePanel for every
''' choice of the selection tree; with /s it runs the Demonstrator full screen until a key or a
''' mouse button is pressed.
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    Private Game As New Game
    Private Demonstrator As Demonstrator

    Public Sub New(ByVal simulation As Boolean)
        InitializeComponent()
        Title = CType(Application.Current, Application).Info.Title

        If Launcher.UseFixedClientSize Then
            ClientArea.Width = Launcher.FixedClientSize.Width
            ClientArea.Height = Launcher.FixedClientSize.Height
            SizeToContent = SizeToContent.WidthAndHeight
        End If

        ' The element joins the window's name scope before Start, since each ball served registers
        ' its translation by name on it.
        ShowPresentation()
        AddHandler Game.Presentations.SelectionChanged, AddressOf ShowPresentation
        Game.Start()

        If simulation Then
            WindowStyle = WindowStyle.None
            WindowState = WindowState.Maximized
            Topmost = True
            Cursor = Cursors.None
            Demonstrator = New Demonstrator(Game) With {.IsEnabled = True}
        Else
            AddPanels(Game)
            UpdatePanels()
        End If
    End Sub

    Private Sub ShowPresentation()
        Scene.Child = Game.Presentation.Element
    End Sub

    ''' <summary>
    ''' One panel for each choice of owner, then for the choices of its presets, down the tree. Each
    ''' panel lives as long as the window; UpdatePanels only hides it.
    ''' </summary>
    Private Sub AddPanels(ByVal owner As ChoicesSelectable)
        For Each choice In owner.Choices
            Dim panel As New ChoicePanel(choice) With {.Tag = owner}
            AddHandler panel.SelectionReset, AddressOf UpdatePanels
            AddHandler panel.SelectionSet, AddressOf UpdatePanels
            ChoicePanels.Children.Add(panel)

            For Each preset In choice.Presets.OfType(Of ChoicesSelectable)()
                AddPanels(preset)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unselecting a preset unselects everything below it, so a selected owner is on the selected
    ''' path.
    ''' </summary>
    Private Sub UpdatePanels()
        For Each panel As ChoicePanel In ChoicePanels.Children
            panel.Visibility = If(CType(panel.Tag, Selectable).IsSelected, Visibility.Visible, Visibility.Collapsed)
        Next
    End Sub

    Private Sub CloseSimulation(ByVal sender As Object, ByVal e As EventArgs) Handles Me.KeyDown, Me.MouseDown
        If Demonstrator IsNot Nothing Then Close()
    End Sub

End Class
