Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

''' <summary>
''' Rotates at far orbit around the ball first. Once aligned, it moves the root container one
''' level out and then zooms.
''' </summary>
Public MustInherit Class BallZoomOutAction : Inherits BallZoomAction

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomOutAction"/> has a very high <see cref="Odds"/> to occur
    ''' </summary>
    Public Overrides ReadOnly Property Odds As Odds
        Get
            Return TableTennisDemo.Odds.VeryHigh
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomOutAction"/> zooms upward
    ''' </summary>
    Public Overrides ReadOnly Property Direction As NavigateDirection
        Get
            Return NavigateDirection.Upward
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomOutAction"/> final aligns to the <see cref="Child"/>
    ''' </summary>
    Public Overrides ReadOnly Property FinalAlignment As AlignmentType
        Get
            Return AlignmentType.Child
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomOutAction"/> starts from a <see cref="RotateLevel"/>
    ''' </summary>
    Public Overrides ReadOnly Property OriginLevel As OrbitLevel
        Get
            Return RotateLevel
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomOutAction"/> final finish with the <see cref="TargetZoomLevel"/>
    ''' </summary>
    Public Overrides ReadOnly Property FinalLevel As OrbitLevel
        Get
            Return TargetZoomLevel
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Followable"/> that matches the target location of the <see cref="BallZoomOutAction"/> below or above the first <see cref="NavigateAction.Child"/>
    ''' </summary>
    ''' <remarks>
    ''' We use the <see cref="PolyhedronBall.Parent"/> of the <see cref="NavigateAction.Child"/>.
    ''' </remarks>
    Public Overrides ReadOnly Property Target As Followable
        Get
            ' The zoom target is one level above the ball that is currently followed.
            Return Child.Parent
        End Get
    End Property

    ''' <summary>
    ''' Gets the final target aligned orbit of the rotation of this <see cref="BallZoomOutAction"/>
    ''' </summary>
    Public ReadOnly Property RotateOrbit As AlignedOrbit
        Get
            ' Every read builds a new orbit, so callers must keep the instance they subscribe
            ' to.
            Return CreateRotateOrbit(New OrbitPointOfView(Behavior.FollowAngles, RotateLevel))
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="OrbitLevel"/> that begin the rotation of this <see cref="BallZoomOutAction"/>
    ''' </summary>
    Public ReadOnly Property RotateLevel As OrbitLevel
        Get
            Return New FarOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BallZoomOutAction"/> class
    ''' </summary>
    ''' <param name="behavior">The <see cref="NavigateBehavior"/> to navigate to</param>
    ''' <param name="child">The current <see cref="PolyhedronBall"/> that will zoom Out</param>
    Public Sub New(behavior As NavigateBehavior, child As PolyhedronBall)
        MyBase.New(behavior, child)
    End Sub

    ''' <summary>
    ''' Initializes the rotate aspect of this <see cref="BallZoomOutAction"/> and hide the referential
    ''' </summary>
    Public Overrides Sub Start()
        BeginRotate()
    End Sub

    ''' <summary>
    ''' Initializes the rotation of this <see cref="BallZoomOutAction"/> and change the <see cref="Behavior">Behavior's</see> orbit
    ''' </summary>
    Protected Sub BeginRotate()
        ' Reads the orbit once, so the Aligned handler and Behavior.Orbit share one instance.
        Dim a = RotateOrbit
        AddHandler a.Aligned, AddressOf ChangeReferential
        Behavior.Orbit = a
    End Sub

    ''' <inheritdoc/>
    ''' <remarks>Remove the <see cref="AlignedOrbit.Aligned"/> handler for upwards referential change.</remarks>
    Protected Overrides Sub ChangeReferential(sender As Object, e As EventArgs)
        ' Unsubscribes first so the referential change runs only once per rotation.
        RemoveHandler CType(sender, AlignedOrbit).Aligned, AddressOf ChangeReferential
        MyBase.ChangeReferential(sender, e)
    End Sub

    ''' <inheritdoc/>
    ''' <remarks>
    ''' Create a new <see cref="Shape"/> for the new <see cref="PerspectivePresentation.RootContainerModel"/> and resetting the <see cref="RecursiveDisposition"/>
    ''' <list type="bullet">
    ''' <item>Create a new <see cref="Shape"/> for the <see cref="PerspectivePresentation.RootContainerModel"/> and add the previous model within.</item>
    ''' <item>Adjust the <see cref="ShapeReferential.Model">Models</see></item>
    ''' <item>Set the <see cref="PerspectivePresentation.RootContainerModel"/> and begin the zoom</item>
    ''' </list>
    ''' </remarks>
    Protected Overrides Sub ChangeReferential()
        ' Nothing changes unless the behavior is still the selected one.
        If Not Behavior.IsSelected Then Exit Sub

        MyBase.ChangeReferential()

        'Create a new referential
        Dim previousReferential = CType(Disposition.RootContainer, ShapeReferential)
        ' After this call, RootContainer is the enclosing referential and previousReferential
        ' is the inner one.
        Disposition.RemoveLastFromPath()
        Dim newReferential = CType(Disposition.RootContainer, ShapeReferential)

        ' Moves the inner model from the outer list into the container's Inner list. This is
        ' the reverse of BallZoomInAction.ChangeReferential.
        previousReferential.Model.Outer.Remove(newReferential.Model)
        newReferential.Model.Inner.Add(previousReferential.Model)
        newReferential.SetPerspectiveRootContainerModel()

        ' Creates the next enclosing referential in advance so a later zoom out has a parent,
        ' then fades it in.
        Disposition.CreateNewRootParent(False) 'Create a new referential for the next zoom afterward
        Disposition.FadeInRootParent()
        BeginZoom()
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="AlignedOrbit"/> instance that starts from the <see cref="RotateLevel"/>
    ''' </summary>
    Protected Function CreateRotateOrbit(pointOfView As OrbitPointOfView) As AlignedOrbit
        ' The rotation orbit starts at zoom 1 and is not instant.
        Return New ParentAlignedOrbit(pointOfView, False) With {.Zoom = 1}
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function CreateInstantOrbit(pointOfView As OrbitPointOfView) As AlignedOrbit
        ' The instant orbit aligns to the child, matching FinalAlignment.
        Return New ChildAlignedOrbit(pointOfView, True)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub OnZoomCompleted()
        ' For a zoom out, the referential already changed before the zoom, so completion only
        ' notifies.
        NotifyCompleted()
    End Sub

End Class
