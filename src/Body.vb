Imports System.Windows
Imports System.Windows.Media.Animation

''' <summary>
''' Represents the body of a <see cref="Player"/>
''' </summary>
Public Class Body : Inherits Animatable

    Public Event Moved As EventHandler

    ''' <summary>
    ''' The length of the extension of this <see cref="Body"/>
    ''' </summary>
    Public Reach As Double = 0.7

    ''' <summary>
    ''' Identifies the <see cref="Offset"/> dependency property
    ''' </summary>
    Public ReadOnly Shared OffsetProperty As DependencyProperty _
        = DependencyProperty.Register("Offset", GetType(Vector), GetType(Body), New PropertyMetadata(AddressOf NotifyMoved))

    ''' <summary>
    ''' Creates a new instance of <see cref="Body"/> for the specified <see cref="Player"/>
    ''' </summary>
    Public Sub New(player As Player)
        Me.Player = player
        Me.Arm = New Arm(Me)

        ' Arm must exist before this line because the posture reads Arm.FarReach and
        ' Arm.Height. Offset is still unset here, so the posture starts at the zero vector,
        ' with the hand at half the arm's far reach.
        Me.Posture = New Posture(Me, New Point(Arm.FarReach / 2, 0), -Angle.PI / 2, Offset, Arm.Height)
    End Sub

    ''' <summary>
    ''' Indicate the <see cref="Player"/> associated with this <see cref="Body"/>
    ''' </summary>
    Public Player As Player

    ''' <summary>
    ''' Gets or sets the <see cref="Arm"/> of this <see cref="Body"/>
    ''' </summary>
    Public WithEvents Arm As Arm

    ''' <summary>
    ''' Gets the maximum distance that the hand of this <see cref="Player"/> can achieve when extending the arm to the maximum
    ''' </summary>
    Public ReadOnly Property FarReach As Double
        Get
            ' Body reach plus arm reach. For example, the default Reach of 0.7 with an arm
            ' FarReach of 1.0 gives 1.7.
            Return Me.Reach + Arm.FarReach
        End Get
    End Property

    ''' <summary>
    ''' Gets the absolute maximum distance that the hand of this <see cref="Player"/> can achieve when extending the arm to the maximum and fuly inclinning the body
    ''' </summary>
    Public ReadOnly Property MaxReach As Double
        Get
            Return Me.Reach + Arm.MaxReach
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the location of this <see cref="Body"/> relative to the <see cref="Player.Torso"/>
    ''' </summary>
    Public Property Offset As Vector
        Get
            ' A missing value is returned as the zero vector instead of failing the cast.
            Dim value = GetValue(OffsetProperty)
            If value Is Nothing Then Return Nothing
            Return CType(value, Vector)
        End Get
        Set(ByVal value As Vector)
            SetValue(OffsetProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates the <see cref="Posture"/> to apply to this <see cref="Body"/>
    ''' </summary>
    Public WriteOnly Property Posture As Posture
        Set(ByVal value As Posture)
            ' Nothing is stored. Assigning a posture only starts it with a zero duration, so
            ' the body keeps no reference to it.
            value.BeginAnimation(TimeSpan.Zero)
        End Set
    End Property

    ''' <summary>
    ''' Gets the current <see cref="Squeleton"/> that represents the current <see cref="Posture"/> of this <see cref="Body"/>
    ''' </summary>
    Public ReadOnly Property Squeleton As Squeleton
        Get
            ' Walks the chain from the upper arm through each Extension. Each connector's
            ' angle is relative to the previous one, so angles are summed before each segment
            ' is added.
            Dim connector = Arm.UpperArm
            Dim currentOffset As Vector
            Dim currentAngle As Angle
            Dim points = New List(Of Point)
            ' The first point is the body's own offset, so the list holds one point more than
            ' there are connectors.
            AddPoint(points, Nothing)

            While connector IsNot Nothing
                currentAngle += connector.Angle
                currentOffset += currentAngle.ToVector(connector.Length)
                AddPoint(points, currentOffset)
                connector = connector.Extension
            End While

            ' The resulting posture is placed at the tip of the last connector, shifted by the
            ' body's own offset, with the accumulated angle.
            Dim currentPosture = New Posture(Me, Offset + currentOffset, currentAngle, Offset, Arm.Height)
            Return New Squeleton(currentPosture, points)
        End Get
    End Property

    Private Sub AddPoint(points As List(Of Point), location As Point)
        ' Shifts by the body Offset, lifts to 3D at z = 0, applies the player's emplacement
        ' matrix, then drops back to 2D.
        points.Add((Player.Emplacement.Matrix.Transform((Me.Offset + location).To3D(0))).To2D())
    End Sub

    ''' <summary>
    ''' Arm movement is reported as movement of the body, with the body as sender.
    ''' </summary>
    Private Sub NotifyMoved(sender As Object, e As EventArgs) Handles Arm.Moved
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Translates this <see cref="Body"/> to the specified <paramref name="targetOffset"/> and playing the specified amount of <paramref name="duration"/>
    ''' </summary>
    Public Sub Translate(targetOffset As Vector, duration As TimeSpan)
        ' A zero or negative duration sets the offset at once and removes any animation, which
        ' would otherwise keep holding its end value over it.
        If duration <= Nothing Then Me.Offset = targetOffset : BeginAnimation(OffsetProperty, Nothing) : Return
        Dim a = New VectorAnimation(targetOffset, duration)
        BeginAnimation(OffsetProperty, a)
    End Sub

    ''' <summary>
    ''' Registered in the Offset metadata, so it runs on every Offset change, animated ones
    ''' included.
    ''' </summary>
    Private Shared Sub NotifyMoved(sender As Object, e As DependencyPropertyChangedEventArgs)
        CType(sender, Body).NotifyMoved()
    End Sub

    Private Sub NotifyMoved()
        RaiseEvent Moved(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A clone gets a fresh Body for the same Player, which builds its own Arm.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New Body(Player)
    End Function

    Public Sub Destroy()
        ' The body owns its arm, so destroying the body destroys the arm.
        Arm.Destroy()
    End Sub

End Class
