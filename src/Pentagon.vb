' Defines a pentagonal face inside a Level that starts with two tables and shares tables and
' players with neighbouring pentagons by index. The Connect methods copy references from
' neighbours instead of creating objects, so adjacent faces end up holding the same Table and
' Player instances. ConnectRing needs Tables(2), Tables(3) and Players(2) to Players(4) to be set
' first, by AddRing, ConnectToOpposite or the side connections.
Imports System.Windows.Media.Media3D
Public Class Pentagon
  Inherits PolyhedronPolygon

  Protected Overrides ReadOnly Property InitialTables As Integer
    Get
      Return 2
    End Get
  End Property

  Public Overrides ReadOnly Property IsFlipped As Boolean
    Get
      Return Parent.IsFlipped
    End Get
  End Property

  Public ReadOnly Property Parent As Level
    Get
      Return CType(ParentShape, Level)
    End Get
  End Property

  Public Sub New(parent As Level, center As Point3D)
    MyBase.New(parent, center)
  End Sub

  Public Sub New(ByVal parent As Level, ByVal origins As Origins)
    MyClass.New(parent, origins.GetCenter)
    Me.Origins = origins
  End Sub

  Public Function GetMiddle(edge As Integer) As Point3D
    ' Edge e spans Players(e) and Players(e + 1); for example, GetMiddle(2) is the midpoint of
    ' Players(2) and Players(3).
    Return Players(edge).Location.GetMiddle(Players(edge + 1).Location)
  End Function

  Public Sub ConnectToFollowing()
    Dim Neighbour = CType(Neighbours(4), Pentagon)
    Tables(4) = Neighbour.Tables(1)
    ' The neighbour's players are taken in reverse: Players(4) comes from the neighbour's
    ' Players(2), and Players(5) from its Players(1).
    For I = 0 To 1 : Players(4 + I) = Neighbour.Players(2 - I) : Next
  End Sub

  Public Sub ConnectToSides()
    For I = 0 To 4 : Players(I) = Neighbours(I).Players(1) : Tables(I) = Neighbours(I).Tables(0) : Next
  End Sub

  Public Sub AddRing()
    For I = 2 To 3 : AddTable(I) : Next
  End Sub

  Public Sub ConnectToOpposite()
    For I = 2 To 3 : Tables(I) = Neighbours(I).Tables(I) : Next
    ' Only Players(3) is shared here, and it comes from the neighbour at index 2.
    Players(3) = Neighbours(2).Players(2)
  End Sub

  Public Sub ConnectRing()
    ' Tables(2) links Players(3) and Players(2), and Tables(3) links Players(4) and Players(3).
    For I = 2 To 3 : Tables(I).Connect(Players(I + 1), Players(I)) : Next
  End Sub
End Class
