''' <summary>
''' Model view: draws the model in perspective with Bars3Com's view routines, turns it and picks
''' elements or a node with the mouse, and draws the deformed shape from a result file over it.
''' </summary>
Public Class Bars3Draw
    ''' <summary>
    ''' 1 while the deformed shape in Xnew, Ynew and Znew is drawn with the model.
    ''' </summary>
    Dim Kdeform As Integer
    ''' <summary>
    ''' Quadrant of the picture where a drag started: 1 upper right, 2 upper left, 3 lower left, 4
    ''' lower right, as RotateCalc takes it.
    ''' </summary>
    Dim Kquad As Integer

    Private Sub Bars3Draw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Fm = "" Then Call TmpFileIn()
        TextBox1.Text = Fm
        TextBox2.Text = Fy
    End Sub

    ''' <summary>
    ''' Reads the model and marks all of it drawn. Returns False when the file cannot be read.
    ''' </summary>
    Private Function ModelRead() As Boolean
        Fm = TextBox1.Text
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Return False
        End Try
        Call Elem3DPrep()
        Kdeform = 0
        Label5.Text = ""
        Label6.Text = ""
        Return True
    End Function

    ''' <summary>
    ''' Draws the drawn elements of KE1..KE2: centred on their box, turned by the view angles, seen
    ''' in perspective, fitted to the picture and painted from far to near. The deformed shape
    ''' follows in red, on the same scale.
    ''' </summary>
    Private Sub ModelDraw()
        Dim i, ie As Integer
        Dim xsd() As Single = Nothing
        Dim ysd() As Single = Nothing
        Dim colorx As Color
        Dim bmp As New Bitmap(PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height)
        Dim gr As Graphics = Graphics.FromImage(bmp)

        AxisCheck(KE1, KE2, Rlenmax, Xdata, Ydata, Zdata)
        For i = 1 To 3
            CenterPos(i) = 0.5 * (AxisMin(i) + AxisMax(i))
        Next i
        ' The eye stands three model sizes in front of the centre, at its height.
        Rlenmodel = 3 * Rlenmax
        Eyeh = 0
        XRotate = CSng(Val(TextBox3.Text))
        YRotate = CSng(Val(TextBox4.Text))
        ZRotate = CSng(Val(TextBox5.Text))
        Call TmatrixCalA(0, 0, 0, XRotate, YRotate, ZRotate)
        If Kdeform > 0 Then
            Call ScreenCalc(Xnew, Ynew, Znew)
            xsd = Xscreen.Clone()
            ysd = Yscreen.Clone()
        End If
        ' The model comes last, so that ElemSort and the mouse see its own positions.
        Call ScreenCalc(Xdata, Ydata, Zdata)
        Call AxisCheck2(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
        ' A margin of 20 pixels on every side; XYCalc puts YaxisMin on pixel row Yupper.
        Xlower = 20
        Yupper = bmp.Height - 20
        Call DrawScale(gr.DpiX, gr.DpiY, bmp.Width - 40, bmp.Height - 40, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
        Call ElemSort(KE1, KE2)
        gr.Clear(Color.White)
        For i = 1 To NEdraw
            ie = KEorder(i)
            colorx = Color.Black
            If MultiColor > 0 Then Call ColorSet(NumMat(ie), colorx)
            Call LineDraw(gr, New Pen(colorx), ie, Xscreen, Yscreen)
        Next i
        If Kdeform > 0 Then
            For i = 1 To NEdraw
                Call LineDraw(gr, Pens.Red, KEorder(i), xsd, ysd)
            Next i
        End If
        gr.Dispose()
        PictureBox1.Image = bmp
    End Sub

    ''' <summary>
    ''' Moves the points to the centre, turns them by TransMat and projects them into Xscreen and
    ''' Yscreen.
    ''' </summary>
    Private Sub ScreenCalc(ByVal xd() As Single, ByVal yd() As Single, ByVal zd() As Single)
        Dim i As Integer
        For i = 1 To Npoint
            Xmodel(i) = xd(i) - CenterPos(1)
            Ymodel(i) = yd(i) - CenterPos(2)
            Zmodel(i) = zd(i) - CenterPos(3)
        Next i
        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
        Call CoordiChange(Rlenmodel)
        Call PerspecCalc(KE1, KE2, Rlenmodel, Xview, Yview, Zview, Xscreen, Yscreen)
    End Sub

    Private Sub LineDraw(ByVal gr As Graphics, ByVal pen As Pen, ByVal ie As Integer, ByVal xs() As Single, ByVal ys() As Single)
        Dim x1 As Single = xs(NNelem(ie, 1))
        Dim y1 As Single = ys(NNelem(ie, 1))
        Dim x2 As Single = xs(NNelem(ie, 2))
        Dim y2 As Single = ys(NNelem(ie, 2))
        Call XYCalc(x1, y1)
        Call XYCalc(x2, y2)
        gr.DrawLine(pen, x1, y1, x2, y2)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ModelRead() Then Call ModelDraw()
    End Sub

    ''' <summary>
    ''' Reads the displacements from the result file and draws them magnified over the model.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Not ModelRead() Then Exit Sub
        Fy = TextBox2.Text
        ReDim Tdisp(Npoint, 3)
        ReDim Xnew(Npoint)
        ReDim Ynew(Npoint)
        ReDim Znew(Npoint)
        Try
            Call CfileDispU(Fy, Tdisp)
        Catch ex As Exception
            MsgBox("計算結果ファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        Call DispRateSet(DispRatio, Tdisp)
        Call AxisSet(Tdisp)
        Kdeform = 1
        Label6.Text = "変位倍率" & Str(DispRatio)
        Call ModelDraw()
    End Sub

    ''' <summary>
    ''' Lets the user pick the file of a box, starting from the name in it.
    ''' </summary>
    Private Sub FileSelect(ByVal filter As String, ByVal box As TextBox)
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & filter
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = box.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then box.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call FileSelect("データファイル(*.dat)|*.dat", TextBox1)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Call FileSelect("計算結果ファイル(*.rep)|*.rep", TextBox2)
    End Sub

    ''' <summary>
    ''' 全体表示: every element again, after a box selection.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call Elem3DPrep()
        Call ModelDraw()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.Close()
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Xmouse(1) = e.X
        Ymouse(1) = e.Y
        Xmouse(2) = e.X
        Ymouse(2) = e.Y
        If e.Y < PictureBox1.ClientSize.Height / 2 Then
            If e.X >= PictureBox1.ClientSize.Width / 2 Then Kquad = 1 Else Kquad = 2
        Else
            If e.X < PictureBox1.ClientSize.Width / 2 Then Kquad = 3 Else Kquad = 4
        End If
    End Sub

    ''' <summary>
    ''' A drag with the right button shows the rubber band over the picture.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If e.Button <> MouseButtons.Right Then Exit Sub
        Xmouse(2) = e.X
        Ymouse(2) = e.Y
        PictureBox1.Refresh()
        Dim gr As Graphics = PictureBox1.CreateGraphics()
        Call DrawFocusRect(gr)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' A click names the nearest node. A left drag turns the view about the viewing axis, and a
    ''' right drag keeps only the elements inside the box.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim k1, k2, kp As Integer
        Dim theta, xb, yb As Single
        If PictureBox1.Image Is Nothing Then Exit Sub
        Xmouse(2) = e.X
        Ymouse(2) = e.Y
        If Xmouse(1) = Xmouse(2) And Ymouse(1) = Ymouse(2) Then
            Call MouseCalcS(e.X, xb, e.Y, yb)
            Call MousePointSearch(KE1, KE2, kp, xb, yb, Xscreen, Yscreen)
            If kp > 0 Then
                Label5.Text = "節点番号" & Str(kp) & "  X=" & Str(Xdata(kp)) & "  Y=" & Str(Ydata(kp)) & "  Z=" & Str(Zdata(kp))
            End If
        ElseIf e.Button = MouseButtons.Left Then
            Call RotateCalc(Kquad, theta)
            ' The eye looks along model Y, so a clockwise turn on the screen, a negative theta, is
            ' a positive turn about Y.
            TextBox4.Text = CStr(YRotate - theta)
            Call ModelDraw()
        ElseIf e.Button = MouseButtons.Right Then
            ' ElemSearch wants Xmouse(1) at the left and Ymouse(1) at the top; MouseCalc turns
            ' the top into the larger y.
            xb = Math.Min(Xmouse(1), Xmouse(2))
            Xmouse(2) = Math.Max(Xmouse(1), Xmouse(2))
            Xmouse(1) = xb
            yb = Math.Min(Ymouse(1), Ymouse(2))
            Ymouse(2) = Math.Max(Ymouse(1), Ymouse(2))
            Ymouse(1) = yb
            Call MouseCalc()
            Call ElemSearch(k1, k2, Xscreen, Yscreen)
            If k1 > 0 Then
                KE1 = k1
                KE2 = k2
            End If
            Call ModelDraw()
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
