Imports System.Windows.Media.Media3D

Public Class Square
    Inherits PolyhedronPolygon


    Protected Overrides ReadOnly Property InitialTables As Integer
        Get
            Return 3
        End Get
    End Property

    Public Shadows ReadOnly Property Parent As Cube
        Get
            Return DirectCast(ParentShape, Cube)
        End Get
    End Property

    ''' <summary> Creates a new <see cref="Square"/>. </summary>
    ''' <param name="parentCube"> The Cube to which this square belongs to. </param>
    ''' <param name="center"> The position of the square relatively to the Cube. </param>
    Public Sub New(ByVal parentCube As Cube, ByVal center As Point3D)
        MyBase.New(parentCube, center)
    End Sub
    Public Sub New(ByVal parentCube As Cube, ByVal squareOrigins As Origins)
        Me.New(parentCube, squareOrigins.GetCenter)
        Me.Origins = squareOrigins
    End Sub

    ''' <summary>
    ''' Neighbours(4) must be a Pentagon, or the cast throws. Table slot 4 is shared with the
    ''' pentagon's table 1, and player slots 4 and 5 take the pentagon's players 2 and 1 in reversed
    ''' order.
    ''' </summary>
    Public Sub ConnectToFollowing()
        Dim pentagon = DirectCast(Neighbours(4), Pentagon)
        Tables(4) = pentagon.Tables(1)
        For offset = 0 To 1
            Players(4 + offset) = pentagon.Players(2 - offset)
        Next
    End Sub
End Class
