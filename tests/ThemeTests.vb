Imports AutoUpdateSellerStatement

'The theme's rules that the updater's window rests on, on the one UI thread.
Public Class ThemeTests

    ''' <summary>
    ''' Calls a protected Control handler such as OnMouseDown by name, with a left-button event at
    ''' x, y in the control's own coordinates.
    ''' </summary>
    Private Shared Sub Raise(control As Control, handler As String, x As Integer, y As Integer)
        GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Shared Function Render(control As Control) As Bitmap
        ' Draws the control into a new bitmap of its size without showing it. The caller disposes
        ' the bitmap.
        Dim picture As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(picture, New Rectangle(Point.Empty, control.Size))
        Return picture
    End Function

    <Fact>
    Public Sub FormSkin_HeaderMovesTheFormAndMaximizesOnlyWhenAllowed()
        ' Runs on the shared UI thread, because controls must live on the thread that made the
        ' first control.
        UI.Run(Sub()
                   Using form As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100)}
                       Dim skin As New FormSkin With {.Dock = DockStyle.Fill}
                       form.Controls.Add(skin)
                       Raise(skin, "OnMouseDown", 10, 10)
                       Raise(skin, "OnMouseMove", 30, 25)
                       Raise(skin, "OnMouseUp", 30, 25)
                       ' The press at (10, 10) and the move to (30, 25) shift the form by (20,
                       ' 15), so (100, 100) becomes (120, 115).
                       Assert.Equal(New Point(120, 115), form.Location)
                       ' A press at y 80 falls below the header, so the same drag must leave the
                       ' form where it is.
                       Raise(skin, "OnMouseDown", 10, 80)
                       Raise(skin, "OnMouseMove", 30, 95)
                       Raise(skin, "OnMouseUp", 30, 95)
                       Assert.Equal(New Point(120, 115), form.Location)

                       ' A double-click on the header does nothing until HeaderMaximize is set.
                       ' After that, only a double-click on the header maximizes, and one below it
                       ' does not.
                       Raise(skin, "OnMouseDoubleClick", 10, 10)
                       Assert.Equal(FormWindowState.Normal, form.WindowState)
                       skin.HeaderMaximize = True
                       Raise(skin, "OnMouseDoubleClick", 10, 80)
                       Assert.Equal(FormWindowState.Normal, form.WindowState)
                       Raise(skin, "OnMouseDoubleClick", 10, 10)
                       Assert.Equal(FormWindowState.Maximized, form.WindowState)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FlatProgressBar_FillsTheShareOfValueInMaximum()
        UI.Run(Sub()
                   ' 50 of a Maximum of 200 is a quarter of 100 pixels, so the fill ends near x
                   ' 25: x 20 must be filled and x 30 must still show the black background.
                   Using bar As New FlatProgressBar With {.Size = New Size(100, 10), .BackColor = Color.Black, .Maximum = 200, .Value = 50}, picture = Render(bar)
                       Assert.NotEqual(Color.Black.ToArgb(), picture.GetPixel(20, 5).ToArgb())
                       Assert.Equal(Color.Black.ToArgb(), picture.GetPixel(30, 5).ToArgb())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FlatStatusBar_ShowsTheTimeAndDateOnlyWhenAsked()
        UI.Run(Sub()
                   Using bar As New FlatStatusBar With {.Size = New Size(300, 23), .BaseColor = Color.Black, .Text = ""}
                       ' True when any pixel in x 150 to 299 differs from black. With empty Text
                       ' and a black BaseColor, the test expects that area to stay black until
                       ' ShowTimeDate is set.
                       Dim rightHalf = Function()
                                           Using picture = Render(bar)
                                               Return Enumerable.Range(150, 150).Any(Function(x) Enumerable.Range(0, 23).Any(Function(y) picture.GetPixel(x, y).ToArgb() <> Color.Black.ToArgb()))
                                           End Using
                                       End Function
                       Assert.False(rightHalf())
                       bar.ShowTimeDate = True
                       Assert.True(rightHalf())
                   End Using
               End Sub)
    End Sub
End Class
