' Supplies a panel holding one button captioned with the provider's Name; clicks on every button
' it creates are re-raised as this provider's Click event, with the provider rather than the
' button as sender.
Imports System.Windows
Imports System.Windows.Controls

Public Class PanelAction
    Inherits ControlProvider

    Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Overrides Function CreatePanel() As StackPanel

        Dim panel As New StackPanel

        Dim button As New Button
        button.Padding = New Thickness(6, 2, 6, 2)

        button.Content = Name
        AddHandler button.Click, AddressOf NotifyClick

        panel.Children.Add(button)

        Return panel

    End Function

    Public Event Click As EventHandler

    Private Sub NotifyClick(sender As Object, e As EventArgs)
        RaiseEvent Click(Me, EventArgs.Empty)
    End Sub

End Class
