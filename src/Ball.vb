' Provides an angle value type, a WPF animation for it, and an abstract ball. Angle stores radians
' and offers conversions from degrees and from 2D and 3D vectors, arithmetic and comparison
' operators, normalization to [0, 2π), and sweep helpers that pick a rotation direction and a
' signed offset. AngleAnimation moves an Angle linearly toward a target. A Ball's motion is a
' chain of trajectories: Hit starts one, its completion raises Bouncing so listeners can supply a
' bounce, and the bounce's completion raises Lost or ReachedPlayer. Position, game and disposition
' all come from the assigned BallReferential, whose Destroyed and Moved events the ball follows
' while it is assigned.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Public Structure Angle
  Public Shared Function FromRadians(ByVal radians As Double) As Angle
    Return New Angle(radians)
  End Function
  Public Shared Function FromDegrees(ByVal degrees As Double) As Angle
    ' Converts to radians, so 90 degrees becomes π/2.
    Return New Angle(degrees / 180 * Math.PI)
  End Function
  Public Shared Function FromVector(ByVal vector As Vector) As Angle
    Return New Angle(Math.Atan2(vector.Y, vector.X))
  End Function
#Region "Vector3D"
  Public Shared Function FromVector(ByVal vector As Vector3D) As Angle
    Return GetYaw(vector)
  End Function
  Public Shared Function GetYaw(ByVal vector As Vector3D) As Angle
    Return FromVector(vector.To2D)
  End Function
  Public Shared Function GetPitch(ByVal vector As Vector3D) As Angle
    ' The horizontal part is the length of the 2D conversion and the vertical part is -Z, so a
    ' vector pointing toward negative Z gives a positive pitch.
    Return FromVector(New Vector(vector.To2D.Length, -vector.Z))
  End Function
  Public Shared Function GetRoll(ByVal vector1 As Vector3D, ByVal vector2 As Vector3D, _
      ByVal normal As Vector3D) As Angle
    ' Both vectors are first flattened onto the plane perpendicular to normal, which gives an
    ' unsigned angle of 0 to 180 degrees.
    Dim rollAngle As Angle = Between(GetProjectionOnPlane(vector1, normal), GetProjectionOnPlane(vector2, normal))
    Dim sign As Integer = 1
    ' The cross product's side of the plane gives the turn direction: if it points against normal,
    ' the roll is negative.
    If Vector3D.DotProduct(Vector3D.CrossProduct(vector1, vector2), normal) < 0 Then sign *= -1
    Return sign * rollAngle
  End Function
  Public Shared Function GetSign(ByVal projected As Vector3D, ByVal reference As Vector3D, _
     ByVal normal As Vector3D) As Integer
  End Function

  Public Shared Function GetProjectionInDirection(ByVal projected As Vector3D, ByVal direction As Vector3D) _
     As Vector3D
    ' Dividing by LengthSquared means direction need not be a unit vector: projecting (2,3,0) on
    ' (0,2,0) gives 6/4·(0,2,0) = (0,3,0).
    Return Vector3D.DotProduct(projected, direction) / direction.LengthSquared * direction
  End Function
  Public Shared Function GetProjectionOnPlane(ByVal projected As Vector3D, ByVal normal As Vector3D) _
     As Vector3D
    ' Subtracting the component along normal leaves only the part lying in the plane.
    Return projected - GetProjectionInDirection(projected, normal)
  End Function
  Public Shared Function Between(ByVal vector1 As Vector3D, ByVal vector2 As Vector3D) As Angle
    ' Vector3D.AngleBetween reports degrees, hence FromDegrees. If either vector has zero length,
    ' no Return runs and the structure's default value, zero radians, comes back.
    If vector1.Length > 0 And vector2.Length > 0 Then Return FromDegrees(Vector3D.AngleBetween(vector1, vector2))
  End Function
#End Region
#Region "One direction"
  Public Shared ReadOnly Property Zero() As Angle
    Get
      Return New Angle(0)
    End Get
  End Property
  Public Shared ReadOnly Property PI() As Angle
    Get
      Return Angle.FromRadians(Math.PI)
    End Get
  End Property
  Public ReadOnly Property Degrees() As Double
    Get
      Return Radians / Math.PI * 180
    End Get
  End Property
