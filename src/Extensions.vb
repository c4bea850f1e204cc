' Gathers extension helpers used across the program. They cover weighted random picks and
' shuffling over one shared generator, conversions between WPF 2D and 3D points and vectors, HSL
' to RGB colour, floored modulo and TimeSpan scaling. They also give add and remove shortcuts for
' Model3DGroup and collections. The Model overloads forward to the wrapped Outer model, so the
' group only ever holds Outer.
Imports System.Windows
Imports System.Windows.Media.Media3D

Public Module Extensions

	''' <summary>
	''' Shared by Random, RandomExcept and Shuffle; System.Random is not synchronised, so these
	''' helpers belong on one thread.
	''' </summary>
	Private Generator As New System.Random

#Region "Base"

	''' <summary>
	''' Génère un objet aléatoirement dans la source. Plus le nombre de chance est élevé, plus l'objet a de chance d'être choisi.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function Random(Of T)(ByVal source As IEnumerable(Of T)) As T
		' Weighting works by repetition: an IRandom with Odds 3 appears three times in the
		' expanded sequence, so it is three times as likely as one with Odds 1. Count and the
		' indexed read each enumerate the expanded sequence again.
		If TypeOf source Is IEnumerable(Of IRandom) Then
			source = CType(source, IEnumerable(Of IRandom)).Repeat().Cast(Of T)
		End If
		Return source(Generator.Next(source.Count()))
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Private Function Repeat(ByVal source As IEnumerable(Of IRandom)) As IEnumerable(Of IRandom)
		' CInt rounds Odds to the nearest integer, half to even, so Odds 0.4 drops the item and
		' 2.5 counts as 2. A negative Odds makes Enumerable.Repeat throw.
		Return source.SelectMany(Function(item) Enumerable.Repeat(item, CInt(item.Odds)))
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function RandomExcept(Of T)(ByVal source As IEnumerable(Of T), ByVal exception As T) As T
		' Except yields distinct values, so duplicates in source collapse to one entry before the
		' pick, and every copy of exception is removed.
		Return source.Except({exception}).Random()
	End Function

#End Region

#Region "Convert3D"

	<System.Runtime.CompilerServices.Extension()> _
	Public Function To2D(ByVal location As Point3D) As Point
		Return New Point(location.X, location.Y)
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function To2D(ByVal size As Size3D) As Size
		Return New Size(size.X, size.Y)
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function To2D(ByVal offset As Vector3D) As Vector
		Return New Vector(offset.X, offset.Y)
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Public Function To2D(ByVal offset As Vector3D, ByVal normal As Vector3D) As Vector
		' Subtracts the component along normal before dropping Z; normal should be unit length.
		' Offset (1,2,3) with normal (0,0,1) becomes (1,2,0), then (1,2).
		Return To2D(offset - normal * Vector3D.DotProduct(offset, normal))
	End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function To3D(ByVal location As Point, ByVal z As Double) As Point3D
        Return New Point3D(location.X, location.Y, z)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function To3D(ByVal offset As Vector, ByVal z As Double) As Vector3D
        Return New Vector3D(offset.X, offset.Y, z)
    End Function

#End Region

#Region "PlaySide"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetOpposite(ByVal side As PlaySide) As PlaySide
        Select Case side
            Case PlaySide.Under
                Return PlaySide.Above
            Case PlaySide.Above
                Return PlaySide.Under
            Case Else
                Throw New ArgumentException()
        End Select
    End Function

#End Region

#Region "Point3D"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetMiddle(ByVal p1 As Point3D, ByVal p2 As Point3D) As Point3D
        Dim Middle As Point3D
        Middle.X = (p1.X + p2.X) / 2
        Middle.Y = (p1.Y + p2.Y) / 2
        Middle.Z = (p1.Z + p2.Z) / 2
        Return Middle
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Length(ByVal point As Point3D) As Double
        Return CType(point, Vector3D).Length
    End Function

#End Region

