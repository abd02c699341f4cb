' Draws a panel as a rounded box with a layered drop shadow, a solid or vertical-gradient body, an
' optional border, a one-pixel emboss highlight and optional groove lines, and can let the user
' drag the panel or its form. OnPaint reads the private fields and calls the shadow, box, emboss
' and splitter helpers in that back-to-front order, all sized from Width, Height and the margin
' _Pads. Every property setter stores its value and calls Refresh, so any change repaints at once.
' _mainPen carries the fill colour and is rebuilt whenever the fill colour, opacity or gradient
' colour is read or set. Dragging works by handing a left mouse press to Windows as a title-bar
' press.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' The ParentControlDesigner lets the Windows Forms designer treat the panel as a container, so
''' controls can be dropped into it at design time.
''' </summary>
<Designer("System.Windows.Forms.Design.ParentControlDesigner,System.Design", GetType(System.ComponentModel.Design.IDesigner))> _
Public Class ColorPanel
    Inherits System.Windows.Forms.Panel

#Region "Variables"
    Private _BorderColor As Color = Color.Black
    Private _FillColor As Color = Color.White
    ''' <summary>
    ''' Alpha shared by the body fill, both gradient ends and the border pen; held as a byte so it
    ''' always fits Color.FromArgb.
    ''' </summary>
    Private _FillOpacity As Byte = 255
    Private _Gradient As Boolean = False
    ''' <summary>
    ''' Extra pixels that the gradient ramp runs past the box height, as used in Roundr.
    ''' </summary>
    Private _GradientStrength As Integer = 50
    Private _GradientColor As Color = Color.Black
    Private _gradientEnable As Boolean = True
    Private _EmboseColor As Color = Color.White
    Private _EmboseOpacity As Byte = 100
    ''' <summary>
    ''' Width and height of each corner arc's bounding square, in pixels; 0 gives square corners.
    ''' </summary>
    Private _RoundRadius As Integer = 3
    ''' <summary>
    ''' Field initialisers run in declaration order, so this pen is built from the opacity 255 and
    ''' white fill declared above. Only its colour is used, as the body's solid fill colour.
    ''' </summary>
    Private _mainPen As Pen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
    Private _DropShadow As Boolean = True
    Private _dropshadowpos As DropShadowPositions = DropShadowPositions.All
    Private _Dropshadowintensity As Integer = 5
    Private _dropshadowcolor As Color = Color.Black
    ''' <summary>
    ''' _splitterV is the y offset, from the top margin, of a horizontal groove, and _splitterH is
    ''' the x offset of a vertical one; 0 hides each.
    ''' </summary>
    Private _splitterV As Integer = 0
    Private _splitterH As Integer = 20
    Private _Moveable As Boolean = False
    Private _border As Boolean = True
    Private _bordersize As Integer = 1
    Private _EmboseType As EmboseTypes = EmboseTypes.Top
    Private _CanDragMainForm As Boolean = False
    ''' <summary>
    ''' Margin in pixels left around the box for the shadow rings. DropShadow sets it to 5 or 0, and
    ''' every paint coordinate is offset by it.
    ''' </summary>
    Private _Pads As Integer = 5
#End Region

