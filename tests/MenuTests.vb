''' <summary>The start: the menu form and the globals it sets.</summary>
Public Class MenuTests

    <Fact>
    Public Sub StartReadsTheSettingsAndExitAsksAboutUnsavedData()
        ' The three settings files are written beside the program's assembly before the menu
        ' opens; the asserts below expect the menu to take its folder, the checkbox state from the
        ' third line of Bars3Menu.tmp, the file list and the report name from them.
        Dim dir As String = Path.GetDirectoryName(GetType(Bars3Menu).Assembly.Location)
        File.WriteAllLines(Path.Combine(dir, "Bars3Menu.tmp"), {"0", "0", "1"})
        File.WriteAllLines(Path.Combine(dir, "Bars3UFileA.tmp"), {"a.dat", "b.dat"})
        File.WriteAllLines(Path.Combine(dir, "Bars3D.tmp"), {"a.dat", "a.rep"})
        Using ui As New Ui
            Dim menu As Bars3Menu = ui.Menu()
            Assert.Equal(dir, Bars3Com.DirOpen)
            Assert.Equal(vbCrLf, Bars3Com.Cr)
            Assert.True(menu.CheckBox1.Checked)
            Assert.Equal({"a.dat", "b.dat"}, Bars3Com.UFileA.Skip(1).Take(2))
            Assert.Equal("a.rep", Bars3Com.Fy)

            menu.CheckBox1.Checked = False
            Assert.Equal(0, Bars3Com.MultiColor)
            Assert.Equal("0", File.ReadAllLines(Path.Combine(dir, "Bars3Menu.tmp"))(2))

            ' With KdataChange at 1, the first exit click is answered "No" and the menu stays
            ' visible; the second gets the default button and hides it, so the warning caption is
            ' seen twice.
            Bars3Com.KdataChange = 1
            ui.Replies.Enqueue("No")
            menu.Button6.PerformClick()
            Assert.True(menu.Visible)
            menu.Button6.PerformClick()
            Assert.False(menu.Visible)
            Assert.Equal({"データ変更の警告", "データ変更の警告"}, ui.Seen)
        End Using
    End Sub
End Class
