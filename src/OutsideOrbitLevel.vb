Imports System.Windows.Media.Media3D

Public Class OutsideOrbitLevel : Inherits AboveOrbitLevel

    ''' <summary>
    ''' Gets the distance as depicted in the following diagram
    ''' <example>
    ''' Below we need to add to the <see cref="ChildCenterDistance"/> to arrive to the far distance (Z = 1)
    ''' <code>    _
    '''  -- 0 -|    
    '''            : ChildCenterDistance
    '''  -- 1 ---   _
    '''      :        :
    '''      :        : FarDistance</code>
    ''' </example>
    ''' </summary>
    Public Overrides ReadOnly Property Distance As Double
        Get
            ' Sits just outside the child. For example, FarDistance 40 and a child at distance
            ' 3 give 1 + 3 = 4.
            Return FarDistance * PolyhedronBall.Ratio + ChildCenterDistance
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

End Class
