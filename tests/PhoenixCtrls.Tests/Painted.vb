''' <summary>
''' Test helpers: a control painted by itself, or read off the screen, and its real event
''' handlers raised as the window system raises them.
''' </summary>
Module Painted
    Function OnWhiteForm(c As Control) As Form
        Dim f As New Form With {.BackColor = Color.White, .ClientSize = New Size(400, 300)}
        f.Controls.Add(c)
        Return f
    End Function

    Function Snapshot(c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    Function OnScreen(c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.Size)
        End Using
        Return bmp
    End Function

    ''' <summary>Calls the control's OnMouseDown, OnMouseEnter and so on, which raise its events.</summary>
    Sub Raise(c As Control, onEvent As String, e As EventArgs)
        GetType(Control).GetMethod(onEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    Function LeftPress() As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, 20, 20, 0)
    End Function

    ''' <summary>Sum of the RGB differences: 0 for the same colour.</summary>
    Function Distance(a As Color, b As Color) As Integer
        Return Math.Abs(CInt(a.R) - b.R) + Math.Abs(CInt(a.G) - b.G) + Math.Abs(CInt(a.B) - b.B)
    End Function

    Function CountPixels(bmp As Bitmap, match As Func(Of Color, Boolean)) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If match(bmp.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>Waits up to five seconds, handling window messages, for a condition that a timer makes true.</summary>
    Function Within5s(condition As Func(Of Boolean)) As Boolean
        Dim until As Date = Date.Now.AddSeconds(5)
        Do Until condition()
            If Date.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module
