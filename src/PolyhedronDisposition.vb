''' <summary>
''' Sets up an orbital disposition whose root container is a new level-0 shape referential, and
''' whose shape is built by the given factory on that container. The order in the constructor
''' matters: the container must exist before the factory runs, and emplacements come from the shape
''' before InitializeChoicesAndSetDefault runs. GetDefault returns the rotate behavior for the
''' behaviors choice and otherwise the first preset, which throws if the presets are empty.
''' </summary>
Public Class PolyhedronDisposition : Inherits OrbitalDisposition

    ''' <exclude/>
    Private _RootContainer As Referential

    ''' <exclude/>
    Private _Shape As Shape

    ''' <summary>
    ''' Gets the parent container of this <see cref="Disposition.Path">Disposition's</see>
    ''' </summary>
    ''' <returns>This property is never Nothing</returns>
    Public Overrides ReadOnly Property RootContainer As Referential
        Get
            Return _RootContainer
        End Get
    End Property

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property Shape As Shape
        Get
            Return _Shape
        End Get
    End Property

    Public Sub New(presentation As Presentation, factory As ShapeFactory)
        MyBase.New(presentation)
        _RootContainer = New ShapeReferential(Me, 0, False)
        _Shape = factory.Invoke(CType(RootContainer, ShapeReferential))

        AddEmplacements(Shape)
        InitializeChoicesAndSetDefault()
    End Sub

    Public Overrides Function GetDefault(choice As MultipleChoices) As Selectable
        If choice Is PerspectivePresentation.Behaviors Then
            Return PerspectivePresentation.RotateBehavior
        Else
            Return choice.Presets.First()
        End If
    End Function

End Class
