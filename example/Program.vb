''' <summary>
''' The library's example: one Form with the real controls on it.
''' </summary>
Module Program
    Sub Main()
        Dim form As New Form With {.Text = "PhoenixCtrls example", .ClientSize = New Size(530, 250)}

        ' The left panel sets DragMainForm and a vertical splitter at 40, and holds four buttons
        ' that show hover glow, constant glow, click toggling and the disabled look.
        Dim dragPanel As New ColorPanel With {.DragMainForm = True, .SplitterV = 40, .Location = New Point(10, 10), .Size = New Size(310, 230)}
        dragPanel.Controls.Add(New ColorButton With {.GlowText = "Hover glow", .Location = New Point(15, 70)})
        dragPanel.Controls.Add(New ColorButton With {.GlowText = "Always glow", .BorderGlowType = ColorButton.GlowTypes.AlwaysGlow, .TextGlowType = ColorButton.GlowTypes.AlwaysGlow, .Location = New Point(160, 70)})
        dragPanel.Controls.Add(New ColorButton With {.GlowText = "Toggle", .Toggle_State = ColorButton.ToggleState.ToggleOnMouseClick, .Location = New Point(15, 140)})
        dragPanel.Controls.Add(New ColorButton With {.GlowText = "Disabled", .Enabled = False, .Location = New Point(160, 140)})
        form.Controls.Add(dragPanel)

        ' The right panel is Moveable, with its shadow at the bottom and emboss on all sides, and
        ' keeps its default size.
        form.Controls.Add(New ColorPanel With {.Moveable = True, .DropShadowPosition = ColorPanel.DropShadowPositions.Bottom, .EmboseType = ColorPanel.EmboseTypes.All, .Location = New Point(340, 10)})

        ' Run shows the form and blocks until it closes.
        Application.Run(form)
    End Sub
End Module
