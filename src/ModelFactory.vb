' Base for factories whose 3D models use diffuse materials that follow their FactorySet's opacity.
' A material gets the current value when it is added to Materials, and every material is updated
' whenever the set raises ChangingOpacity.
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Public MustInherit Class ModelFactory
    Public MustOverride Function CreateModel() As Model3DGroup

    Protected WithEvents Materials As New ObservableList(Of DiffuseMaterial)

    Protected WithEvents FactorySet As FactorySet

    Public ReadOnly Property Opacity As Single
        Get
            Return FactorySet.Opacity
        End Get
    End Property

    Public Sub New(factorySet As FactorySet)
        Me.FactorySet = factorySet
    End Sub

    Private Sub SetOpacity(sender As Object, e As ItemEventArgs(Of DiffuseMaterial)) Handles Materials.ItemAdded
        SetOpacity(e.Item)
    End Sub

    Private Sub UpdateOpacity(sender As Object, e As EventArgs) Handles FactorySet.ChangingOpacity

        For Each material In Materials
            SetOpacity(material)
        Next
    End Sub

    Private Sub SetOpacity(material As DiffuseMaterial)

        ' Equal values are skipped, so brushes are not replaced when the opacity is unchanged.
        If material.Brush.Opacity = Opacity Then
            Exit Sub
        End If

        ' The brush is cloned and swapped rather than edited, which leaves the original brush
        ' untouched.
        Dim copy As Brush = material.Brush.Clone()
        copy.Opacity = Opacity
        material.Brush = copy
    End Sub
End Class
