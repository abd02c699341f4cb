''' <summary>
''' Checks ColorPanel's drawing and mouse handling by snapshotting it on a white form and comparing
''' pixels at fixed points of the default layout. PlainPanel gives a flat blue body with border,
''' emboss and vertical splitter off, so a test can turn on one feature and look for its colour.
''' Snapshot renders through DrawToBitmap. Tests that must see what the window actually shows after
''' a run-time change show the form, pump messages and read the screen with OnScreen. The z-order
''' test uses a bare form and checks child indexes.
''' </summary>
Public Class ColorPanelTests
    ' A default ColorPanel is 180x136 with a 5 px shadow margin: the body spans x 5 to 174 and
    ' y 5 to 130, and x = 90, y = 68 is the middle of it.

    Private Shared Function PlainPanel() As ColorPanel
        Return New ColorPanel With {.FillColor = Color.Blue, .GradientEnable = False, .Border = False,
                                    .EmboseType = ColorPanel.EmboseTypes.None, .SplitterV = 0}
    End Function

    <Fact>
    Public Sub BodyIsFillColorAtFillOpacityOrAGradient()
        Dim p As New ColorPanel With {.FillColor = Color.Red, .GradientEnable = False}
        Using OnWhiteForm(p)
            ' (90, 88) is inside the body below its middle, where the default panel shows plain
            ' FillColor.
            Assert.Equal(Color.Red.ToArgb(), Snapshot(p).GetPixel(90, 88).ToArgb())

            p.DropShadow = False
            p.FillOpacity = 128
            ' Red at FillOpacity 128 over white blends to about (255, 127, 127): G and B are 255 ×
            ' (1 − 128/255) ≈ 127.
            Assert.InRange(Distance(Snapshot(p).GetPixel(90, 88), Color.FromArgb(255, 127, 127)), 0, 6)

            p.FillOpacity = 255
            p.DropShadow = True
            p.FillColor = Color.Blue
            p.GradientColor = Color.Red
            p.GradientEnable = True
            Dim bmp As Bitmap = Snapshot(p)
            ' The gradient runs from FillColor at the top to GradientColor at the bottom, so y =
            ' 125 must be nearer red than y = 10.
            Assert.True(Distance(bmp.GetPixel(90, 125), Color.Red) < Distance(bmp.GetPixel(90, 10), Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub BorderIsStrokedAtBorderSizeAndRadiusZeroIsSquare()
        Dim p As ColorPanel = PlainPanel()
        p.BorderColor = Color.Red
        p.RoundRadius = 20
        Using OnWhiteForm(p)
            ' With Border off, x = 5, the body's left edge, is fill blue.
            Assert.Equal(Color.Blue.ToArgb(), Snapshot(p).GetPixel(5, 68).ToArgb())

            p.Border = True
            Dim bmp As Bitmap = Snapshot(p)
            ' A 1 px border lies exactly on x = 5 and not at x = 4 outside it, and at (6, 6) the
            ' 20 px radius has curved the stroke away from the corner.
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(5, 68).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(4, 68).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(6, 6).ToArgb())

            p.BorderSize = 3
            ' BorderSize 3 widens the stroke enough to reach x = 4.
            Assert.Equal(Color.Red.ToArgb(), Snapshot(p).GetPixel(4, 68).ToArgb())

            p.RoundRadius = 0
            ' RoundRadius 0 gives a square corner, so the border passes through (5, 5).
            Assert.Equal(Color.Red.ToArgb(), Snapshot(p).GetPixel(5, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DropShadowLiesWherePositionSays()
        Dim p As ColorPanel = PlainPanel()
        p.DropShadowColor = Color.Red
        Using OnWhiteForm(p)
            ' Left, top, right and bottom of the body, in the shadow margin.
            Dim sides As Point() = {New Point(2, 68), New Point(90, 2), New Point(177, 68), New Point(90, 133)}
            ' A red shadow over white lowers G, so G below 240 marks a sampled side as shaded; the
            ' default position shades all four sides.
            Dim shaded = Function(bmp As Bitmap) sides.Select(Function(s) bmp.GetPixel(s.X, s.Y).G < 240).ToArray()

            Assert.Equal({True, True, True, True}, shaded(Snapshot(p)))
            p.DropShadowPosition = ColorPanel.DropShadowPositions.Top
            ' Top shades the left and top sides, and Bottom shades the right and bottom sides.
            Assert.Equal({True, True, False, False}, shaded(Snapshot(p)))
            p.DropShadowPosition = ColorPanel.DropShadowPositions.Bottom
            Assert.Equal({False, False, True, True}, shaded(Snapshot(p)))

            p.DropShadow = False
            Dim bmp2 As Bitmap = Snapshot(p)
            ' Without the shadow the body fills the margin, so x = 1 and x = 178 are body blue.
            Assert.Equal(Color.Blue.ToArgb(), bmp2.GetPixel(1, 68).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bmp2.GetPixel(178, 68).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DropShadowOffAtRunTimeRepaintsTheBodyToTheEdges()
        Dim p As New ColorPanel With {.FillColor = Color.Red, .GradientEnable = False, .Size = New Size(200, 150)}
        Using f As Form = OnWhiteForm(p)
            f.Show()
            Application.DoEvents()
            ' The shadow goes off after the form is shown, and OnScreen reads the window itself,
            ' so the test passes only if the change repaints the old margin: (2, 75) was shadow
            ' and must now be red.
            p.DropShadow = False
            Assert.Equal(Color.Red.ToArgb(), OnScreen(p).GetPixel(2, 75).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub EmbossLineFollowsEmboseType()
        Dim p As ColorPanel = PlainPanel()
        p.EmboseColor = Color.Red
        p.EmboseOpacity = 255
        Using OnWhiteForm(p)
            ' y = 6 is one pixel inside the body top at 5, and y = 129 one inside its bottom at
            ' 130, where the Top and Bottom emboss lines are drawn.
            Dim red = Function(y As Integer) Snapshot(p).GetPixel(90, y).ToArgb() = Color.Red.ToArgb()
            Assert.False(red(6) OrElse red(129))
            p.EmboseType = ColorPanel.EmboseTypes.Top
            Assert.True(red(6) AndAlso Not red(129))
            p.EmboseType = ColorPanel.EmboseTypes.Bottom
            Assert.True(red(129) AndAlso Not red(6))
        End Using
    End Sub

    <Fact>
    Public Sub SplittersDrawGroovesAtTheirOffsets()
        Dim p As ColorPanel = PlainPanel()
        Using OnWhiteForm(p)
            Dim darker = Function(bmp As Bitmap, a As Point, b As Point) bmp.GetPixel(a.X, a.Y).GetBrightness() < bmp.GetPixel(b.X, b.Y).GetBrightness()
            ' SplitterV 30 puts a groove at y = 5 + 30 = 35, darker than y = 33 above it, and
            ' SplitterH 50 puts one at x = 5 + 50 = 55, darker than x = 53.
            Dim grooveV = Function(bmp As Bitmap) darker(bmp, New Point(90, 35), New Point(90, 33))
            Dim grooveH = Function(bmp As Bitmap) darker(bmp, New Point(55, 68), New Point(53, 68))
            Dim plain As Bitmap = Snapshot(p)
            ' The plain panel must show neither groove, so the later pass shows that the offsets
            ' drew them.
            Assert.False(grooveV(plain) OrElse grooveH(plain))

            p.SplitterV = 30
            p.SplitterH = 50
            Dim split As Bitmap = Snapshot(p)
            Assert.True(grooveV(split) AndAlso grooveH(split))
        End Using
    End Sub

    <Fact>
    Public Sub ChildrenShowInsideAndMoveWithThePanel()
        Dim p As ColorPanel = PlainPanel()
        p.Size = New Size(100, 80)
        Dim child As New Label With {.BackColor = Color.Lime, .Location = New Point(20, 20), .Size = New Size(30, 20)}
        p.Controls.Add(child)
        Using f As Form = OnWhiteForm(p)
            f.Show()
            Application.DoEvents()
            Assert.Same(p, child.Parent)
            ' The label covers x and y 20 to 49 in panel coordinates, so (30, 30) must show its
            ' lime.
            Assert.Equal(Color.Lime.ToArgb(), OnScreen(p).GetPixel(30, 30).ToArgb())

            Dim before As Point = child.PointToScreen(Point.Empty)
            p.Left += 40
            ' Moving the panel 40 px right moves the child's screen position by the same 40 px.
            Assert.Equal(before.X + 40, child.PointToScreen(Point.Empty).X)

            ' Where the old shadow margin was, the body shows at once.
            p.Size = New Size(200, 150)
            ' At 100x80 the old margin ran x 95 to 99 and y 75 to 79; (97, 40) and (50, 77) fall
            ' there and must be blue right after the resize.
            Dim bmp As Bitmap = OnScreen(p)
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(97, 40).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(50, 77).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub LeftPressOnMoveableBringsItToFrontUnlessDragMainForm()
        Dim under As New ColorPanel()
        Dim p As New ColorPanel With {.Moveable = True}
        Using f As New Form()
            f.Controls.Add(under)
            f.Controls.Add(p)
            ' p is added second, so it sits at index 1; index 0 is the front of the z-order.
            Assert.Equal(1, f.Controls.GetChildIndex(p))

            ' A right press leaves the order unchanged.
            Raise(p, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 20, 20, 0))
            Assert.Equal(1, f.Controls.GetChildIndex(p))

            p.DragMainForm = True
            ' With DragMainForm on, even a left press leaves p where it is; with it off, the left
            ' press brings p to index 0.
            Raise(p, "OnMouseDown", LeftPress())
            Assert.Equal(1, f.Controls.GetChildIndex(p))

            p.DragMainForm = False
            Raise(p, "OnMouseDown", LeftPress())
            Assert.Equal(0, f.Controls.GetChildIndex(p))
        End Using
    End Sub
End Class
