''' <summary>
''' Lays out a classic two-player setup: one table at the origin with zero angle, and two player
''' emplacements on the x axis at minus and plus Offset, connected through that table. Offset also
''' serves as the net distance and scales the required square. The action field is half the base
''' value, and a single strategy is offered.
''' </summary>
Public Class ClassicDisposition
    Inherits Disposition

    Public Offset As Double

    Private _RootContainer As New Referential(Me, 0)
    Public Overrides ReadOnly Property RootContainer() As Referential
        Get
            Return _RootContainer
        End Get
    End Property

    Public Overrides ReadOnly Property NetDistance() As Double
        Get
            Return Offset
        End Get
    End Property

    ''' <summary>
    ''' Half of the base full turn, so π radians.
    ''' </summary>
    Public Overrides ReadOnly Property ActionField(ByVal Emplacement As Emplacement) As Double
        Get
            Return MyBase.ActionField(Emplacement) / 2
        End Get
    End Property

    Public Sub New(ByVal presentation As Presentation, ByVal offset As Double)
        MyBase.New(presentation)

        _RootContainer = New Referential(Me, 0)

        Me.Offset = offset

        Tables.Add(New TableEmplacement(RootParent,
                                        New Media3D.Point3D,
                                        Angle.Zero))

        ' i takes only -1 and 1, so with offset 1 the players stand at x = -1 and x = 1, and
        ' Players(0) is the one on the negative side.
        For i As Integer = -1 To 1 Step 2
            Dim location As New Media3D.Point3D(i * offset, 0, 0)
            Players.Add(New PlayerEmplacement(RootParent,
                                              location))
        Next

        Tables(0).Connect(Players(0), Players(1))
        InitializeChoicesAndSetDefault()
    End Sub

    Public Overrides ReadOnly Property RequiredSize As System.Windows.Size
        Get
            ' A square three times Offset wide: with Offset 1 the side is 3, which leaves 0.5
            ' beyond each player once the origin sits at the centre.
            Return CreateSize(3 * Offset)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "Classic"
    End Function

    ''' <summary>
    ''' Keeps only the third of the three strategies the base class offers.
    ''' </summary>
    Public Overrides Function CreateStrategies(ByVal pattern As RandomPatternBase) As Strategy()
        Return New Strategy() {
            New Strategy(pattern, True, False)}
    End Function

    Public Overrides Function ShowFeature() As Boolean
        Return Pattern.ShowFeature
    End Function
End Class
