' Builds the table model: one board rectangle of Table.BoardSize and one half-transparent gray net
' per listed play side. The board's face for each listed side gets a playable texture: the board
' color with white borders and a center line, rasterized to a 128 by 256 bitmap. An unlisted face
' gets the plain board color. Each net is a Table.NetSize rectangle stood upright by a 90 degree
' turn about Y and then shifted along Z according to its side. Every material made is added to the
' base factory's Materials list. The board and nets are built once in the constructor and reused
' by every CreateModel call.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Public Class TableFactory
    Inherits ModelFactory
    Public Sub New(factorySet As FactorySet, brush As SolidColorBrush, sides As PlaySide())
        MyBase.New(factorySet)
        _Brush = brush

        Me.Sides = sides
        Dim boardPlayableMaterial = CreateBoardPlayableMaterial(brush)
        Dim boardMaterial = New DiffuseMaterial(brush)

        Materials.Add(boardPlayableMaterial)
        Materials.Add(boardMaterial)

        ' The Above side decides the board's front material and the Under side its back material;
        ' each gets the playable texture only when listed in sides.
        Dim above = If(sides.Contains(PlaySide.Above), boardPlayableMaterial, boardMaterial)
        Dim under = If(sides.Contains(PlaySide.Under), boardPlayableMaterial, boardMaterial)

        Me.Board = CreateRectangle(above, under, Table.BoardSize)

        ' One net per entry, so a side listed twice yields two coincident nets.
        For Each itemSide In sides
            Nets.Add(CreateNet(itemSide))
        Next
    End Sub

    Private Function CreateNet(side As PlaySide) As GeometryModel3D
        ' Each net gets its own material instance, also recorded in Materials.
        Dim netMaterial = CreateNetGridMaterial()
        Materials.Add(netMaterial)
        Dim netModel = CreateRectangle(netMaterial, netMaterial, Table.NetSize)

        Dim netRotation3D As New RotateTransform3D(
        New AxisAngleRotation3D(
            axis:=New Vector3D(0, 1, 0),
            angle:=90))

        ' The shift along Z is half the net width times the side's numeric value. With a value of
        ' 1 the net spans Z from 0 to the full width, and with -1 it is mirrored to the negative
        ' half.
        Dim netTranslation3D As New TranslateTransform3D(0, 0, side * Table.NetSize.Width / 2)

        ' Rotating before translating stands the net upright about the origin first, so the shift
        ' along Z is not itself rotated.
        Dim transformGroup3D As Transform3DGroup = New Transform3DGroup
        transformGroup3D.Children.Add(netRotation3D)
        transformGroup3D.Children.Add(netTranslation3D)

        netModel.Transform = transformGroup3D

        Return netModel
    End Function

    Public ReadOnly Board As GeometryModel3D
    Public ReadOnly Nets As New List(Of GeometryModel3D)

    Private Function CreateRectangle(material As Material, backMaterial As Material, ParamArray points As Point3D()) As GeometryModel3D

        Dim model As New MeshGeometry3D
        For Each point In points
            model.Positions.Add(point)
        Next

        ' Needs exactly four points given in order around the rectangle. The two triangles split
        ' it along the diagonal from point 0 to point 2. Texture coordinates map points 0 to 3
        ' onto the corners of the texture in the same order.
        model.TriangleIndices = New Int32Collection From {0, 1, 2, 0, 2, 3}
        model.TextureCoordinates = New PointCollection From {
            New Point(0, 0),
            New Point(0, 1),
            New Point(1, 1),
            New Point(1, 0)
        }

        Return New GeometryModel3D(model, material) With {.BackMaterial = backMaterial}
    End Function

    Private Function CreateRectangle(
                material As Material,
                backMaterial As Material,
                size As Size) As GeometryModel3D

        Dim points As New List(Of Point3D)

        ' The rectangle is centered on the origin in the XY plane at Z 0. For example, a 2 by 1
        ' size gives corners from (-1,-0.5) to (1,0.5), listed counter-clockwise as seen from +Z.
        Dim halfSize As New Size(size.Width / 2, size.Height / 2)

        With points
            .Add(New Point3D(-halfSize.Width, -halfSize.Height, 0))
            .Add(New Point3D(halfSize.Width, -halfSize.Height, 0))
            .Add(New Point3D(halfSize.Width, halfSize.Height, 0))
            .Add(New Point3D(-halfSize.Width, halfSize.Height, 0))
        End With

        Return CreateRectangle(material, backMaterial, points(0), points(1), points(2), points(3))
    End Function

    Private Function CreateBoardPlayableMaterial(brush As Brush) As DiffuseMaterial
        ' The drawing is laid out in a 1 by 2 unit rectangle, so the pen thickness is relative to
        ' that area.
        Dim penBorders As Pen = New Pen(
            Brushes.White,
            thickness:=0.0234375)

        Dim groupPlayableBoard As New DrawingGroup
        Dim geometryPlayableBoard As New RectangleGeometry(New Rect(New Size(1, 2)))

        groupPlayableBoard.Children.Add(New GeometryDrawing(brush, penBorders, geometryPlayableBoard))

        ' A vertical line at x 0.5 spans the full 2-unit height and marks the center line.
        Dim lineGeometry = New LineGeometry(New Point(0.5, 0), New Point(0.5, 2))
        groupPlayableBoard.Children.Add(New GeometryDrawing(brush, penBorders, lineGeometry))

        ' The parameter is reused to hold the DrawingBrush, which is then rasterized rather than
        ' used directly.
        brush = New DrawingBrush(groupPlayableBoard)

        ' 128 by 256 keeps the drawing's 1 to 2 aspect ratio.
        Return New DiffuseMaterial(Convert(brush, 128, 256))
    End Function

    Private Function CreateNetGridMaterial() As DiffuseMaterial
        Dim colorGrid As Color = Colors.Gray
        ' An alpha of 128 out of 255 makes the net roughly half transparent.
        colorGrid.A = 128

        Return New DiffuseMaterial(New SolidColorBrush(colorGrid))
    End Function

    Private Function Convert(brush As DrawingBrush, width As Integer, height As Integer) As ImageBrush
        ' At 96 DPI one device-independent unit equals one pixel, so the rectangle drawn below
        ' fills the bitmap exactly.
        Dim bmp As New Imaging.RenderTargetBitmap(width, height, 96, 96, PixelFormats.Pbgra32)

        Dim visual As New System.Windows.Media.DrawingVisual
        ' Closing the context with Using commits the drawing before Render reads the visual.
        Using context = visual.RenderOpen
            context.DrawRectangle(brush, Nothing, New Rect(0, 0, width, height))
        End Using
        bmp.Render(visual)

        Return New ImageBrush(bmp)
    End Function

    Public Overrides Function CreateModel() As Media3D.Model3DGroup
        Dim group = New Media3D.Model3DGroup

        With group
            With .Children
                ' The board is added first, then the nets; these instances are shared by every
                ' group returned.
                .Add(Me.Board)

                For Each netModel In Me.Nets
                    .Add(netModel)
                Next
            End With
        End With

        Return group
    End Function

    ''' <summary>
    ''' Holds the original solid brush, not the textured playable material derived from it.
    ''' </summary>
    Public ReadOnly Property Brush As SolidColorBrush
    Public ReadOnly Sides As PlaySide()
End Class
