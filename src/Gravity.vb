' Models gravity as a fixed scalar of -9.81 along an up direction, so Vector points against that
' direction. Opposite flips the direction and keeps the scalar. Project and Multiply use the raw
' direction rather than the scaled vector.
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D

Public Structure Gravity
    Dim Scalar As Double
    Dim UpDirection As Vector3D

    Public Sub New(upDirection As Vector3D)
        Me.Scalar = -9.81
        Me.UpDirection = upDirection
    End Sub

    ''' <summary>
    ''' Gets the gravity vector
    ''' </summary>
    ReadOnly Property Vector As Vector3D
        Get
            ' With an up direction of (0,0,1) the result is (0,0,-9.81).
            Return Scalar * UpDirection
        End Get
    End Property

    ReadOnly Property Opposite As Gravity
        Get
            Return New Gravity(-UpDirection)
        End Get
    End Property

    ''' <summary>
    ''' Project <paramref name="other"/> to this gravity
    ''' </summary>
    Function Project(other As Vector3D) As Double
        Return Vector3D.DotProduct(other, UpDirection)
    End Function

    Function Multiply(factor As Double) As Vector3D
        Return factor * UpDirection
    End Function

End Structure
