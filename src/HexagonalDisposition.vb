''' <summary>
''' Lays out play spots on a HexagonalGrid built around a fresh ShapeReferential, with a Layers
''' slider from 1 to 3 setting its size. Construction builds the referential before the grid that
''' uses it, and registers the grid's emplacements before adding the slider and initializing
''' choices. A slider change clears all emplacements and rebuilds the grid from the stored Geometry
''' and RootParent. It then zooms the presentation to its content, registers the new emplacements
''' and signals a layout change. ShowFeature grows the grid one layer per call until the slider
''' maximum, then falls back to the base behaviour. Demo steps take twice the base interval.
''' </summary>
Public Class HexagonalDisposition
    Inherits ShapeDisposition

#Region "Parameters"

    Private WithEvents LayersSetting As SliderSetting

#End Region

#Region "Features"

    Private _Shape As Shape
    Public Overrides ReadOnly Property Shape As Shape
        Get
            Return Me._Shape
        End Get
    End Property

    Private _RootContainer As Referential
    Public Overrides ReadOnly Property RootContainer As Referential
        Get
            Return Me._RootContainer
        End Get
    End Property

    Public Overrides ReadOnly Property DemoInterval As TimeSpan
        Get
            Return MyBase.DemoInterval.Multiply(2)
        End Get
    End Property

#End Region

#Region "Constructors"


    Sub New(ByVal presentation As Presentation, ByVal layers As Integer, radius As Double)
        Me.New(presentation, layers, New PolygonGeometry(radius, 6))
    End Sub

    Sub New(ByVal presentation As Presentation, ByVal layers As Integer)
        Me.New(presentation, layers, New PolygonGeometry(6))
    End Sub

    Private Sub New(ByVal presentation As Presentation, ByVal layers As Integer, ByVal geometry As PolygonGeometry)

        MyBase.New(presentation)

        'Features
        Me._RootContainer = New ShapeReferential(Me, 0, False)
        Me._Shape = New HexagonalGrid(geometry, layers, Me.RootContainer)
        Me.AddEmplacements(Me.Shape)

        'Parameters
        Me.LayersSetting = New SliderSetting("Layers", 1, 3, layers, 1)
        Me.Settings.Add(Me.LayersSetting)

        'Choices
        Me.InitializeChoicesAndSetDefault()


    End Sub

#End Region

#Region "Explode/Implode"

    Public Overrides Function ToString() As String
        Return "Hexagonal"
    End Function

#End Region

#Region "Generate/Update"

    Private Sub UpdateLayers(ByVal sender As Object, ByVal e As EventArgs) Handles LayersSetting.Changed
        Me.ClearEmplacements()
        Me._Shape = New HexagonalGrid(Me.Geometry, CInt(Me.LayersSetting.Value), Me.RootParent)
        Me.Presentation.ZoomToContent()
        Me.AddEmplacements(Me.Shape)
        Me.NotifyLayoutChanged()
    End Sub

#End Region

#Region "Show/Hide Feature"

    Public Overrides Function ShowFeature() As Boolean
        If Me.LayersSetting.Value < Me.LayersSetting.Maximum Then
            Me.LayersSetting.Value += 1
            Return True
        Else
            Return MyBase.ShowFeature()
        End If
    End Function

#End Region

End Class
