Imports System.Windows.Media.Media3D

Public Class InsideOrbitLevel : Inherits UnderOrbitLevel

    ''' <summary>
    ''' Gets the distance as depicted in the exemple
    ''' <example>
    ''' Below we need to substract from the <see cref="FarDistance"/> to arrive to the <see cref="ChildCenterDistance"/> (Z = 0)
    ''' <code>  _           
    '''   :                          
    '''   : FarDistance            
    '''   :     _                    
    '''  -- 1 -|  : ChildCenterDistance
    '''      :  _                     
    '''      :                        
    '''  -- 0 --</code>
    ''' </example>
    ''' </summary>
    Public Overrides ReadOnly Property Distance As Double
        Get
            ' Sits just inside the child. FarDistance 40 and a child at 3 give 1 − 3 = −2, so
            ' the result is negative when the child is farther than 2.5 % of FarDistance.
            Return FarDistance * PolyhedronBall.Ratio - ChildCenterDistance
        End Get
    End Property

    Public Sub New(child As Followable)
        MyBase.New(child)
    End Sub

End Class
