Imports System.Text

''' <summary>
''' Represents a <see cref="BallReferential"/> that is a parent to another <see cref="Polyhedron"/> <see cref="Referential"/>
''' </summary>
Public Class PolyhedronBallReferential : Inherits BallReferential

    ''' <summary>
    ''' Indicates that the <see cref="PolyhedronBallReferential"/> has a visible <see cref="ShapeReferential.UpIndicator"/>
    ''' </summary>
    ''' <remarks>Child containers do not have a node</remarks>
    Public Overrides ReadOnly Property UpIndicatorVisible As Boolean
        Get
            ' Only referentials with a node show the up indicator.
            Return Node IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="PolyhedronBall"/> associated with this <see cref="PolyhedronBallReferential"/>
    ''' </summary>
    Public Overloads ReadOnly Property Ball As PolyhedronBall
        Get
            Return CType(MyBase.Ball, PolyhedronBall)
        End Get
    End Property

    ''' <summary>
    ''' Creates a <see cref="PolyhedronBallReferential"/> for the specified parameters
    ''' </summary>
    Public Sub New(disposition As Disposition, ball As Ball, parent As Referential, level As Integer)
        MyBase.New(disposition, ball, parent, level, True)
    End Sub

    ''' <summary>
    ''' Creates a <see cref="PolyhedronBallReferential"/> for the specified parameters
    ''' </summary>
    Public Sub New(previous As ShapeReferential, ball As Ball)
        MyBase.New(previous, ball)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function ToString() As String
        Dim builder = New StringBuilder(MyBase.ToString())

        ' The check differs by orientation. An inverted referential lists its parent in its
        ' own Outer list, otherwise the parent lists it in Inner, matching the zoom actions'
        ' moves.
        If Parent IsNot Nothing Then
            builder.Append(" Parent: ")
            If Parent.Model Is Nothing Then
                builder.Append("None")
            Else
                ' The hash code identifies the parent model in the text.
                builder.Append(Parent.Model.GetHashCode())

                If IsInverted Then
                    builder.Append(" Check: " & Model.Outer.Contains(Parent.Model))
                Else
                    builder.Append(" Check: " & Parent.Model.Inner.Contains(Model))
                End If
            End If
        End If

        Return builder.ToString()
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function GetRootContainerModel() As Model
        ' The root model is the presentation's model for this ball.
        Return PerspectivePresentation.Balls(Ball)
    End Function

End Class