#Region "DLL Imports"
    ''' <summary>
    ''' ReleaseCapture, followed by WM_NCLBUTTONDOWN sent with HTCAPTION, makes Windows treat a
    ''' client-area press as a press on the title bar, which starts its own window-move loop. Only
    ''' the MouseDown handler uses these.
    ''' </summary>
    Private Declare Sub ReleaseCapture Lib "user32" ()

    Private Declare Sub SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, _
       ByVal wMsg As Integer, ByVal wParam As Integer, _
       ByVal lParam As Integer)

    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTCAPTION As Integer = 2
#End Region

#Region "Enums"
    ''' <summary>
    ''' None skips embossing in OnPaint; Top and Bottom draw one highlight line, and All traces the
    ''' whole inset outline.
    ''' </summary>
    Enum EmboseTypes As Integer
        Top = 1
        Bottom = 2
        All = 3
        None = 4
    End Enum

    ''' <summary>
    ''' Chooses how DropShadowplace places the five rings: shifted up-left, shifted down-right, or
    ''' grown outward on every side.
    ''' </summary>
    Enum DropShadowPositions As Integer
        Top = 1
        Bottom = 2
        All = 3
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Like every setter in this region, this stores the value without checks and calls Refresh so
    ''' the change is painted at once; in design mode Refresh runs a second time.
    ''' </summary>
    Property DropShadowPosition As DropShadowPositions
        Get
            Return _dropshadowpos
        End Get
        Set(ByVal value As DropShadowPositions)
            _dropshadowpos = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property EmboseOpacity As Byte
        Get
            Return _EmboseOpacity
        End Get
        Set(ByVal value As Byte)
            _EmboseOpacity = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property Border As Boolean
        Get
            Return _border
        End Get
        Set(ByVal value As Boolean)
            _border = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property Moveable As Boolean
        Get
            Return _Moveable
        End Get
        Set(ByVal value As Boolean)
            _Moveable = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property DragMainForm() As Boolean
        Get
            Return _CanDragMainForm
        End Get
        Set(ByVal value As Boolean)
            _CanDragMainForm = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property DropShadow As Boolean
        Get
            Return _DropShadow
        End Get
        Set(ByVal value As Boolean)
            _DropShadow = value
            ' The margin must match the five one-pixel ring steps in DropShadowplace. With 5 the
            ' outermost ring reaches pixel 0; with 0 the box fills the control edge to edge.
            If value = True Then
                _Pads = 5
            Else
                _Pads = 0
            End If
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property GradientEnable As Boolean
        Get
            Return _gradientEnable
        End Get
        Set(ByVal value As Boolean)
            _gradientEnable = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property BorderSize As Integer
        Get
            Return _bordersize
        End Get
        Set(ByVal value As Integer)
            _bordersize = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property SplitterH As Integer
        Get
            Return _splitterH
        End Get
        Set(ByVal value As Integer)
            _splitterH = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property SplitterV As Integer
        Get
            Return _splitterV
        End Get
        Set(ByVal value As Integer)
            _splitterV = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property DropShadowIntensity As Integer
        Get
            Return _Dropshadowintensity
        End Get
        Set(ByVal value As Integer)
            ' Capped at 185, so the strongest ring's alpha, 70 plus this, stays within 255.
            _Dropshadowintensity = Math.Min(value, 185)
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property EmboseType() As EmboseTypes
        Get
            Return _EmboseType
        End Get
        Set(ByVal value As EmboseTypes)
            _EmboseType = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property EmboseColor As Color
        Get
            Return _EmboseColor
        End Get
        Set(ByVal value As Color)
            _EmboseColor = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property GradientStrength As Integer
        Get
            Return _GradientStrength
        End Get
        Set(ByVal value As Integer)
            _GradientStrength = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property DropShadowColor As Color
        Get
            Return _dropshadowcolor
        End Get
        Set(ByVal value As Color)
            _dropshadowcolor = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property GradientColor As Color
        Get
            ' Reading this also rebuilds _mainPen from the current fill colour and opacity. The
            ' gradient colour is not part of that pen, because Roundr reads it straight from the
            ' field.
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Return _GradientColor
        End Get
        Set(ByVal value As Color)
            _GradientColor = value
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property FillColor() As Color
        Get
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Return _FillColor
        End Get
        Set(ByVal value As Color)
            _FillColor = value
            ' Rebuilt so that the body's solid fill in Roundr, which takes its colour from this
            ' pen, picks up the new colour.
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            _BorderColor = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property FillOpacity As Integer
        Get
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Return _FillOpacity
        End Get
        Set(ByVal value As Integer)
            ' CByte throws OverflowException for values below 0 or above 255, so those are
            ' rejected before anything is stored. Example: 128 makes the fill, the gradient and
            ' the border half transparent.
            _FillOpacity = CByte(value)
            _mainPen = New Pen(New SolidBrush(Color.FromArgb(_FillOpacity, _FillColor)))
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property

    Property RoundRadius() As Integer
        Get
            Return _RoundRadius
        End Get
        Set(ByVal value As Integer)
            _RoundRadius = value
            Refresh()
            If DesignMode Then
                Refresh()
            End If
        End Set
    End Property
#End Region

    Sub New()
        ' Double buffering avoids flicker from the many layered draws. The transparent back colour
        ' lets the parent show through the margin and the rounded corners, and it needs
        ' SupportsTransparentBackColor set first.
        DoubleBuffered = True
        SetStyle(ControlStyles.ContainerControl, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        BackColor = Color.Transparent

        ' These go through the property setters, so DropShadow sets the margin to 5 and FillColor
        ' rebuilds _mainPen. They also override the field initialisers: for example SplitterH 20
        ' becomes 0, so only the horizontal groove at 40 is drawn.
        BorderColor = Color.Black
        DropShadow = True
        DropShadowColor = Color.FromArgb(64, 64, 64)
        DropShadowIntensity = 1
        DropShadowPosition = DropShadowPositions.All
        EmboseType = EmboseTypes.Top
        FillColor = Color.FromArgb(64, 64, 64)
        FillOpacity = 255
        GradientColor = Color.Black
        GradientStrength = 50
        RoundRadius = 5
        Size = New Size(180, 136)
        SplitterH = 0
        SplitterV = 40
    End Sub

#Region "Paint"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Geometry at the default 180 by 136 size with margin 5: the box runs from x 5 to 174 and
        ' from y 5 to 130, giving width 169 and height 125. The extra -1 keeps the right and
        ' bottom pen strokes inside the client area.
        MyBase.OnPaint(e)
        Dim gr As Graphics = e.Graphics
        gr.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' The border pen takes the fill opacity as its alpha, so lowering FillOpacity fades the
        ' border too. Its width is BorderSize.
        Dim borderpen As New Pen(Color.FromArgb(_FillOpacity, _BorderColor), _bordersize)
        ' The shadow is drawn first so the body painted next covers all of it except the ring
        ' edges.
        If _DropShadow = True Then
            DropShadowplace(gr)
        End If
        If _gradientEnable = True Then
            ' Solid fill first, then the gradient on top. With opacity below 255 the two layers
            ' blend.
            Roundr(gr, _mainPen, _Pads, _Pads, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, True, True)
            If _border = True Then
                ' The border is traced after the body has been filled so it stays visible, and it
                ' uses the same box as the body.
                Roundr(gr, borderpen, _Pads, _Pads, Width - _Pads - _Pads - 1, Height - _Pads - _Pads - 1, _RoundRadius, False, False)
            End If
        Else
            ' Without the gradient, only the solid fill in _mainPen's colour is painted.
            Roundr(gr, _mainPen, _Pads, _Pads, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, True)
            If _border = True Then
                Roundr(gr, borderpen, _Pads, _Pads, Width - _Pads - _Pads - 1, Height - _Pads - _Pads - 1, _RoundRadius, False, False)
            End If

        End If
        If _EmboseType <> EmboseTypes.None Then

            Dim emboserpen As New Pen(Color.FromArgb(_EmboseOpacity, _EmboseColor), 1)
            ' The emboss box is inset one pixel and is two pixels narrower and shorter than the
            ' body, so its outline sits just inside the border. Example: the default size gives x
            ' 6 to 173 and y 6 to 129.
            emboser(gr, emboserpen, _Pads + 1, _Pads + 1, Width - _Pads - 3 - _Pads, Height - _Pads - 3 - _Pads, _RoundRadius, False, False)
            emboserpen.Dispose()

        End If
        ' Grooves are drawn last so they lie over both the body and the emboss.
        AddSplitter(gr)
        borderpen.Dispose()
    End Sub

    Private Function DropShadowplace(ByVal Maingr As Graphics) As Object
        ' The shadow is five rings of fading alpha (70, 50, 30, 10, 5, each plus
        ' DropShadowIntensity), drawn before the body so the body covers their inner part. Top
        ' shifts each ring up-left by 1 to 5 pixels, and Bottom shifts it down-right. All grows
        ' each ring by 1 pixel on every side. The setter caps the intensity at 185, so the first
        ' alpha stays within 255.
        Select Case _dropshadowpos
            Case DropShadowPositions.Top
                ' Top keeps the body's width and height and only moves each ring. The shadow
                ' therefore peeks out at the top and left, while the body hides it on the bottom
                ' and right.
                RoundrShadow(Maingr, _mainPen, _Pads - 1, _Pads - 1, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 70 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 2, _Pads - 2, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 50 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 3, _Pads - 3, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 30 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 4, _Pads - 4, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 10 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 5, _Pads - 5, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 5 + _Dropshadowintensity)
            Case DropShadowPositions.Bottom
                RoundrShadow(Maingr, _mainPen, _Pads + 1, _Pads + 1, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 70 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads + 2, _Pads + 2, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 50 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads + 3, _Pads + 3, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 30 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads + 4, _Pads + 4, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 10 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads + 5, _Pads + 5, Width - _Pads - 1 - _Pads, Height - _Pads - 1 - _Pads, _RoundRadius, False, True, 5 + _Dropshadowintensity)
            Case DropShadowPositions.All
                ' Example for All with margin 5 and width 180: the first ring spans x 4 to 175
                ' against the body's 5 to 174, and the fifth spans 0 to 179, the full control
                ' width.
                RoundrShadow(Maingr, _mainPen, _Pads - 1, _Pads - 1, Width - _Pads - 1 - _Pads + 2, Height - _Pads - 1 - _Pads + 2, _RoundRadius, False, True, 70 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 2, _Pads - 2, Width - _Pads - 1 - _Pads + 4, Height - _Pads - 1 - _Pads + 4, _RoundRadius, False, True, 50 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 3, _Pads - 3, Width - _Pads - 1 - _Pads + 6, Height - _Pads - 1 - _Pads + 6, _RoundRadius, False, True, 30 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 4, _Pads - 4, Width - _Pads - 1 - _Pads + 8, Height - _Pads - 1 - _Pads + 8, _RoundRadius, False, True, 10 + _Dropshadowintensity)
                RoundrShadow(Maingr, _mainPen, _Pads - 5, _Pads - 5, Width - _Pads - 1 - _Pads + 10, Height - _Pads - 1 - _Pads + 10, _RoundRadius, False, True, 5 + _Dropshadowintensity)
        End Select
        Return Nothing
    End Function

    Private Sub AddSplitter(ByVal maingr As Graphics)
        ' A dark line, with a faint light line one pixel below it, forms a horizontal groove at y
        ' = margin + SplitterV. Example: margin 5 and SplitterV 40 give lines at y 45 and 46,
        ' running from x 6 to 173 at width 180.
        If _splitterV > 0 Then
            Dim blck As New Pen(Color.FromArgb(50, Color.Black), 1)
            Dim wht As New Pen(Color.FromArgb(30, Color.White), 1)
            Dim grooveInset As Integer = 1
            ' With All embossing the outline runs one pixel inside the border, so the groove is
            ' pulled in one more pixel to end inside that outline.
            If _EmboseType = EmboseTypes.All Then : grooveInset = 2 : End If
            maingr.DrawLine(blck, New Point(_Pads + grooveInset, _Pads + _splitterV), New Point(Width - _Pads - grooveInset - 1, _Pads + _splitterV))
            maingr.DrawLine(wht, New Point(_Pads + grooveInset, _Pads + _splitterV + 1), New Point(Width - _Pads - grooveInset - 1, _Pads + _splitterV + 1))
            blck.Dispose() : wht.Dispose()
        End If
        ' The vertical groove mirrors the horizontal one: a dark line at x = margin + SplitterH
        ' and a light line one pixel to its right. Its ends are inset 2 pixels, or 3 with All
        ' embossing.
        If _splitterH > 0 Then
            Dim grooveInset As Integer = 2
            If _EmboseType = EmboseTypes.All Then : grooveInset = 3 : End If
            Dim blck As New Pen(Color.FromArgb(50, Color.Black), 1)
            Dim wht As New Pen(Color.FromArgb(30, Color.White), 1)
            maingr.DrawLine(blck, New Point(_Pads + _splitterH, _Pads + grooveInset), New Point(_Pads + _splitterH, Height - _Pads - grooveInset + 1))
            maingr.DrawLine(wht, New Point(_Pads + 1 + _splitterH, _Pads + grooveInset), New Point(_Pads + 1 + _splitterH, Height - _Pads - grooveInset + 2))
            blck.Dispose() : wht.Dispose()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Builds a rounded-rectangle path whose straight edges are joined by quarter arcs in
    ''' radius-sized squares, outlines it with the pen, then optionally fills it. Example: x 5, y 5,
    ''' width 169 and radius 5 give a top edge from x 10 to 169 and a top-right arc in the square
    ''' from (169,5) to (174,10).
    ''' </summary>
    Private Function Roundr(ByVal g As Graphics, ByVal p As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, Optional ByVal FILL As Boolean = False, Optional ByVal Grad As Boolean = False) As Object

        Dim gp As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
        ' Radius 0 draws the outline straight away and builds a plain rectangle path that serves
        ' only the fills below.
        If radius = 0 Then
            g.DrawRectangle(p, x, y, width, height)
            gp.AddRectangle(New Rectangle(x, y, width, height))
            gp.CloseFigure()
        Else
            gp.AddLine(x + radius, y, x + width - radius, y)
            gp.AddArc(x + width - radius, y, radius, radius, 270, 90)
            gp.AddLine(x + width, y + radius, x + width, y + height - radius)
            gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90)
            gp.AddLine(x + width - radius, y + height, x + radius, y + height)
            gp.AddArc(x, y + height - radius, radius, radius, 90, 90)
            gp.AddLine(x, y + height - radius, x, y + radius)
            gp.AddArc(x, y, radius, radius, 180, 90)
            gp.CloseFigure()
            g.DrawPath(p, gp)
        End If

        If FILL = True Then
            ' The solid fill takes the pen's colour, so for the body it is the fill colour and
            ' opacity held in _mainPen.
            Dim brsh As New SolidBrush(p.Color)
            g.FillPath(brsh, gp)
            brsh.Dispose()
        End If
        If Grad = True Then
            ' The gradient rectangle starts at (0,0) and extends GradientStrength pixels below the
            ' box, so the end colour is only reached past the bottom. Example: Height 136 and
            ' strength 50 give a 175-pixel ramp, and the box bottom at y=130 sits about 74% of the
            ' way to GradientColor. The ramp is vertical, so its width only has to be nonzero for
            ' the brush constructor: a box width of 0 (control width 11 with the shadow on) uses 1.
            Dim R As New RectangleF(0, 0, Math.Max(width, 1), height + _GradientStrength)
            Dim LGBRUSH As New Drawing2D.LinearGradientBrush(R, Color.FromArgb(_FillOpacity, _FillColor), Color.FromArgb(_FillOpacity, _GradientColor), Drawing2D.LinearGradientMode.Vertical)
            g.FillPath(LGBRUSH, gp)
            LGBRUSH.Dispose()
        End If
        gp.Dispose()
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the same path as Roundr but is used only for shadow rings.
    ''' </summary>
    Private Function RoundrShadow(ByVal g As Graphics, ByVal p As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, Optional ByVal FILL As Boolean = False, Optional ByVal Grad As Boolean = False, Optional ByVal shadowAlpha As Integer = 50) As Object

        Dim gp As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
        ' The pen passed in is replaced. Each ring's colour comes only from DropShadowColor and
        ' shadowAlpha.
        p = New Pen(Color.FromArgb(shadowAlpha, _dropshadowcolor))
        If radius = 0 Then
            g.DrawRectangle(p, x, y, width, height)
            gp.AddRectangle(New Rectangle(x, y, width, height))
            gp.CloseFigure()
        Else
            gp.AddLine(x + radius, y, x + width - radius, y)
            gp.AddArc(x + width - radius, y, radius, radius, 270, 90)
            gp.AddLine(x + width, y + radius, x + width, y + height - radius)
            gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90)
            gp.AddLine(x + width - radius, y + height, x + radius, y + height)
            gp.AddArc(x, y + height - radius, radius, radius, 90, 90)
            gp.AddLine(x, y + height - radius, x, y + radius)
            gp.AddArc(x, y, radius, radius, 180, 90)
            gp.CloseFigure()
            ' The outline is stroked at the ring's alpha, and the fill then adds the same alpha
            ' again over the inside.
            g.DrawPath(p, gp)
        End If

        If FILL = True Then
            Dim brsh As New SolidBrush(p.Color)
            g.FillPath(brsh, gp)
            brsh.Dispose()
        End If
        ' Start and end colours are equal, so this gradient brush paints one uniform colour. The
        ' overlapping translucent rings therefore darken toward the body.
        If Grad = True Then
            Dim R As New RectangleF(0, 0, Math.Max(width, 1), height + _GradientStrength)
            Dim LGBRUSH As New Drawing2D.LinearGradientBrush(R, Color.FromArgb(shadowAlpha, _dropshadowcolor), Color.FromArgb(shadowAlpha, _dropshadowcolor), Drawing2D.LinearGradientMode.Vertical)
            g.FillPath(LGBRUSH, gp)
            LGBRUSH.Dispose()
        End If
        gp.Dispose()
        ' The pen created above is owned and disposed here; the caller's pen is left untouched.
        p.Dispose()
        Return Nothing
    End Function

    ''' <summary>
    ''' Draws the highlight chosen by EmboseType: a single line for Top or Bottom, or the whole
    ''' rounded outline for All. For Top and Bottom the path stays empty, so DrawPath then draws
    ''' nothing.
    ''' </summary>
    Private Function emboser(ByVal g As Graphics, ByVal p As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, Optional ByVal FILL As Boolean = False, Optional ByVal Grad As Boolean = False) As Object
        Dim gp As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
        ' CInt rounds halves to even, so radius 5 and radius 3 both give 2. The highlight line is
        ' kept clear of the corner arcs by this amount.
        Dim halfRadius As Integer = CInt(radius / 2)
        If radius = 0 Then
            Select Case _EmboseType
                Case EmboseTypes.All
                    g.DrawRectangle(p, x, y, width, height)
                    gp.AddRectangle(New Rectangle(x, y, width, height))
                    gp.CloseFigure()
                Case EmboseTypes.Top
                    g.DrawLine(p, New Point(_Pads + halfRadius + 1, _Pads + 1), New Point(Me.Width - _Pads - halfRadius - 2, _Pads + 1))
                Case EmboseTypes.Bottom
                    ' height here is the inset box height, so height + margin + 1 lands one pixel
                    ' inside the bottom of the box. Example: height 136 and margin 5 pass 123,
                    ' which gives y 129 against the body bottom at 130.
                    g.DrawLine(p, New Point(_Pads + halfRadius + 1, height + _Pads + 1), New Point(Me.Width - _Pads - halfRadius - 2, height + _Pads + 1))
            End Select
        Else
            Select Case _EmboseType
                Case EmboseTypes.All
                    gp.AddLine(x + radius, y, x + width - radius, y)
                    gp.AddArc(x + width - radius, y, radius, radius, 270, 90)
                    gp.AddLine(x + width, y + radius, x + width, y + height - radius)
                    gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90)
                    gp.AddLine(x + width - radius, y + height, x + radius, y + height)
                    gp.AddArc(x, y + height - radius, radius, radius, 90, 90)
                    gp.AddLine(x, y + height - radius, x, y + radius)
                    gp.AddArc(x, y, radius, radius, 180, 90)
                    gp.CloseFigure()
                Case EmboseTypes.Top
                    ' Example: radius 5, margin 5 and width 180 give a line at y 6 from x 7 to
                    ' 172, one pixel below the top border.
                    g.DrawLine(p, New Point(_Pads + halfRadius, _Pads + 1), New Point(Me.Width - _Pads - halfRadius - 1, _Pads + 1))
                Case EmboseTypes.Bottom
                    g.DrawLine(p, New Point(_Pads + halfRadius, height + _Pads + 1), New Point(Me.Width - _Pads - halfRadius - 1, height + _Pads + 1))
            End Select
            g.DrawPath(p, gp)

        End If
        gp.Dispose()
        Return Nothing
    End Function


    ''' <summary>
    ''' DragMainForm is checked first and takes precedence over Moveable: the title-bar message goes
    ''' to the containing form, which moves the whole window. Otherwise, with Moveable set, the
    ''' panel is raised above its siblings and the message goes to its own handle, so Windows moves
    ''' the panel inside its parent. Capture is released first because the control holds the mouse
    ''' after a press.
    ''' </summary>
    Private Sub ColorPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If _CanDragMainForm = True Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                ReleaseCapture()
                SendMessage(Me.FindForm.Handle.ToInt32, _
                            WM_NCLBUTTONDOWN, HTCAPTION, 0)
            End If

        Else
            If _Moveable = True Then

                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    Me.BringToFront()
                    ReleaseCapture()
                    SendMessage(Me.Handle.ToInt32, _
                                WM_NCLBUTTONDOWN, HTCAPTION, 0)
                End If

            End If

        End If
    End Sub

    Private Sub ColorPanel_PaddingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PaddingChanged
        Refresh()
    End Sub

    ''' <summary>
    ''' The box, the shadow and the emboss are all computed from Width and Height, so the whole
    ''' surface is repainted on resize, not only the newly exposed area.
    ''' </summary>
    Private Sub ColorPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

End Class
