' Holds a bounded numeric setting and keeps every Slider it has created synchronized with it in
' both directions. Dragging a slider writes Value through GetSliderValue. Any real change to
' Minimum, Maximum or Value goes through NotifyChanged, which pushes all three onto each live
' slider before raising Changed. Sliders leave the list when they unload, so only controls still
' listed are updated.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class SliderSetting
    Inherits Setting

    Public DefaultValue As Double
    Public Property Minimum As Double
        Get
            Return _Minimum
        End Get
        Set(value As Double)
            ' The inequality test stops feedback: when NotifyChanged copies Value back to the
            ' slider that raised ValueChanged, that slider already holds the value and nothing is
            ' reassigned.
            If _Minimum <> value Then
                _Minimum = value
                NotifyChanged()
            End If
        End Set
    End Property
    Public Property Maximum As Double
        Get
            Return _Maximum
        End Get
        Set(value As Double)
            If _Maximum <> value Then
                _Maximum = value
                NotifyChanged()
            End If
        End Set
    End Property
    Public Property Value As Double
        Get
            Return _Value
        End Get
        Set(value As Double)
            If _Value <> value Then
                _Value = value
                NotifyChanged()
            End If
        End Set
    End Property
    Public TickFrequency As Double?
    Private _Minimum As Double
    Private _Maximum As Double
    Private _Value As Double
    Private Sliders As New List(Of Slider)

    Public Sub New(name As String, minimumValue As Double, maximumValue As Double, initialValue As Double)
        MyBase.New(name)
        ' Sliders is still empty here, so these assignments only raise Changed. With New("Size",
        ' 0, 10, 5), Minimum stays 0 without notifying because it already equals the field
        ' default, while Maximum and Value each notify once.
        Me.Minimum = minimumValue
        Me.Maximum = maximumValue
        Me.DefaultValue = initialValue
        Me.Value = initialValue
    End Sub
    Public Sub New(name As String, minimumValue As Double, maximumValue As Double, initialValue As Double, tickFrequency As Double)
        Me.New(name, minimumValue, maximumValue, initialValue)
        Me.TickFrequency = tickFrequency
    End Sub

    Protected Overrides Function CreateSelector() As Control
        Dim slider As New Slider() With {.Minimum = Me.Minimum, .Maximum = Me.Maximum, .Value = Me.Value, .Width = 50, .AutoToolTipPlacement = AutoToolTipPlacement.BottomRight}
        ' With a tick frequency, snapping restricts the slider to Minimum plus multiples of it.
        ' For example, 0 to 10 with 2.5 allows 0, 2.5, 5, 7.5 and 10.
        If TickFrequency IsNot Nothing Then
            slider.TickFrequency = TickFrequency.Value
            slider.IsSnapToTickEnabled = True
        End If
        AddHandler slider.ValueChanged, AddressOf GetSliderValue
        AddHandler slider.Unloaded, AddressOf DestroySelector
        Sliders.Add(slider)
        Return slider
    End Function
    Protected Overrides Sub DestroySelector(sender As Object, e As EventArgs)
        Dim slider = DirectCast(sender, Slider)
        RemoveHandler slider.ValueChanged, AddressOf GetSliderValue
        RemoveHandler slider.Unloaded, AddressOf DestroySelector
        Sliders.Remove(slider)
    End Sub
    Public Overrides Sub Reset()
        Value = DefaultValue
    End Sub
    Protected Overrides Sub NotifyChanged()
        ' Set each slider's values
        For Each slider In Sliders
            slider.Minimum = Minimum
            slider.Maximum = Maximum
            slider.Value = Value
            slider.ToolTip = Value
        Next

        ' Inform value changed
        MyBase.NotifyChanged()
    End Sub

    Private Sub GetSliderValue(sender As Object, e As EventArgs)
        Dim slider = DirectCast(sender, Slider)
        Value = slider.Value
    End Sub
End Class