#End Region
#Region "Dual direction"
  Private Sub New(ByVal radians As Double)
    ' All constructors and operators pass through here, so any computation that yields NaN, such
    ' as 0/0 in a division operator, throws instead of producing an Angle.
    If Double.IsNaN(radians) Then Throw New ApplicationException("Invalid angle.")
    Me.Radians = radians
  End Sub

  Public ReadOnly Radians As Double
  Public ReadOnly Property Normal() As Angle
    Get
      ' Modulo
      Dim normalRadians As Double = Radians Mod (2 * Math.PI)
      ' VB's Mod keeps the sign of the dividend, so -π/2 Mod 2π stays -π/2; adding 2π maps it to
      ' 3π/2, which keeps the result in [0, 2π).
      If normalRadians < 0 Then normalRadians += 2 * Math.PI
      Return New Angle(normalRadians)
    End Get
  End Property
#End Region
  Public Function ToQuaternion(ByVal axis As Vector3D) As Quaternion
    ' The WPF Quaternion constructor takes its angle in degrees, not radians.
    Return New Quaternion(axis, Degrees)
  End Function
  Public Function ToVector(ByVal length As Double) As Vector
    Dim vector As Vector
    vector.X = length * Cos()
    vector.Y = length * Sin()
    Return vector
  End Function
  Public Shared Operator +(ByVal left As Angle, ByVal right As Angle) As Angle
    Return Angle.FromRadians(left.Radians + right.Radians)
  End Operator
  Public Shared Operator -(ByVal left As Angle, ByVal right As Angle) As Angle
    Return Angle.FromRadians(left.Radians - right.Radians)
  End Operator
  Public Shared Operator *(ByVal angle As Angle, ByVal factor As Double) As Angle
    Return Angle.FromRadians(angle.Radians * factor)
  End Operator
  Public Shared Operator *(ByVal factor As Double, ByVal angle As Angle) As Angle
    Return angle * factor
  End Operator
  Public Shared Operator /(ByVal angle As Angle, ByVal divisor As Double) As Angle
    Return Angle.FromRadians(angle.Radians / divisor)
  End Operator
  Public Shared Operator /(ByVal angle As Angle, ByVal divisor As Angle) As Double
    Return angle.Radians / divisor.Radians
  End Operator
  Public Shared Operator <(ByVal left As Angle, ByVal right As Angle) As Boolean
    Return left.Radians < right.Radians
  End Operator
  Public Shared Operator >(ByVal left As Angle, ByVal right As Angle) As Boolean
    Return left.Radians > right.Radians
  End Operator
  Public Shared Operator =(ByVal left As Angle, ByVal right As Angle) As Boolean
    Return left.Radians = right.Radians
  End Operator
  Public Shared Operator <>(ByVal left As Angle, ByVal right As Angle) As Boolean
    Return left.Radians <> right.Radians
  End Operator
  Public Shared Operator -(ByVal angle As Angle) As Angle
    Return Angle.FromRadians(-angle.Radians)
  End Operator
  Public Function Sin() As Double
    Return Math.Sin(Radians)
  End Function
  Public Function Cos() As Double
    Return Math.Cos(Radians)
  End Function
  Public Function Tan() As Double
    Return Math.Tan(Radians)
  End Function
  Public Shared Function Atan(ByVal d As Double) As Angle
    Return Angle.FromRadians(Math.Atan(d))
  End Function
  Public Overrides Function ToString() As String
    Return Degrees.ToString("F2") & "°"
  End Function
  Public Function ToSetting() As Double
    ' Maps to (-180, 180]: for example 270 degrees normalizes to 270 and becomes -90, while
    ' exactly 180 stays 180.
    Dim setting As Double = Normal.Degrees
    If setting > 180 Then setting -= 360
    Return setting
  End Function

#Region "Sweep"
  Public Function ToAcute() As Angle
    If Me < Angle.Zero Then Return Me + 2 * Angle.PI Else Return Me - 2 * Angle.PI
  End Function
  Public Shared Function GetDirection(ByVal origin As Angle, ByVal target As Angle) As SweepDirection
    Dim direction As SweepDirection
    ' Compares normalized values so the shorter way round is chosen. Example: origin 350°, target
    ' 10° falls to the Else branch, the gap 340° is not under 180°, so the result is
    ' Counterclockwise, crossing 0°.
    If target.Normal > origin.Normal Then
      If target.Normal - origin.Normal < Angle.PI Then direction = SweepDirection.Counterclockwise Else _
        direction = SweepDirection.Clockwise
    Else
      If origin.Normal - target.Normal < Angle.PI Then direction = SweepDirection.Clockwise Else _
        direction = SweepDirection.Counterclockwise
    End If
    Return direction
  End Function
  Public Shared Function GetOffset(ByVal origin As Angle, ByVal target As Angle, ByVal direction As SweepDirection) As Angle
    Dim offset As Angle
    ' Counterclockwise offsets are positive and clockwise offsets are negative. Example: origin
    ' 350°, target 10°, counterclockwise gives 360 - (350 - 10) = 20°. Any direction value other
    ' than these two leaves offset at zero.
    Select Case direction
      Case SweepDirection.Counterclockwise
        If target.Normal < origin.Normal Then
          offset = 2 * Angle.PI - (origin.Normal - target.Normal)
        Else
          offset = target.Normal - origin.Normal
        End If
      Case SweepDirection.Clockwise
        If target.Normal > origin.Normal Then
          offset = -(2 * Angle.PI - (target.Normal - origin.Normal))
        Else
          offset = -(origin.Normal - target.Normal)
        End If
    End Select
    Return offset
  End Function
