Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation

''' <summary>
''' Fades the root parent out and zooms into the ball. The referential changes only after the
''' zoom ends.
''' </summary>
Public MustInherit Class BallZoomInAction : Inherits BallZoomAction

    ''' <summary>
    ''' Indicate that a <see cref="BallZoomInAction"/> has a hight <see cref="Odds"/> to occur
    ''' </summary>
    Public Overrides ReadOnly Property Odds As Odds
        Get
            Return TableTennisDemo.Odds.High
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomInAction"/> zooms downward
    ''' </summary>
    Public Overrides ReadOnly Property Direction As NavigateDirection
        Get
            Return NavigateDirection.Downward
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomInAction"/> aligns with <see cref="RecursiveDisposition.RootParent"/>
    ''' </summary>
    Public Overrides ReadOnly Property FinalAlignment As AlignmentType
        Get
            Return AlignmentType.Parent
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomInAction"/> starts from the <see cref="OriginZoomLevel"/>
    ''' </summary>
    Public Overrides ReadOnly Property OriginLevel As OrbitLevel
        Get
            Return OriginZoomLevel
        End Get
    End Property

    ''' <summary>
    ''' Indicate that the <see cref="BallZoomInAction"/> final finish with a <see cref="FarOrbitLevel"/>
    ''' </summary>
    Public Overrides ReadOnly Property FinalLevel As OrbitLevel
        Get
            Return New FarOrbitLevel(Child)
        End Get
    End Property

    ''' <summary>
    ''' Initializes the <see cref="BallZoomInAction"/> and hide <see cref="RecursiveDisposition.RootParent"/>
    ''' </summary>
    Public Overrides Sub Start()
        ' The root parent is hidden before the zoom starts.
        Disposition.FadeOutRootParent()
        BeginZoom()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BallZoomInAction"/> class
    ''' </summary>
    ''' <param name="behavior">The <see cref="NavigateBehavior"/> to navigate within</param>
    Public Sub New(behavior As NavigateBehavior)
        ' The behavior's child must be a PolyhedronBall; CType throws otherwise.
        MyBase.New(behavior, CType(behavior.Child, PolyhedronBall))
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnZoomCompleted()
        ' The referential change waits for the zoom to finish, the reverse of
        ' BallZoomOutAction.
        ChangeReferential()
    End Sub

    ''' <inheritdoc/>
    ''' <remarks>Consider the <see cref="Orientation"/> of the <see cref="Child"/></remarks>
    Protected Overrides Function CreateInstantOrbit(pointOfView As OrbitPointOfView) As AlignedOrbit
        ' Cancels the child referential's roll, signed by the side. This changes the point of
        ' view that was passed in.
        pointOfView.Angles.Roll -= pointOfView.Side * Child.Referential.Roll
        Return New ParentAlignedOrbit(pointOfView, True)
    End Function

    ''' <summary>
    ''' Changes the <see cref="Referential"/> of the <see cref="NavigateBehavior.Child"/>
    ''' </summary>
    ''' <remarks>
    ''' Add the <see cref="PolyhedronBall.Polyhedron"/> of the old <see cref="ShapeReferential.Model"/> to the next referential path.
    ''' <list type="bullet">
    ''' <item>Create a new referential as <see cref="RecursiveDisposition.RootContainer"/></item>
    ''' <item>Update the <see cref="PerspectivePresentation.RootContainerModel"/></item>
    ''' <item>Change the <see cref="Referential"/> of the previous model in function of the new container</item>
    ''' <item>Destroy the current referential as <see cref="RecursiveDisposition.RootParent"/> and begin a new zoom in animation</item>
    ''' </list>
    ''' </remarks>
    Protected Overrides Sub ChangeReferential()
        ' Nothing changes unless the behavior is still the selected one.
        If Not Behavior.IsSelected Then Exit Sub
        Dim previousReferential = CType(Disposition.RootContainer, ShapeReferential)
        Dim shape = Child.Polyhedron

        ' After this call, RootContainer is the ball's polyhedron and previousReferential is
        ' the former container.
        Disposition.AddLastToPath(shape)

        Dim nextReferential = Disposition.RootContainer
        ' The old container moves from Inner to the new container's Outer list, so it now
        ' encloses the new one.
        previousReferential.Model.Inner.Remove(nextReferential.Model)
        nextReferential.Model.Outer.Add(previousReferential.Model)

        ' The presentation root must be set before the base change runs.
        Presentation.RootContainerModel = nextReferential.Model
        MyBase.ChangeReferential()

        ' The former root parent is destroyed last, only after the new container is in place.
        Disposition.DestroyRootParent()
        NotifyCompleted()
    End Sub

End Class