#Region "Color"

	''' <summary>
	''' Expects h, s and l in 0..1. An l at or below 0 leaves R, G and B at 0, giving black, and an
	''' s of 0 gives grey. For h 0, s 1, l 0.5: temp_2 is 1 and temp_1 is 0. The shifted hues 1/3, 0
	''' and 2/3 fall in the second, first and last branches, giving 1, 0, 0, pure red.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function GetColorFromHSL(ByVal h As Double, ByVal s As Double, ByVal l As Double) As System.Windows.Media.Color
		Dim R, G, B As Double
		If l <= 0 Then
		ElseIf s = 0 Then
			R = l
			G = l
			B = l
		Else
			Dim temp_2 As Object = IIf(l <= 0.5, l * (1.0 + s), l + s - l * s)
			Dim temp_1 As Object = 2.0 * l - temp_2

			' Each channel reads the hue shifted by a third of a turn, wrapped back into 0..1 in
			' the loop below.
			Dim rgb() As Double = {h + 1.0 / 3, h, h - 1.0 / 3}
			Dim rgb_real(2) As Double
			For i As Integer = 0 To 2
				If rgb(i) < 0 Then rgb(i) += 1.0
				If rgb(i) > 1 Then rgb(i) -= 1.0
				If 6 * rgb(i) < 1 Then
					rgb_real(i) = temp_1 + (temp_2 - temp_1) * rgb(i) * 6
				ElseIf 2 * rgb(i) < 1 Then
					rgb_real(i) = temp_2
				ElseIf 3 * rgb(i) < 2 Then
					rgb_real(i) = temp_1 + (temp_2 - temp_1) * (2.0 / 3 - rgb(i)) * 6
				Else
					rgb_real(i) = temp_1
				End If
			Next

			R = rgb_real(0)
			G = rgb_real(1)
			B = rgb_real(2)
		End If

		Return System.Windows.Media.Color.FromRgb(CByte(255 * R), CByte(255 * G), CByte(255 * B))
	End Function

#End Region

#Region "Int32"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Modulo(ByVal a As Integer, ByVal b As Integer) As Integer
        ' Floored modulo: the result takes the sign of b, unlike Mod. For -1 and 6, a / b is
        ' -0.1667 and its floor is -1, giving -1 + 6 = 5.
        Return CInt(a - b * Math.Floor(a / b))
    End Function

#End Region

#Region "IEnumerable(Of T)"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Shuffle(Of T)(ByVal source As IEnumerable(Of T)) As IEnumerable(Of T)
        ' Each element gets a random sort key. OrderBy is deferred, so every enumeration of the
        ' result draws a new order.
        Return source.OrderBy(Function() Generator.Next())
	End Function

#End Region

#Region "TimeSpan"

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Multiply(ByVal interval As TimeSpan, ByVal factor As Double) As TimeSpan
        ' CLng rounds the scaled tick count to the nearest tick, half to even.
        Return TimeSpan.FromTicks(CLng(interval.Ticks * factor))
	End Function

#End Region

#Region "Model3DGroup"

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Add(ByVal parent As Model3DGroup, ByVal child As Model3D)
        parent.Children.Add(child)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Add(ByVal parent As Model3DGroup, ByVal child As Model)
        Add(parent, child.Outer)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Remove(ByVal parent As Model3DGroup, ByVal child As Model3D)
        ' A child that is not in the group raises InvalidOperationException instead of being
        ' ignored.
        If Not parent.Children.Remove(child) Then
            Throw New InvalidOperationException()
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Remove(ByVal parent As Model3DGroup, ByVal child As Model)
        Remove(parent, child.Outer)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Function Contains(ByVal parent As Model3DGroup, ByVal child As Model) As Boolean
        Return parent.Children.Contains(child.Outer)
    End Function

#End Region

#Region "ICollection(Of T)"

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub AddRange(Of T)(ByVal list As ICollection(Of T), ByVal items As IEnumerable(Of T))
        For Each item As T In items
            list.Add(item)
        Next
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub AddRange(Of T)(ByVal list As ICollection(Of T), ByVal items As IEnumerable(Of T), ByVal removeNulls As Boolean)
        If removeNulls Then
            ' The filter is lazy and runs while AddRange enumerates items.
            items = items.Where(Function(item) item IsNot Nothing)
        End If
        AddRange(list, items)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub RemoveRange(Of T)(ByVal list As ICollection(Of T), ByVal items As IEnumerable(Of T))
        ' Items absent from list are passed over without error, since ICollection.Remove just
        ' returns False.
        For Each item As T In items
            list.Remove(item)
        Next
    End Sub

#End Region

End Module