#End Region
End Structure
Public Class AngleAnimation : Inherits AnimationTimeline
  Public Sub New(ByVal toValue As Angle, ByVal duration As Duration)
    [To] = toValue
    Me.Duration = duration
  End Sub
  Public [To] As Angle
  Protected Overrides Function CreateInstanceCore() As Freezable
    ' Freezable cloning goes through this method, so To and Duration must be copied here or clones
    ' would lose them.
    Return New AngleAnimation([To], Duration)
  End Function
  Public Overrides ReadOnly Property TargetPropertyType() As Type
    Get
      ' Return the type of object we expect to be animating.
      Return GetType(Angle)
    End Get
  End Property
  Public Overrides Function GetCurrentValue(ByVal defaultOriginValue As Object, _
      ByVal defaultDestinationValue As Object, ByVal animationClock As AnimationClock) As Object
    Dim origin As Angle = CType(defaultOriginValue, Angle)
    ' Linear interpolation on raw radians, with no normalization: origin 0, To 90° and progress
    ' 0.5 give 45°. defaultDestinationValue is ignored, so the target is always To.
    Return origin + ([To] - origin) * animationClock.CurrentProgress.Value
  End Function
End Class
Public MustInherit Class Ball : Inherits Followable
  ''' <summary>
  ''' Shared by every Ball instance, so IDs run 0, 1, 2 … in construction order across the program;
  ''' RegisteredName relies on them to build distinct names.
  ''' </summary>
  Private Shared Counter As Integer
  Public ReadOnly ID As Integer
  Public Sub New(ByVal side As PlaySide)
    MyBase.New(side)
    ID = Counter
    Counter += 1
  End Sub
#Region "Hit"
  Public Event Bouncing As EventHandler(Of InterceptEventArgs)
  Public Event ReachedPlayer As EventHandler
  Public Event Destroyed As EventHandler
  Public Event Lost As EventHandler
  Public Const Radius As Double = 0.05
  Public Overrides ReadOnly Property Odds() As Odds
    Get
      Return Odds.VeryHigh
    End Get
  End Property
  Public Overrides ReadOnly Property Direction() As SweepDirection
    Get
      Return Trajectory.Direction
    End Get
  End Property
  Public Trajectory As Trajectory
  Public Sub Hit(ByVal hit As Hit)
    ' If the ball has already been destroyed, it can't be hit
    If IsDestroyed Then Exit Sub
    ' The handler is attached before Begin so a trajectory that completes immediately still
    ' triggers the bounce.
    AddHandler hit.Effect.Completed, AddressOf Bounce
    SetAndBeginTrajectory(hit.Effect)
  End Sub
  Private Sub Bounce(ByVal sender As Object, ByVal e As EventArgs)
    Bounce(CType(sender, Trajectory))
  End Sub
  Private Sub Bounce(ByVal trajectory As Trajectory)
    ' Each completion handler unhooks itself so a reused trajectory cannot fire it twice.
    RemoveHandler trajectory.Completed, AddressOf Bounce
    ' The ball may have been destroyed while waiting for this moment
    If IsDestroyed Then Exit Sub
    Dim bounceArgs As New InterceptEventArgs(CType(trajectory.Origin, Hit))
    ' Listeners fill in bounceArgs. Leaving Bounce empty simply stops the ball. A Bounce without a
    ' Hit ends in Lost, and a Bounce with a Hit ends in ReachedPlayer.
    RaiseEvent Bouncing(Me, bounceArgs)
    If bounceArgs.Bounce Is Nothing Then Exit Sub
    If bounceArgs.Hit Is Nothing Then
      AddHandler bounceArgs.Bounce.Effect.Completed, AddressOf NotifyLost
    Else
      AddHandler bounceArgs.Bounce.Effect.Completed, AddressOf NotifyReachedPlayer
    End If
    SetAndBeginTrajectory(bounceArgs.Bounce.Effect)
  End Sub
  Private Sub SetAndBeginTrajectory(ByVal trajectory As Trajectory)
    Me.Trajectory = trajectory
    trajectory.Begin()
  End Sub
