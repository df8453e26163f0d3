' Computes, per material of a 3D bar model, the volume, optionally the weight, and a weighted
' centroid, and writes them to a comma-separated report. The load handler and the two browse
' buttons fill the input path Fm and the report path Fz. Button1 checks that both files open and
' reads the model with DfileInputU, which must fill the shared arrays (Nmat, Nelem, DataMat,
' NumMat, NNelem, coordinates). It then runs CalcExe, which totals each element through ElemCalc
' and hands the results to ResFile1U. KfileOK is set only by the dialogs' FileOk handlers, so
' callers reset it before showing a dialog.
Imports System.IO

Public Class Bars3Vol
    ''' <summary>
    ''' Report path, written by ResFile1U; it defaults to the input's FileName result plus
    ''' "-Vol.rep".
    ''' </summary>
    Dim Fz As String
   
    ''' <summary>
    ''' KindWeight is 2 when every material has a nonzero DataMat column 3, which weights the
    ''' centroid and adds a weight column. It is 1 when no weights exist but there is only one
    ''' material. Otherwise it is 0, and no centroid is written.
    ''' </summary>
    Dim KindWeight As Integer
    Dim VTotal As Single, WTotal As Single
    Dim XGS As Single
    Dim YGS As Single
    Dim ZGS As Single
    ''' <summary>
    ''' SWeight, Vol and Weight are indexed 1..Nmat; slot 0 is unused.
    ''' </summary>
    Dim SWeight() As Single
    Dim Vol() As Single
    Dim Weight() As Single

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Makes a full pass over every element for each material, so the cost is Nmat times Nelem.
    ''' </summary>
    Private Sub CalcExe()
        Dim i As Integer
        Dim IAt As Integer, MAt As Integer
        Dim Vbuf As Single
        Dim XSum As Single, YSum As Single, ZSum As Single
        Dim XTmp As Single, YTmp As Single, ZTmp As Single

        ReDim SWeight(Nmat)
        ReDim Vol(Nmat)
        ReDim Weight(Nmat)

        KindWeight = 1
        ' A single zero in column 3 drops weighting for every material. For example, 7.85 and 2.7
        ' give KindWeight 2, but 7.85 and 0 give unit weights and KindWeight 0.
        For i = 1 To Nmat
            If DataMat(i, 3) = 0 Then
                KindWeight = 0
                Exit For
            End If
        Next i

        If KindWeight = 1 Then
            For i = 1 To Nmat
                SWeight(i) = DataMat(i, 3)
            Next i
            KindWeight = 2
        Else
            For i = 1 To Nmat
                SWeight(i) = 1
            Next i
            If Nmat = 1 Then KindWeight = 1
        End If

        VTotal = 0 : WTotal = 0

        XSum = 0 : YSum = 0 : ZSum = 0
        IAt = 0
        For MAt = 1 To Nmat
            ' ElemCalc adds into these by reference, so they must restart at zero for each
            ' material.
            XTmp = 0 : YTmp = 0 : ZTmp = 0
            Vbuf = 0

            For i = 1 To Nelem
                If NumMat(i) = MAt Then
                    Call ElemCalc(i, XTmp, YTmp, ZTmp, Vbuf)
                    ' Yields to the message loop once every 100 matching elements, so the window
                    ' keeps repainting on large models.
                    If IAt < 99 Then
                        IAt = IAt + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        IAt = 0
                    End If
                End If
            Next i
            XSum = XSum + XTmp * SWeight(MAt)
            YSum = YSum + YTmp * SWeight(MAt)
            ZSum = ZSum + ZTmp * SWeight(MAt)
            Vol(MAt) = Vbuf
            Weight(MAt) = SWeight(MAt) * Vbuf
            VTotal = VTotal + Vbuf
            WTotal = WTotal + Weight(MAt)
        Next MAt

        ' The centroid is sum(w·Len·A·midpoint) / sum(w·Len·A). If every volume is zero, Single
        ' division gives NaN or Infinity here instead of raising an error.
        XGS = XSum / WTotal
        YGS = YSum / WTotal
        ZGS = ZSum / WTotal

        Call ResFile1U()

        Label2.Visible = False
    End Sub
    ''' <summary>
    ''' Adds one bar's volume into vbuf and its first moments into rmxv..rmzv. The bar is taken as a
    ''' straight segment between its two nodes. Example: nodes (0,0,0) and (3,4,0) with column 4
    ''' equal to 2 give Leng 5 and Gbuf 10, adding moments 15, 20 and 0.
    ''' </summary>
    Private Sub ElemCalc(ByVal ie As Integer, ByRef rmxv As Single, ByRef rmyv As Single, ByRef rmzv As Single, ByRef vbuf As Single)
        Dim ia As Integer
        Dim i As Integer
        Dim MAt As Integer
        Dim XG As Single, YG As Single, ZG As Single
        Dim dx As Single, dy As Single, dz As Single
        Dim Gbuf As Single, Leng As Single

        MAt = NumMat(ie)
        ' Copies the two end nodes into the shared XE/YE/ZE arrays, which this method overwrites
        ' for every element.
        For i = 1 To 2
            ia = NNelem(ie, i)
            XE(i) = Xdata(ia)
            YE(i) = Ydata(ia)
            ZE(i) = Zdata(ia)
        Next i

        XG = 0.5 * (XE(1) + XE(2))
        YG = 0.5 * (YE(1) + YE(2))
        ZG = 0.5 * (ZE(1) + ZE(2))

        dx = XE(2) - XE(1) : dy = YE(2) - YE(1) : dz = ZE(2) - ZE(1)
        Leng = Math.Sqrt(dx * dx + dy * dy + dz * dz)

        Gbuf = DataMat(MAt, 4) * Leng

        vbuf = vbuf + Gbuf

        rmxv = rmxv + Gbuf * XG
        rmyv = rmyv + Gbuf * YG
        rmzv = rmzv + Gbuf * ZG
    End Sub
    Private Sub ResFile1U()
        Dim Line As String
        Dim i As Integer
        Dim f As StreamWriter
        ' Creates the report or overwrites it if it exists; Button1 has already confirmed that Fz
        ' can be opened.
        f = New StreamWriter(Fz)

        f.WriteLine("＜＜体積の計算結果＞＞")
        f.WriteLine(Title)
        Line = "［入力データファイル］," & Fm
        f.WriteLine(Line)
        f.WriteLine("-----------------------------------------------")

        Select Case KindWeight
            Case 2
                Line = "材料番号、体積、重量"
                f.WriteLine(Line)
                For i = 1 To Nmat
                    ' Str puts a leading space before non-negative numbers, so the columns read as
                    ' " 1,   12.5".
                    Line = Str(i) & ",  " & Str(Vol(i)) & ",  " & Str(Weight(i))
                    f.WriteLine(Line)
                Next i
                ' A total line is written only when there is more than one material.
                If Nmat > 1 Then
                    Line = "合計,  " & Str(VTotal) & ",  " & Str(WTotal)
                    f.WriteLine(Line)
                End If
            Case Else
                Line = "材料番号、体積"
                f.WriteLine(Line)
                For i = 1 To Nmat
                    Line = Str(i) & ",  " & Str(Vol(i))
                    f.WriteLine(Line)
                Next i
                If Nmat > 1 Then
                    Line = "合計,  " & Str(VTotal)
                    f.WriteLine(Line)
                End If
        End Select

        If KindWeight > 0 Then
            Line = "重心のX座標、Y座標、Z座標"
            f.WriteLine(Line)
            Line = Str(XGS) & ",  " & Str(YGS) & ",  " & Str(ZGS)
            f.WriteLine(Line)
        End If

        f.WriteLine("END")
        f.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim MsgStr As String
        Dim IAt As Integer
        Dim StF As StreamReader
        Dim StW As StreamWriter


        ' The textbox contents are used as typed, even if the user edited them after browsing.
        Fm = TextBox1.Text
        Fz = TextBox2.Text

        Try
            ' This only tests that the input file can be opened; the actual read happens in
            ' DfileInputU.
            StF = New StreamReader(Fm)
            StF.Close()
        Catch
            KfileOK = 0
            MsgStr = "構造ファイルが開けません！"
            Call MsgBox(MsgStr, MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try

        Label2.Visible = True

        Dim Errcon As Integer = 0
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            Errcon = -1
        End Try

        If Errcon < 0 Then
            KfileOK = 0
            Label2.Visible = False
            MsgStr = "入力データファイルを読み込めません！"
            Call MsgBox(MsgStr, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If

        ' The report file is opened the same way before the calculation, so a path that cannot
        ' be written is reported while the form can still take another.
        Try
            ' Opening the writer also creates or empties the report file at this point.
            StW = New StreamWriter(Fz)
            StW.Close()
        Catch
            Label2.Visible = False
            MsgStr = "計算結果ファイルが開けません！"
            Call MsgBox(MsgStr, MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try

        ' DoEvents in CalcExe lets the form repaint, so it takes no clicks until the end.
        Me.Enabled = False
        Call CalcExe()
        Me.Enabled = True

        MsgStr = "計算が終了しました。"
        MsgStr = MsgStr & Cr & "材料番号、体積"
        For IAt = 1 To Nmat
            ' The closing message lists volumes only, even when weights were computed.
            MsgStr = MsgStr & Cr & Str(IAt) & ",  " & Str(Vol(IAt))
        Next IAt
        Call MsgBox(MsgStr, MsgBoxStyle.OkOnly, "計算確認")

        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Buf As String = ""

        ' Reset so that a cancelled dialog leaves Fm and Fz unchanged.
        KfileOK = 0

        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()

        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                FileName(Fm, Buf)
                Fz = Buf & "-Vol.rep"
                TextBox2.Text = Fz
            End If
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim DesDef As String
        Dim Buf As String = ""

        ' Rebuilds the default report name from the current input file, so the dialog proposes
        ' that name rather than the textbox contents.
        If Fm <> "" Then
            FileName(Fm, Buf)
            Fz = Buf & "-Vol.rep"
        End If

        KfileOK = 0
        DesDef = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = DesDef & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fz
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True

        SaveFileDialog1.ShowDialog()

        If KfileOK > 0 Then
            Fz = SaveFileDialog1.FileName
            TextBox2.Text = Fz
        End If
    End Sub

    Private Sub Bars3Vol_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Visible = False
        Dim Buf As String = ""
        ' TextBox1 then shows whatever Fm holds after this call.
        If Fm = "" Then Call Bars3Com.TmpFileIn()
        TextBox1.Text = Fm
        If Fm <> "" Then
            FileName(Fm, Buf)
            Fz = Buf & "-Vol.rep"
            TextBox2.Text = Fz
        Else
            TextBox2.Text = ""
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
