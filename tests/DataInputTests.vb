''' <summary>Data input: Bars3Dat1 and the grid editor Bars3Dat2 it opens.</summary>
Public Class DataInputTests

    ''' <summary>
    ''' Opens Bars3Dat1 from the menu with files as the recent list, and opens the newest.
    ''' </summary>
    Private Shared Function OpenDat1(ByVal ui As Ui, ByVal ParamArray files As String()) As Bars3Dat1
        Dim menu As Bars3Menu = ui.Menu()
        files.CopyTo(Bars3Com.UFileA, 1)
        menu.Button1.PerformClick()
        Dim dat1 As Bars3Dat1 = Ui.Find(Of Bars3Dat1)()
        dat1.ComboBox1.SelectedIndex = 0
        Return dat1
    End Function

    <Fact>
    Public Sub OpenWalkTheStagesWithChangesSaveAndReadBack()
        Dim file As String = Ui.Data("twobars.dat")
        Using ui As New Ui
            Dim dat1 As Bars3Dat1 = OpenDat1(ui, file)
            Assert.Equal({"3", "2", "2"}, {dat1.TextBox3.Text, dat1.TextBox4.Text, dat1.TextBox7.Text})
            ' One support more: the two there are kept, the new one is empty.
            dat1.TextBox5.Text = "3"
            dat1.Button3.PerformClick()
            Dim dat2 As Bars3Dat2 = Ui.Find(Of Bars3Dat2)()
            ' 取り消し before any paste has nothing to undo.
            dat2.Button5.PerformClick()
            Assert.Equal({"操作エラー"}, ui.Seen)
            dat2.Button1.PerformClick()
            ' Nodes: node 2 moves up to Z 1.5.
            dat2.DataGrid1(3, 1).Value = " 1.5"
            Ui.Raise(dat2.DataGrid1, "OnKeyDown", New KeyEventArgs(Keys.ShiftKey))
            dat2.Button1.PerformClick()
            Assert.Equal(3, dat2.DataGrid1.RowCount - If(dat2.DataGrid1.AllowUserToAddRows, 1, 0))
            dat2.Button1.PerformClick()
            ' Materials: 円・正方形物性 for material 3 of 2 is refused.
            ui.Replies.Enqueue("3,0,10")
            dat2.Button6.PerformClick()
            Assert.Equal({"操作エラー", "円・正方形の指定", "データエラー"}, ui.Seen)
            dat2.Button1.PerformClick()
            ' Point loads: -1 deletes the first one.
            dat2.DataGrid1(1, 0).Value = "-1"
            Ui.Raise(dat2.DataGrid1, "OnKeyDown", New KeyEventArgs(Keys.ShiftKey))
            dat2.Button1.PerformClick()
            Assert.False(dat2.Visible)

            Dim again As Bars3Dat1 = Ui.Find(Of Bars3Dat1)()
            Assert.NotSame(dat1, again)
            Assert.Equal("1", again.TextBox7.Text)
            again.Button2.PerformClick()
            Assert.Contains("ファイル保存完了", ui.Seen)
            Assert.Equal(0, Bars3Com.KdataChange)
        End Using
        Bars3Com.DfileInputU(file)
        Assert.Equal(1.5F, Bars3Com.Zdata(2))
        Assert.Equal(3, Bars3Com.Nbound)
        Assert.Equal({1, 3, 0}, Bars3Com.Nrest.Skip(1))
        Assert.Equal(1, Bars3Com.Nforce)
        Assert.Equal(2, Bars3Com.KPforce(1))
        Assert.Equal(1.0F, Bars3Com.Force(1, 1))
    End Sub

    <Fact>
    Public Sub DeleteAnElementWithTheNodeNoneUsesThenCheck()
        Dim file As String = Ui.Data("twobars.dat")
        Using ui As New Ui
            Dim dat1 As Bars3Dat1 = OpenDat1(ui, file)
            ui.Replies.Enqueue("1")
            dat1.Button5.PerformClick()
            Assert.Equal({"2", "1", "1"}, {dat1.TextBox3.Text, dat1.TextBox4.Text, dat1.TextBox5.Text})
            Assert.Equal(2, Bars3Com.Nrest(1))
            Assert.Equal(1, Bars3Com.KdataChange)
            dat1.Button4.PerformClick()
            Assert.Equal({"要素削除", "データＯＫ"}, ui.Seen)
        End Using
    End Sub

    ''' <summary>
    ''' Element 2 of spring.dat takes node 1 with it, and so the spring from node 1 to node 2; the
    ''' ground spring at node 2 stays, at node 2's new number 1.
    ''' </summary>
    <Fact>
    Public Sub DeletingAnElementDropsOrRenumbersTheSprings()
        Dim file As String = Ui.Data("spring.dat")
        Using ui As New Ui
            Dim dat1 As Bars3Dat1 = OpenDat1(ui, file)
            ui.Replies.Enqueue("2")
            dat1.Button5.PerformClick()
            Assert.Equal("1", dat1.TextBox9.Text)
            Assert.Equal({1, 0}, {Bars3Com.KPspring(1, 1), Bars3Com.KPspring(1, 2)})
            Assert.Equal(-1000.0F, Bars3Com.Cspring(1, 2))
        End Using
    End Sub

    <Fact>
    Public Sub OpeningTheNewestRecentFileKeepsTheListAsItIs()
        Dim file As String = Ui.Data("twobars.dat")
        Dim list As String() = {file, "f", "e", "d", "c", "b"}
        Using ui As New Ui
            Dim dat1 As Bars3Dat1 = OpenDat1(ui, list)
            Assert.Equal(list, Bars3Com.UFileA.Skip(1))
            Assert.Equal(list, dat1.ComboBox1.Items.Cast(Of String)())
            Assert.Equal(list, IO.File.ReadAllLines(Path.Combine(Bars3Com.DirOpen, "Bars3UFileA.tmp")))
        End Using
    End Sub
End Class
