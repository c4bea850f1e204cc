' A Referential attached to a Shape, placed relative to the next shape in the shape's linked list,
' or relative to Parent when the shape has no list node. Container, IsInverted and Transformer
' follow that chain. An inverted referential uses its container's transform and the container's
' Outer group; any other referential uses its own transform and the Inner group. Ball, gravity and
' polygon queries are delegated to the Shape. Two constructors hook the transform's Changed event
' so moves are reported to this referential and its parent, and Destroy unhooks that event before
' the base teardown.
Imports System.Windows.Media.Media3D

Public Class ShapeReferential
    Inherits Referential

    Public Shape As Shape
    Public Parent As Referential

    Public ReadOnly Property ContainerModel As Model3DGroup
        Get
            ' Inverted referentials belong in the container's outer group, all others in the inner
            ' one.
            If IsInverted Then
                Return Container.Model.Outer
            End If

            Return Container.Model.Inner
        End Get
    End Property

    Public Overridable ReadOnly Property UpIndicatorVisible As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IndicatorOpacity As Double
        Get
            ' Otherwise the property ends without Return and yields 0.
            If UpIndicatorVisible Then
                Return 1
            End If
        End Get
    End Property

    Public ReadOnly Property Roll As Angle
        Get
            If Parent IsNot Nothing Then
                ' The camera up direction, rotated by this referential's axis rotation, is
                ' compared at Location with the unrotated direction to give the roll; without a
                ' parent no value is returned.
                Dim up As Vector3D = CameraBehavior.UpDirection
                Dim axis As Vector3D = Transform.AxisRotation.Transform(up)
                Return Angle.GetRoll(up, axis, Location)
            End If
        End Get
    End Property

    Public ReadOnly Property Polyhedron As Polyhedron
        Get
            Return Shape
        End Get
    End Property

    Public Overrides ReadOnly Property Transformer As Referential
        Get
            ' An inverted referential is placed by its container's transform instead of its own.
            If IsInverted Then
                Return Container
            End If

            Return MyBase.Transformer
        End Get
    End Property

    Public ReadOnly Property Node As LinkedListNode(Of Shape)
        Get
            If Shape IsNot Nothing Then
                Return Shape.Node
            End If
        End Get
    End Property

    Public ReadOnly Property Container As Referential
        Get
            ' A shape without a list node falls back to Parent; the last node has no next item, so
            ' the property then returns Nothing.
            If Node Is Nothing Then
                Return Parent
            End If

            If Node.Next IsNot Nothing Then
                Return Node.Next.Value.Referential
            End If
        End Get
    End Property

    Private ReadOnly Property CanBeScaled As Boolean
        Get
            Return Shape IsNot Nothing And (Disposition.RootContainer IsNot Me)
        End Get
    End Property

    Public Overrides ReadOnly Property Scale As Double
        Get
            ' Only a referential that has a shape and is not the root container gets
            ' PolyhedronBall.Ratio; the others keep the base scale of 1.
            If CanBeScaled Then
                Return PolyhedronBall.Ratio
            Else
                Return MyBase.Scale
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property IsInverted As Boolean
        Get
            ' Inversion is inherited up the container chain, and the referential at the end of
            ' that chain, which has no container, decides.
            If Container Is Nothing Then
                Return MyBase.IsInverted
            Else
                Return Container.IsInverted
            End If
        End Get
    End Property

    Public Sub New(disposition As Disposition, level As Integer, isRotating As Boolean)
        MyBase.New(disposition, level)

        If isRotating Then
            Transform.BeginAxisRotation()
        End If
    End Sub

    Public Sub New(
        disposition As Disposition,
        parent As Referential,
        level As Integer,
        isRotating As Boolean)

        Me.New(
            disposition,
            level,
            isRotating)

        ' Only this overload and the copy constructor set Parent and hook Changed; the
        ' three-argument constructor leaves both unset.
        Initialize(parent)
    End Sub

    Public Sub New(previous As ShapeReferential)
        ' The base constructor takes over the previous transform and destroys the previous
        ' referential, whose override unhooks its own Changed handler, so only this instance
        ' reports moves afterwards.
        MyBase.New(
            previous)

        Initialize(previous.Parent)
        Shape = previous.Shape
    End Sub

    Private Sub Initialize(parent As Referential)
        AddHandler Transform.Changed, AddressOf NotifyMoved
        Me.Parent = parent
    End Sub

    Public Overrides ReadOnly Property ChildBalls As IEnumerable(Of Ball)
        Get
            ' Unlike the base class, the balls come from the shape, so Shape must be set.
            Return Shape.ChildBalls
        End Get
    End Property

    Public Overrides Function CreateGravity(offset As Point3D) As Gravity
        Return Shape.CreateGravity(offset)
    End Function

    Public Overrides Function GetAllPolygons(side As PlaySide) As IEnumerable(Of PolygonSide)
        Return Shape.GetAllPolygons(side)
    End Function

    Public Overrides Function ToString() As String
        Dim result As New Text.StringBuilder(MyBase.ToString())
        result.Append(" Level: " & Level)
        result.Append(" Type: " & Model?.GetType().Name)
        Dim rotation As AxisAngleRotation3D = Me.Transform.AxisRotation.Rotation
        result.Append(" Rotation (Original): " & rotation.Angle)
        Dim gt3d As GeneralTransform3D

        If AppliedTransform IsNot Nothing Then
            Dim p3d As Point3D
            gt3d = AppliedTransform.Value
            ' A default Point3D is the origin, so transforming it gives the translation part of
            ' the applied transform.
            result.Append(" Translation (Applied): " & gt3d.Transform(p3d).ToString())
        End If

        Dim p3dt3d As Point3D
        If Model IsNot Nothing Then
            ' The same origin trick gives the translation of the model's outer transform.
            p3dt3d = Model.Outer.Transform.Transform(p3dt3d)
            result.Append(" Translation (Outer): " & p3dt3d.ToString())
        End If
        p3dt3d = New Point3D
        p3dt3d = Me.Transform.Translation.Transform(p3dt3d)
        result.Append(" Translation (Original): " & p3dt3d.ToString())
        result.Append(" Location: " & Location.ToString())
        result.Append(" Roll: " & Roll.ToString())
        result.Append(" Scale: " & Scale)
        result.Append(" Inverted: " & IsInverted)
        result.Append(" Model: ")

        If Model Is Nothing Then
            result.Append("None")
        Else
            result.Append(Model.GetHashCode())
            result.Append(" Childs: " & Model.Inner.Children.Count)
        End If

        result.Append(" Balls: " & ChildBalls.Count)

        If Container IsNot Nothing Then
            result.Append(" Container: ")

            If Container.Model Is Nothing Then
                result.Append("None")
            Else
                result.Append(Container.Model.GetHashCode())

                If IsInverted Then
                    ' Reports whether the container's chosen group actually holds this model.
                    result.Append(" Check: " & Container.Model.Outer.Contains(Model))
                Else
                    result.Append(" Check: " & Container.Model.Inner.Contains(Model))
                End If
            End If
        End If

        Return result.ToString()
    End Function

    Private Overloads Sub NotifyMoved(sender As Object, e As EventArgs)
        ' Moves are raised here and on the parent, so a parent learns of any change to a child's
        ' transform.
        NotifyMoved()

        If Parent IsNot Nothing Then
            Parent.NotifyMoved()
        End If
    End Sub

    Public Sub SetPerspectiveRootContainerModel()
        ' Subclasses choose the root container model through GetRootContainerModel; the base
        ' choice is the root parent model.
        PerspectivePresentation.RootContainerModel = GetRootContainerModel()
    End Sub

    Protected Overridable Function GetRootContainerModel() As Model
        Return PerspectivePresentation.RootParentModel
    End Function

    Public Overrides Sub Destroy(stopAxisRotation As Boolean)
        ' Unhooked first, so the transform no longer reports moves for a destroyed referential.
        RemoveHandler Transform.Changed, AddressOf NotifyMoved
        MyBase.Destroy(stopAxisRotation)
    End Sub
End Class
