' Abstract base for every shape. It holds a geometry, a referential, optional player and table
' emplacement sequences and the balls it contains, and takes a sequential ID from a shared
' counter. Assigning Referential passes it to every existing emplacement and re-parents each child
' ball's referential. Subclasses supply AddEmplacements and may override zoom, gravity, polygons
' and immediate referentials.
Imports System.Windows
Imports System.Windows.Media.Media3D
Public MustInherit Class Shape
    Public Node As LinkedListNode(Of Shape)
    Public Geometry As Geometry
    Public WithEvents ChildBalls As New ObservableList(Of Ball)
    Public ParentShape As ComposedShape
    Public Players As IEnumerable(Of PlayerEmplacement)
    Public Tables As IEnumerable(Of TableEmplacement)
    Private Shared Counter As Integer
#Region "Properties"
    Public Overridable Property Referential As ShapeReferential
        Get
            Return _Referential
        End Get
        Set(value As ShapeReferential)
            _Referential = value
            ' A Nothing referential is stored but not propagated, so emplacements and balls keep
            ' their old one.
            If Referential IsNot Nothing Then
                For Each emplacement In Emplacements
                    ' Emplacement slots may be empty, hence the check on each one.
                    If emplacement IsNot Nothing Then emplacement.Referential = Referential
                Next
                For Each ball In ChildBalls
                    ball.Referential.Parent = Referential
                Next
            End If
        End Set
    End Property
    Private _Referential As ShapeReferential
    Public ReadOnly Property Emplacements As IEnumerable(Of Emplacement)
        Get
            ' If either sequence is missing, no emplacements are reported at all, not even those
            ' of the other sequence.
            If Players Is Nothing Or Tables Is Nothing Then Return Enumerable.Empty(Of Emplacement)()
            Return Enumerable.Concat(Of Emplacement)(Players, Tables)
        End Get
    End Property
    Public ID As Integer
    Public Sub New(geometry As Geometry, referential As ShapeReferential)
        ' The shared counter is read before the increment, so shapes are numbered 0, 1, 2 in
        ' construction order.
        ID = Counter
        Me.Geometry = geometry
        Me.Referential = referential
        Counter += 1
    End Sub
    Public Sub New(geometry As Geometry, parent As ComposedShape)
        Me.New(geometry, parent.Referential)
        ' The referential is taken from the parent first, so the shape shares its parent's
        ' referential object.
        Me.ParentShape = parent
    End Sub
    Public ReadOnly Property RequiredSize As Size
        Get
            ' Zoom is Nothing unless overridden, which makes size Nothing and .Value throw. A
            ' 3-layer hexagonal grid gives 12 times the side.
            Dim size As Double? = Zoom * Geometry.Side
            Return Disposition.CreateSize(size.Value)
        End Get
    End Property
#End Region
#Region "Functions"
    Public Function GetChildBalls(side As PlaySide) As IEnumerable(Of Ball)
        Return GetChildBalls(Of Ball)(side)
    End Function
    Public Function GetChildBalls(Of T As Ball)(side As TableTennisDemo.PlaySide) As IEnumerable(Of T)
        ' Filters by runtime type first and then by side; balls of other types or sides are left
        ' out.
        Return ChildBalls.OfType(Of T).Where(Function(ball) ball.Side = side)
    End Function
    Public Overridable Function CreateGravity(offset As Vector3D) As Gravity
        ' The base gravity points along +Z whatever the offset is.
        Return New Gravity(New Vector3D(0, 0, 1))
    End Function
#End Region
#Region "Subs"
    Public MustOverride Sub AddEmplacements()

#End Region
#Region "Virtual Properties"
    Public Overridable ReadOnly Property ImmediatesReferentials As List(Of ShapeReferential)
        Get
            ' A fresh list on each call, so overrides can append to it without affecting other
            ' callers.
            Return New List(Of ShapeReferential) From {Referential}
        End Get
    End Property
    Public ReadOnly Property Level As Integer
        Get
            Return Referential.Level
        End Get
    End Property
    Public Overridable Function GetAllPolygons(side As PlaySide) As IEnumerable(Of PolygonSide)
        Return Enumerable.Empty(Of PolygonSide)()
    End Function
    Public Overridable ReadOnly Property Zoom As Double?
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property CanZoomOut As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class
