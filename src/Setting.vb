' Base for named settings that render as a label followed by a subclass-built selector control,
' and that report value changes through Changed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public MustInherit Class Setting
    Inherits ControlProvider

    ''' <summary> Occurs when the value of this setting changes. </summary>
    Public Event Changed As EventHandler


    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub


    Public Overrides Function CreatePanel() As StackPanel
        ' Create Panel
        Dim panel As New StackPanel With {.Orientation = Orientation.Horizontal}

        ' Add Label
        Dim setupLabel As New TextBlock With {.Text = Name & ": "}
        panel.Children.Add(setupLabel)

        ' Add control
        Dim control = CreateSelector()
        panel.Children.Add(control)

        Return panel
    End Function
    Protected MustOverride Function CreateSelector() As Control
    Protected MustOverride Sub DestroySelector(sender As Object, e As EventArgs)
    Public MustOverride Sub Reset()

    ''' <summary>
    ''' Overridable so a subclass can update its own controls first and then call this base to raise
    ''' Changed, as SliderSetting does.
    ''' </summary>
    Protected Overridable Sub NotifyChanged()
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub
End Class
