Public MustInherit Class Selectable
    ''' <summary> The upper level <see cref="Selectable"/> that contains this <see cref="Selectable"/>. </summary>
    Public Parent As Selectable
    ''' <summary> Gets the <see cref="Game"/> to which this <see cref="Selectable"/> belongs to. </summary>
    Public Overridable ReadOnly Property Game As Game
        Get
            ' Walks up the Parent chain; a root with no Parent must override this, or it fails on
            ' Nothing.
            Return Parent.Game
        End Get
    End Property
    Public Settings As New List(Of Setting)
    Public Actions As New List(Of PanelAction)
    Public ReadOnly Property Providers As IEnumerable(Of ControlProvider)
        Get
            ' Lazy and always lists Settings before Actions, so it reflects the lists at the time
            ' it is enumerated.
            Return Enumerable.Concat(Of ControlProvider)(Settings, Actions)
        End Get
    End Property


    Private _IsSelected As Boolean
    Public Event Selected As EventHandler
    Public Event Unselected As EventHandler
    ''' <summary>
    ''' The setter is unguarded: every assignment raises an event, even an unchanged value.
    ''' Selecting resets all settings before Selected fires.
    ''' </summary>
    Public Overridable Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' Set it
            _IsSelected = value

            ' Do the appropriate action
            If IsSelected Then
                ' Reset Settings
                ResetSettings()

                ' Inform selection
                RaiseEvent Selected(Me, EventArgs.Empty)
            Else
                ' Inform unselection
                RaiseEvent Unselected(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Public Sub New(ByVal provider As Selectable)
        Parent = provider
    End Sub

    Protected Overridable Sub ResetSettings()
        ' Set settings to their default value
        For Each setting In Settings
            setting.Reset()
        Next
    End Sub
    Public Overridable Function ShowFeature() As Boolean
        Return False
    End Function

    Public MustOverride Overrides Function ToString() As String
End Class
