' Renders the game in a WPF Viewport3D that holds a perspective camera, a white ambient light and
' a Visual whose content is the current disposition's root container model. Tables, rackets and
' balls are each mapped to a 3D model in a dictionary; the models are added to, and removed from,
' their referential's model groups as game items come and go. Initialization registers cube,
' dodecahedron and recursive dispositions plus manual and rotate camera behaviors. The default
' behavior follows the selected disposition's DefaultBehavior. While this presentation is
' selected, ZoomRequired events from the current disposition are forwarded as its own.
Imports System.Windows.Media.Media3D
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public NotInheritable Class PerspectivePresentation
  Inherits Presentation

  Public Sub New(ByVal game As Game)
    MyBase.New(game)
    ' The far plane starts at 1000 and is replaced once the recursive disposition's generation
    ' count changes.
    Camera.FieldOfView = 90.0
    Camera.NearPlaneDistance = 0.065
    Camera.FarPlaneDistance = 1000.0
    Viewport.Width = 1.0
    Viewport.Height = 1.0
    ' With clipping off, the scene can draw beyond the 1×1 element bounds, and with hit testing
    ' off, mouse input passes through to the elements underneath.
    Viewport.ClipToBounds = False
    Viewport.IsHitTestVisible = False
    Viewport.Camera = Camera
    Dim Light As New AmbientLight
    Light.Color = Colors.White
    Dim LightVisual As New ModelVisual3D
    LightVisual.Content = Light
    Viewport.Children.Add(LightVisual)
    Viewport.Children.Add(Visual)
    InitializeChoicesAndSetDefault()
  End Sub


  Public Camera As New PerspectiveCamera


  Public Tables As New Dictionary(Of Table, Model3DGroup)
  Public Rackets As New Dictionary(Of Player, Model3DGroup)
  Public Balls As New Dictionary(Of Ball, Model)
  Public Viewport As New Viewport3D

  Public Event ZoomRequired As EventHandler

  Private Sub UpdateFarPlaneDistance(sender As Object, e As EventArgs) _
  Handles RecursiveDisposition.GenerationsChanged
    ' The far plane grows as 40 to the power of the target generations; for example, 2 generations
    ' give 1600.
    Camera.FarPlaneDistance = Math.Pow(40.0!,
     CDbl(RecursiveDisposition.TargetGenerations))
  End Sub

  Protected Overrides Sub UpdatePlayer(body As Body)
    Dim Player = body.Player
    Dim Posture = body.Squeleton.Posture
    Dim Emplacement = Player.Emplacement
    ' In WPF's row-vector convention, the posture matrix is applied first and the emplacement
    ' matrix second.
    Dim Matrix = Matrix3D.Multiply(Posture.Matrix, Emplacement.Matrix)
    Rackets(Player).Transform = New MatrixTransform3D(Matrix)
  End Sub

  Public Overrides Sub ZoomToContent()
    RaiseEvent ZoomRequired(Me, EventArgs.Empty)
  End Sub

  Protected Overrides Sub AddBall(sender As Object, e As ItemEventArgs(Of Ball))
    Dim Ball = e.Item, Referential = Ball.Referential, Model As Model
    ' A ball that already has a model reuses it; if the ball's referential has no container, that
    ' model becomes the root container model of the current disposition.
    If Balls.ContainsKey(Ball) Then
      Model = Balls(Ball)
      If Referential.Container Is Nothing Then RootContainerModel = Model
    Else
      ' A new model enters its referential's container model only when a container exists.
      Model = Disposition.CreateModel(Ball)
      Balls.Add(Ball, Model)
      If Referential.Container IsNot Nothing Then Referential.ContainerModel.Add(Model)
    End If
    ' Transforms are initialized on every add, whether the model was reused or new.
    Referential.InitializeTransforms()
    MyBase.AddBall(sender, e)
  End Sub

  Protected Overrides Sub AddPlayer(sender As Object, e As ItemEventArgs(Of Player))
    Dim Player = e.Item
    Dim Model = Disposition.GetFactories(Player.Level).Racket.CreateModel()
    Rackets.Add(Player, Model)
    Player.Emplacement.Referential.Model.Inner.Add(Model)
    MyBase.AddPlayer(sender, e)
  End Sub

  Protected Overrides Sub AddTable(sender As Object, e As ItemEventArgs(Of Table))
    Dim Table = e.Item
    Dim Model =
      Disposition.GetFactories(Table.Level).Table.CreateModel()
    Model.Transform = New MatrixTransform3D(Table.Emplacement.Matrix)
    Tables.Add(Table, Model)
    Table.Referential.Model.Inner.Add(Model)
  End Sub

  Protected Overrides Sub OnRemoveBall(ball As Ball)
    Dim Referential =
      ball.Referential
    ' The model stays in its container when the disposition preserves it, but the dictionary entry
    ' is removed in either case.
    If Not Disposition.PreserveModel(ball) Then _
    Referential.ContainerModel.Remove(Balls(ball))
    Balls.Remove(ball)
  End Sub

  Protected Overrides Sub RemovePlayer(sender As Object, e As ItemEventArgs(Of Player))
    Dim Player = e.Item, Racket = Rackets(Player)
    Player.Referential.Model.Inner.Remove(Racket)
    Rackets.Remove(Player)
    MyBase.RemovePlayer(sender, e)
  End Sub

  Protected Overrides Sub RemoveTable(sender As Object, e As ItemEventArgs(Of Table))
    Dim Table = e.Item
    Dim Model = Tables(Table)
    Table.Referential.Model.Inner.Remove(Model)
    Tables.Remove(Table)
  End Sub

  ''' <summary>
  ''' WithEvents lets the behavior choice raise events to handlers declared in this class.
  ''' </summary>
  Public WithEvents Behaviors As New MultipleChoices("Camera")

  Public Overrides Function ToString() As String
    Return "Perspective"
  End Function

  Private Sub InitializeChoices(sender As Object, e As EventArgs) _
  Handles MyBase.Initializing
    Dim Dispositions = Me.Dispositions.Presets
    Dispositions.Add(New PolyhedronDisposition(Me, AddressOf CreateCube))
    Dispositions.Add(New PolyhedronDisposition(Me, AddressOf CreateDodecahedron))
    ' Assigning the WithEvents field hooks the GenerationsChanged and RootParentChanged handlers,
    ' and keeps the instance available as the disposition default.
    RecursiveDisposition = New RecursiveDisposition(Me)
    Dispositions.Add(RecursiveDisposition)
    Dim Behaviors = Me.Behaviors.Presets
    Behaviors.Add(New ManualBehavior(Me))
    RotateBehavior = New RotateBehavior(Me)
    Behaviors.Add(RotateBehavior)
    ' Behaviors is the only choice list added to Choices here.
    Choices.Add(Me.Behaviors)
  End Sub

  Public Visual As New ModelVisual3D

  Private Function CreateCube(ByVal referential As ShapeReferential) As Polyhedron
    Return New Cube(referential, New CubeGeometry)
  End Function

  Private Function CreateDodecahedron(ByVal referential As ShapeReferential) As Polyhedron
    Return New Dodecahedron(referential, New DodecahedronGeometry)
  End Function

  ''' <summary>
  ''' The default behavior depends on the new disposition's DefaultBehavior, so it is recomputed and
  ''' reselected, then the view is zoomed to the new content.
  ''' </summary>
  Private Sub SelectDefaultBehavior(sender As Object, e As EventArgs) _
  Handles Dispositions.SelectionChanged
    Dim [Default] = GetDefault(Behaviors)
    Behaviors.Default = [Default]
    ' Default is set before Selection, so the selection change already sees the new default.
    Behaviors.Selection = [Default]
    ZoomToContent()
  End Sub


  Public Overrides Function GetDefault(choice As MultipleChoices) As Selectable
    If choice Is Behaviors Then
      If Disposition Is Nothing Then Return MyBase.GetDefault(choice)
      ' When the disposition's preferred behavior is not among the presets, the base default is
      ' used instead.
      Dim PreferredBehavior = Disposition.DefaultBehavior
      If Not choice.Presets.Contains(PreferredBehavior) Then Return MyBase.GetDefault(choice)
      Return PreferredBehavior
    ElseIf choice Is Dispositions Then
      ' The recursive disposition is the default disposition.
      Return RecursiveDisposition
    End If
    Return MyBase.GetDefault(choice)
  End Function

  ''' <summary>
  ''' Each root container model is keyed by its disposition; reading RootContainerModel before the
  ''' current disposition has an entry raises KeyNotFoundException.
  ''' </summary>
  Public Models As New Dictionary(Of Disposition, Model)
  Public RootParentModel As Model

  Public WithEvents RecursiveDisposition As RecursiveDisposition

  Private Sub InitializeRootParentTransforms(sender As Object, e As EventArgs) _
  Handles RecursiveDisposition.RootParentChanged
    CType(Disposition.RootParent, ShapeReferential).InitializeTransforms()
  End Sub

  Public Overrides Property IsSelected As Boolean
    Get
      Return MyBase.IsSelected
    End Get
    Set(value As Boolean)
      ' Handlers are removed before the base change and re-added after it, so a disposition is
      ' subscribed at most once. ChangingSelection detaches the old disposition, and
      ' SelectionChanged attaches the new one.
      If IsSelected Then
        RemoveHandler Dispositions.ChangingSelection, AddressOf StopMonitor
        RemoveHandler Dispositions.SelectionChanged, AddressOf StartMonitor
      End If
      MyBase.IsSelected = value
      If IsSelected Then
        AddHandler Dispositions.ChangingSelection, AddressOf StopMonitor
        AddHandler Dispositions.SelectionChanged, AddressOf StartMonitor
      End If
    End Set
  End Property

  Private Sub StopMonitor(sender As Object, e As EventArgs)
    If Disposition IsNot Nothing Then RemoveHandler _
    Disposition.ZoomRequired, AddressOf NotifyZoomRequired
  End Sub

  Private Sub StartMonitor(sender As Object, e As EventArgs)
    If Disposition IsNot Nothing Then AddHandler Disposition.ZoomRequired,
                                                 AddressOf NotifyZoomRequired
  End Sub

  Private Sub NotifyZoomRequired(sender As Object, e As EventArgs)
    RaiseEvent ZoomRequired(Me, EventArgs.Empty)
  End Sub

  Public RotateBehavior As RotateBehavior

  Public Property RootContainerModel As Model
    Get
      Return Models(Disposition)
    End Get
    Set(value As Model)
      Models(Disposition) = value
      ' Only the Outer part of the root model becomes the Visual's content.
      Visual.Content = RootContainerModel.Outer
    End Set
  End Property
  Public ReadOnly Property Behavior As CameraBehavior
    Get
      ' The cast fails if the selected behavior is not a CameraBehavior.
      Return CType(Behaviors.Selection, CameraBehavior)
    End Get
  End Property

  Public Overrides ReadOnly Property Element As System.Windows.FrameworkElement
    Get
      Return Viewport
    End Get
  End Property
End Class
