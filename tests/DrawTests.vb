''' <summary>The model view Bars3Draw.</summary>
Public Class DrawTests

    Private Shared Function Open(ByVal ui As Ui, ByVal name As String) As Bars3Draw
        Dim menu As Bars3Menu = ui.Menu()
        Bars3Com.Fm = Ui.Data(name)
        menu.Button5.PerformClick()
        Dim draw As Bars3Draw = Ui.Find(Of Bars3Draw)()
        draw.Button1.PerformClick()
        Return draw
    End Function

    ''' <summary>The pixel where node np is drawn.</summary>
    Private Shared Function Pixel(ByVal np As Integer) As Drawing.Point
        Dim x As Single = Bars3Com.Xscreen(np)
        Dim y As Single = Bars3Com.Yscreen(np)
        Bars3Com.XYCalc(x, y)
        Return New Drawing.Point(CInt(x), CInt(y))
    End Function

    Private Shared Sub Drag(ByVal draw As Bars3Draw, ByVal button As MouseButtons, ByVal a As Drawing.Point, ByVal b As Drawing.Point)
        Ui.Raise(draw.PictureBox1, "OnMouseDown", New MouseEventArgs(button, 1, a.X, a.Y, 0))
        Ui.Raise(draw.PictureBox1, "OnMouseMove", New MouseEventArgs(button, 0, b.X, b.Y, 0))
        Ui.Raise(draw.PictureBox1, "OnMouseUp", New MouseEventArgs(button, 1, b.X, b.Y, 0))
    End Sub

    ''' <summary>
    ''' Bar 1 (-1,0,0)-(1,0,0) crosses bar 2 (0,1,1)-(0,1,-1), which stands behind it. The box of
    ''' both has centre (0, 0.5, 0) and size 2, so the eye is 6 in front of the centre.
    ''' </summary>
    <Fact>
    Public Sub ModelIsSeenInPerspectiveAndPaintedFromFarToNear()
        Using ui As New Ui
            Dim draw As Bars3Draw = Open(ui, "cross.dat")
            Assert.Equal(6 / 5.5, Bars3Com.Xscreen(2), 5)
            Assert.Equal(6 / 6.5, Bars3Com.Yscreen(3), 5)
            Assert.Equal({2, 1}, Bars3Com.KEorder.Skip(1))
            Dim p As Drawing.Point = Pixel(2)
            Dim picture As Drawing.Bitmap = CType(draw.PictureBox1.Image, Drawing.Bitmap)
            Assert.Contains(Drawing.Color.Black.ToArgb(), Enumerable.Range(p.Y - 1, 3).Select(Function(y) picture.GetPixel(p.X - 5, y).ToArgb()))
        End Using
    End Sub

    <Fact>
    Public Sub MouseTurnsTheViewPicksANodeAndKeepsTheElementsInABox()
        Using ui As New Ui
            Dim draw As Bars3Draw = Open(ui, "cross.dat")
            Dim c As New Drawing.Point(draw.PictureBox1.ClientSize.Width \ 2, draw.PictureBox1.ClientSize.Height \ 2)
            ' Right and down from the upper right quadrant: clockwise, 3 degrees for 50 pixels.
            Drag(draw, MouseButtons.Left, New Drawing.Point(c.X + 60, c.Y - 60), New Drawing.Point(c.X + 90, c.Y - 20))
            Assert.Equal("3", draw.TextBox4.Text)
            draw.TextBox4.Text = "0"
            draw.Button5.PerformClick()

            Dim p1 As Drawing.Point = Pixel(1)
            Dim p2 As Drawing.Point = Pixel(2)
            Drag(draw, MouseButtons.Right, New Drawing.Point(p2.X + 5, p2.Y + 5), New Drawing.Point(p1.X - 5, p1.Y - 5))
            Assert.Equal({1, 1, 0}, {Bars3Com.KE1, Bars3Com.KE2, Bars3Com.KdrawElem(2)})

            p2 = Pixel(2)
            Drag(draw, MouseButtons.Left, New Drawing.Point(p2.X - 2, p2.Y + 2), New Drawing.Point(p2.X - 2, p2.Y + 2))
            Assert.Equal("節点番号 2  X= 1  Y= 0  Z= 0", draw.Label5.Text)

            draw.Button5.PerformClick()
            Assert.Equal({1, 2}, {Bars3Com.KE1, Bars3Com.KE2})
        End Using
    End Sub

    <Fact>
    Public Sub DeformedShapeFromTheAnalysisResult()
        Using ui As New Ui
            Dim rep As String = AnalysisTests.Run(ui, "cantilever.dat")
            Ui.Find(Of Bars3Menu)().Button5.PerformClick()
            Dim draw As Bars3Draw = Ui.Find(Of Bars3Draw)()
            Assert.Equal(rep, draw.TextBox2.Text)
            draw.Button2.PerformClick()
            ' 5 % of the 1 m bar over the tip's δZ of 1.666667E-05 is 2999.99, which AdjustRatio cuts
            ' to two digits.
            Assert.Equal(2900.0F, Bars3Com.DispRatio)
            Assert.Equal(-2900 * 1.666667E-05, Bars3Com.Znew(2), 6)
            Assert.Equal("変位倍率 2900", draw.Label6.Text)
        End Using
    End Sub

    ''' <summary>
    ''' A cantilever with no load does not move, so its deformed shape is drawn unscaled; a file
    ''' with no displacements, such as the model itself, is refused.
    ''' </summary>
    <Fact>
    Public Sub DeformedShapeOfAStillModelAndOfAFileWithoutResults()
        Using ui As New Ui
            AnalysisTests.Run(ui, "noload.dat")
            Ui.Find(Of Bars3Menu)().Button5.PerformClick()
            Dim draw As Bars3Draw = Ui.Find(Of Bars3Draw)()
            draw.Button2.PerformClick()
            Assert.Equal("変位倍率 1", draw.Label6.Text)
            draw.TextBox2.Text = draw.TextBox1.Text
            draw.Button2.PerformClick()
            Assert.Equal({"計算確認", "ファイルエラー"}, ui.Seen)
        End Using
    End Sub
End Class
