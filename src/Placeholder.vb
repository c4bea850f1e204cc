Imports System.Windows.Media.Media3D

''' <summary>
''' Represents an icon on the <see cref="Table"/> to indicate a specific location
''' </summary>
Public Class Placeholder : Inherits Collision

    ''' <summary>
    ''' Gets the table associated with this <see cref="Placeholder"/>
    ''' </summary>
    Public Overrides ReadOnly Property Table As Table
        Get
            Return _Table
        End Get
    End Property
    ''' <summary>
    ''' Backing field for Table. It is set only in the constructor.
    ''' </summary>
    Private _Table As Table

    ''' <summary>
    ''' Initialize a new instance of <see cref="Placeholder"/>
    ''' </summary>
    Public Sub New(table As Table, location As Point3D, side As PlaySide)
        ' Location and side go to the Collision base. This class only adds the table
        ' reference.
        MyBase.New(location, side)
        Me._Table = table
    End Sub

End Class