#End Region
#Region "Lost or reached"
  Private Sub NotifyReachedPlayer(ByVal sender As Object, ByVal e As EventArgs)
    NotifyReachedPlayer(CType(sender, Trajectory))
  End Sub
  Private Sub NotifyReachedPlayer(ByVal trajectory As Trajectory)
    RemoveHandler trajectory.Completed, AddressOf NotifyReachedPlayer
    RaiseEvent ReachedPlayer(Me, EventArgs.Empty)
  End Sub
  Public Sub Destroy()
    ' No need to destroy the referential more than once
    If Not Referential.IsDestroyed Then Referential.Destroy(True)
    IsDestroyed = True
    RaiseEvent Destroyed(Me, EventArgs.Empty)
  End Sub
  Public IsDestroyed As Boolean
  Private Sub NotifyLost(ByVal sender As Object, ByVal e As EventArgs)
    NotifyLost(CType(sender, Trajectory))
  End Sub
  Private Sub NotifyLost(ByVal trajectory As Trajectory)
    RemoveHandler trajectory.Completed, AddressOf NotifyLost
    RaiseEvent Lost(Me, EventArgs.Empty)
  End Sub
#End Region
#Region "Referential"
  Private _Referential As BallReferential
  Public Property Referential() As BallReferential
    Get
      Return _Referential
    End Get
    Set(ByVal value As BallReferential)
      ' Handlers on the old referential are removed before swapping so that referential's Moved
      ' and Destroyed events no longer reach this ball.
      If Me.Referential IsNot Nothing Then StopMonitor(Me.Referential)
      _Referential = value
      If Me.Referential IsNot Nothing Then StartMonitor(Me.Referential)
    End Set
  End Property
  Public ReadOnly Property Parent() As PolyhedronBall
    Get
      Dim parentBall As PolyhedronBall
      ' Returns Nothing when the referential's parent is not a BallReferential, for example a
      ' top-level container.
      If TypeOf Me.Referential.Parent Is BallReferential Then parentBall = CType(CType(Me.Referential.Parent, BallReferential).Ball, PolyhedronBall)
      Return parentBall
    End Get
  End Property
  Public ReadOnly Property Disposition() As Disposition
    Get
      Return Referential.Disposition
    End Get
  End Property
  Public Overrides ReadOnly Property Game() As Game
    Get
      Return Referential.Game
    End Get
  End Property
  Public Overrides ReadOnly Property Level() As Integer
    Get
      Return ParentReferential.Level
    End Get
  End Property
#End Region
#Region "Followable"
  Public ReadOnly Property RegisteredName() As String
    Get
      Return "Ball" & ID
    End Get
  End Property
  Public ReadOnly Property Diameter() As Double
    Get
      Return Radius * 2
    End Get
  End Property
  Public ReadOnly Property Size() As Size3D
    Get
      Return New Size3D(Diameter, Diameter, Diameter)
    End Get
  End Property
  Public Overrides Property Location() As Point3D
    Get
      Return Referential.Location
    End Get
    Set(ByVal value As Point3D)
      Referential.Location = value
    End Set
  End Property
  Public Overrides ReadOnly Property ParentReferential() As Referential
    Get
      Return Referential.Parent
    End Get
  End Property
  Public Overrides Function GetPossibilitiesAfterFollow(ByVal behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
    Return behavior.GetPossibilitiesAfterBallFollow
  End Function
  Public Overrides Function GetFollowablesAfterZoom(ByVal disposition As RecursiveDisposition, ByVal side As PlaySide) _
    As IEnumerable(Of Followable)
    Return disposition.GetAllFollowables(side)
  End Function
#End Region
#Region "Monitor"
  Private Sub StartMonitor(ByVal referential As ShapeReferential)
    ' Once the referential is destroyed it unhooks itself, so the ball no longer receives its
    ' events.
    AddHandler referential.Destroyed, AddressOf StopMonitor
    AddHandler referential.Moved, AddressOf NotifyMoved
  End Sub
  Private Sub StopMonitor(ByVal referential As ShapeReferential)
    RemoveHandler referential.Destroyed, AddressOf StopMonitor
    RemoveHandler referential.Moved, AddressOf NotifyMoved
  End Sub
  Private Sub StopMonitor(ByVal sender As Object, ByVal e As EventArgs)
    StopMonitor(CType(sender, ShapeReferential))
  End Sub
#End Region
End Class
