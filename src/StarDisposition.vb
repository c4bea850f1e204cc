' A star layout: a root player sits at the centre and Sides tables are spread evenly around it at
' distance Offset, each joining the root to an outer player at twice that distance. The table
' slider rebuilds the layout and announces the change, and the timings and the root's action field
' follow the table count and layout.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Class StarDisposition : Inherits Disposition
    Public Offset#
    Public Sides%
    Public Overrides ReadOnly Property DemoInterval As TimeSpan
        Get
            Return MyBase.DemoInterval.Multiply(2)
        End Get
    End Property
    Public Overrides ReadOnly Property BallCreationInterval As TimeSpan
        Get
            ' One ball per table each second; for example, three tables give a ball every 0.333 s.
            Return TimeSpan.FromSeconds(1 / Sides)
        End Get
    End Property
    Public Overrides ReadOnly Property NetDistance As Double
        Get
            Return Offset
        End Get
    End Property
    Default Public Overrides ReadOnly Property ActionField(emplacement As Emplacement) As Double
        Get
            Dim distance = MyBase.ActionField(emplacement)
            ' Players(0) is the root added first in AddEmplacements, so the centre player covers
            ' half the usual field.
            If emplacement Is Players(0) Then distance /= 2
            Return distance
        End Get
    End Property
    Private WithEvents TablesSetting As New SliderSetting("Tables", 2, 5, 3, 1)
    Private _RootContainer As New Referential(Me, 0)
    Public Overrides ReadOnly Property RootContainer As Referential
        Get
            Return _RootContainer
        End Get
    End Property
    Sub New(presentation As Presentation, offset#, sides%)
        MyBase.New(presentation)
        Me.Offset = offset
        Me.Sides = sides
        AddEmplacements()
        Settings.Add(TablesSetting)
        InitializeChoicesAndSetDefault()
    End Sub
    ''' <summary>
    ''' Outer players sit 2·Offset from the centre, 4·Offset apart across the layout; the size asked
    ''' for is 5·Offset.
    ''' </summary>
    Public Overrides ReadOnly Property RequiredSize As Size
        Get
            Return CreateSize(5 * Offset)
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return "Star"
    End Function
    ''' <summary>
    ''' Sides is updated before rebuilding so AddEmplacements uses the new count, and only then is
    ''' the layout change announced.
    ''' </summary>
    Private Sub UpdateTables(sender As Object, e As EventArgs) Handles TablesSetting.Changed
        Sides = TablesSetting.Value
        ClearEmplacements()
        AddEmplacements()
        NotifyLayoutChanged()
    End Sub
    ''' <summary>
    ''' With Sides 3 the angle step is 120°. Each table sits at Offset along its angle and its outer
    ''' player at twice that vector, and the table connects the root to that player.
    ''' </summary>
    Private Sub AddEmplacements()
        Dim rootPlayer As New PlayerEmplacement(RootParent, New Point3D(0, 0, 0))
        Players.Add(rootPlayer)
        Dim currentAngle As Angle
        Dim gap = 2 * Angle.PI / Sides
        For index = 1 To Sides
            Dim location1 = currentAngle.ToVector(Offset).To3D(0)
            Dim location2 = 2 * location1
            Dim playerEmplacement As New PlayerEmplacement(RootParent, location2)
            Dim tableEmplacement As New TableEmplacement(RootParent, location1, currentAngle)
            tableEmplacement.Connect(rootPlayer, playerEmplacement)
            Players.Add(playerEmplacement)
            Tables.Add(tableEmplacement)
            currentAngle += gap
        Next
    End Sub
    Public Overrides Function CreateStrategies(pattern As RandomPatternBase) As Strategy()
        Return {New Strategy(pattern, True, True), New Strategy(pattern, False, True)}
    End Function
    Private Sub InitializeChoices(sender As Object, e As EventArgs) Handles MyBase.Initializing
        Patterns.Presets.Add(New SpiralPattern(Me, 0, 1))
    End Sub
    Public Overrides Function ShowFeature() As Boolean
        If TablesSetting.Value < TablesSetting.Maximum Then
            TablesSetting.Value += 2
            Return True
        Else
            Return MyBase.ShowFeature
        End If
    End Function
End Class
