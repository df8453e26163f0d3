''' <summary>
''' Walks a user through grid editing of a frame model's input tables in a fixed order: elements,
''' nodes, restrained nodes, materials, nodal loads, distributed loads and springs, with KStage
''' holding the current step from 0 to 6. For each step a Disp method builds a string DataTable from
''' the shared arrays and binds it to DataGrid1, and the matching Store method parses the table back
''' with Val; the restraint, nodal load, distributed load and spring steps also drop rows whose
''' first id is negative, shrinking the arrays and the count. Button1 stores the current step only
''' when Kchange marks an edit, skips steps whose count is zero and opens Bars3Dat1 after the last.
''' A paste first stores the grid, snapshots it into DataBuf, then writes clipboard cells into the
''' arrays from the current cell and redisplays; CancelTreat writes that snapshot back. Inum and
''' Jnum carry the row and column each Disp scrolls to.
''' </summary>
Public Class Bars3Dat2
    ''' <summary>
    ''' Snapshot of the grid taken by PasteTreat before it writes, indexed (column, row) with
    ''' columns 1 to Nc and rows from 0 at the top; CancelTreat reads it back. Column 0, the row
    ''' number, is never kept.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Grid row (0-based) and column that the next Disp scrolls to; PasteTreat sets them to the
    ''' current cell, Button1 resets them to 0, and SimpleSect points the row at the material it
    ''' set.
    ''' </summary>
    Dim Inum As Integer
    Dim Jnum As Integer
    ''' <summary>
    ''' Set to 1 by any key or mouse-up in the grid and by the bulk edits; Button1 stores the grid
    ''' back into the arrays only while it is above 0, then resets it.
    ''' </summary>
    Dim Kchange As Integer
    ''' <summary>
    ''' Current input step: 0 elements, 1 nodes, 2 restraints, 3 materials, 4 nodal loads, 5
    ''' distributed loads, 6 springs; 7 hands back to Bars3Dat1. It starts at 0, the element grid
    ''' shown on load.
    ''' </summary>
    Dim KStage As Integer
    ''' <summary>
    ''' The stage of the last paste; -1 until the first, so that no stage can undo before it.
    ''' </summary>
    Dim KStageP As Integer = -1
    ''' <summary>
    ''' Table bound to DataGrid1 for the current step; every Store method reads Dtx, so its row R
    ''' must stay array entry R + 1.
    ''' </summary>
    Dim Dtx As New DataTable()
    ''' <summary>
    ''' Builds the restraint grid: column 0 the row number, 1 the node, then for each direction J a
    ''' flag at column 2J and a prescribed value at 2J+1. With Ndim = 3 that is 8 columns, the Z
    ''' pair at 6 and 7; with Ndim = 6 it is 14.
    ''' </summary>
    Private Sub BDatDisp()
        Dim Df As New DataTable
        Dim Lb1 As String
        Dim Lb2 As String
        Dim L As Integer
        Dim K As Integer
        Dim J As Integer
        Button6.Visible = False
        Button6.Enabled = False
        Lb1 = ""
        Lb2 = ""
        Label1.Text = "拘束節点データの入力"
        Label2.Text = "［拘束区分］0：自由   1:固定（強制変位も可）"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"

        Df.MinimumCapacity = Nbound
        Df.Columns.Add("拘束番号", GetType(String))
        Df.Columns.Add("節点番号", GetType(String))
        For J = 1 To Ndim
            Select Case J
                Case 1
                    Lb1 = "X拘束"
                    Lb2 = "δX"
                Case 2
                    Lb1 = "Y拘束"
                    Lb2 = "δY"
                Case 3
                    Lb1 = "Z拘束"
                    Lb2 = "δZ"
                Case 4
                    Lb1 = "θx拘束"
                    Lb2 = "θx(ﾗｼﾞｱﾝ)"
                Case 5
                    Lb1 = "θy拘束"
                    Lb2 = "θy(ﾗｼﾞｱﾝ)"
                Case 6
                    Lb1 = "θz拘束"
                    Lb2 = "θz(ﾗｼﾞｱﾝ)"
            End Select
            Df.Columns.Add(Lb1, GetType(String))
            Df.Columns.Add(Lb2, GetType(String))
        Next J
        ' Row L-1 of the table holds entry L of the 1-based arrays; BDatStore, PasteTreat and
        ' CancelTreat rely on this same offset.
        For L = 1 To Nbound
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(L)
            Dr(1) = Str$(Nrest(L))
            For J = 1 To Ndim
                K = 2 * J
                Dr(K) = Str$(Jdirect(L, J))
                Dr(K + 1) = Str$(Vdirect(L, J))
            Next J
            Df.Rows.Add(Dr)
        Next L
        ' The columns of the outgoing table are cleared before Dtx is pointed at the new one.
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        ' Scrolls back to where the caller left Inum and Jnum, so a paste or a material set keeps
        ' the user's view.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads the restraint grid back into Nrest, Jdirect and Vdirect, then drops every row whose
    ''' node number is negative. Example: nodes 5, -1, 7 with Nbound = 3 give Nboundc = 2; the
    ''' arrays are copied out, resized to two entries, and rows 1 and 3 become entries 1 and 2, so
    ''' Nbound and Nboundb become 2.
    ''' </summary>
    Private Sub BDatStore()
        Dim L As Integer
        Dim I As Integer
        Dim J As Integer
        Dim R As Integer
        Dim Nboundc As Integer

        Nboundc = 0
        For L = 1 To Nbound
            R = L - 1
            ' Val turns text that does not start with a number into 0, so a blank node cell keeps
            ' the row; only a negative value deletes it.
            Nrest(L) = CInt(Val(Dtx.Rows(R).Item(1)))
            If Nrest(L) >= 0 Then Nboundc += 1
            For J = 1 To Ndim
                I = 2 * J
                Jdirect(L, J) = CInt(Val(Dtx.Rows(R).Item(I)))
                Vdirect(L, J) = CSng(Val(Dtx.Rows(R).Item(I + 1)))
            Next J
        Next L
        If Nboundc < Nbound Then
            Dim M As Integer
            ' The ReDim below clears the arrays, so the kept rows must be copied out first; the
            ' copies hold all six direction slots whatever Ndim is.
            Dim Nrestc(Nbound) As Integer
            Dim Jdirectc(Nbound, 6) As Integer
            Dim Vdirectc(Nbound, 6) As Single
            For M = 1 To Nbound
                Nrestc(M) = Nrest(M)
                For I = 1 To Ndim
                    Jdirectc(M, I) = Jdirect(M, I)
                    Vdirectc(M, I) = Vdirect(M, I)
                Next I
            Next M
            ReDim Nrest(Nboundc)
            ReDim Jdirect(Nboundc, 6)
            ReDim Vdirect(Nboundc, 6)
            Nboundc = 0
            For M = 1 To Nbound
                ' Kept rows move up in their original order, closing the gaps left by deleted
                ' ones.
                If Nrestc(M) >= 0 Then
                    Nboundc += 1
                    Nrest(Nboundc) = Nrestc(M)
                    For I = 1 To Ndim
                        Jdirect(Nboundc, I) = Jdirectc(M, I)
                        Vdirect(Nboundc, I) = Vdirectc(M, I)
                    Next I
                End If
            Next M
            Nbound = Nboundc
            Nboundb = Nboundc
        End If
    End Sub
    ''' <summary>
    ''' Undoes the last paste by writing DataBuf back into the arrays of the current step and
    ''' redisplaying. It refuses when the step has changed since that paste, since DataBuf then has
    ''' another table's layout. Only one level exists: a second paste overwrites the snapshot.
    ''' </summary>
    Private Sub CancelTreat()
        Dim I As Integer
        Dim J As Integer
        Dim L As Integer
        Dim M As Integer
        Dim Kindc As Integer

        If KStage <> KStageP Then
            MsgBox("貼り付けたデータ種類が異なります！", vbOKOnly, "操作エラー")
        Else
            ' Column layouts mirror the Disp methods: DataBuf(1, L) is the grid's column 1 and
            ' entry L + 1 in the arrays.
            Select Case KStage
                Case 0
                    If Ntype < 3 Then
                        For I = 1 To Nelem
                            L = I - 1
                            NumMat(I) = CInt(Val(DataBuf(1, L)))
                            For J = 1 To 2
                                NNelem(I, J) = CInt(Val(DataBuf(J + 1, L)))
                            Next J
                            AngleYBar(I) = CSng(Val(DataBuf(4, L)))
                        Next I
                        EDatDisp()
                    Else
                        For I = 1 To Nelem
                            L = I - 1
                            Kindc = CInt(Val(DataBuf(1, L)))
                            ' A kind outside 1 to 4 is restored as 2, the same clamp EDatStore2
                            ' applies.
                            If Kindc < 1 Or Kindc > 4 Then Kindc = 2
                            KindElem(I) = Kindc
                            NumMat(I) = CInt(Val(DataBuf(2, L)))
                            For J = 1 To 2
                                NNelem(I, J) = CInt(Val(DataBuf(J + 2, L)))
                            Next J
                            AngleYBar(I) = CSng(Val(DataBuf(5, L)))
                        Next I
                        EDatDisp2()
                    End If
                Case 1
                    For I = 1 To Npoint
                        L = I - 1
                        Xdata(I) = CSng(Val(DataBuf(1, L)))
                        Ydata(I) = CSng(Val(DataBuf(2, L)))
                        Zdata(I) = CSng(Val(DataBuf(3, L)))
                    Next I
                    PDatDisp()
                Case 2
                    For I = 1 To Nbound
                        L = I - 1
                        Nrest(I) = CInt(Val(DataBuf(1, L)))
                        For J = 1 To Ndim
                            ' Restraint flags come from the even columns 2J and values from the
                            ' odd columns 2J+1, as laid out by BDatDisp.
                            M = 2 * J
                            Jdirect(I, J) = CInt(Val(DataBuf(M, L)))
                            Vdirect(I, J) = CSng(Val(DataBuf(M + 1, L)))
                        Next J
                    Next I
                    BDatDisp()
                Case 3
                    For I = 1 To Nmat
                        L = I - 1
                        For J = 1 To 14
                            DataMat(I, J) = CSng(Val(DataBuf(J, L)))
                        Next J
                    Next I
                    MDatDisp()
                Case 4
                    For I = 1 To Nforce
                        L = I - 1
                        KPforce(I) = CInt(Val(DataBuf(1, L)))
                        For J = 1 To Ndim
                            Force(I, J) = CSng(Val(DataBuf(J + 1, L)))
                        Next J
                    Next I
                    FDatDisp()
                Case 5
                    For I = 1 To Nsurf
                        L = I - 1
                        KEsurf(I) = CInt(Val(DataBuf(1, L)))
                        PnormYB(I) = CSng(Val(DataBuf(2, L)))
                        PnormZB(I) = CSng(Val(DataBuf(3, L)))
                        Ptang(I) = CSng(Val(DataBuf(4, L)))
                    Next I
                    HDatDisp()
                Case 6
                    ' Spring pastes go into the grid cells rather than the arrays, so the snapshot
                    ' is written back into the cells the same way; with the grid bound to Dtx,
                    ' SDatStore reads them later.
                    Dim Nrow As Integer = Nspring - 1
                    Dim Nc As Integer = 8
                    For L = 0 To Nrow
                        For J = 1 To Nc
                            DataGrid1(J, L).Value = DataBuf(J, L)
                        Next J
                    Next L
            End Select
            ' Puts the current cell back where the paste started; Item takes the column first,
            ' then the row.
            DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
        End If
    End Sub
    ''' <summary>
    ''' Multiplies every node coordinate by one factor typed by the user and redisplays the node
    ''' grid. Example: a factor of 2.5 turns (4, 0, -2) into (10, 0, -5).
    ''' </summary>
    Private Sub MultiplSet()
        Dim I As Integer
        Dim S As String
        Dim V As Single

        S = "座標値に一括掛算する定数値を入力してください。"
        Try
            S = InputBox(S, "一括定数掛算", "")
            ' Cancel or an empty box returns "" and leaves the data untouched.
            If S = "" Then
                Exit Sub
            Else
                V = CSng(Val(S))
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        ' A factor of 0, which also comes from text Val cannot read, changes nothing.
        If V <> 0.0F Then
            For I = 1 To Npoint
                Xdata(I) = V * Xdata(I)
                Ydata(I) = V * Ydata(I)
                Zdata(I) = V * Zdata(I)
            Next I
            KdataChange = 1
            Kchange = 1
            ' Scrolls to the top row but keeps the user's horizontal scroll.
            Inum = 0
            Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex
            PDatDisp()
        End If
    End Sub
    ''' <summary>
    ''' Element grid used when Ntype is below 3: five columns holding number, material, the two end
    ''' nodes and the section angle, with no element kind.
    ''' </summary>
    Private Sub EDatDisp()
        Dim Lb1 As String
        Dim I As Integer
        Dim J As Integer
        Dim Df As New DataTable

        Button6.Visible = False
        Button6.Enabled = False
        Button7.Visible = False
        Button7.Enabled = False
        Label1.Text = "要素データの入力"
        Lb1 = "注）φyBは、断面Y軸の角度で、"
        Label2.Text = Lb1 & "断面の最も上向き方向から左回りの角度（°）"
        Label3.Text = ""

        Df.MinimumCapacity = Nelem
        Df.Columns.Add("要素番号", GetType(String))
        Df.Columns.Add("材料番号", GetType(String))
        For J = 1 To 2
            Lb1 = "節点順" & Str$(J)
            Df.Columns.Add(Lb1, GetType(String))
        Next J
        Df.Columns.Add("φyB", GetType(String))
        For I = 1 To Nelem
            Dim Dr As DataRow = Df.NewRow
            For J = 0 To 4
                Select Case J
                    Case 0
                        Lb1 = Str$(I)
                    Case 1
                        ' Writes back into NumMat as well: material 0 is replaced by 1 in the
                        ' array, not only in the grid.
                        If NumMat(I) = 0 Then NumMat(I) = 1
                        Lb1 = Str$(NumMat(I))
                    Case 2
                        Lb1 = Str$(NNelem(I, 1))
                    Case 3
                        Lb1 = Str$(NNelem(I, 2))
                    Case 4
                        Lb1 = Str$(AngleYBar(I))
                End Select
                Dr(J) = Lb1
            Next J
            Df.Rows.Add(Dr)
        Next I
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Element grid used when Ntype is 3 or more; a kind column at 1 shifts material, nodes and
    ''' angle one column right of the EDatDisp layout.
    ''' </summary>
    Private Sub EDatDisp2()
        Dim Lb1 As String
        Dim I As Integer
        Dim J As Integer
        Dim Kind As Integer
        Dim Df As New DataTable

        Button6.Visible = False
        Button6.Enabled = False
        Button7.Visible = False
        Button7.Enabled = False
        Label1.Text = "要素データの入力"
        Lb1 = "注）φyBは、断面Y軸の角度で、"
        Label2.Text = Lb1 & "断面の最も上向き方向から左回りの角度（°）"
        Label3.Text = "［要素種類］1:トラス、2:ラーメン、3:左端回転自由、4:右端回転自由"

        Df.MinimumCapacity = Nelem
        Df.Columns.Add("要素番号", GetType(String))
        Df.Columns.Add("要素種類", GetType(String))
        Df.Columns.Add("材料番号", GetType(String))
        For J = 1 To 2
            Lb1 = "節点順" & Str$(J)
            Df.Columns.Add(Lb1, GetType(String))
        Next J
        Df.Columns.Add("φyB", GetType(String))
        For I = 1 To Nelem
            Dim Dr As DataRow = Df.NewRow
            For J = 0 To 5
                Select Case J
                    Case 0
                        Lb1 = Str$(I)
                    Case 1
                        Kind = KindElem(I)
                        ' Out-of-range kinds are shown as 2, but KindElem itself keeps its value
                        ' until EDatStore2 clamps it.
                        If Kind < 1 Or Kind > 4 Then Kind = 2
                        Lb1 = Str$(Kind)
                    Case 2
                        If NumMat(I) = 0 Then NumMat(I) = 1
                        Lb1 = Str$(NumMat(I))
                    Case 3
                        Lb1 = Str$(NNelem(I, 1))
                    Case 4
                        Lb1 = Str$(NNelem(I, 2))
                    Case 5
                        Lb1 = Str$(AngleYBar(I))
                End Select
                Dr(J) = Lb1
            Next J
            Df.Rows.Add(Dr)
        Next I
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads the five-column element grid back; element rows are never deleted, so Nelem stays as
    ''' it is.
    ''' </summary>
    Private Sub EDatStore()
        Dim I As Integer
        Dim J As Integer
        Dim R As Integer

        For I = 1 To Nelem
            R = I - 1
            NumMat(I) = CInt(Val(Dtx.Rows(R).Item(1)))
            For J = 1 To 2
                NNelem(I, J) = CInt(Val(Dtx.Rows(R).Item(J + 1)))
            Next J
            AngleYBar(I) = CSng(Val(Dtx.Rows(R).Item(4)))
        Next I
    End Sub

    ''' <summary>
    ''' Reads the six-column element grid back, clamping a kind outside 1 to 4 to 2 before it is
    ''' stored.
    ''' </summary>
    Private Sub EDatStore2()
        Dim I As Integer
        Dim J As Integer
        Dim R As Integer
        Dim Kind As Integer

        For I = 1 To Nelem
            R = I - 1
            Kind = CInt(Val(Dtx.Rows(R).Item(1)))
            If Kind < 1 Or Kind > 4 Then Kind = 2
            KindElem(I) = Kind
            NumMat(I) = CInt(Val(Dtx.Rows(R).Item(2)))
            For J = 1 To 2
                NNelem(I, J) = CInt(Val(Dtx.Rows(R).Item(J + 2)))
            Next J
            AngleYBar(I) = CSng(Val(Dtx.Rows(R).Item(5)))
        Next I
    End Sub
    ''' <summary>
    ''' Nodal load grid: number, node, then component J at column J+1, so Ndim + 2 columns in all.
    ''' </summary>
    Private Sub FDatDisp()
        Dim Lb1 As String
        Dim I As Integer
        Dim J As Integer
        Dim Df As New DataTable

        Button6.Visible = False
        Button6.Enabled = False
        Button7.Visible = False
        Button7.Enabled = False
        Lb1 = ""
        Label1.Text = "荷重節点データの入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"

        Df.MinimumCapacity = Nforce
        Df.Columns.Add("荷重番号", GetType(String))
        Df.Columns.Add("節点番号", GetType(String))
        For J = 1 To Ndim
            Select Case J
                Case 1
                    Lb1 = "Ｆx"
                Case 2
                    Lb1 = "Ｆy"
                Case 3
                    Lb1 = "Ｆz"
                Case 4
                    Lb1 = "Ｍx"
                Case 5
                    Lb1 = "Ｍy"
                Case 6
                    Lb1 = "Ｍz"
            End Select
            Df.Columns.Add(Lb1, GetType(String))
        Next J
        For I = 1 To Nforce
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(I)
            Dr(1) = Str$(KPforce(I))
            For J = 1 To Ndim
                Dr(J + 1) = Str$(Force(I, J))
            Next J
            Df.Rows.Add(Dr)
        Next I
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the nodal load grid back into KPforce and Force and drops rows whose node number is
    ''' negative, compacting the arrays the same way as BDatStore.
    ''' </summary>
    Private Sub FDatStore()
        Dim I As Integer
        Dim J As Integer
        Dim R As Integer
        Dim Nforcec As Integer

        Nforcec = 0
        For I = 1 To Nforce
            R = I - 1
            KPforce(I) = CInt(Val(Dtx.Rows(R).Item(1)))
            If KPforce(I) >= 0 Then Nforcec += 1
            For J = 1 To Ndim
                Force(I, J) = CSng(Val(Dtx.Rows(R).Item(J + 1)))
            Next J
        Next I
        If Nforcec < Nforce Then
            Dim M As Integer
            ' Local copies hold every row, since the ReDim below clears KPforce and Force.
            Dim KPforcec(Nforce) As Integer
            Dim Forcec(Nforce, 6) As Single
            For M = 1 To Nforce
                KPforcec(M) = KPforce(M)
                For I = 1 To Ndim
                    Forcec(M, I) = Force(M, I)
                Next I
            Next M
            ReDim KPforce(Nforcec)
            ReDim Force(Nforcec, 6)
            Nforcec = 0
            For M = 1 To Nforceb
                If KPforcec(M) >= 0 Then
                    Nforcec += 1
                    KPforce(Nforcec) = KPforcec(M)
                    For I = 1 To Ndim
                        Force(Nforcec, I) = Forcec(M, I)
                    Next I
                End If
            Next M
            Nforceb = Nforcec
            Nforce = Nforceb
        End If
    End Sub

    ''' <summary>
    ''' Distributed load grid with five fixed columns: number, element, the two normal components
    ''' and the tangential one.
    ''' </summary>
    Private Sub HDatDisp()
        Dim I As Integer
        Dim Df As New DataTable

        Button6.Visible = False
        Button6.Enabled = False
        Button7.Visible = False
        Button7.Enabled = False
        Label1.Text = "分布荷重データの入力"
        Label2.Text = "要素定義の節点順に進む時、接線分布荷重は進む向きが正"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"

        Df.MinimumCapacity = Nsurf
        Df.Columns.Add("荷重番号", GetType(String))
        Df.Columns.Add("要素番号", GetType(String))
        Df.Columns.Add("垂直ＰyB", GetType(String))
        Df.Columns.Add("垂直ＰzB", GetType(String))
        Df.Columns.Add("接線分布荷重", GetType(String))
        For I = 1 To Nsurf
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(I)
            Dr(1) = Str$(KEsurf(I))
            Dr(2) = Str$(PnormYB(I))
            Dr(3) = Str$(PnormZB(I))
            Dr(4) = Str$(Ptang(I))
            Df.Rows.Add(Dr)
        Next I
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the distributed load grid back and deletes rows with a negative element number,
    ''' shrinking the four arrays and setting Nsurf and Nsurfb to the kept count.
    ''' </summary>
    Private Sub HDatStore()
        Dim I As Integer
        Dim R As Integer
        Dim Nsurfc As Integer

        Nsurfc = 0
        For I = 1 To Nsurf
            R = I - 1
            KEsurf(I) = CInt(Val(Dtx.Rows(R).Item(1)))
            PnormYB(I) = CSng(Val(Dtx.Rows(R).Item(2)))
            PnormZB(I) = CSng(Val(Dtx.Rows(R).Item(3)))
            Ptang(I) = CSng(Val(Dtx.Rows(R).Item(4)))
            If KEsurf(I) >= 0 Then Nsurfc += 1
        Next I
        If Nsurfc < Nsurf Then
            Dim M As Integer
            Dim KEsurfc(Nsurf) As Integer
            Dim PnormYBc(Nsurf) As Single
            Dim PnormZBc(Nsurf) As Single
            Dim Ptangc(Nsurf) As Single
            For M = 1 To Nsurf
                KEsurfc(M) = KEsurf(M)
                PnormYBc(M) = PnormYB(M)
                PnormZBc(M) = PnormZB(M)
                Ptangc(M) = Ptang(M)
            Next M
            ' ReDim without Preserve empties the arrays, which is why their contents were saved
            ' just above.
            ReDim KEsurf(Nsurfc)
            ReDim PnormYB(Nsurfc)
            ReDim PnormZB(Nsurfc)
            ReDim Ptang(Nsurfc)
            Nsurfc = 0
            For M = 1 To Nsurf
                If KEsurfc(M) >= 0 Then
                    Nsurfc += 1
                    KEsurf(Nsurfc) = KEsurfc(M)
                    PnormYB(Nsurfc) = PnormYBc(M)
                    PnormZB(Nsurfc) = PnormZBc(M)
                    Ptang(Nsurfc) = Ptangc(M)
                End If
            Next M
            Nsurf = Nsurfc
            Nsurfb = Nsurf
        End If
    End Sub
    ''' <summary>
    ''' Material grid of 15 columns: number, then DataMat(I, 1) to DataMat(I, 14) at columns 1 to
    ''' 14. It is the only step that shows both Button6, as the round or square section tool, and
    ''' Button7, which loads section constants from a file.
    ''' </summary>
    Private Sub MDatDisp()
        Dim I As Integer
        Dim J As Integer
        Dim Df As New DataTable

        Button6.Visible = True
        Button6.Enabled = True
        Button6.Text = "円・正方形物性"
        Button7.Visible = True
        Button7.Enabled = True
        Label1.Text = "材料データの入力"
        Label2.Text = ""
        Df.MinimumCapacity = Nmat
        Df.Columns.Add("材料番号", GetType(String))
        Df.Columns.Add("Ｅ", GetType(String))
        Df.Columns.Add("ν", GetType(String))
        Df.Columns.Add("γ", GetType(String))
        Df.Columns.Add("Ａ", GetType(String))
        Df.Columns.Add("ＩyB", GetType(String))
        Df.Columns.Add("ＩzB", GetType(String))
        Df.Columns.Add("Ｋ", GetType(String))
        Df.Columns.Add("Ｚy1", GetType(String))
        Df.Columns.Add("Ｚy2", GetType(String))
        Df.Columns.Add("Ｚz1", GetType(String))
        Df.Columns.Add("Ｚz2", GetType(String))
        Df.Columns.Add("Ｃsy", GetType(String))
        Df.Columns.Add("Ｃsz", GetType(String))
        Df.Columns.Add("Ｚp", GetType(String))
        For I = 1 To Nmat
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(I)
            For J = 1 To 14
                Dr(J) = Str$(DataMat(I, J))
            Next J
            Df.Rows.Add(Dr)
        Next I
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads all 14 material properties back; material rows are never deleted.
    ''' </summary>
    Private Sub MDatStore()
        Dim I As Integer
        Dim J As Integer
        Dim R As Integer

        For I = 1 To Nmat
            R = I - 1
            For J = 1 To 14
                DataMat(I, J) = CSng(Val(Dtx.Rows(R).Item(J)))
            Next J
        Next I
    End Sub
    ''' <summary>
    ''' Pastes clipboard text into the current step from the current cell: rows are split on
    ''' carriage returns after line feeds are dropped, cells on tabs or commas. The grid is first
    ''' stored into the arrays so typed edits survive the redisplay, then copied into DataBuf for
    ''' CancelTreat, then the pasted values go into the arrays and the Disp method rebuilds the
    ''' grid.
    ''' </summary>
    Private Sub PasteTreat()
        Dim I As Integer
        Dim J As Integer
        Dim L As Integer
        Dim M As Integer
        Dim Nclip As Integer
        Dim LastData As Integer
        Dim Mdata As Integer
        Dim Nc As Integer
        Dim Ncol As Integer
        Dim Kcol As Integer
        Dim S() As String
        Dim Sa() As String
        Dim Inumx As Integer
        Dim Jnumx As Integer
        Dim Sp() As Char = {ControlChars.Cr}
        Dim Sq() As Char = {ControlChars.Tab, ","c}

        If Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) = False Then
            MsgBox("クリップボードのデータ形式が違います！", vbOKOnly, "データエラー")
            Exit Sub
        End If
        ' Example: "1<tab>2<CR><LF>3<tab>4<CR><LF>" loses its line feeds and splits into
        ' "1<tab>2", "3<tab>4" and "", so Nclip drops from 3 to 2.
        S = Clipboard.GetText().Replace(vbLf, "").Split(Sp)
        Nclip = S.Length
        If S(Nclip - 1) = "" Then Nclip -= 1
        Jnumx = DataGrid1.CurrentCell.ColumnIndex
        Inumx = DataGrid1.CurrentCell.RowIndex
        Inum = Inumx
        Jnum = Jnumx
        ' Records which step the snapshot belongs to, checked by CancelTreat.
        KStageP = KStage
        ' Nc is the last data column of the step and LastData the last row index; both are read
        ' after the Store call, which may have deleted rows.
        Select Case KStage
            Case 0
                If Ntype < 3 Then
                    EDatStore()
                    Nc = 4
                Else
                    EDatStore2()
                    Nc = 5
                End If
                LastData = Nelem - 1
            Case 1
                PDatStore()
                LastData = Npoint - 1
                Nc = 3
            Case 2
                BDatStore()
                LastData = Nbound - 1
                Nc = 2 * Ndim + 1
            Case 3
                MDatStore()
                LastData = Nmat - 1
                Nc = Mprop
            Case 4
                FDatStore()
                LastData = Nforce - 1
                Nc = Ndim + 1
            Case 5
                HDatStore()
                LastData = Nsurf - 1
                Nc = 4
            Case 6
                SDatStore()
                LastData = Nspring - 1
                Nc = 8
        End Select
        ' DataBuf is sized fresh on each paste, so only the latest snapshot exists.
        ReDim DataBuf(Nc, LastData)
        For J = 0 To LastData
            For I = 1 To Nc
                DataBuf(I, J) = CStr(DataGrid1.Item(I, J).Value)
            Next I
        Next J
        Select Case KStage
            Case 0 '要素定数
                If Ntype < 3 Then
                    ' M is the grid row and L = M + 1 the array entry; clipboard rows past the
                    ' last grid row are dropped, and no rows are ever added.
                    For J = 0 To Nclip - 1
                        M = Inumx + J
                        If M > LastData Then Exit For
                        L = M + 1
                        Sa = S(J).Split(Sq)
                        Mdata = Sa.Length - 1
                        For I = 0 To Mdata
                            Ncol = Jnumx + I
                            ' Column 0 and columns past the last are not in the Select, so their
                            ' cells are ignored. Example: with the current cell at column 3,
                            ' "5,6,7" sets the second end node to 5, the angle to 6 and drops 7.
                            Select Case Ncol
                                Case 1
                                    NumMat(L) = CInt(Val(Sa(I)))
                                Case 2
                                    NNelem(L, 1) = CInt(Val(Sa(I)))
                                Case 3
                                    NNelem(L, 2) = CInt(Val(Sa(I)))
                                Case 4
                                    AngleYBar(L) = CSng(Val(Sa(I)))
                            End Select
                        Next I
                    Next J
                    EDatDisp()
                Else
                    For J = 0 To Nclip - 1
                        M = Inumx + J
                        If M > LastData Then Exit For
                        L = M + 1
                        Sa = S(J).Split(Sq)
                        Mdata = Sa.Length - 1
                        For I = 0 To Mdata
                            Ncol = Jnumx + I
                            If Ncol <= Nc And Ncol > 0 Then
                                Select Case Ncol
                                    Case 1
                                        KindElem(L) = CInt(Val(Sa(I)))
                                    Case 2
                                        NumMat(L) = CInt(Val(Sa(I)))
                                    Case 3
                                        NNelem(L, 1) = CInt(Val(Sa(I)))
                                    Case 4
                                        NNelem(L, 2) = CInt(Val(Sa(I)))
                                    Case 5
                                        AngleYBar(L) = CSng(Val(Sa(I)))
                                End Select
                            End If
                        Next I
                    Next J
                    EDatDisp2()
                End If
            Case 1 '節点データ
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    L = M + 1
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        Select Case Ncol
                            Case 1
                                Xdata(L) = CSng(Val(Sa(I)))
                            Case 2
                                Ydata(L) = CSng(Val(Sa(I)))
                            Case 3
                                Zdata(L) = CSng(Val(Sa(I)))
                        End Select
                    Next I
                Next J
                PDatDisp()
            Case 2 '拘束節点
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    L = M + 1
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        ' Cells landing outside columns 1 to 2·Ndim+1 are skipped.
                        If Ncol <= Nc And Ncol > 0 Then
                            If Ncol = 1 Then
                                Nrest(L) = CInt(Val(Sa(I)))
                            Else
                                Kcol = Ncol
                                ' Maps a grid column back to a direction: Kcol / 2 is a floating
                                ' division and Int drops the fraction. Example: column 4 gives
                                ' direction 2 and, being even, the flag Jdirect(L, 2); column 5
                                ' also gives 2 and, being odd, the value Vdirect(L, 2).
                                Ncol = CInt(Int(Kcol / 2))
                                If Kcol Mod 2 = 0 Then
                                    Jdirect(L, Ncol) = CInt(Val(Sa(I)))
                                Else
                                    Vdirect(L, Ncol) = CSng(Val(Sa(I)))
                                End If
                            End If
                        End If
                    Next I
                Next J
                BDatDisp()
            Case 3 '材料データ
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    L = M + 1
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        If Ncol <= Nc And Ncol > 0 Then
                            DataMat(L, Ncol) = CSng(Val(Sa(I)))
                        End If
                    Next I
                Next J
                MDatDisp()
            Case 4 '節点力
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    L = M + 1
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        If Ncol <= Nc And Ncol > 0 Then
                            If Ncol = 1 Then
                                KPforce(L) = CInt(Val(Sa(I)))
                            Else
                                ' Column 2 is the first component, so Force takes Ncol - 1; column
                                ' Ndim + 1 is the last.
                                Force(L, Ncol - 1) = CSng(Val(Sa(I)))
                            End If
                        End If
                    Next I
                Next J
                FDatDisp()
            Case 5 '分布荷重
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    L = M + 1
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        Select Case Ncol
                            Case 1
                                KEsurf(L) = CInt(Val(Sa(I)))
                            Case 2
                                PnormYB(L) = CSng(Val(Sa(I)))
                            Case 3
                                PnormZB(L) = CSng(Val(Sa(I)))
                            Case 4
                                Ptang(L) = CSng(Val(Sa(I)))
                        End Select
                    Next I
                Next J
                HDatDisp()
            Case 6 'バネ支持
                For J = 0 To Nclip - 1
                    M = Inumx + J
                    If M > LastData Then Exit For
                    ' Spring cells are written straight into the grid as text, with M as the grid
                    ' row; the arrays are filled when SDatStore runs.
                    Sa = S(J).Split(Sq)
                    Mdata = Sa.Length - 1
                    For I = 0 To Mdata
                        Ncol = Jnumx + I
                        If Ncol <= Nc And Ncol > 0 Then
                            DataGrid1(Ncol, M).Value = Sa(I)
                        End If
                    Next I
                Next J
        End Select
        ' Returns the current cell to where the paste began.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    ''' <summary>
    ''' Node grid of number and three coordinates; Button6 becomes the bulk multiply for this step.
    ''' </summary>
    Private Sub PDatDisp()
        Dim I As Integer
        Dim Df As New DataTable

        Button6.Visible = True
        Button6.Enabled = True
        Button6.Text = "一括定数掛算"
        Button7.Visible = False
        Button7.Enabled = False
        Label1.Text = "節点データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Df.MinimumCapacity = Npoint
        Df.Columns.Add("節点番号", GetType(String))
        Df.Columns.Add("Ｘ座標", GetType(String))
        Df.Columns.Add("Ｙ座標", GetType(String))
        Df.Columns.Add("Ｚ座標", GetType(String))
        For I = 1 To Npoint
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(I)
            Dr(1) = Str$(Xdata(I))
            Dr(2) = Str$(Ydata(I))
            Dr(3) = Str$(Zdata(I))
            Df.Rows.Add(Dr)
        Next I
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads node coordinates back; node rows are never deleted.
    ''' </summary>
    Private Sub PDatStore()
        Dim I As Integer
        Dim R As Integer

        For I = 1 To Npoint
            R = I - 1
            Xdata(I) = CSng(Val(Dtx.Rows(R).Item(1)))
            Ydata(I) = CSng(Val(Dtx.Rows(R).Item(2)))
            Zdata(I) = CSng(Val(Dtx.Rows(R).Item(3)))
        Next I
    End Sub
    ''' <summary>
    ''' Spring grid: number, two node columns, then for direction J a constant at column 2J+1 and an
    ''' initial force at 2J+2. Example: J = 2 puts Ky at 5 and Fsy at 6.
    ''' </summary>
    Private Sub SDatDisp()
        Dim Lb1 As String
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim Df As New DataTable

        Button6.Visible = False
        Button6.Enabled = False
        Button7.Visible = False
        Button7.Enabled = False
        Label1.Text = "バネ支持データの入力"
        Lb1 = "節点間バネの場合、節点番号1と節点番号2を入力し、"
        Label4.Text = Lb1 & "バネ物性はＫxとＦsxに入力（節点番号1基準）。"
        Lb1 = "［Ｋx等］バネ定数（正方向単位変位当たりの力で負数）"
        Label2.Text = Lb1 & "   ［Ｆsx等］初期バネ力（正方向の力）"
        Lb1 = "節点番号1"
        Label3.Text = Lb1 & "に-1を入力すると、その行を削除・前詰めします。"
        Df.MinimumCapacity = Nspring
        Df.Columns.Add("番号", GetType(String))
        Df.Columns.Add("節点番号1", GetType(String))
        Df.Columns.Add("節点番号2", GetType(String))
        Df.Columns.Add("Ｋx", GetType(String))
        Df.Columns.Add("Ｆsx", GetType(String))
        Df.Columns.Add("Ｋy", GetType(String))
        Df.Columns.Add("Ｆsy", GetType(String))
        Df.Columns.Add("Ｋz", GetType(String))
        Df.Columns.Add("Ｆsz", GetType(String))
        For I = 1 To Nspring
            Dim Dr As DataRow = Df.NewRow
            Dr(0) = Str$(I)
            For J = 1 To 2
                Dr(J) = Str$(KPspring(I, J))
            Next J
            For J = 1 To 3
                K = 2 * J + 1
                Dr(K) = Str$(Cspring(I, J))
                Dr(K + 1) = Str$(Fspring(I, J))
            Next J
            Df.Rows.Add(Dr)
        Next I
        Dtx.Columns.Clear()
        Dtx = Df
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub
    ''' <summary>
    ''' Reads the spring grid back and deletes rows whose first node number is negative, compacting
    ''' KPspring, Cspring and Fspring as BDatStore does; SpringCheck2 runs afterwards whether or not
    ''' rows were deleted.
    ''' </summary>
    Private Sub SDatStore()
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim R As Integer
        Dim Nspringc As Integer

        Nspringc = 0
        For I = 1 To Nspring
            R = I - 1
            For J = 1 To 2
                KPspring(I, J) = CInt(Val(Dtx.Rows(R).Item(J)))
            Next J
            ' Only the first node number decides deletion; a negative second node number does not.
            If KPspring(I, 1) >= 0 Then Nspringc += 1
            For J = 1 To 3
                K = 2 * J + 1
                Cspring(I, J) = CSng(Val(Dtx.Rows(R).Item(K)))
                Fspring(I, J) = CSng(Val(Dtx.Rows(R).Item(K + 1)))
            Next J
        Next I
        If Nspringc < Nspring Then
            Dim L As Integer
            Dim KPspringc(Nspring, 2) As Integer
            Dim Cspringc(Nspring, 3) As Single
            Dim Fspringc(Nspring, 3) As Single
            For L = 1 To Nspring
                For I = 1 To 2
                    KPspringc(L, I) = KPspring(L, I)
                Next I
                For I = 1 To 3
                    Cspringc(L, I) = Cspring(L, I)
                    Fspringc(L, I) = Fspring(L, I)
                Next I
            Next L
            ReDim KPspring(Nspringc, 2)
            ReDim Cspring(Nspringc, 3)
            ReDim Fspring(Nspringc, 3)
            Nspringc = 0
            For L = 1 To Nspring
                If KPspringc(L, 1) >= 0 Then
                    Nspringc += 1
                    For I = 1 To 2
                        KPspring(Nspringc, I) = KPspringc(L, I)
                    Next I
                    For I = 1 To 3
                        Cspring(Nspringc, I) = Cspringc(L, I)
                        Fspring(Nspringc, I) = Fspringc(L, I)
                    Next I
                End If
            Next L
            Nspring = Nspringc
            Nspringb = Nspringc
        End If
        SpringCheck2()
    End Sub
    ''' <summary>
    ''' Fills one material's section properties from a round or square shape given as "material,
    ''' shape, size". Example, a square of side 10 before rounding: A = 100, I = 10000 / 12 ≈ 833.3,
    ''' K = 0.1406 × 10000 = 1406, Z = 1000 / 6 ≈ 166.7 and Zp = 208.2. The rounded values go into
    ''' columns 4 to 14 and the grid is shown at that material's row.
    ''' </summary>
    Private Sub SimpleSect()
        Dim S As String
        Dim S2 As String
        Dim Ss() As String
        Dim Smsg As String

        S2 = "材料番号、形状種別、寸法をコンマ区切りで入力してください。"
        S = S2 & vbCrLf
        S2 = "［形状種別］0:円、1:正方形"
        S = S & S2 & vbCrLf
        S2 = "［寸法］円の直径、または正方形辺の長さ"
        S = S & S2 & vbCrLf
        Dim Kind As Integer
        Dim Nb As Integer
        Dim Matno As Integer
        Dim Ipoly As Integer
        Dim Dim1 As Single
        Dim Diff As Single
        Dim Dstep As Single
        Dim ADS As Single
        Dim Iyd As Single
        Dim Kd As Single
        Dim Zd As Single
        Dim Csz As Single
        Dim ZP As Single

        Try
            S2 = InputBox(S, "円・正方形の指定", "")
            ' Cancel or empty input leaves everything unchanged.
            If S2 = "" Then
                Exit Sub
            Else
                ' Fewer than three fields raises on Ss(1) or Ss(2), which ends in the error box, and
                ' so does a material number outside 1 to Nmat.
                Ss = S2.Split(","c)
                Matno = CInt(Val(Ss(0)))
                If Matno <= 0 Or Matno > Nmat Then Throw New ArgumentOutOfRangeException()
                Ipoly = CInt(Val(Ss(1)))
                Dim1 = CSng(Val(Ss(2)))
            End If
        Catch Except As Exception
            Smsg = ""
            MsgBox(Smsg, vbOKOnly, "データエラー")
            Exit Sub
        End Try
        Diff = 0.0001F
        ' Both shapes give the two bending axes the same values, so IyB equals IzB and all four Z
        ' columns are equal.
        Select Case Ipoly
            Case 0 '円
                Csz = 1.333F
                ADS = CSng(Pai * 0.25# * Dim1 * Dim1)
                Iyd = CSng(Pai * Dim1 ^ 4 / 64.0#)
                Kd = 2 * Iyd
                Zd = CSng(Pai * Dim1 ^ 3 / 32.0#)
                ZP = 2 * Zd
            Case 1 '正方形
                Csz = 3.0F / 2.0F
                ADS = Dim1 * Dim1
                Iyd = CSng(Dim1 ^ 4 / 12.0#)
                Kd = CSng(0.1406 * Dim1 ^ 4)
                Zd = CSng(Dim1 ^ 3 / 6.0)
                ZP = CSng(0.2082 * Dim1 ^ 3)
        End Select
        ' The rounding step is 1/10000 of the value. Iyd and Kd share the step set from Iyd, and
        ' Zd and ZP share the step set from Zd.
        Dstep = ADS * Diff
        Call RoundPrep(Kind, Nb, Dstep)
        Call RoundTreat(Kind, Nb, ADS)
        Dstep = Iyd * Diff
        Call RoundPrep(Kind, Nb, Dstep)
        Call RoundTreat(Kind, Nb, Iyd)
        Call RoundTreat(Kind, Nb, Kd)
        Dstep = Zd * Diff
        Call RoundPrep(Kind, Nb, Dstep)
        Call RoundTreat(Kind, Nb, Zd)
        Call RoundTreat(Kind, Nb, ZP)
        '** 材料物性データの設定
        DataMat(Matno, 4) = ADS
        ' Columns follow MDatDisp: 5 IyB, 6 IzB, 7 K (Kd), 8 to 11 the four Z values (Zd),
        ' 12 and 13 Csy and Csz, 14 Zp.
        DataMat(Matno, 5) = Iyd
        DataMat(Matno, 6) = Iyd
        DataMat(Matno, 7) = Kd
        DataMat(Matno, 8) = Zd
        DataMat(Matno, 9) = Zd
        DataMat(Matno, 10) = Zd
        DataMat(Matno, 11) = Zd
        DataMat(Matno, 12) = Csz
        DataMat(Matno, 13) = Csz
        DataMat(Matno, 14) = ZP
        ' Marks the data changed so Button1 stores the grid, and scrolls to the row of the
        ' material just set.
        KdataChange = 1
        Kchange = 1
        Inum = Matno - 1
        Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex
        MDatDisp()
        Smsg = "指定形状の物性データを設定しました。" & vbCrLf
        MsgBox(Smsg, vbOKOnly, "物性設定完了")
    End Sub
    ''' <summary>
    ''' Advances to the next step: stores the shown step only if Kchange is set, then moves KStage
    ''' forward, skipping steps 2, 4, 5 and 6 whose count is zero. Example: leaving step 3 with
    ''' Nforce = 0 and Nsurf = 0, KStage runs 4, 5, 6 and stops at 6 if Nspring &gt; 0, otherwise at
    ''' 7, which opens Bars3Dat1 and closes this form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim N As Integer

        If Kchange > 0 Then
            Select Case KStage
                Case 0
                    If Ntype < 3 Then
                        EDatStore()
                    Else
                        EDatStore2()
                    End If
                Case 1
                    PDatStore()
                Case 2
                    BDatStore()
                Case 3
                    MDatStore()
                Case 4
                    FDatStore()
                Case 5
                    HDatStore()
                Case 6
                    SDatStore()
            End Select
        End If
        KStage += 1
        ' The skip loop only runs from step 2 on; step 1, the nodes, is never skipped, and step 3,
        ' the materials, always ends the loop.
        If KStage > 1 And KStage < 7 Then
            N = 0
            Do
                Select Case KStage
                    Case 2
                        If Nbound = 0 Then
                            KStage += 1
                        Else
                            N = 1
                        End If
                    Case 3
                        N = 1
                    Case 4
                        If Nforce = 0 Then
                            KStage += 1
                        Else
                            N = 1
                        End If
                    Case 5
                        If Nsurf = 0 Then
                            KStage += 1
                        Else
                            N = 1
                        End If
                    Case 6
                        If Nspring = 0 Then
                            KStage += 1
                        End If
                        ' At step 6 the loop always ends, at 6 or, with no springs, at 7.
                        N = 1
                End Select
            Loop While N = 0
        End If
        ' Step 2 needs the widest grid for its 2 + 2·Ndim columns; step 3 keeps whatever width it
        ' finds, and steps 4 to 6 use the narrow one.
        If KStage < 7 Then
            If KStage = 2 Then
                Me.Width = 1050
                DataGrid1.Width = 1002
            ElseIf KStage > 3 Then
                Me.Width = 640
                DataGrid1.Width = 592
            End If
        End If
        ' Each new step opens at the top left and counts as unchanged.
        Inum = 0
        Jnum = 0
        Kchange = 0
        Select Case KStage
            Case 1
                PDatDisp()
            Case 2
                BDatDisp()
            Case 3
                MDatDisp()
            Case 4
                FDatDisp()
            Case 5
                HDatDisp()
            Case 6
                SDatDisp()
            Case 7
                Dim FBars3Dat1 = New Bars3Dat1
                FBars3Dat1.Show()
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Returns to Bars3Dat1 without storing the current grid.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim FBars3Dat1 = New Bars3Dat1
        FBars3Dat1.Show()
        Me.Close()
    End Sub

    ''' <summary>
    ''' KStage is 0 here, so the form opens on the element grid, its layout chosen by Ntype.
    ''' </summary>
    Private Sub Bars3Dat2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Ntype < 3 Then
            EDatDisp()
        Else
            EDatDisp2()
        End If
        Label4.Text = ""
    End Sub

    ''' <summary>
    ''' Ctrl+V pastes, and any key marks the data changed in both KdataChange and Kchange, so
    ''' Button1 will store the grid.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown

        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso _
             e.KeyCode = Keys.V Then
            PasteTreat()
        End If
        KdataChange = 1
        Kchange = 1
    End Sub

    ''' <summary>
    ''' A mouse-up in the grid also counts as a change, so a click alone makes Button1 store.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1
        Kchange = 1
    End Sub

    ''' <summary>
    ''' Copies the selected cells as the grid's clipboard content, whose tab-separated text
    ''' PasteTreat can read back.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        CancelTreat()
    End Sub

    ''' <summary>
    ''' One button serves two steps, bulk multiply for nodes and round or square section for
    ''' materials; PDatDisp and MDatDisp set its caption.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Select Case KStage
            Case 1
                MultiplSet()
            Case 3
                SimpleSect()
        End Select
    End Sub

    ''' <summary>
    ''' Loads eleven section constants from a report file into one material row: it reads tokens up
    ''' to the section constant heading, then label and value pairs into Anst(1) to Anst(11),
    ''' skipping lines between groups.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim S As String
        Dim Filenx As String
        Dim I As Integer
        Dim Nfile As Integer
        Dim Matno As Integer
        Dim Tmp As Single
        Dim Anst(11) As Single

        S = ""
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.ShowDialog()
        Filenx = OpenFileDialog1.FileName
        ' Any failure opening or reading the file, including a heading that is never found before
        ' the end, closes the file and ends in the error box with DataMat unchanged.
        Try
            Nfile = FreeFile()
            FileOpen(Nfile, Filenx, OpenMode.Input)
            Do
                Input(Nfile, S)
            Loop While S <> "＊＊ 断面定数 ＊＊"
            S = LineInput(Nfile)
            ' After the heading line, Anst 1 to 4 are read as label and value pairs; 5 to 7 each
            ' start after a skipped line, and 8 to 9 and 10 to 11 each follow one skipped line.
            For I = 1 To 4
                Input(Nfile, S)
                Input(Nfile, Anst(I))
            Next I
            For I = 5 To 7
                S = LineInput(Nfile)
                Input(Nfile, S)
                Input(Nfile, Anst(I))
            Next I
            S = LineInput(Nfile)
            For I = 8 To 9
                Input(Nfile, S)
                Input(Nfile, Anst(I))
            Next I
            S = LineInput(Nfile)
            For I = 10 To 11
                Input(Nfile, S)
                Input(Nfile, Anst(I))
            Next I
            FileClose(Nfile)
        Catch Except As Exception
            FileClose(Nfile)
            MsgBox("指定されたデータファイルが開けません！", vbOKOnly, "オープンエラー")
            Exit Sub
        End Try
        ' With one material nothing is asked; otherwise a number outside 1 to Nmat, including a
        ' cancel that Val reads as 0, leaves the data unchanged.
        If Nmat = 1 Then 	'材料が１種類なら
            Matno = 1
        Else
            S = "対象の材料番号を入力してください。"
            Matno = CInt(Val(InputBox(S, "材料番号")))
            If Matno <= 0 Or Matno > Nmat Then
                Exit Sub
            End If
        End If
        S = "２次元捩り解析結果でX,Y軸の入れ換えなしでよいですか？"
        S &= ControlChars.CrLf & "入れ換えなしの場合、X,Y軸が部材断面のZ,Y軸となります。"
        ' Answering No swaps the pairs 2 and 3, 4 and 6, 5 and 7, 8 and 9 before the mapping
        ' below, exchanging the two axes.
        If MsgBox(S, MsgBoxStyle.YesNo, "解析結果の入れ換え") = MsgBoxResult.Yes Then
        Else
            Tmp = Anst(2)
            Anst(2) = Anst(3)
            Anst(3) = Tmp
            Tmp = Anst(4)
            Anst(4) = Anst(6)
            Anst(6) = Tmp
            Tmp = Anst(5)
            Anst(5) = Anst(7)
            Anst(7) = Tmp
            Tmp = Anst(8)
            Anst(8) = Anst(9)
            Anst(9) = Tmp
        End If
        ' Each value passes through its Str text before CSng stores it. Columns 4 to 14 take Anst
        ' in the order 1, 3, 2, 10, 6, 7, 4, 5, 9, 8, 11, so after a swap IyB holds the file's
        ' Anst(2).
        DataMat(Matno, 4) = CSng(Str(Anst(1)))
        DataMat(Matno, 5) = CSng(Str(Anst(3)))
        DataMat(Matno, 6) = CSng(Str(Anst(2)))
        DataMat(Matno, 7) = CSng(Str(Anst(10)))
        DataMat(Matno, 8) = CSng(Str(Anst(6)))
        DataMat(Matno, 9) = CSng(Str(Anst(7)))
        DataMat(Matno, 10) = CSng(Str(Anst(4)))
        DataMat(Matno, 11) = CSng(Str(Anst(5)))
        DataMat(Matno, 12) = CSng(Str(Anst(9)))
        DataMat(Matno, 13) = CSng(Str(Anst(8)))
        DataMat(Matno, 14) = CSng(Str(Anst(11)))
        ' Marks the data changed so Button1 stores it; the redisplay keeps the Inum and Jnum left
        ' from before.
        KdataChange = 1
        Kchange = 1
        MDatDisp()
    End Sub
End Class
