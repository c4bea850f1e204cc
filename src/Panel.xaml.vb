Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class ChoicePanel
    Inherits UserControl

    Public Event SelectionReset As ItemEventHandler(Of Selectable)
    Public Event SelectionSet As EventHandler
    ''' <summary> The <see cref="MultipleChoices"/> to represent. </summary>
    Public WithEvents Choice As MultipleChoices
    Private InnerMargins As New Thickness(2)
    Private Buttons As New Dictionary(Of Selectable, RadioButton)

#Region "Creation & Initialization"
    ''' <summary>
    ''' Checked and Unchecked bubble up from each radio button, so one pair of handlers on
    ''' PresetsPanel covers buttons added later by AddPreset.
    ''' </summary>
    Public Sub New()
        ' Initialize
        InitializeComponent()

        ' Indirect Events
        PresetsPanel.AddHandler(ToggleButton.UncheckedEvent, New RoutedEventHandler(AddressOf ResetSelection))
        PresetsPanel.AddHandler(ToggleButton.CheckedEvent, New RoutedEventHandler(AddressOf SetSelection))
    End Sub
    Public Sub New(ByVal choiceToShow As MultipleChoices)
        ' Initialize
        Me.New

        ' Initialize Choice
        Me.Choice = choiceToShow

        ' Bind Header
        Header.Text = choiceToShow.Name

        ' Bind Choice's Presets to this panel
        choiceToShow.Presets.StartMonitor(AddressOf AddPreset, AddressOf RemovePreset)

        ' If a Preset is selected, add its settings/actions
        If choiceToShow.Selection IsNot Nothing Then AddControls()
    End Sub
    ''' <summary>
    ''' Expects Choice.Selection to be set. It appends without clearing, so the settings of the
    ''' previous preset must already have been removed by ResetSelection.
    ''' </summary>
    Private Sub AddControls()
        ' Get the settings/actions of the selected preset
        Dim settings = Choice.Selection.Providers

        ' Add a settings/actions panel
        If settings.Count > 0 Then
            SettingsSeparator.Visibility = Visibility.Visible
            For Each setting In settings
                ' Create Control Panel
                Dim control = setting.CreatePanel()
                control.Margin = InnerMargins

                ' Add to Panel
                SettingsPanel.Children.Add(control)
            Next
        Else
            SettingsSeparator.Visibility = Visibility.Collapsed
        End If
    End Sub
#End Region

#Region "Selection"
    ''' <summary> Changes the currently selected <see cref="Selectable"/>. </summary> 
    Private Sub SetSelection(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Get the selected box
        Dim clickedBox = DirectCast(e.Source, RadioButton)

        ' Set it's preset to selected
        SetSelection(DirectCast(clickedBox.Tag, Selectable))
    End Sub
    ''' <summary>
    ''' If assigning Choice.Selection raises SelectionChanged, SetDefaultPreset re-checks a button
    ''' that is already checked, which raises no second Checked event.
    ''' </summary>
    Private Sub SetSelection(ByVal preset As Selectable)
        ' Set it's preset to selected
        Choice.Selection = preset

        ' Add it's settings
        AddControls()

        ' Update Choice
        RaiseEvent SelectionSet(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Clears the controls of the preset being unchecked; SetSelection rebuilds them for the newly
    ''' checked preset.
    ''' </summary>
    Private Sub ResetSelection(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Reset settings
        SettingsPanel.Children.Clear()

        ' Call SelectionReset
        Dim clickedBox = DirectCast(e.Source, RadioButton)
        RaiseEvent SelectionReset(Me, New ItemEventArgs(Of Selectable)(DirectCast(clickedBox.Tag, Selectable)))
    End Sub
#End Region

#Region "Selectable Added/Removed"

    Private Sub AddPreset(ByVal sender As Object, ByVal e As ItemEventArgs(Of Selectable))
        ' Get the preset
        Dim preset = e.Item

        ' Create Preset's Panel
        Dim panel As New RadioButton
        panel.Margin = InnerMargins
        panel.Content = preset.ToString
        panel.Tag = preset

        ' Check it if it is selected
        If preset Is Choice.Selection Then panel.IsChecked = True

        ' Add to panel
        PresetsPanel.Children.Add(panel)
        ' Each preset gets exactly one button; adding the same preset twice throws on the
        ' duplicate key.
        Buttons.Add(preset, panel)
    End Sub
    ''' <summary>
    ''' A selected preset hands the selection to the default before its button disappears, so
    ''' Choice.Default must still have a button here.
    ''' </summary>
    Private Sub RemovePreset(ByVal sender As Object, ByVal e As ItemEventArgs(Of Selectable))
        ' Get the preset
        Dim preset = e.Item

        ' Check default if it is selected
        If preset Is Choice.Selection Then Buttons(Choice.Default).IsChecked = True

        ' Get the preset's Button
        Dim button = Buttons(preset)

        ' Remove it
        PresetsPanel.Children.Remove(button)

        ' And from the dictionary
        Buttons.Remove(preset)
    End Sub
    Private Sub SetDefaultPreset(ByVal sender As Object, ByVal e As EventArgs) Handles Choice.SelectionChanged
        ' Throws if the new selection is not one of the monitored presets.
        Buttons(Choice.Selection).IsChecked = True
    End Sub

#End Region
End Class
