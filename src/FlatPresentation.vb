' Draws a game in 2D on one Canvas: tables as black rectangles, balls as green ellipses and each
' player's arm as a red polyline. Each shape is kept in a dictionary keyed by its game object so
' that removal can find it. Model coordinates are shifted so the origin sits at the canvas centre,
' and the whole canvas turns about that centre by an angle slider. ZoomToContent sizes the canvas
' from the disposition, and placement depends on that size.
Imports System.Windows
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports System.Windows.Controls

Public NotInheritable Class FlatPresentation
    Inherits Presentation

    Private Tables As New Dictionary(Of Table, Rectangle)

    Private Arms As New Dictionary(Of Player, Polyline)

    Public Ellipses As New Dictionary(Of Ball, Ellipse)

    Private Canvas As New Canvas
    ''' <summary>
    ''' Applied to the whole canvas; ZoomToContent sets its centre.
    ''' </summary>
    Private Rotation As New RotateTransform

    ''' <summary>
    ''' Degrees from -180 to 180, starting at 0.
    ''' </summary>
    Private WithEvents AngleSetting As New SliderSetting("Angle", -180, 180, 0)

    Public Overrides ReadOnly Property Element As FrameworkElement
        Get
            Return Canvas
        End Get
    End Property

    Public Sub New(ByVal game As Game)
        MyBase.New(game)

        Canvas.RenderTransform = Rotation

        Settings.Add(AngleSetting)

        InitializeChoicesAndSetDefault()
    End Sub

    ''' <summary>
    ''' The ellipse is placed once here and then follows the ball through its Moved event, which
    ''' OnRemoveBall unsubscribes.
    ''' </summary>
    Protected Overrides Sub AddBall(ByVal sender As Object, ByVal e As ItemEventArgs(Of Ball))
        Dim ball = e.Item
        Dim ellipse As New Ellipse
        ellipse.Fill = New SolidColorBrush(Colors.Green)
        Dim size As Double = ball.Diameter
        ellipse.Width = size
        ellipse.Height = size

        Ellipses.Add(ball, ellipse)
        Canvas.Children.Add(ellipse)

        UpdateBall(e.Item)
        AddHandler e.Item.Moved, AddressOf UpdateBall

        MyBase.AddBall(sender, e)
    End Sub

    Protected Overrides Sub OnRemoveBall(ByVal ball As Ball)
        Canvas.Children.Remove(Ellipses(ball))
        Ellipses.Remove(ball)
        RemoveHandler ball.Moved, AddressOf UpdateBall
    End Sub

    Protected Overrides Sub AddPlayer(ByVal sender As Object, ByVal e As ItemEventArgs(Of Player))
        Dim player = e.Item
        Dim polyline As New Polyline

        Dim color As Color = Colors.Red
        polyline.Stroke = New SolidColorBrush(color)
        ' Stroke widths are in canvas units, the same units as model coordinates.
        polyline.StrokeThickness = 0.01

        Canvas.Children.Add(polyline)
        Arms.Add(player, polyline)

        MyBase.AddPlayer(sender, e)
    End Sub

    Protected Overrides Sub RemovePlayer(ByVal sender As Object, ByVal e As ItemEventArgs(Of Player))
        Dim player As Player = e.Item
        Dim arm = Arms(player)
        Arms.Remove(player)
        Canvas.Children.Remove(arm)
        MyBase.RemovePlayer(sender, e)
    End Sub

    Protected Overrides Sub AddTable(ByVal sender As Object, ByVal e As ItemEventArgs(Of Table))
        Dim table = e.Item

        Dim rectangle As New Rectangle
        rectangle.Stroke = New SolidColorBrush(Colors.Black)
        rectangle.StrokeThickness = 0.01
        rectangle.Width = Table.BoardSize.Width
        rectangle.Height = Table.BoardSize.Height

        ' The rectangle turns about its own centre by the emplacement's angle; this local Rotation
        ' shadows the canvas-wide field.
        Dim angle As Angle = table.Emplacement.Angle
        Dim Rotation As New RotateTransform(angle.Degrees)
        Rotation.CenterX = rectangle.Width / 2
        Rotation.CenterY = rectangle.Height / 2
        rectangle.RenderTransform = Rotation

        ' Positioned once from the current canvas size, so the canvas must already be sized by
        ' ZoomToContent; nothing moves the table afterwards.
        Dim center As System.Windows.Point = Transform(table.Emplacement.Location.To2D)
        SetCenter(rectangle, center, Table.BoardSize)

        Canvas.Children.Add(rectangle)
        Tables.Add(table, rectangle)
    End Sub

    Protected Overrides Sub RemoveTable(ByVal sender As Object, ByVal e As ItemEventArgs(Of Table))
        Dim table As Table = e.Item
        Dim rectangle As Rectangle = Tables(table)
        Tables.Remove(table)
        Canvas.Children.Remove(rectangle)
    End Sub

    ''' <summary>
    ''' Shifts the model origin to the canvas centre without flipping y: on a 3 by 3 canvas, (1, 0)
    ''' becomes (2.5, 1.5).
    ''' </summary>
    Private Function Transform(ByVal location As System.Windows.Point) As System.Windows.Point
        Dim result As Point
        result.X = Canvas.Width / 2 + location.X
        result.Y = Canvas.Height / 2 + location.Y
        Return result
    End Function

    ''' <summary>
    ''' Canvas places elements by their top-left corner, so half the size is subtracted: a shape 0.2
    ''' wide centred at x = 2.5 gets Left 2.4.
    ''' </summary>
    Private Sub SetCenter(ByVal element As UIElement, ByVal center As Point, ByVal size As Size)
        Canvas.SetLeft(element, center.X - size.Width / 2)
        Canvas.SetTop(element, center.Y - size.Height / 2)
    End Sub

    Public Overrides Function ToString() As String
        Return "Flat"
    End Function

    ''' <summary>
    ''' The rotation is centred where Transform puts the model origin, so the angle slider turns the
    ''' scene about that origin.
    ''' </summary>
    Public Overrides Sub ZoomToContent()
        Dim Size As Size = Disposition.RequiredSize
        Canvas.Width = Size.Width
        Canvas.Height = Size.Height
        Rotation.CenterX = Size.Width / 2
        Rotation.CenterY = Size.Height / 2
    End Sub

    ''' <summary>
    ''' Handler for Moved; the sender is the ball that moved.
    ''' </summary>
    Private Sub UpdateBall(ByVal sender As Object, ByVal e As EventArgs)
        UpdateBall(CType(sender, Ball))
    End Sub

    Private Sub UpdateBall(ByVal ball As Ball)
        Dim ellipse As Ellipse = Ellipses(ball)
        Dim center As Point = Transform(ball.Location.To2D)
        SetCenter(ellipse, center, ball.Size.To2D)
    End Sub

    ''' <summary>
    ''' The arm is rebuilt from scratch on each call, with every skeleton point mapped through
    ''' Transform.
    ''' </summary>
    Protected Overrides Sub UpdatePlayer(ByVal body As Body)
        Dim polyline As Polyline = Arms(body.Player)
        polyline.Points.Clear()
        For Each point As Point In body.Squeleton.Points
            polyline.Points.Add(Transform(point))
        Next
    End Sub

    Private Sub UpdateAngle(ByVal sender As Object, ByVal e As EventArgs) Handles AngleSetting.Changed
        Rotation.Angle = AngleSetting.Value
    End Sub

End Class
