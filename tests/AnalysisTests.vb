''' <summary>Structural analysis: the setup form Bars3Cal1 and the result file Bars3Cal3 writes.</summary>
Public Class AnalysisTests

    ''' <summary>
    ''' Runs the analysis of a copy of tests/data/name from the menu, with the proposed result file,
    ''' and returns that file. kind 1 or 2 is large or post deformation with nk passes and eps.
    ''' </summary>
    Friend Shared Function Run(ByVal ui As Ui, ByVal name As String, Optional ByVal kind As Integer = 0, Optional ByVal nk As String = "", Optional ByVal eps As String = "") As String
        Dim menu As Bars3Menu = ui.Menu()
        Bars3Com.Fm = Ui.Data(name)
        menu.Button2.PerformClick()
        Dim cal1 As Bars3Cal1 = Ui.Find(Of Bars3Cal1)()
        Dim rep As String = cal1.TextBox2.Text
        If kind > 0 Then
            If kind = 1 Then cal1.RadioButton2.Checked = True Else cal1.RadioButton3.Checked = True
            cal1.TextBox3.Text = nk
            cal1.TextBox4.Text = eps
        End If
        cal1.Button1.PerformClick()
        Return rep
    End Function

    <Fact>
    Public Sub CantileverGivesTheTipDeflectionAndTheFixedEndReaction()
        Using ui As New Ui
            Dim rep As String = Run(ui, "cantilever.dat")
            Assert.Equal(Bars3Com.Fm.Replace(".dat", ".rep"), rep)
            Assert.Equal({"計算確認"}, ui.Seen)
            Dim tip As Double() = Ui.Rows(rep, "＊＊ 変位等の出力 ＊＊")(1)
            Assert.Equal(-1.0 / 60000.0, tip(3), 9)
            Assert.Equal(2.5E-05, tip(5), 9)
            Dim node1 As Double() = Ui.Rows(rep, "＊＊ 拘束節点の反力 ＊＊")(0)
            Assert.Equal(1.0, node1(3), 5)
            Assert.Equal(-1.0, node1(5), 5)
        End Using
    End Sub

    ''' <summary>
    ''' Neither a model that DataCheck refuses nor a good model with no result file named is
    ''' analysed; the setup form stays.
    ''' </summary>
    <Fact>
    Public Sub ARefusedModelOrResultFileRunsNoAnalysis()
        Using ui As New Ui
            Dim rep As String = Run(ui, "cross.dat")
            Assert.Equal({"データエラー"}, ui.Seen)
            Assert.False(File.Exists(rep))
            Dim cal1 As Bars3Cal1 = Ui.Find(Of Bars3Cal1)()
            Assert.True(cal1.Visible)
            cal1.TextBox1.Text = Ui.Data("cantilever.dat")
            cal1.TextBox2.Text = ""
            cal1.Button1.PerformClick()
            Assert.Equal({"データエラー", "オープンエラー"}, ui.Seen)
            Assert.True(cal1.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' A cantilever bent by a large tip load: the same load in -Y and in -Z moves the tip alike.
    ''' </summary>
    <Fact>
    Public Sub LargeDeformationBendsAlikeAboutBothSectionAxes()
        Using ui As New Ui
            Dim repY As String = Run(ui, "bigy.dat", 1, "100", "0.00001")
            Dim repZ As String = Run(ui, "bigz.dat", 1, "100", "0.00001")
            Assert.Contains("大変形計算を適用", File.ReadAllLines(repZ))
            Dim tipY As Double() = Ui.Rows(repY, "＊＊ 変位等の出力 ＊＊")(10)
            Dim tipZ As Double() = Ui.Rows(repZ, "＊＊ 変位等の出力 ＊＊")(10)
            Assert.Equal(-0.2602, tipY(2), 3)
            Assert.Equal(tipY(2), tipZ(3), 3)
            Assert.Equal(tipY(1), tipZ(1), 3)
        End Using
    End Sub

    ''' <summary>
    ''' A spring between nodes 1 and 2 along (0, 1, 1) works as a bar of EA/L 2000 would.
    ''' </summary>
    <Fact>
    Public Sub TwoPointSpringCouplesYAndZ()
        Using ui As New Ui
            Dim node2 As Double() = Ui.Rows(Run(ui, "spring.dat"), "＊＊ 変位等の出力 ＊＊")(1)
            Assert.Equal(4000.0 / 7000000.0, node2(2), 7)
            Assert.Equal(-1000.0 / 7000000.0, node2(3), 7)
        End Using
    End Sub

    ''' <summary>
    ''' Both ends fixed and node 2 settled by 0.01: shears of 12EIδ/L³ and moments of 6EIδ/L².
    ''' </summary>
    <Fact>
    Public Sub PrescribedDisplacementGivesTheReactionsAtBothEnds()
        Using ui As New Ui
            Dim reactions As List(Of Double()) = Ui.Rows(Run(ui, "settle.dat"), "＊＊ 拘束節点の反力 ＊＊")
            Assert.Equal({600.0, -600.0}, {reactions(0)(3), reactions(0)(5)}.Select(Function(v) Math.Round(v, 1)))
            Assert.Equal({-600.0, -600.0}, {reactions(1)(3), reactions(1)(5)}.Select(Function(v) Math.Round(v, 1)))
        End Using
    End Sub

    ''' <summary>
    ''' A simply supported beam with one record for w in local y and one for w in local z on each
    ''' element: end shear wL/2 = 2, no end moment, wL²/8 = 2 at midspan.
    ''' </summary>
    <Fact>
    Public Sub TwoMemberLoadRecordsOnOneElementBothCount()
        Using ui As New Ui
            Dim ends As List(Of Double()) = Ui.Rows(Run(ui, "memberload.dat"), "＊＊ 応力・軸力等の出力 ＊＊")
            Assert.Equal({-2.0, -2.0, 0.0, 0.0}, {ends(0)(4), ends(0)(5), ends(0)(7), ends(0)(8)}.Select(Function(v) Math.Round(v, 3)))
            Assert.Equal({2.0, -2.0}, {ends(3)(7), ends(3)(8)}.Select(Function(v) Math.Round(v, 3)))
        End Using
    End Sub
End Class
