' Plays an automatic demo, stepping through presentation and disposition presets on a dispatcher
' timer. Each tick first lets the current disposition show a feature. Only when ShowFeature
' returns False does it move to the next disposition, or, after the last one, to the next
' presentation's first disposition. Every step resets the timer to the current disposition's
' DemoInterval and raises Changed.
Imports System.Windows.Threading

Public Class Demonstrator

    Event Changed As EventHandler

    Private WithEvents Timer As New DispatcherTimer

    Public Game As Game

    Public SingleRepeat,
           StartByPerspectivePresentation As Boolean

    Public ReadOnly Property Interval As TimeSpan
        Get
            Return Timer.Interval
        End Get
    End Property

    Public ReadOnly Property Presentation As Presentation
        Get
            Return Game.Presentation
        End Get
    End Property

    Private ReadOnly Property IsLastPresentation As Boolean
        Get
            Return Presentation Is Game.Presentations.Presets.Last()
        End Get
    End Property

    Private ReadOnly Property IsLastDisposition As Boolean
        Get
            Return Presentation.Disposition Is Presentation.Dispositions.Presets.Last
        End Get
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return Timer.IsEnabled
        End Get
        Set(value As Boolean)

            ' Enabling always restarts from the first disposition of either the perspective
            ' presentation or the first preset presentation.
            If value Then
                If StartByPerspectivePresentation Then
                    Game.Presentations.Selection = Game.PerspectivePresentation
                Else
                    Game.Presentations.Selection = Game.Presentations.Presets.First
                End If

                Me.Presentation.Dispositions.Selection = Me.Presentation.Dispositions.Presets.First
            End If

            Timer.IsEnabled = value

            If value Then
                UpdateInterval()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Changed raised from here reaches no handler, since none can be attached before construction
    ''' ends; the call only loads the starting interval.
    ''' </summary>
    Public Sub New(game As Game)
        Me.Game = game
        UpdateInterval()
    End Sub

    Private Sub ChangePreset(sender As Object, e As EventArgs) Handles Timer.Tick

        If Not Presentation.Disposition.ShowFeature() Then

            If IsLastDisposition Then
                ' With SingleRepeat set, the demo stops after the last disposition of the last
                ' presentation; otherwise it moves on to the next presentation preset.
                If IsLastPresentation And SingleRepeat Then
                    Timer.Stop()
                Else
                    Game.Presentations.Selection = Game.Presentations.NextPreset
                    Me.Presentation.Dispositions.Selection = Me.Presentation.Dispositions.Presets.First
                End If
            Else
                Me.Presentation.Dispositions.Selection = Me.Presentation.Dispositions.NextPreset
            End If
        End If

        UpdateInterval()

    End Sub

    Private Sub UpdateInterval()
        Timer.Interval = Presentation.Disposition.DemoInterval
        RaiseEvent Changed(Me, EventArgs.Empty)

    End Sub

End Class
