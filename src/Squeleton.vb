' Pairs a posture with a list of 2D points.
Imports System.Windows

Public Class Squeleton
    Public Posture As Posture
    Public Points As List(Of Point)
    Public Sub New(posture As Posture, points As List(Of Point))
        Me.Posture = posture
        Me.Points = points
    End Sub
End Class
