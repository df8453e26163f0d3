''' <summary>
''' Analysis setup: the model file Fm, the result file Fy and the kind of calculation KindDPL, with
''' the iteration count NKmax and tolerance EpsCalc for large and post deformation. 設定 reads and
''' checks the model, then shows Bars3Cal3, which runs the analysis and writes Fy.
''' </summary>
Public Class Bars3Cal1

    Private Sub Bars3Cal1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Fm = "" Then Call TmpFileIn()
        TextBox1.Text = Fm
        Call FyDefault()
    End Sub

    ''' <summary>
    ''' The proposed result file is the input name with ".rep", e.g. "frame.dat" gives "frame.rep".
    ''' </summary>
    Private Sub FyDefault()
        Dim Buf As String = ""
        If Fm = "" Then
            TextBox2.Text = ""
            Exit Sub
        End If
        FileName(Fm, Buf)
        TextBox2.Text = Buf & ".rep"
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim num, kh As Integer
        Dim StF As IO.StreamReader
        Dim StW As IO.StreamWriter

        ' The ordinary calculation is one pass; the other two repeat up to NKmax passes until the
        ' change falls below EpsCalc.
        If RadioButton1.Checked Then
            KindDPL = 0
            NKmax = 1
        Else
            If RadioButton2.Checked Then
                KindDPL = 1
            Else
                KindDPL = 2
            End If
            NKmax = CInt(Val(TextBox3.Text))
            EpsCalc = CSng(Val(TextBox4.Text))
            If NKmax < 1 Or EpsCalc <= 0 Then
                MsgBox("収束計算回数と誤差率を正しく入力してください！", MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
        End If
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        Try
            StF = New IO.StreamReader(Fm)
            StF.Close()
        Catch
            KfileOK = 0
            MsgBox("構造ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        ' DataCheck and VCosCalc show their own messages.
        Call DataCheck(0, num)
        If num > 0 Then Exit Sub
        Call VCosCalc(kh)
        If kh = 1 Then Exit Sub
        ' The result file is opened the same way before Bars3Cal3 writes it, so a path that
        ' cannot be written is reported here, where another can be given.
        Try
            StW = New IO.StreamWriter(Fy)
            StW.Close()
        Catch
            MsgBox("計算結果ファイルが開けません！", MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try
        Call TmpFileOut()
        Dim FBars3Cal3 = New Bars3Cal3
        FBars3Cal3.ShowDialog()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            Call FyDefault()
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        KfileOK = 0
        SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|計算結果ファイル(*.rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox2.Text
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox2.Text = SaveFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' The iteration count and tolerance apply only to large and post deformation.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        TextBox3.Enabled = Not RadioButton1.Checked
        TextBox4.Enabled = Not RadioButton1.Checked
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
