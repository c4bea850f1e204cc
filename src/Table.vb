' A playing table with a gravity for each face, of which PlayableSides may be served. Points are
' built in the table's local frame, with x along the board signed by table side and y across it,
' then mapped to world space by the emplacement matrix. The table also mirrors velocities off a
' face, measures distance along a direction to its centre and heights above a face, and picks
' random sides.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class Table : Inherits Occupant
    Public Shared ExistingSides() As PlaySide = {PlaySide.Above, PlaySide.Under}
    Public PlayableSides As PlaySide()
    Public Shared BoardSize As New Size(1, 0.5), NetSize As New Size(0.1, 0.5)
    Private Shared Random As New Random
    ''' <summary>
    ''' A board width of 1 gives a range of 0.25 to 0.5 from the centre line, averaging 0.375.
    ''' </summary>
    Public Shared ReadOnly Property MinDistance As Double
        Get
            Return BoardSize.Width / 4
        End Get
    End Property
    Public Shared ReadOnly Property MaxDistance As Double
        Get
            Return BoardSize.Width / 2
        End Get
    End Property
    Public Shared ReadOnly Property AverageDistance As Double
        Get
            Return (MinDistance + MaxDistance) / 2
        End Get
    End Property
    Public Shadows ReadOnly Property Emplacement As TableEmplacement
        Get
            Return MyBase.Emplacement
        End Get
    End Property
    Public ReadOnly Property Players(side As TableSide) As Player
        Get
            Return Emplacement.GetPlayer(side).Occupant
        End Get
    End Property
    ''' <summary>
    ''' The opponent sits on the negated side, so a player on side 1 faces the one on side -1.
    ''' </summary>
    Default Public ReadOnly Property Opponents(player As Player) As Player
        Get
            Return Players(-player.GetSide(Me))
        End Get
    End Property
    ''' <summary>
    ''' x is drawn in [min, max) and signed by tableSide, while y spans ±0.25 across the board.
    ''' </summary>
    Public ReadOnly Property RandomTarget(ball As Ball, tableSide As TableSide, minDistance#, maxDistance#) As Point3D
        Get
            Return GetTarget(ball, RandomX(tableSide, minDistance, maxDistance), RandomY)
        End Get
    End Property
    Public ReadOnly Property RandomTarget(ball As Ball, tableSide As TableSide) As Point3D
        Get
            Return Me.RandomTarget(ball, tableSide, MinDistance, MaxDistance)
        End Get
    End Property
    Public ReadOnly Property MiddleTarget(ball As Ball, tableSide As TableSide) As Point3D
        Get
            Return GetTarget(ball, tableSide * AverageDistance, 0)
        End Get
    End Property
    ''' <summary>
    ''' Lifts the point by 0.05 times the ball's side along local Z before mapping it to world
    ''' space.
    ''' </summary>
    Public Function GetTarget(ball As Ball, x#, y#) As Point3D
        Dim z = ball.Side * 0.05
        Dim target = Emplacement.Matrix.Transform(New Point3D(x, y, z))
        Return target
    End Function
    Public ReadOnly Property RandomOriginLocation(ball As Ball, side As TableSide, height#) As Point3D
        Get
            Dim x = side * Game.Disposition.NetDistance
            Return Emplacement.Matrix.Transform(New Point3D(x, RandomY, height))
        End Get
    End Property
    Private ReadOnly Property RandomY As Double
        Get
            Return BoardSize.Height * (Random.NextDouble - 0.5)
        End Get
    End Property
    Private ReadOnly Property RandomX(side As TableSide, minDistance#, maxDistance#) As Double
        Get
            Return side * (minDistance + Random.NextDouble * (maxDistance - minDistance))
        End Get
    End Property
    Public Sub New(game As Game, emplacement As TableEmplacement, gravity As Dictionary(Of PlaySide, Gravity), playableSides As PlaySide())
        MyBase.New(game, emplacement, gravity)
        Me.PlayableSides = playableSides
        emplacement.Occupant = Me
    End Sub
    ''' <summary>
    ''' Mirrors the velocity across the face as v − 2(v·n)n, with n the face's up direction; for
    ''' example, (1, 0, −2) off up (0, 0, 1) gives (1, 0, 2).
    ''' </summary>
    Public Function GetReflexion(vector As Vector3D, side As PlaySide) As Vector3D
        Return vector - (2 * Vector3D.DotProduct(vector, Gravity(side).UpDirection) * Gravity(side).UpDirection)
    End Function
    Public Function GetReflexion(hit As Hit) As Vector3D
        Return GetReflexion(hit.Effect.FinalSpeed, hit.Side)
    End Function
    Public Function GetNetDistance(direction As Vector3D, location As Point3D) As Double
        Return GetNetDistance(Project(direction).To2D, Project(Emplacement.Location - location).To2D)
    End Function
    ''' <summary>
    ''' Length along the direction needed to cover the X offset; an offset X of 0.3 with direction
    ''' (0.6, 0.8) gives 0.5. A direction with zero X yields infinity or NaN.
    ''' </summary>
    Private Function GetNetDistance(direction As Vector, netOffset As Vector) As Double
        Dim netDistance = Math.Abs(netOffset.X / direction.X) * direction.Length
        Return netDistance
    End Function
    Public Function GetHeight(location As Point3D, side As PlaySide) As Double
        Return Gravity(side).Project(location - Emplacement.Location)
    End Function
    ''' <summary>
    ''' Excludes the given side when another is playable; a table playable only Above, asked to
    ''' avoid Above, still returns Above.
    ''' </summary>
    Public Function GetRandomPlayableSide(exception As PlaySide) As PlaySide
        Return If(PlayableSides.Any(Function(side) side <> exception), PlayableSides.RandomExcept(exception), PlayableSides.Random)
    End Function
End Class
