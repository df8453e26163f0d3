''' <summary>
''' Data input: the model's heading values and counts, the model file, and the way into the grid
''' editor Bars3Dat2. It is created anew each time, so it fills itself from the globals on load.
''' </summary>
Public Class Bars3Dat1

    Private Sub Bars3Dat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call DataDisp()
        Call UFileDisp()
    End Sub

    Private Sub DataDisp()
        TextBox1.Text = Title
        TextBox2.Text = CStr(Ntype)
        TextBox3.Text = CStr(Npoint)
        TextBox4.Text = CStr(Nelem)
        TextBox5.Text = CStr(Nbound)
        TextBox6.Text = CStr(Nmat)
        TextBox7.Text = CStr(Nforce)
        TextBox8.Text = CStr(Nsurf)
        TextBox9.Text = CStr(Nspring)
        TextBox10.Text = CStr(KindGrav)
        TextBox11.Text = CStr(GravMulti(1))
        TextBox12.Text = CStr(GravMulti(2))
        TextBox13.Text = CStr(GravMulti(3))
    End Sub

    ''' <summary>
    ''' Lists the recent files UFileA(1..6) up to the first empty slot, as UseFileAOut saves them.
    ''' </summary>
    Private Sub UFileDisp()
        Dim i As Integer
        ComboBox1.Items.Clear()
        For i = 1 To 6
            If UFileA(i) = "" Then Exit For
            ComboBox1.Items.Add(UFileA(i))
        Next i
    End Sub

    ''' <summary>
    ''' Puts Fm at the top of the recent files and remembers it as the last file.
    ''' </summary>
    Private Sub UFileSet()
        UFileA(0) = Fm
        Call UFileAddA()
        Call TmpFileOut()
        Call UFileDisp()
    End Sub

    Private Sub DataOpen(ByVal fxx As String)
        Dim ix As Integer
        Call DataStoreCheck(ix)
        If ix = MsgBoxResult.No Then Exit Sub
        Try
            DfileInputU(fxx)
        Catch ex As Exception
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        Fm = fxx
        KdataChange = 0
        Call UFileSet()
        Call DataDisp()
    End Sub

    ''' <summary>
    ''' Takes the boxes into the globals and resizes every data array to the new counts, keeping
    ''' the rows already there. With no model yet, the arrays start empty.
    ''' </summary>
    Private Sub CountSet()
        Dim np, ne, nb, nm, nf, ns, nsp As Integer
        Title = TextBox1.Text
        Ntype = CInt(Val(TextBox2.Text))
        If Ntype = 1 Then
            Ndim = 3
        Else
            Ndim = 6
        End If
        Mprop = 14
        np = CInt(Val(TextBox3.Text))
        ne = CInt(Val(TextBox4.Text))
        nb = CInt(Val(TextBox5.Text))
        nm = CInt(Val(TextBox6.Text))
        nf = CInt(Val(TextBox7.Text))
        ns = CInt(Val(TextBox8.Text))
        nsp = CInt(Val(TextBox9.Text))
        KindGrav = CInt(Val(TextBox10.Text))
        GravMulti(1) = CSng(Val(TextBox11.Text))
        GravMulti(2) = CSng(Val(TextBox12.Text))
        GravMulti(3) = CSng(Val(TextBox13.Text))
        Call PDatSet(Math.Min(Npoint, np), np)
        Call EDatSet(Math.Min(Nelem, ne), ne)
        Call MDatSet2(Math.Min(Nmat, nm), nm)
        ReDim Preserve Nrest(nb)
        Jdirect = RowSet(Jdirect, Math.Min(Nbound, nb), nb, 6)
        Vdirect = RowSet(Vdirect, Math.Min(Nbound, nb), nb, 6)
        ReDim Preserve KPforce(nf)
        Force = RowSet(Force, Math.Min(Nforce, nf), nf, 6)
        ReDim Preserve KEsurf(ns)
        ReDim Preserve PnormYB(ns)
        ReDim Preserve PnormZB(ns)
        ReDim Preserve Ptang(ns)
        KPspring = RowSet(KPspring, Math.Min(Nspring, nsp), nsp, 2)
        Cspring = RowSet(Cspring, Math.Min(Nspring, nsp), nsp, 3)
        Fspring = RowSet(Fspring, Math.Min(Nspring, nsp), nsp, 3)
        Npoint = np
        Nelem = ne
        Nbound = nb
        Nmat = nm
        Nforce = nf
        Nsurf = ns
        Nspring = nsp
        Nboundb = nb
        Nforceb = nf
        Nsurfb = ns
        Nspringb = nsp
    End Sub

    ''' <summary>
    ''' Returns a copy of a(,) with rows 0 to n and columns 0 to m, keeping rows 1 to nkeep. A 2D
    ''' array cannot keep its rows through ReDim Preserve, which only changes the last bound.
    ''' </summary>
    Private Function RowSet(Of T)(ByVal a(,) As T, ByVal nkeep As Integer, ByVal n As Integer, ByVal m As Integer) As T(,)
        Dim i, j As Integer
        Dim b(n, m) As T
        For i = 1 To nkeep
            For j = 1 To m
                b(i, j) = a(i, j)
            Next j
        Next i
        Return b
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then Call DataOpen(OpenFileDialog1.FileName)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        KfileOK = 0
        SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fm
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK = 0 Then Exit Sub
        Fm = SaveFileDialog1.FileName
        Call CountSet()
        Call DfileOutU(Fm)
        KdataChange = 0
        Call UFileSet()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call CountSet()
        Dim FBars3Dat2 = New Bars3Dat2
        FBars3Dat2.Show()
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim num As Integer
        Call DataCheck(1, num)
    End Sub

    ''' <summary>
    ''' Deletes the elements given as comma-separated numbers, with the nodes no element uses.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim S As String
        Dim Ss() As String
        Dim I As Integer
        Dim Nx As Integer

        S = InputBox("削除する要素番号をコンマ区切りで入力してください。", "要素削除", "")
        If S = "" Then Exit Sub
        Ss = S.Split(","c)
        Nx = Ss.Length
        Dim Kdels(Nx) As Integer
        For I = 1 To Nx
            Kdels(I) = CInt(Val(Ss(I - 1)))
        Next I
        Try
            Call ElemDeleteB3D(Nx, Kdels)
        Catch ex As Exception
            MsgBox("要素番号が間違っています！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End Try
        KdataChange = 1
        Call DataDisp()
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.Close()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If ComboBox1.SelectedIndex < 0 Then Exit Sub
        Call DataOpen(UFileA(ComboBox1.SelectedIndex + 1))
    End Sub

    ''' <summary>
    ''' As in Bars3Dat2's grid, any key in a box marks the data as changed.
    ''' </summary>
    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown, TextBox2.KeyDown, TextBox3.KeyDown, TextBox4.KeyDown, TextBox5.KeyDown, TextBox6.KeyDown, TextBox7.KeyDown, TextBox8.KeyDown, TextBox9.KeyDown, TextBox10.KeyDown, TextBox11.KeyDown, TextBox12.KeyDown, TextBox13.KeyDown
        KdataChange = 1
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
