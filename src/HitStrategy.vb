' Plans the defender's reply to a hit as a bounce followed by a return hit. The ball's path,
' projected into the defender's frame, is intersected with a circle of the defender's far reach,
' and the times to reach its nearer and farther crossings are averaged into the bounce duration.
' The bounce then follows the previous hit's reflexion vector for that long. The return hit flies
' from the bounce's target to a point chosen by the overridable ChooseTarget, which by default
' asks the table for a random target on the defender's side, and clears the net at no less than
' MinHeightAtNet.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class HitStrategy

    Private Shared Random As New Random()

    Public Const MaxDifficulty As Double = 1.0R

#Region "Target decision"

    Public Overridable Function CreateBounceAndHit(
        speedRatio As Double,
        previous As Hit,
        table As Table
    ) As BounceAndHit

        Dim frontCatch = Me.GetLimitInterception(previous, InterceptionPoint.Front)
        Dim backCatch = Me.GetLimitInterception(previous, InterceptionPoint.Back)
        Dim ball = previous.Ball
        Dim defenderPlayer As Player = table(previous.Effect.Defender)
        Dim bounceTarget As Point3D = Me.ChooseTarget(ball, table, defenderPlayer.GetSide(table), ball.Side)

        ' Bounce duration is the mean of the front and back interception times, e.g. 0.2 s and 0.4
        ' s give 0.3 s. When the ball's line misses the defender's reach there are none, and no
        ' bounce and hit are planned.
        If Not (frontCatch.HasValue And backCatch.HasValue) Then Return Nothing
        Dim bounceDuration As TimeSpan = Extensions.Multiply(frontCatch.Value + backCatch.Value, 0.5R)

        Return Me.CreateBounceAndHit(speedRatio, previous, table, bounceDuration, bounceTarget)

    End Function

    ''' <summary>
    ''' The bounce is built with the previous attacker and the return hit with the previous defender
    ''' as attacker, so the roles swap for the next exchange.
    ''' </summary>
    Private Function CreateBounceAndHit(
        speedRatio As Double,
        previous As Hit,
        table As Table,
        bounceDuration As TimeSpan,
        hitTarget As Point3D
    ) As BounceAndHit

        Dim ball = previous.Ball
        Dim reflexion = previous.Reflexion
        Dim bounceTrajectory = Trajectory.FromImpulsion(speedRatio,
                                                        previous.Effect.Attacker,
                                                        previous.Table,
                                                        ball,
                                                        previous.Effect.Target.Location,
                                                        reflexion,
                                                        bounceDuration)

        Dim bounce As New Bounce(bounceTrajectory, previous)

        Dim bounceTarget = bounce.Effect.Target.Location

        Dim hitTrajectory = Trajectory.FromMinHeightAtNet(speedRatio,
                                                          previous.Effect.Defender,
                                                          table,
                                                          ball,
                                                          bounceTarget,
                                                          hitTarget)

        Dim hit As New Hit(hitTrajectory, bounce)

        Return New BounceAndHit(bounce, hit)

    End Function

    Protected Function GetLimitInterception(
       previous As Hit, point As InterceptionPoint
    ) As TimeSpan?

        Dim defender = previous.Effect.Defender
        Dim speed = previous.Effect.Speed
        Dim defenderOrigin = previous.Project(CType(defender.Emplacement.Location, Vector3D))
        Dim reach = defender.Body.FarReach

        Dim ballTargetAtDefenderRef As Point = CType(previous.Project(CType(previous.Effect.Target.Location, Vector3D)) - defenderOrigin, Point)

        Dim p0 = ballTargetAtDefenderRef
        Dim p1 = ballTargetAtDefenderRef + previous.Project(previous.Reflexion)

        Dim x0 = p0.X
        Dim y0 = p0.Y

        Dim x1 = p1.X
        Dim y1 = p1.Y

        Dim dx = x1 - x0
        Dim dy = y1 - y0

        Dim d As Double = Math.Sqrt((dx ^ 2) + (dy ^ 2))
        Dim crossProduct As Double = x0 * y1 - x1 * y0

        ' Line–circle test with the circle centred on the defender: a negative value means the
        ' path passes farther than reach away and no time is returned; zero means it grazes the
        ' circle and both crossings coincide.
        Dim discriminant As Double = reach ^ 2 * d ^ 2 - crossProduct ^ 2

        If discriminant >= 0 Then

            Dim minDistance As Double = Double.MaxValue
            Dim maxDistance As Double = Double.MinValue

            For Each sign In {-1, +1}

                ' Both crossing points of the line through p0 and p1; e.g. p0 = (0, -2), a
                ' reflexion projecting to (0, 1) and reach 1 give d = 1, cross product 0,
                ' discriminant 1 and crossings (0, -1) and (0, 1), at distances 1 and 3 from p0.
                Dim collisionX = (crossProduct * dy + sign * Math.Sign(dy) * dx * Math.Sqrt(discriminant)) / d ^ 2
                Dim collisionY = (-crossProduct * dx + sign * Math.Abs(dy) * Math.Sqrt(discriminant)) / d ^ 2

                Dim collision As New Vector(collisionX - x0, collisionY - y0)
                Dim distance As Double = collision.Length()

                minDistance = Math.Min(minDistance, distance)
                maxDistance = Math.Max(maxDistance, distance)

            Next

            Dim distancePoint As Double

            Select Case point
                Case InterceptionPoint.Front
                    distancePoint = minDistance
                Case Else
                    distancePoint = maxDistance
            End Select

            ' Distance becomes time at the previous hit's speed, so with speed 5 the example above
            ' gives 0.2 s for Front and 0.6 s for Back.
            Return TimeSpan.FromSeconds(distancePoint / speed)

        Else

            Return Nothing

        End If

    End Function

    Protected Overridable Function ChooseTarget(
        ball As Ball,
        table As Table,
        tableSide As TableSide,
        playSide As PlaySide
    ) As Point3D

        Return table.RandomTarget(ball, tableSide)

    End Function

#End Region

End Class
