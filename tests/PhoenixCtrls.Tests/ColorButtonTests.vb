''' <summary>
''' Checks ColorButton by placing it on a white form, snapshotting it and reading pixels at fixed
''' points of the default layout. GlowButton sets colours chosen so that two probes can tell effects
''' apart: CaptionGlows searches the whole bitmap for red glow, and RingShows reads a single pixel
''' in the ring margin. Tests change properties or raise the real mouse handlers through Raise, then
''' take a fresh snapshot, so each assertion sees every change made before it in the same test. Only
''' the hover test shows its form and polls with Within5s, because its glow appears over time rather
''' than on the next paint.
''' </summary>
Public Class ColorButtonTests
    ' A default ColorButton is 130x40: the face spans x 5 to 125 and y 5 to 35, with the glow
    ' rings in the 5 px round it, and (12, 20) is on the face left of the caption.

    Private Shared Function CaptionGlows(bmp As Bitmap) As Boolean
        ' The face is black and the caption white, so only a red caption glow makes R exceed G.
        Return CountPixels(bmp, Function(c) CInt(c.R) - c.G > 40) > 0
    End Function

    ''' <summary>
    ''' Samples one pixel at x = 3, inside the 5 px ring margin left of the face, so a ring counts
    ''' as shown only where it reaches that point.
    ''' </summary>
    Private Shared Function RingShows(bmp As Bitmap) As Boolean
        ' Lime rings over the white form leave G at 255 and lower R.
        Dim c As Color = bmp.GetPixel(3, 20)
        Return c.G = 255 AndAlso c.R < 235
    End Function

    Private Shared Function GlowButton() As ColorButton
        ' A flat black face, white caption, lime ring and red caption glow keep the probes apart:
        ' only the glow lifts R over G, and only the ring tints the white margin.
        Return New ColorButton With {.GradientEnable = False, .ThemeColor = Color.Black, .ForeColor = Color.White,
                                     .GlowColor = Color.Lime, .TextGlowColor = Color.Red, .GlowText = "WWW"}
    End Function

    <Fact>
    Public Sub FaceBorderAndCaptionColours()
        Dim b As New ColorButton With {.GradientEnable = False, .ThemeColor = Color.Blue, .ThemeOpacity = 128,
                                       .BorderColor = Color.Red, .ForeColor = Color.Yellow, .GlowText = "WWW"}
        Using OnWhiteForm(b)
            Dim bmp As Bitmap = Snapshot(b)
            ' Blue at ThemeOpacity 128 over the white form blends to about (127, 127, 255): R and
            ' G are 255 × (1 − 128/255) ≈ 127, and Distance allows 6 of drift.
            Assert.InRange(Distance(bmp.GetPixel(12, 20), Color.FromArgb(127, 127, 255)), 0, 6)
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(5, 20).ToArgb())
            Assert.True(CountPixels(bmp, Function(c) c.ToArgb() = Color.Yellow.ToArgb()) > 0)

            ' Changing ForeColor must recolour the caption on the next paint and leave no yellow
            ' pixel behind.
            b.ForeColor = Color.Lime
            bmp = Snapshot(b)
            Assert.True(CountPixels(bmp, Function(c) c.ToArgb() = Color.Lime.ToArgb()) > 0)
            Assert.Equal(0, CountPixels(bmp, Function(c) c.ToArgb() = Color.Yellow.ToArgb()))

            b.ThemeOpacity = 255
            b.GradientColor = Color.Red
            b.GradientEnable = True
            bmp = Snapshot(b)
            ' With the gradient on, y = 32 near the face bottom must be nearer GradientColor red
            ' than y = 8 near its top.
            Assert.True(Distance(bmp.GetPixel(12, 32), Color.Red) < Distance(bmp.GetPixel(12, 8), Color.Red))
        End Using
    End Sub

    <Fact>
    Public Sub HoverGlowsUpAndLeaveFadesBack()
        Dim b As ColorButton = GlowButton()
        b.GlowAnimationSpeed = 10
        ' Each glow step repaints from the thread that owns the window, never from a timer's thread.
        Dim ui As Threading.Thread = Threading.Thread.CurrentThread
        Dim offThread As Boolean = False
        ' OrElse keeps the flag set once any Invalidated arrives off the test thread, so a later
        ' repaint on the test thread cannot clear it.
        AddHandler b.Invalidated, Sub() offThread = offThread OrElse Threading.Thread.CurrentThread IsNot ui
        Using f As Form = OnWhiteForm(b)
            ' The form is shown here, unlike in the other tests, because the glow arrives over
            ' time and Within5s pumps the form's messages while it waits.
            f.Show()
            Dim bmp As Bitmap = Snapshot(b)
            Assert.False(RingShows(bmp) OrElse CaptionGlows(bmp))

            Raise(b, "OnMouseEnter", EventArgs.Empty)
            ' After the enter, both the ring and the caption glow must appear within five seconds,
            ' and after the leave both must fade out again.
            Assert.True(Within5s(Function() RingShows(Snapshot(b)) AndAlso CaptionGlows(Snapshot(b))))

            Raise(b, "OnMouseLeave", EventArgs.Empty)
            Assert.True(Within5s(Function() Not RingShows(Snapshot(b)) AndAlso Not CaptionGlows(Snapshot(b))))
            Assert.False(offThread)
        End Using
    End Sub

    <Fact>
    Public Sub AlwaysGlowNeedsNoHoverAndNoneNeverGlows()
        Dim b As ColorButton = GlowButton()
        b.BorderGlowType = ColorButton.GlowTypes.AlwaysGlow
        b.TextGlowType = ColorButton.GlowTypes.AlwaysGlow
        ' Intensity 0 keeps the caption glow off even under AlwaysGlow, while the ring still shows
        ' without any hover; raising it to 3 brings the glow back.
        b.TextGlowItensity = 0
        Using OnWhiteForm(b)
            Dim bmp As Bitmap = Snapshot(b)
            Assert.True(RingShows(bmp))
            Assert.False(CaptionGlows(bmp))

            b.TextGlowItensity = 3
            Assert.True(CaptionGlows(Snapshot(b)))

            b.BorderGlowType = ColorButton.GlowTypes.None
            b.TextGlowType = ColorButton.GlowTypes.None
            Raise(b, "OnMouseEnter", EventArgs.Empty)
            ' The pause gives any glow the enter might start time to begin before the snapshot is
            ' read.
            Threading.Thread.Sleep(300)
            bmp = Snapshot(b)
            Assert.False(RingShows(bmp) OrElse CaptionGlows(bmp))
            ' The region x 10 to 119, y 10 to 29 lies inside the face, so white pixels there show
            ' the caption still drawn plainly.
            Dim face As Bitmap = bmp.Clone(New Rectangle(10, 10, 110, 20), bmp.PixelFormat)
            Assert.True(CountPixels(face, Function(c) c.ToArgb() = Color.White.ToArgb()) > 0)
        End Using
    End Sub

    <Fact>
    Public Sub LeftPressTogglesOnlyWithToggleOnMouseClick()
        Dim b As New ColorButton With {.Toggle_State = ColorButton.ToggleState.ToggleOnMouseClick, .ThemeColor = Color.Blue}
        ' The probe reads (Width − 13, 10), which is (117, 10) at the default width, where a white
        ' toggle dot is expected only while Toggled.
        Dim dotShows = Function() Snapshot(b).GetPixel(b.Width - 13, 10).ToArgb() = Color.White.ToArgb()
        Using OnWhiteForm(b)
            Assert.False(dotShows())
            ' A full left press and release turns the toggle on, and a second one turns it off.
            Raise(b, "OnMouseDown", LeftPress())
            Raise(b, "OnMouseUp", LeftPress())
            Assert.True(b.Toggled AndAlso dotShows())

            Raise(b, "OnMouseDown", LeftPress())
            Raise(b, "OnMouseUp", LeftPress())
            Assert.False(b.Toggled OrElse dotShows())

            ' With ToggleState.None, a left press leaves Toggled false.
            b.Toggle_State = ColorButton.ToggleState.None
            Raise(b, "OnMouseDown", LeftPress())
            Assert.False(b.Toggled)
        End Using
    End Sub

    <Fact>
    Public Sub PressedLookLastsUntilMouseUp()
        ' ToggleState.None keeps the press from toggling, so only the pressed look is measured.
        Dim b As New ColorButton With {.GradientEnable = False, .ThemeColor = Color.Blue, .Toggle_State = ColorButton.ToggleState.None}
        Using OnWhiteForm(b)
            Assert.Equal(Color.Blue.ToArgb(), Snapshot(b).GetPixel(12, 20).ToArgb())
            Raise(b, "OnMouseDown", LeftPress())
            ' While the left button is down, the face at (12, 20) reads about (105, 105, 255),
            ' lighter than plain blue; mouse-up restores exact blue.
            Assert.InRange(Distance(Snapshot(b).GetPixel(12, 20), Color.FromArgb(105, 105, 255)), 0, 6)
            Raise(b, "OnMouseUp", LeftPress())
            Assert.Equal(Color.Blue.ToArgb(), Snapshot(b).GetPixel(12, 20).ToArgb())

            ' With the gradient on, the pressed face is flat theme colour down to its bottom.
            b.GradientEnable = True
            b.GradientColor = Color.Red
            ' y = 32 is near the face bottom, where the gradient has moved away from blue.
            Assert.NotEqual(Color.Blue.ToArgb(), Snapshot(b).GetPixel(12, 32).ToArgb())
            Raise(b, "OnMouseDown", LeftPress())
            Assert.Equal(Color.Blue.ToArgb(), Snapshot(b).GetPixel(12, 32).ToArgb())
            Raise(b, "OnMouseUp", LeftPress())
            Assert.NotEqual(Color.Blue.ToArgb(), Snapshot(b).GetPixel(12, 32).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub DisabledShowsFaintFaceWithoutGlow()
        Dim b As ColorButton = GlowButton()
        b.ThemeColor = Color.Blue
        b.BorderGlowType = ColorButton.GlowTypes.AlwaysGlow
        b.Enabled = False
        Using OnWhiteForm(b)
            Dim bmp As Bitmap = Snapshot(b)
            ' Disabled, the face reads about (205, 205, 255), much fainter than full blue, and
            ' AlwaysGlow still draws no ring.
            Assert.InRange(Distance(bmp.GetPixel(12, 20), Color.FromArgb(205, 205, 255)), 0, 6)
            Assert.False(RingShows(bmp))
        End Using
    End Sub

    <Fact>
    Public Sub DrawingHelpersPaintOnACallersGraphics()
        ' The helpers draw on the Graphics of a separate bitmap, and the button is never placed on
        ' a form.
        Using b As New ColorButton(), bmp As New Bitmap(130, 40), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' Empty and Nothing captions draw nothing, so the bitmap stays white.
            b.DrawGlowText("", g, New SolidBrush(Color.Red), New SolidBrush(Color.Lime))
            b.DrawGlowText(Nothing, g, New SolidBrush(Color.Red), New SolidBrush(Color.Lime))
            Assert.Equal(0, CountPixels(bmp, Function(c) c.ToArgb() <> Color.White.ToArgb()))

            b.DrawGlowText("WWW", g, New SolidBrush(Color.Red), New SolidBrush(Color.Lime))
            Assert.True(CountPixels(bmp, Function(c) c.ToArgb() = Color.Red.ToArgb()) > 0)

            g.Clear(Color.White)
            ' The test expects (30, 20) painted solid blue and (11, 6), just inside the top-left
            ' of the 10, 5 corner, left white, as a filled shape with a rounded corner would be.
            b.RoundRECT(g, New Pen(Color.Blue), 10, 5, 40, 30, 20, True)
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(30, 20).ToArgb())
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(11, 6).ToArgb())
        End Using
    End Sub
End Class
