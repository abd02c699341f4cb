' Paints a Label as a rounded, themed button with an optional gradient body, a border glow,
' glowing text and a small toggle dot. All drawing happens in OnPaintBackground, which layers the
' glow rings, the body, the toggle dot, the text and the border by calling Glow, RoundRECT and
' DrawGlowText. GlowTimer and UnGlowTimer share the GlowInt level: the first raises it toward 5
' while the mouse hovers, the second lowers it toward 0 after the mouse leaves, and each tick
' invalidates so paint draws the new level. The property setters keep cached pens in step with
' their colors, but they only repaint on their own in design mode, so changes at run time show at
' the next repaint. Mouse down and up set the pressed look and, when enabled, flip Toggled.
Imports System.Drawing
Imports System.Drawing.Drawing2D
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class ColorButton
    Inherits System.Windows.Forms.Label

    ''' <summary>
    ''' Defaults are set through the properties rather than the fields, so the ThemeColor,
    ''' ThemeOpacity and BorderColor setters rebuild _MainPen and _BorderPen. Several of these
    ''' values replace the field initializers, such as RoundRadius 8 instead of 3 and Toggle_State
    ''' None instead of ToggleOnMouseClick. With Toggle_State None, clicking never flips Toggled.
    ''' </summary>
    Sub New()
        DoubleBuffered = True
        FillRounded = True
        BackColor = Color.Transparent
        BorderColor = Color.Black
        BorderGlowType = GlowTypes.GlowOnMouseEnter
        Font = New Font("Verdana", 10, FontStyle.Bold, GraphicsUnit.Point, 0)
        ForeColor = Color.WhiteSmoke
        GlowColor = Color.Black
        GradientEnable = True
        GradientColor = Color.Black
        GradientDirection = LinearGradientMode.Vertical
        GradientStrength = 50
        Cursor = Cursors.Hand
        Size = New Size(130, 40)
        Location = New Point(43, 92)
        RightToLeft = System.Windows.Forms.RightToLeft.No
        RoundRadius = 8
        TabIndex = 0
        TextAlign = ContentAlignment.MiddleCenter
        TextGlowColor = Color.White
        TextGlowItensity = 1
        TextGlowType = GlowTypes.GlowOnMouseEnter
        ThemeColor = Color.Green
        ThemeOpacity = 255
        Toggle_State = ToggleState.None
        UseCompatibleTextRendering = True
        ' Both timers tick every _GlowSpeed milliseconds, 50 by default, so a full fade of five
        ' steps takes about 250 ms.
        GlowTimer.Interval = _GlowSpeed
        UnGlowTimer.Interval = _GlowSpeed
        ' Both timers raise Elapsed on the UI thread, which reads GlowInt and owns Invalidate.
        GlowTimer.SynchronizingObject = Me
        UnGlowTimer.SynchronizingObject = Me
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Shared by the border glow and the text glow. None draws no glow, GlowOnMouseEnter follows
    ''' the animated GlowInt level, and AlwaysGlow draws a fixed full glow.
    ''' </summary>
    Public Enum GlowTypes
        GlowOnMouseEnter = 1
        AlwaysGlow = 2
        None = 0
    End Enum
    Private _fillrounded As Boolean = True
    Private _RoundRadius As Integer = 3
    Private _ThemeColor As Color = Color.Black
    Private _ThemeOpacity As Integer = 255
    Private _Gradient As Boolean = False
    Private _GradientStrength As Integer = 1
    Private _GradientColor As Color = Color.Black
    Private _BorderColor As Color = Color.Black
    Private _GradientDirection As LinearGradientMode = LinearGradientMode.Vertical
    Private _BorderGlowType As GlowTypes = GlowTypes.GlowOnMouseEnter
    Private _TextGlowType As GlowTypes = GlowTypes.GlowOnMouseEnter
    ''' <summary>
    ''' Milliseconds between glow animation steps, applied to both timers.
    ''' </summary>
    Private _GlowSpeed As Integer = 50
    Private _TextGlowColor As Color = Color.Black
    ''' <summary>
    ''' Number of widening outline passes DrawGlowText makes around the text in AlwaysGlow text
    ''' mode.
    ''' </summary>
    Private _TextGlowIntensity As Integer = 3
    Private _TextGlowEnable As Boolean = True
    ''' <summary>
    ''' Added to the alpha of every glow ring. At 1 the rings from inside to outside get alphas 41,
    ''' 21, 11, 6 and 2.
    ''' </summary>
    Private intensity As Integer = 1
    Private _GlowColor As Color = Color.Black
    Enum ToggleState
        ToggleOnMouseClick = 0 'Good for switch buttons
        None = 1
    End Enum
    Private _ToggleState As ToggleState = ToggleState.ToggleOnMouseClick
    ''' <summary>
    ''' Backing field of Toggled. When it is true, paint draws the white dot.
    ''' </summary>
    Public _Toggled As Boolean = False
    ''' <summary>
    ''' Pen width of each glow ring. Rings are 1 px apart, so at width 1 they sit side by side.
    ''' </summary>
    Dim _GlowRingWidth As Integer = 1
    Private _Autosize As Boolean = False
    ''' <summary>
    ''' The string this control's own paint code draws. It stays Nothing until GlowText is set.
    ''' </summary>
    Private _GlowText As String
    ''' <summary>
    ''' Pen whose color sets the body fill. RoundRECT fills with the pen's color, so its alpha,
    ''' taken from ThemeOpacity, sets how opaque the body is.
    ''' </summary>
    Dim _MainPen As Pen = New Pen(New SolidBrush(_ThemeColor), 1)
    Dim _BorderPen As Pen = New Pen(New SolidBrush(_BorderColor), 1)
    ''' <summary>
    ''' Cached brush for the text fill. It is recreated whenever ForeColor changes.
    ''' </summary>
    Dim _ForeGroundbrush As SolidBrush = New SolidBrush(Me.ForeColor)

    Private WithEvents GlowTimer As New System.Timers.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Private WithEvents UnGlowTimer As New System.Timers.Timer
    Private _Pressed As Boolean = False
    ''' <summary>
    ''' Glow level from 0 to 5. It is raised and lowered only by the timers, and paint reads it as
    ''' the number of border rings and, in hover text mode, as the number of text outline passes.
    ''' </summary>
    Private GlowInt As Integer = 0

    ''' <summary>
    ''' The getter also pushes the current value onto both timers. System.Timers.Timer rejects an
    ''' Interval of zero or less with ArgumentException, so a non-positive value throws here.
    ''' </summary>
    Public Property GlowAnimationSpeed() As Integer
        Get
            GlowTimer.Interval = _GlowSpeed
            UnGlowTimer.Interval = _GlowSpeed
            Return _GlowSpeed
        End Get
        Set(ByVal value As Integer)
            _GlowSpeed = value
            GlowTimer.Interval = _GlowSpeed
            UnGlowTimer.Interval = _GlowSpeed
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Used as an alpha value for the body pen and the gradient ends. Color.FromArgb throws
    ''' ArgumentException for values outside 0 to 255.
    ''' </summary>
    Public Property ThemeOpacity() As Integer
        Get
            _MainPen = New Pen(New SolidBrush(Color.FromArgb(_ThemeOpacity, _ThemeColor)), 1)
            Return _ThemeOpacity
        End Get
        Set(ByVal value As Integer)
            _ThemeOpacity = value
            _MainPen = New Pen(New SolidBrush(Color.FromArgb(_ThemeOpacity, _ThemeColor)), 1)
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' RoundRECT uses this both as the inset of the straight edges and as the width and height of
    ''' each corner arc's bounding box.
    ''' </summary>
    Public Property RoundRadius() As Integer
        Get
            Return _RoundRadius
        End Get
        Set(ByVal value As Integer)
            _RoundRadius = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property BorderGlowType() As GlowTypes
        Get
            Return _BorderGlowType
        End Get
        Set(ByVal value As GlowTypes)
            _BorderGlowType = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property TextGlowType() As GlowTypes
        Get
            Return _TextGlowType
        End Get
        Set(ByVal value As GlowTypes)
            _TextGlowType = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property GlowText() As String
        Get
            Return _GlowText
        End Get
        Set(ByVal value As String)
            _GlowText = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property Toggle_State() As ToggleState
        Get
            Return _ToggleState
        End Get
        Set(ByVal value As ToggleState)
            _ToggleState = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting it in code only stores the value. The dot appears or disappears at the next repaint,
    ''' except in design mode.
    ''' </summary>
    Public Property Toggled() As Boolean
        Get
            Return _Toggled
        End Get
        Set(ByVal value As Boolean)
            _Toggled = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property GradientEnable() As Boolean
        Get
            Return _Gradient
        End Get
        Set(ByVal value As Boolean)
            _Gradient = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Adds height to the gradient rectangle beyond the control. On a 40 px control with strength
    ''' 50 in vertical mode, the gradient spans 90 px, so the bottom edge reaches only about 44% of
    ''' the way from ThemeColor to GradientColor.
    ''' </summary>
    Public Property GradientStrength() As Integer
        Get
            Return _GradientStrength
        End Get
        Set(ByVal value As Integer)
            _GradientStrength = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property ThemeColor() As Color
        Get
            _MainPen = New Pen(New SolidBrush(Color.FromArgb(_ThemeOpacity, _ThemeColor)), 1)
            Return _ThemeColor
        End Get
        Set(ByVal value As Color)
            _ThemeColor = value
            _MainPen = New Pen(New SolidBrush(Color.FromArgb(_ThemeOpacity, _ThemeColor)), 1)
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property [FillRounded]() As Boolean
        Get
            Return _fillrounded
        End Get
        Set(ByVal value As Boolean)
            _fillrounded = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Reads straight through to the base class.
    ''' </summary>
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            ' Comparisons run left to right, so this is ((_Autosize = value) = False) And
            ' (_Autosize = False), which is true only when value is True and _Autosize is False.
            ' Trace: the first True is absorbed, leaving base AutoSize False while _Autosize
            ' becomes True; every later set, True or False, passes straight through to the base.
            If _Autosize = value = False And _Autosize = False Then
                MyBase.AutoSize = False
                _Autosize = value
            Else
                MyBase.AutoSize = value
            End If
        End Set
    End Property

    Public Property TextGlowColor() As Color
        Get
            Return _TextGlowColor
        End Get
        Set(ByVal value As Color)
            _TextGlowColor = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property


    Public Property TextGlowItensity() As Integer
        Get
            Return _TextGlowIntensity
        End Get
        Set(ByVal value As Integer)
            _TextGlowIntensity = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property GradientColor() As Color
        Get
            Return _GradientColor
        End Get
        Set(ByVal value As Color)
            _GradientColor = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property GlowColor() As Color
        Get
            Return _GlowColor
        End Get
        Set(ByVal value As Color)
            _GlowColor = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    Public Property GradientDirection() As LinearGradientMode
        Get
            Return _GradientDirection
        End Get
        Set(ByVal value As LinearGradientMode)
            _GradientDirection = value
            If Me.DesignMode Then Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The getter also rebuilds _BorderPen from the current color.
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            _BorderPen = New Pen(New SolidBrush(_BorderColor), 1)
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
            _BorderPen = New Pen(New SolidBrush(_BorderColor), 1)
            If Me.DesignMode Then Invalidate()
        End Set
    End Property
#End Region

#Region "Draw"
    ''' <summary>
    ''' The whole button is painted here. Shapes are inset 5 px on each side, which leaves the outer
    ''' 5 px band, insets 0 to 4, for the glow rings.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs) 'This sub draws our control on the screen
        MyBase.OnPaintBackground(e)
        With e.Graphics
            .SmoothingMode = SmoothingMode.AntiAlias
            .CompositingQuality = CompositingQuality.HighSpeed
            .InterpolationMode = InterpolationMode.NearestNeighbor
            .TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            ' A disabled control draws only a faint body and plain text: no glow, toggle dot or
            ' border.
            If Not Me.Enabled Then 'If our control is disabled (button.enable=false)

                ' Alpha 50 over the theme color makes the disabled body faint whatever
                ' ThemeOpacity is.
                Dim disabledPen As New Pen(New SolidBrush(Color.FromArgb(50, _MainPen.Color)))
                RoundRECT(e.Graphics, disabledPen, 5, 5, Width - 10, Height - 10, _RoundRadius, _fillrounded, False)
                Dim s As New StringFormat()
                s.Alignment = StringAlignment.Center
                s.LineAlignment = StringAlignment.Center
                Dim tr As New Rectangle(5, 5, Width - 10, Height - 10)
                e.Graphics.DrawString(_GlowText, Font, _ForeGroundbrush, tr, s)
                e.Graphics.DrawString(GlowText, Font, _ForeGroundbrush, tr, s)
                disabledPen.Dispose()
            Else

                ' In hover mode the number of rings follows GlowInt, so at level 0 nothing is
                ' drawn. With None, neither call runs.
                If _BorderGlowType = GlowTypes.GlowOnMouseEnter Then
                    Glow(e.Graphics, False)
                End If

                If _BorderGlowType = GlowTypes.AlwaysGlow Then
                    Glow(e.Graphics, True)
                End If

                ' While pressed, a gradient button shows a flat theme-color body because Grad is
                ' left False. A flat button instead drops to alpha 150 so the press is visible.
                If _Pressed = True Then
                    If _Gradient = True Then
                        RoundRECT(e.Graphics, _MainPen, 5, 5, Width - 10, Height - 10, _RoundRadius, _fillrounded)
                    Else
                        Dim pressedPen As New Pen(New SolidBrush(Color.FromArgb(150, _MainPen.Color)))
                        RoundRECT(e.Graphics, pressedPen, 5, 5, Width - 10, Height - 10, _RoundRadius, _fillrounded)
                        pressedPen.Dispose()
                    End If
                Else
                    ' When _Gradient is true, RoundRECT first fills solid and then lays the
                    ' gradient over it.
                    RoundRECT(e.Graphics, _MainPen, 5, 5, Width - 10, Height - 10, _RoundRadius, _fillrounded, _Gradient)
                End If
                Dim glowBrush As New SolidBrush(_TextGlowColor)
                ' The dot is a 5x5 circle 8 px from the top and 15 px from the right edge.
                If Toggled = True Then
                    .FillEllipse(Brushes.White, Width - 15, 8, 5, 5)
                    ' In hover text mode, a toggled button gets a fixed 3-pass text glow even at
                    ' GlowInt 0. The Select below then draws the text again on top.
                    If _TextGlowType = GlowTypes.GlowOnMouseEnter Then
                        DrawGlowText(_GlowText, e.Graphics, _ForeGroundbrush, glowBrush, 3)
                    End If
                End If

                ' In hover mode GlowInt sets the number of passes, and at 0 the loop is skipped,
                ' leaving plain filled text. AlwaysGlow uses TextGlowItensity instead.
                Select Case _TextGlowType
                    Case GlowTypes.GlowOnMouseEnter
                        DrawGlowText(_GlowText, e.Graphics, _ForeGroundbrush, glowBrush, GlowInt)
                    Case GlowTypes.AlwaysGlow
                        DrawGlowText(_GlowText, e.Graphics, _ForeGroundbrush, glowBrush, _TextGlowIntensity)
                    Case GlowTypes.None
                        Dim s As New StringFormat()
                        s.Alignment = StringAlignment.Center
                        s.LineAlignment = StringAlignment.Center

                        Dim tr As New Rectangle(5, 5, Width - 10, Height - 10)
                        .DrawString(_GlowText, Font, _ForeGroundbrush, tr, s)

                        .DrawString(GlowText, Font, _ForeGroundbrush, tr, s)
                End Select
                glowBrush.Dispose()

                ' The border is drawn last and unfilled, so it sits above the body and the text.
                RoundRECT(e.Graphics, _BorderPen, 5, 5, Width - 10, Height - 10, _RoundRadius)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws up to five concentric ring outlines from inset 4 outward to inset 0, each fainter than
    ''' the one inside it. With always set, all five are drawn. Otherwise GlowInt picks how many,
    ''' starting from the innermost, and a value of 0 or above 5 draws none. When FillRounded is
    ''' true, each ring is also filled, so the translucent fills stack toward the center.
    ''' </summary>
    Public Function Glow(ByVal e As Graphics, Optional ByVal always As Boolean = False)
        If always = True Then
            RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
            RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(20 + intensity, _GlowColor)), _GlowRingWidth), 3, 3, Me.Width - 6, Me.Height - 6, _RoundRadius, _fillrounded)
            RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(10 + intensity, _GlowColor)), _GlowRingWidth), 2, 2, Me.Width - 4, Me.Height - 4, _RoundRadius, _fillrounded)
            RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(5 + intensity, _GlowColor)), _GlowRingWidth), 1, 1, Me.Width - 2, Me.Height - 2, _RoundRadius, _fillrounded)
            RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(1 + intensity, _GlowColor)), _GlowRingWidth), 0, 0, Me.Width - 0, Me.Height - 0, _RoundRadius, _fillrounded)
        Else
            Select Case GlowInt
                Case 1
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
                Case 2
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(20 + intensity, _GlowColor)), _GlowRingWidth), 3, 3, Me.Width - 6, Me.Height - 6, _RoundRadius, _fillrounded)
                Case 3
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(20 + intensity, _GlowColor)), _GlowRingWidth), 3, 3, Me.Width - 6, Me.Height - 6, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(10 + intensity, _GlowColor)), _GlowRingWidth), 2, 2, Me.Width - 4, Me.Height - 4, _RoundRadius, _fillrounded)
                Case 4
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(20 + intensity, _GlowColor)), _GlowRingWidth), 3, 3, Me.Width - 6, Me.Height - 6, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(10 + intensity, _GlowColor)), _GlowRingWidth), 2, 2, Me.Width - 4, Me.Height - 4, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(5 + intensity, _GlowColor)), _GlowRingWidth), 1, 1, Me.Width - 2, Me.Height - 2, _RoundRadius, _fillrounded)
                Case 5
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(40 + intensity, _GlowColor)), _GlowRingWidth), 4, 4, Me.Width - 8, Me.Height - 8, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(20 + intensity, _GlowColor)), _GlowRingWidth), 3, 3, Me.Width - 6, Me.Height - 6, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(10 + intensity, _GlowColor)), _GlowRingWidth), 2, 2, Me.Width - 4, Me.Height - 4, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(5 + intensity, _GlowColor)), _GlowRingWidth), 1, 1, Me.Width - 2, Me.Height - 2, _RoundRadius, _fillrounded)
                    RoundRECT(e, New Pen(New SolidBrush(Color.FromArgb(1 + intensity, _GlowColor)), _GlowRingWidth), 0, 0, Me.Width - 0, Me.Height - 0, _RoundRadius, _fillrounded)
            End Select
        End If
    End Function


    ''' <summary>
    ''' Builds a closed path going clockwise from the top edge, made of four straight edges and four
    ''' corner arcs. It strokes the path with p, then can fill it solid with p's color, then can
    ''' fill it with the theme gradient.
    ''' </summary>
    Public Function RoundRECT(ByVal g As Graphics, ByVal p As Pen, ByVal x As Integer, _
 ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, _
 ByVal radius As Integer, Optional ByVal FILL As Boolean = False, Optional ByVal Grad As Boolean = False) 'This function draws our rounded rectangle.
        Dim r As New GraphicsPath
        'This part contains the code to draw our rounded rectangle.
        r.AddLine(x + radius, y, (x + width) - radius, y) 'Line 1
        ' Arc angles are in degrees, measured clockwise from the positive x axis: 270 starts at
        ' the top of the top-right corner, 0 at its right side, 90 at the bottom and 180 at the
        ' left.
        r.AddArc((x + width) - radius, y, radius, radius, 270, 90) 'Curve 1
        r.AddLine((x + width), y + radius, (x + width), (y + height) - radius) 'Line 2
        r.AddArc((x + width) - radius, (y + height) - radius, radius, radius, 0, 90) 'Curve 2
        r.AddLine((x + width) - radius, (y + height), x + radius, (y + height)) 'Line 3
        r.AddArc(x, (y + height) - radius, radius, radius, 90, 90) 'Curve 3
        r.AddLine(x, (y + height) - radius, x, y + radius) 'Line 4.
        r.AddArc(x, y, radius, radius, 180, 90) 'Curve 4
        r.CloseFigure()

        g.DrawPath(p, r)

        ' The solid fill reuses the outline pen's color, alpha included.
        If FILL Then
            Dim MyBrush As New SolidBrush(p.Color)
            g.FillPath(MyBrush, r)
            MyBrush.Dispose()
        End If

        If Grad Then
            ' The gradient rectangle is anchored to the whole control, not to the path, so every
            ' call blends the same way across the control.
            Dim mRect As New RectangleF(0, 0, Me.Width, Me.Height + _GradientStrength)
            Dim GradientBrush As New LinearGradientBrush(mRect, Color.FromArgb(_ThemeOpacity, _ThemeColor), Color.FromArgb(_ThemeOpacity, _GradientColor), _GradientDirection)
            g.FillPath(GradientBrush, r)
            GradientBrush.Dispose()
        End If

        r.Dispose()
    End Function

    ''' <summary>
    ''' Turns the text into a path centered in the inset rectangle and strokes it INTENSITY times
    ''' with pens of width 1, 2, and so on. Then it fills the glyphs with BrushColor. Strokes
    ''' overlap near the outline, so with 3 passes the edge gets three alpha-30 layers while the
    ''' outermost band gets one, giving a soft falloff. An INTENSITY of 0 or less draws plain filled
    ''' text.
    ''' </summary>
    Public Sub DrawGlowText(ByVal iText As String, ByVal gr As Graphics, ByVal BrushColor As SolidBrush, ByVal GlowBrush As SolidBrush, Optional ByVal INTENSITY As Integer = 3)
        Dim s As New StringFormat()
        s.Alignment = StringAlignment.Center
        s.LineAlignment = StringAlignment.Center

        ' Same 5 px inset as the body, so the text centers within the drawn button.
        Dim tr As New Rectangle(5, 5, Width - 10, Height - 10)
        Dim gr_path As New Drawing2D.GraphicsPath

        ' If AddString throws, the path stays empty and nothing is drawn. _GlowText starts as Nothing
        ' until GlowText is set.
        Try : gr_path.AddString(iText, Font.FontFamily, Font.Style, Font.Size, tr, s) : Catch ex As Exception : End Try

        For i As Integer = 1 To INTENSITY
            ' Every pass uses a fixed alpha of 30 over GlowBrush's color, so only the glow brush's
            ' RGB is used.
            Dim glowPen As New Pen(Color.FromArgb(30, GlowBrush.Color), i)
            glowPen.LineJoin = Drawing2D.LineJoin.Round
            gr.DrawPath(glowPen, gr_path)
            glowPen.Dispose()
        Next i
        gr.FillPath(BrushColor, gr_path)
        gr_path.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Repaint to switch between the disabled and normal branches of OnPaintBackground.
    ''' </summary>
    Private Sub ColorButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        Invalidate()
    End Sub

    Private Sub ColorButton_ForeColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ForeColorChanged
        ' The old brush is disposed before it is replaced, because paint always uses the cached
        ' brush rather than ForeColor directly.
        _ForeGroundbrush.Dispose()
        _ForeGroundbrush = New SolidBrush(Me.ForeColor)
        Invalidate()
    End Sub

    Private Sub ColorButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' The toggle flips on press, not on release, and before _Pressed is set.
        If _ToggleState = ToggleState.ToggleOnMouseClick Then
            If Toggled = True Then
                Toggled = False
            Else
                Toggled = True
            End If
            Invalidate()
        End If
        ' The pressed look lasts until MouseUp clears the flag.
        _Pressed = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' The glow only grows in hover mode. Stopping UnGlowTimer keeps the two timers from both
    ''' changing GlowInt, so a fade that is partly done reverses from its current level.
    ''' </summary>
    Private Sub ColorButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        If _BorderGlowType = GlowTypes.GlowOnMouseEnter Then
            GlowTimer.Start()
            UnGlowTimer.Stop()
        End If
    End Sub

    ''' <summary>
    ''' The fade-out starts on every leave, whatever the glow type. If GlowInt is already 0, the
    ''' first tick just stops the timer.
    ''' </summary>
    Private Sub ColorButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Invalidate()
        GlowTimer.Stop()
        UnGlowTimer.Start()
    End Sub

    Private Sub ColorButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        _Pressed = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' Each tick raises GlowInt by one, from 0 to 5 over five ticks, and the sixth tick stops the
    ''' timer. The stop call on the untyped sender is resolved at run time.
    ''' </summary>
    Private Sub GlowTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles GlowTimer.Elapsed
        If GlowInt = 5 Then
            sender.stop()
            Invalidate()
        Else
            GlowInt = GlowInt + 1
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of GlowTimer_Elapsed: one step down per tick, and the timer stops once GlowInt
    ''' reaches 0.
    ''' </summary>
    Private Sub UnGlowTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles UnGlowTimer.Elapsed
        If GlowInt = 0 Then
            sender.stop()
            Invalidate()
        Else
            GlowInt = GlowInt - 1
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Paint always centers text with its own StringFormat, so TextAlign does not affect where this
    ''' control's paint code draws the text.
    ''' </summary>
    Private Sub ColorButton_TextAlignChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextAlignChanged
        Invalidate()
    End Sub

End Class
