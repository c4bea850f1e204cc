Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

Public Class OriginalTransforms

    Public Event Changed As EventHandler

    ''' <summary>
    ''' Gets the <see cref="Translation"/> that is referencing the actual location of a shape
    ''' </summary>
    Public ReadOnly Translation As New TranslateTransform3D()

    ''' <summary>
    ''' Gets the initials <see cref="Scale"/> that is referencing the initials scale of a shape
    ''' </summary>
    Public ReadOnly Scaling As New ScaleTransform3D()

    ''' <summary>
    ''' Gets the initial <see cref="AxisRotation"/> of a shape
    ''' </summary>
    Public ReadOnly AxisRotation As New RotateTransform3D(New AxisAngleRotation3D())

    ''' <summary>
    ''' Gets the initials <see cref="Transform3D"/>
    ''' </summary>
    Public ReadOnly Property Value As Transform3DGroup
        Get
            ' A new group is built on every read. Rotation comes first and translation last,
            ' so the shape spins about its own centre before it is placed.
            Dim group = New Transform3DGroup()
            Dim children = group.Children
            children.Add(AxisRotation)
            children.Add(Scaling)
            children.Add(Translation)
            Return group
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the absolute location of the shape
    ''' </summary>
    ''' <remarks>This property reflect the transient location of a shape</remarks>
    Public Property Location As Point3D
        Get
            ' Reads the live offsets, so an animated translation gives its current value.
            Dim value = Translation
            Return New Point3D(value.OffsetX, value.OffsetY, value.OffsetZ)
        End Get
        Set(value As Point3D)
            With Translation
                .OffsetX = value.X
                .OffsetY = value.Y
                .OffsetZ = value.Z
            End With
        End Set
    End Property

    ''' <summary>
    ''' Randomly generates all <see cref="ThreeDimensional"/> objects components
    ''' </summary>
    Private Shared ReadOnly Random As New Random()

    ''' <summary>
    ''' Gets the <see cref="TimeSpan"/> that a <see cref="ThreeDimensional"/> take to make a full axis-rotation
    ''' </summary>
    ''' <remarks>
    ''' This value is set to an arbitrary value (10 seconds) and given to any newly created <see cref="ThreeDimensional"/>
    ''' </remarks>
    Private Shared ReadOnly AxisRotationDuration As TimeSpan = TimeSpan.FromSeconds(10)

    ''' <summary>
    ''' Creates a new instance of <see cref="OriginalTransforms"/>
    ''' </summary>
    Public Sub New()
        ' Any change to one of the three transforms is reported as a single Changed event.
        AddHandler Translation.Changed, AddressOf NotifyChanged
        AddHandler Scaling.Changed, AddressOf NotifyChanged
        AddHandler AxisRotation.Changed, AddressOf NotifyChanged
    End Sub

    ''' <summary>
    ''' Initializes the original <see cref="Transform3D"/> of a <see cref="ThreeDimensional"/> object
    ''' </summary>
    Public Sub InitializeTransforms(scale As Double, isRootContainer As Boolean, isInverted As Boolean)
        ' Scaling is uniform on all three axes.
        With Scaling
            .ScaleX = scale
            .ScaleY = scale
            .ScaleZ = scale
        End With

        ' A root container is put back at the origin. Other shapes keep their translation.
        If isRootContainer Then
            With Translation
                .OffsetX = Nothing
                .OffsetY = Nothing
                .OffsetZ = Nothing
            End With
        End If
    End Sub

    ''' <summary>
    ''' Raises the <see cref="Changed"/> event
    ''' </summary>
    Private Sub NotifyChanged(sender As Object, e As EventArgs)
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Starts the permanent <see cref="AxisRotation"/> animation
    ''' </summary>
    Public Sub BeginAxisRotation()
        ' Each component lies in [-0.5, 0.5), so the axis direction is random.
        Dim axis = New Vector3D(RandomComponent(), RandomComponent(), RandomComponent())
        Dim rotation = New AxisAngleRotation3D(axis, Nothing)
        AxisRotation.Rotation = rotation

        ' Turns from 0 to 360 degrees every 10 seconds and repeats forever.
        Dim animation = New DoubleAnimation(Nothing, 360, AxisRotationDuration)
        animation.RepeatBehavior = RepeatBehavior.Forever
        rotation.BeginAnimation(AxisAngleRotation3D.AngleProperty, animation)
    End Sub

    ''' <summary>
    ''' End the <see cref="AxisRotation"/> animation
    ''' </summary>
    Public Sub StopAxisRotation(reset As Boolean)
        With AxisRotation
            'Freeze the current rotatotation transform to pick up the current animated value
            Dim rotation = .Rotation.CloneCurrentValue()

            'End the animation
            .Rotation.BeginAnimation(AxisAngleRotation3D.AngleProperty, Nothing)

            'Keep the current rotation unless the animation is reset
            If reset = False Then .Rotation = rotation
        End With
    End Sub

    Private Function RandomComponent() As Double
        ' Centres NextDouble's [0, 1) range on zero.
        Return Random.NextDouble() - 0.5
    End Function

End Class
