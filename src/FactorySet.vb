' Groups the table, ball and racket model factories around one animatable Opacity value and fades
' that value between 0 and 1. BeginFade starts an animation that stops when it completes; EndFade
' then writes the animation's target as the plain value and raises FadeCompleted, while setting
' IsVisible jumps straight to 0 or 1. Every Opacity change, animated or not, passes through the
' property callback to ChangingOpacity, which each ModelFactory handles by restyling its
' materials. The shared CreateChain and CreateRandomChain build lists of sets coloured from a
' brush ring, and only the first set in such a list starts visible.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Class FactorySet
    Inherits Animatable

    ''' <summary>
    ''' The change callback fires on every animated frame as well as on explicit sets, so
    ''' ChangingOpacity tracks the fade continuously.
    ''' </summary>
    Public Shared ReadOnly OpacityProperty As _
        DependencyProperty = DependencyProperty.Register(
            "Opacity",
            GetType(Single),
            GetType(FactorySet),
            New PropertyMetadata(
                AddressOf NotifyChangingOpacity))

    Public Event FadeCompleted As EventHandler
    Public Event ChangingOpacity As EventHandler

    Public Property Opacity As Single
        Get
            Return CSng(GetValue(OpacityProperty))
        End Get
        Private Set
            SetValue(OpacityProperty, Value)
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            ' Any value above zero counts as visible, including the middle of a fade.
            Return Opacity > 0.0F
        End Get
        Set
            ' Cancels any running fade and applies 1 or 0 at once.
            StopFade(GetOpacity(Value))
        End Set
    End Property

    Public Table As TableFactory
    Public Ball As BallFactory
    Public Racket As RacketFactory

    Private FadeAnimation As SingleAnimation

    Public ReadOnly Property Factories As ModelFactory()
        Get
            Return {
                Table,
                Ball,
                Racket
            }
        End Get
    End Property

    Public Sub New(
        table As SolidColorBrush,
        ball As SolidColorBrush,
        racket As SolidColorBrush,
        isVisible As Boolean)

        Me.Table = New TableFactory(Me, table, New PlaySide() {PlaySide.Above, PlaySide.Under})
        Me.Ball = New BallFactory(Me, ball)
        Me.Racket = New RacketFactory(Me, racket)
        ' Runs after the three factories exist, so the resulting opacity change reaches their
        ' materials through ChangingOpacity.
        Me.IsVisible = isVisible
    End Sub

    Public Sub BeginFade(isVisible As Boolean)

        Dim target As Single = GetOpacity(isVisible)
        ' FillBehavior.Stop makes the property fall back to its base value when the animation
        ' ends; EndFade sets that base value to the target so the opacity does not jump back.
        FadeAnimation = New SingleAnimation(target, ZoomAction.Duration, FillBehavior.Stop)
        AddHandler FadeAnimation.Completed, AddressOf EndFade
        ' SnapshotAndReplace starts from the current value, which may be mid-fade, so reversing a
        ' fade continues smoothly.
        BeginAnimation(OpacityProperty, FadeAnimation, HandoffBehavior.SnapshotAndReplace)
    End Sub

    Private Function GetOpacity(isVisible As Boolean) As Single
        ' When isVisible is False the function ends without Return and yields 0, the default
        ' Single value.
        If isVisible Then
            Return 1.0F
        End If
    End Function

    Private Sub EndFade(sender As Object, e As EventArgs)
        ' Reads the target from the stored animation before StopFade clears it.
        StopFade(FadeAnimation.[To].Value)
    End Sub

    Private Sub StopFade(opacity As Single)

        If FadeAnimation IsNot Nothing Then
            ' Detaching first stops this finished or abandoned animation from calling EndFade
            ' later.
            RemoveHandler FadeAnimation.Completed, AddressOf EndFade
        End If

        ' Clearing the animation is needed so that the local value written next becomes the
        ' effective value.
        BeginAnimation(
            OpacityProperty,
            Nothing)

        Me.Opacity = opacity

        ' FadeCompleted is raised only when a fade was pending, so the IsVisible assignment in the
        ' constructor raises nothing.
        If FadeAnimation IsNot Nothing Then
            FadeAnimation = Nothing
            RaiseEvent FadeCompleted(Me, EventArgs.Empty)
        End If
    End Sub

    Public Shared Function CreateChain(brushes As CircularArray(Of Brush)) As List(Of FactorySet)

        Dim result As New List(Of FactorySet)
        Dim count As Integer = brushes.Count
        ' The Double quotient is rounded when assigned to an Integer: for example, 5 / 2.0 = 2.5
        ' becomes 2 under banker's rounding.
        Dim half As Integer = count / 2.0
        Dim i As Integer

        For i = 0 To count - 1

            Dim current As Brush = brushes(i)
            ' Indices i+1 and i+half exceed count - 1 for the last items, so these lookups depend
            ' on the CircularArray indexer; the three brushes become the table, ball and racket
            ' colours, in that order.
            Dim under As Brush = brushes(i + 1)
            Dim above As Brush = brushes(i + half)
            GetInitialOpacity(i)
            Dim visible As Boolean = (i = 0)
            Dim newSet As New FactorySet(current, under, above, visible)
            result.Add(newSet)
        Next

        Return result
    End Function

    Private Shared Function GetInitialOpacity(index As Integer) As Single
        If index = 0 Then
            Return 1.0F
        End If
    End Function

    Private Shared Random As New Random

    Public Shared Function CreateRandomChain(
        count As Integer) As List(Of FactorySet)

        Dim brushes As New CircularArray(Of Brush)(count)
        ' Hues are evenly spaced by 1/count from a random start in [0, step): count 4 with start
        ' 0.1 gives 0.1, 0.35, 0.6 and 0.85.
        Dim step1 As Double = 1.0 / count
        Dim first As Double = step1 * Random.NextDouble()
        Dim i As Integer

        For i = 0 To count - 1

            Dim hue As Double = first + (i * step1)
            Dim hueColor As Color = hue.GetColorFromHSL(1, 0.5)
            brushes(i) = New SolidColorBrush(hueColor)
        Next

        ' Shuffling after the spacing keeps the colours distinct but randomises their order in the
        ' chain.
        brushes.Shuffle()
        Return CreateChain(brushes)
    End Function

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return Nothing
    End Function

    Public Sub NotifyChangingOpacity()
        RaiseEvent ChangingOpacity(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Static dependency-property callback; it forwards to the instance overload that raises
    ''' ChangingOpacity.
    ''' </summary>
    Private Shared Sub NotifyChangingOpacity(
        sender As Object,
        e As DependencyPropertyChangedEventArgs)

        DirectCast(sender, FactorySet).NotifyChangingOpacity()
    End Sub
End Class
