' Places an object in a referential through a single Matrix3D, from which its location, heading
' and direction conversions are all read back. Gravity is handed to the referential at the derived
' location. The constructors either take a ready matrix or build one from a location plus a
' rotation about Z.
Imports System.Windows.Media.Media3D

Public MustInherit Class Emplacement

	''' <summary>Sert à projeter une coordonnée dans le repère parent.</summary>
	Public Matrix As Matrix3D

	''' <summary>Sert à projeter une coordonnée dans le repère local.</summary>
	Public ReadOnly Property InverseMatrix As Matrix3D
		Get
			Dim matrix As Matrix3D = Me.Matrix
			matrix.Invert()
			Return matrix
		End Get
	End Property

	Private _Referential As Referential
	Public Property Referential As Referential
		Get
			Return Me._Referential
		End Get
		Set(ByVal value As Referential)
			Me._Referential = value
		End Set
	End Property

	Public ReadOnly Property Location As Point3D
		Get
			' Transforming the origin keeps only the translation part, so this is where the local
			' origin lands in the parent frame.
			Return Me.Matrix.Transform(New Point3D())
		End Get
	End Property

	Public ReadOnly Property Angle As Angle
		Get
			Return TableTennisDemo.Angle.FromVector(Me.Matrix.Transform(New Vector3D(1, 0, 0)).To2D())
		End Get
	End Property

	Public ReadOnly Property Level As Integer
		Get
			Return Me.Referential.Level
		End Get
	End Property

	''' <summary>
	''' Rotation is applied before translation, so the location itself is not turned by the angle.
	''' </summary>
	Private Sub New(ByVal referential As Referential, ByVal location As Point3D, ByVal quaternion As Quaternion)
		Me.Referential = referential
		Me.Matrix.Rotate(quaternion)
		Me.Matrix.Translate(CType(location, Vector3D))
	End Sub

	Sub New(ByVal referential As Referential, ByVal matrix As Matrix3D)
		Me.Referential = referential
		Me.Matrix = matrix
	End Sub

	Sub New(ByVal referential As Referential, ByVal location As Point3D, ByVal angle As Angle)
		Me.New(referential, location, angle.ToQuaternion(New Vector3D(0, 0, 1)))
	End Sub

	Public Function Project(ByVal offset As Vector3D) As Vector3D
		Return Emplacement.Project(offset, Me.Matrix)
	End Function

	Public Function Reverse(ByVal offset As Vector3D) As Vector3D
		Return Emplacement.Project(offset, Me.InverseMatrix)
	End Function

	''' <summary>
	''' Vectors ignore the matrix translation. Each component is the dot product of offset with the
	''' image of one unit axis. With a 90° turn about Z the X axis maps to (0,1,0) and Y to
	''' (-1,0,0), so offset (0,1,0) gives (1,0,0).
	''' </summary>
	Private Shared Function Project(ByVal offset As Vector3D, ByVal matrix As Matrix3D) As Vector3D
		Dim Projection As Vector3D
		Projection.X = Vector3D.DotProduct(offset, matrix.Transform(New Vector3D(1, 0, 0)))
		Projection.Y = Vector3D.DotProduct(offset, matrix.Transform(New Vector3D(0, 1, 0)))
		Projection.Z = Vector3D.DotProduct(offset, matrix.Transform(New Vector3D(0, 0, 1)))
		Return Projection
	End Function

	Public Function CreateGravity() As Gravity
		Return Me.Referential.CreateGravity(Me.Location)
	End Function


End Class
