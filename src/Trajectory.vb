' Models one flight of the ball as a WPF storyboard of three kinematic animations, one per axis,
' each driven by the table's gravity for the ball's side and one component of an initial
' impulsion. The shared factories differ in how they find that impulsion. FromMinHeightAtNet
' solves for the flight time that crosses the net at a required height, FromDuration takes the
' time as given, FromHorizontalSpeed turns a speed into a time, and FromImpulsion keeps a known
' impulsion and predicts where it lands. Begin plays the storyboard on the presentation element
' and raises Completed when it ends, or at once for a non-positive duration, while destroying the
' ball cancels it silently.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

Public Class Trajectory

    Private Sub New(speedRatio As Double, attacker As Player,
                    table As Table, ball As Ball,
                    origin As Point3D, target As Point3D,
                    impulsion As Vector3D, duration As TimeSpan,
                    heightAtNet As Double)

        Me.New(speedRatio, attacker, table, ball, origin, target,
               impulsion, duration)

        Me.HeightAtNet = heightAtNet

    End Sub

    Private Sub New(speedRatio As Double, attacker As Player,
                    table As Table, ball As Ball,
                    origin As Point3D, target As Point3D,
                    impulsion As Vector3D, duration As TimeSpan)

        Me.Attacker = attacker
        Me.Defender = table(attacker)

        Me.Table = table
        Me.Ball = ball

        Me.Impulsion = impulsion
        ' Side reads Ball.Side, so Ball must be assigned before this line and before the
        ' placeholders below are built.
        Me.Gravity = table.Gravity(Side)

        Me.TargetName = ball.RegisteredName

        Me.Origin = New Placeholder(table, origin, Side)
        Me.Target = New Placeholder(table, target, Side)

        Me.Storyboard.SpeedRatio = speedRatio
        ' With FillBehavior.Stop the animated offsets stop applying when the storyboard ends
        ' instead of holding their final values.
        Me.Storyboard.FillBehavior = FillBehavior.Stop
        ' Must be set before CreateAnimation, which gives each animation the storyboard's Duration.
        Me.Storyboard.Duration = duration

        ' Each axis moves independently, accelerated by that axis's gravity component from a
        ' starting speed given by the matching impulsion component.
        Me.XAnimation = CreateAnimation(
            Gravity.Vector.X, impulsion.X,
            TranslateTransform3D.OffsetXProperty
        )

        Me.YAnimation = CreateAnimation(
            Gravity.Vector.Y, impulsion.Y,
            TranslateTransform3D.OffsetYProperty
        )

        Me.ZAnimation = CreateAnimation(
            Gravity.Vector.Z, impulsion.Z,
            TranslateTransform3D.OffsetZProperty
        )

    End Sub

    ''' <summary>
    ''' Every animation targets the ball's registered name, which the storyboard resolves in the
    ''' name scope of the element given to Begin.
    ''' </summary>
    Private Function CreateAnimation(
        acceleration As Double, initialSpeed As Double, dp As DependencyProperty
    ) As KinematicAnimation

        Dim animation As New KinematicAnimation(acceleration,
                                                initialSpeed,
                                                Storyboard.Duration)

        Storyboard.SetTargetName(animation, TargetName)
        Storyboard.SetTargetProperty(animation, New PropertyPath(dp))
        Storyboard.Children.Add(animation)

        Return animation

    End Function

    ''' <summary>
    ''' Compares the angular positions of origin and target, each taken as a vector from the
    ''' coordinate origin.
    ''' </summary>
    Public ReadOnly Property Direction As SweepDirection
        Get

            Dim originAngle = Angle.FromVector(CType(Origin.Location, Vector3D))
            Dim targetAngle = Angle.FromVector(CType(Target.Location, Vector3D))

            Return Angle.GetDirection(originAngle, targetAngle)

        End Get
    End Property

    Public Storyboard As New Storyboard
    Public Event Completed As EventHandler

    Public Origin As Collision, Target As Collision
    Public Attacker As Player, Defender As Player
    Private XAnimation As KinematicAnimation,
            YAnimation As KinematicAnimation,
            ZAnimation As KinematicAnimation

    Public Table As Table,
           Ball As Ball,
           Impulsion As Vector3D

    Public Gravity As Gravity
    Public TargetName As String

    ''' <summary>
    ''' Filled only through the nine-argument constructor, so trajectories from FromMinHeightAtNet,
    ''' FromDuration and FromHorizontalSpeed carry it, while FromImpulsion leaves it Nothing.
    ''' </summary>
    Public HeightAtNet? As Double
    ''' <summary>
    ''' Three times the net width; MinimumDuration, 25 ms, serves FromMinHeightAtNet as the
    ''' reference flight time when raising the net height.
    ''' </summary>
    Public Shared ReadOnly Property MinHeightAtNet As Double
        Get
            Return 3 * Table.NetSize.Width
        End Get
    End Property

    Public Shared ReadOnly Property MinimumDuration As TimeSpan
        Get
            Return TimeSpan.FromMilliseconds(25)
        End Get
    End Property

    Public ReadOnly Property Side As PlaySide
        Get
            Return Ball.Side
        End Get
    End Property

    Public ReadOnly Property Game As Game
        Get
            Return Ball.Game
        End Get
    End Property

    Public ReadOnly Property DefenderDistance As Double
        Get

            Dim defenderToTarget = Defender.Emplacement.Location - Target.Location
            Return Defender.Project(defenderToTarget).To2D.Length

        End Get
    End Property

    Public ReadOnly Property Speed As Double
        Get
            Return GetSpeed(Impulsion)
        End Get
    End Property

    ''' <summary>
    ''' Adds the storyboard's own Duration to the origin time; SpeedRatio is not applied here.
    ''' </summary>
    Public ReadOnly Property Completion As DateTime
        Get
            Return Origin.Time + Storyboard.Duration.TimeSpan
        End Get
    End Property

    Public ReadOnly Property FinalSpeed As Vector3D
        Get
            Return PredictSpeed(Storyboard.Duration.TimeSpan)
        End Get
    End Property

    Public ReadOnly Property TotalOffset As Vector3D
        Get
            Return Target.Location - Origin.Location
        End Get
    End Property

    Public ReadOnly Property Duration As TimeSpan
        Get
            Return Storyboard.Duration.TimeSpan
        End Get
    End Property

    Public ReadOnly Property HorizontalSpeed As Double
        Get
            Return Table.Project(Impulsion).To2D.Length
        End Get
    End Property

    ''' <summary>
    ''' Uses this trajectory's animations over its full duration, but from any given origin.
    ''' </summary>
    Public Function PredictLocation(origin As Point3D) As Point3D
        Return PredictLocation(origin, Storyboard.Duration.TimeSpan)
    End Function

    Public Function PredictLocation(origin As Point3D, delay As TimeSpan) As Point3D

        Dim x = XAnimation.PredictValue(origin.X, delay)
        Dim y = YAnimation.PredictValue(origin.Y, delay)
        Dim z = ZAnimation.PredictValue(origin.Z, delay)

        Return New Point3D(x, y, z)

    End Function

    ''' <summary>
    ''' Same per-axis motion as the instance overload, computed without animations so FromImpulsion
    ''' can find a target before any Trajectory exists.
    ''' </summary>
    Public Shared Function PredictLocation(
        origin As Point3D, delay As TimeSpan, gravity As Gravity, impulsion As Vector3D
    ) As Point3D

        Dim x As Double = KinematicAnimation.PredictValue(gravity.Vector.X,
                                                          impulsion.X,
                                                          origin.X,
                                                          delay)

        Dim y As Double = KinematicAnimation.PredictValue(gravity.Vector.Y,
                                                          impulsion.Y,
                                                          origin.Y,
                                                          delay)

        Dim z As Double = KinematicAnimation.PredictValue(gravity.Vector.Z,
                                                          impulsion.Z,
                                                          origin.Z,
                                                          delay)

        Return New Point3D(x, y, z)

    End Function

    Public Function PredictSpeed(delay As TimeSpan) As Vector3D

        Dim x = XAnimation.PredictSpeed(delay)
        Dim y = YAnimation.PredictSpeed(delay)
        Dim z = ZAnimation.PredictSpeed(delay)

        Return New Vector3D(x, y, z)

    End Function

    ''' <summary>
    ''' Vertex time of k·t² + a·t, where a is the impulsion projected by the gravity and k the
    ''' gravity scalar; e.g. a = 4 and k = -5 give 0.4 s.
    ''' </summary>
    Public Shared Function GetMaximum(gravity As Gravity,
                                      impulsion As Vector3D) As TimeSpan

        Dim a As Double = gravity.Project(impulsion)
        Dim k As Double = gravity.Scalar

        Return TimeSpan.FromSeconds(-a / (2 * k))

    End Function

    Public Shared Function FromMinHeightAtNet(
        speedRatio As Double, attacker As Player,
        table As Table, ball As Ball,
        origin As Point3D, target As Point3D
    ) As Trajectory

        Return FromMinHeightAtNet(speedRatio, attacker, table, ball,
                                  origin, target, MinHeightAtNet)

    End Function

    Public Shared Function FromMinHeightAtNet(
        speedRatio As Double, attacker As Player,
        table As Table, ball As Ball,
        origin As Point3D, target As Point3D,
        minHeightAtNet As Double
    ) As Trajectory

        Dim originHeight = table.GetHeight(origin, ball.Side)
        Dim targetHeight = table.GetHeight(target, ball.Side)

        ' d serves as the horizontal distance to the net and v as the whole horizontal distance,
        ' so with constant horizontal speed the ball passes the net at the fraction d/v of the
        ' flight.
        Dim blockDistance = table.GetNetDistance(target - origin, origin)
        Dim horizontalDistance = table.Project(target - origin).To2D.Length
        Dim a = table.Gravity(ball.Side).Scalar

        Dim minHit As Double = Trajectory.MinimumDuration.TotalSeconds
        Dim a0 = originHeight, d = blockDistance,
            v = horizontalDistance, h = targetHeight

        'When time approaches tmin, we:
        '- Check that the trajectory passes high enough at net
        '- Expect the descent phase short enough to reach a "good" speed at impact
        'When time approaches infinity, speed and descent time also do.
        'As such, speed has a minimum, which is the result of these conditions

        Dim hmin = Math.Max(minHeightAtNet,
                            (a * minHit ^ 2 * d * (d - v) / v - a0 * (d - v) + d * h) / v)
        ' The net height of the trajectory is a·t²·d(d−v)/v² + (h·d + a0(v−d))/v. So hmin is the
        ' larger of the requested height and the height a MinimumDuration flight would have, and
        ' time is solved so the ball passes the net exactly at hmin. E.g. a0 = 1, h = 0, d = 1, v
        ' = 2, a = -5 and a requested 1.5 give hmin = 1.5 and time = √(4/5) ≈ 0.89 s.
        Dim time = Math.Sqrt((a0 * (d - v) - d * h + v * hmin) * v / (a * d * (d - v)))

        Dim horizontalRatio As Vector = table.Project(target - origin).To2D
        ' Chosen so that the height a·t² + Side·verticalSpeed·t + a0 equals h at time, as
        ' FromDuration also does; with Side 1 and the numbers above it gives 3/0.894 ≈ 3.35.
        Dim verticalSpeed As Double = -ball.Side * (a * time ^ 2 - h + a0) / time
        Dim horizontalSpeed As Double = horizontalDistance / time

        Dim unitRatio As Vector = horizontalRatio
        unitRatio.Normalize()
        Dim horizontalVector = horizontalSpeed * unitRatio
        Dim impulsion As Vector3D = table.Reverse(New Vector3D(horizontalVector.X, horizontalVector.Y, verticalSpeed))

        Return New Trajectory(speedRatio, attacker,
                              table, ball,
                              origin, target,
                              impulsion, TimeSpan.FromSeconds(time), hmin)

    End Function

    Public Shared Function FromHorizontalSpeed(
        speedRatio As Double, attacker As Player,
        table As Table, ball As Ball,
        origin As Point3D, target As Point3D,
        horizontalSpeed As Double, overNet As Boolean
    ) As Trajectory

        Dim duration As TimeSpan

        Dim horizontalDistance = table.Project(target - origin).To2D.Length
        ' E.g. 2 units of horizontal distance at speed 4 give a 0.5 s flight.
        duration = TimeSpan.FromSeconds(horizontalDistance / horizontalSpeed)

        Return FromDuration(speedRatio, attacker,
                            table, ball,
                            origin, target,
                            duration)

    End Function

    Public Shared Function FromDuration(
        speedRatio As Double, attacker As Player,
        table As Table, ball As Ball,
        origin As Point3D, target As Point3D,
        duration As TimeSpan
    ) As Trajectory

        Dim originHeight = table.GetHeight(origin, ball.Side)
        Dim targetHeight = table.GetHeight(target, ball.Side)

        Dim blockDistance = table.GetNetDistance(target - origin, origin)

        Dim horizontalRatio As Vector = table.Project(target - origin).To2D()
        Dim horizontalDistance As Double = horizontalRatio.Length()
        Dim ratioAtNet = blockDistance / horizontalDistance

        Dim a = table.Gravity(ball.Side).Scalar

        'Use known height and duration to find impulsion
        Dim a0 = originHeight, ha = targetHeight,
            t = duration.TotalSeconds()
        ' Solves a·t² + Side·verticalSpeed·t + a0 = ha for the vertical speed; e.g. a = -5, a0 =
        ' 1, ha = 0, t = 1 and Side 1 give 4.
        Dim verticalSpeed As Double = -ball.Side * (a * t ^ 2 - ha + a0) / t

        Dim horizontalSpeed As Double = horizontalDistance / t
        horizontalRatio.Normalize()
        Dim horizontalVector = horizontalSpeed * horizontalRatio

        Dim impulsion As Vector3D = table.Reverse(New Vector3D(horizontalVector.X, horizontalVector.Y, verticalSpeed))

        'Deduce height at net
        Dim blockTime = t * ratioAtNet
        ' Same height formula evaluated at the net's share of the flight; with the numbers above
        ' and ratioAtNet 0.5 it gives -1.25 + 2 + 1 = 1.75.
        Dim originAboveBlock As Double = a * blockTime ^ 2 + ball.Side * verticalSpeed * blockTime + a0

        Return New Trajectory(speedRatio, attacker,
                              table, ball,
                              origin, target,
                              impulsion, duration, originAboveBlock)

    End Function

    Public Shared Function FromImpulsion(
        speedRatio As Double, attacker As Player,
        table As Table, ball As Ball,
        origin As Point3D, impulsion As Vector3D, duration As TimeSpan
    ) As Trajectory

        ' The landing point is predicted from the impulsion rather than given, and HeightAtNet
        ' stays Nothing.
        Dim target As Point3D = PredictLocation(origin, duration,
                                                table.Gravity(ball.Side),
                                                impulsion)

        Return New Trajectory(speedRatio, attacker, table, ball,
                              origin, target, impulsion, duration)

    End Function

    Public Sub Begin()

        ' Snaps the ball to the origin only when the origin records a previous location.
        If Origin.PreviousLocation.HasValue Then
            Ball.Location = Origin.Location
        End If

        If Duration > TimeSpan.Zero Then

            AddHandler Ball.Destroyed, AddressOf Cancel
            AddHandler Storyboard.Completed, AddressOf NotifyCompleted
            ' Begun as controllable so that StopMonitor's Storyboard.Remove on the same element
            ' can stop it.
            Storyboard.Begin(Game.Presentation.Element, True)

        Else
            ' A zero or negative duration completes synchronously inside Begin, so Completed
            ' handlers must be attached before calling it.
            NotifyCompleted()
        End If

    End Sub

    ''' <summary>
    ''' Destroying the ball tears the animation down without raising Completed or setting
    ''' IsCompleted.
    ''' </summary>
    Private Sub Cancel(sender As Object, e As EventArgs)

        StopMonitor()

    End Sub

    Private Sub StopMonitor()
        ' Both handlers are detached together, so after either completion or cancellation the
        ' other no longer reaches this trajectory.
        RemoveHandler Ball.Destroyed, AddressOf Cancel
        RemoveHandler Storyboard.Completed, AddressOf NotifyCompleted
        Storyboard.Remove(Game.Presentation.Element)
    End Sub

    Private Sub NotifyCompleted(sender As Object, e As EventArgs)
        StopMonitor()
        NotifyCompleted()
    End Sub

    Private Sub NotifyCompleted()
        ' Set before raising, so Completed handlers already see the trajectory as completed.
        IsCompleted = True
        RaiseEvent Completed(Me, EventArgs.Empty)
    End Sub

    Public IsCompleted As Boolean

    ''' <summary>
    ''' Length of the whole impulsion in the table's projection, vertical part included, unlike
    ''' HorizontalSpeed, which keeps only the table-plane part.
    ''' </summary>
    Protected Function GetSpeed(impulsion As Vector3D) As Double
        Return Table.Project(impulsion).Length
    End Function

End Class
