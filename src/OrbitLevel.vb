Imports System.Windows.Media.Media3D

''' <summary>
''' Defines a camera distance from the centre of the child's parent referential, and the
''' follow-up navigation actions available at that distance.
''' </summary>
Public MustInherit Class OrbitLevel

    ''' <summary>
    ''' Indicate the <see cref="Followable"/> to follow on which this next <see cref="OrbitLevel"/> is based.
    ''' </summary>
    Public Child As Followable

    ''' <summary>
    ''' Indicate the <see cref="PlaySide"/> of this <see cref="OrbitLevel"/>
    ''' </summary>
    Public MustOverride ReadOnly Property Side As PlaySide

    ''' <summary>
    ''' Gets the distance of this <see cref="OrbitLevel"/> relatively to the center of the <see cref="ParentReferential"/>
    ''' </summary>
    Public MustOverride ReadOnly Property Distance As Double

    ''' <summary>
    ''' Gets the distance of <see cref="Child"/> relatively to the center of the <see cref="ParentReferential"/>
    ''' </summary>
    Public ReadOnly Property ChildCenterDistance As Double
        Get
            ' Location is relative to the parent referential, so this is the distance from its
            ' centre.
            Return Child.Location.Length
        End Get
    End Property

    ''' <summary>
    ''' Gets the shared <see cref="ParentReferential"/>
    ''' </summary>
    Public ReadOnly Property ParentReferential As ShapeReferential
        Get
            ' The child's parent must be a ShapeReferential; CType throws otherwise.
            Return CType(Child.ParentReferential, ShapeReferential)
        End Get
    End Property

    ''' <summary>
    ''' Presentation, Behavior, FarDistance and Orbit are looked up on every access through the
    ''' child's current referential.
    ''' </summary>
    Protected ReadOnly Property Presentation As PerspectivePresentation
        Get
            Return ParentReferential.PerspectivePresentation
        End Get
    End Property

    Protected ReadOnly Property Behavior As OrbitalBehavior
        Get
            ' The presentation's behavior must be an OrbitalBehavior.
            Return CType(Presentation.Behavior, OrbitalBehavior)
        End Get
    End Property

    ''' <inheritdoc cref="OrbitalBehavior.FarDistance"/>
    Protected ReadOnly Property FarDistance As Double
        Get
            Return Behavior.FarDistance
        End Get
    End Property

    ''' <inheritdoc cref="OrbitalBehavior.AlignedOrbit"/>
    Protected ReadOnly Property Orbit As AlignedOrbit
        Get
            Return Behavior.AlignedOrbit
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of <see cref="OrbitLevel"/> based on the specified <paramref name="child"/>.
    ''' </summary>
    Public Sub New(child As Followable)
        Me.Child = child
    End Sub

    ''' <summary>
    ''' Gets the <see cref="NavigateAction"/> available for a <see cref="PolyhedronBall"/> under and above this <see cref="OrbitLevel"/>
    ''' </summary>
    ''' <remarks>This function return an empty enumeration if the operation is not supported</remarks>
    Public Overridable Function GetPossibilitiesAfterBallFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        ' Subclasses override only the cases they support.
        Return Enumerable.Empty(Of NavigateAction)
    End Function

    ''' <summary>
    ''' Gets the <see cref="NavigateAction"/> available for a <see cref="PolygonSide"/> under and above this <see cref="OrbitLevel"/>
    ''' </summary>
    ''' <remarks>This function return an empty enumeration if the operation is not supported</remarks>
    Public Overridable Function GetPossibilitiesAfterPolygonFollow(behavior As NavigateBehavior) As IEnumerable(Of NavigateAction)
        Return Enumerable.Empty(Of NavigateAction)
    End Function

End Class
