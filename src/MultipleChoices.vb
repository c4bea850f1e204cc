''' <summary>
''' Tracks a named list of selectable presets and the one selected, falling back to Default while
''' nothing is set. Setting Selection raises ChangingSelection, moves the IsSelected flag from the
''' old item to the new one, records the old value in Previous, then raises SelectionChanged.
''' </summary>
Public Class MultipleChoices
    Public Event ChangingSelection As EventHandler
    Public Event SelectionChanged As EventHandler
    Public Name As String
    Public Sub New(name As String)
        Me.Name = name
    End Sub
    ''' <summary>
    ''' Cycles through the presets: from the last one, (index + 1) Mod Count wraps to 0. A selection
    ''' not in Presets gives IndexOf -1, so the first preset is returned. An empty list throws on
    ''' Mod zero.
    ''' </summary>
    Public ReadOnly Property NextPreset As Selectable
        Get
            Dim index = Presets.IndexOf(Selection)
            Return Presets((index + 1) Mod Presets.Count)
        End Get
    End Property
    Public Presets As New ObservableList(Of Selectable)
    Public Property Selection As Selectable
        Get
            If _Selection IsNot Nothing Then Return _Selection
            Return [Default]
        End Get
        Set(value As Selectable)
            RaiseEvent ChangingSelection(Me, EventArgs.Empty)
            If _Selection IsNot Nothing Then _Selection.IsSelected = False
            ' Previous takes the raw field, so it is Nothing rather than Default when nothing was
            ' selected before.
            Previous = _Selection
            _Selection = value
            If _Selection IsNot Nothing Then _Selection.IsSelected = True
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Set
    End Property
    Public [Default], Previous As Selectable
    Private _Selection As Selectable
End Class
