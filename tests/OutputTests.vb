Imports System.Xml

''' <summary>Volume (Bars3Vol) and X3D export (X3DModelOut), each on a model in a folder "work.v2".</summary>
Public Class OutputTests

    <Fact>
    Public Sub VolumeWeightAndCentreOfGravity()
        Using ui As New Ui
            Dim menu As Bars3Menu = ui.Menu()
            ' The copy lies in a folder named "work.v2", which holds no ".dat", so the Replace
            ' below changes only the file's extension.
            Bars3Com.Fm = Ui.Data("twobars.dat", "work.v2")
            menu.Button3.PerformClick()
            Dim vol As Bars3Vol = Ui.Find(Of Bars3Vol)()
            Dim rep As String = vol.TextBox2.Text
            Assert.Equal(Bars3Com.Fm.Replace(".dat", "-Vol.rep"), rep)
            ' With no report file named nothing is calculated, and the form stays.
            vol.TextBox2.Text = ""
            vol.Button1.PerformClick()
            ' The open error is the only box answered, and Label2 stays hidden because nothing was
            ' calculated.
            Assert.Equal({"オープンエラー"}, ui.Seen)
            Assert.True(vol.Visible)
            Assert.False(vol.Label2.Visible)
            vol.TextBox2.Text = rep
            vol.Button1.PerformClick()
            Assert.Equal({"オープンエラー", "計算確認"}, ui.Seen)
            ' Skip 0 reads from the line right under the heading; each row is a material number,
            ' its volume and its weight, compared after the first column and rounded to four
            ' places.
            Dim mats As List(Of Double()) = Ui.Rows(rep, "材料番号、体積、重量", 0)
            Assert.Equal({0.02, 1.54}, mats(0).Skip(1).Select(Function(v) Math.Round(v, 4)))
            Assert.Equal({0.08, 0.8}, mats(1).Skip(1).Select(Function(v) Math.Round(v, 4)))
            Assert.Equal({1.3419, 0.0, 0.6838}, Ui.Rows(rep, "重心のX座標、Y座標、Z座標", 0)(0).Select(Function(v) Math.Round(v, 4)))
        End Using
    End Sub

    <Fact>
    Public Sub X3DHasASpherePerNodeAndACylinderPerBarColouredByMaterial()
        Using ui As New Ui
            Dim menu As Bars3Menu = ui.Menu()
            ' The checkbox is checked only for the export and unchecked once the file is written,
            ' which the menu test shows writes "0" back to Bars3Menu.tmp.
            menu.CheckBox1.Checked = True
            Bars3Com.Fm = Ui.Data("twobars.dat", "work.v2")
            menu.Button4.PerformClick()
            Dim x3d As X3DModelOut = Ui.Find(Of X3DModelOut)()
            Dim file As String = x3d.TextBox2.Text
            Assert.Equal(Bars3Com.Fm.Replace(".dat", ".x3d"), file)
            x3d.TextBox2.Text = ""
            x3d.Button1.PerformClick()
            Assert.Equal({"オープンエラー"}, ui.Seen)
            x3d.TextBox2.Text = file
            x3d.Button1.PerformClick()
            menu.CheckBox1.Checked = False

            ' With no resolver and DTDs ignored, the file loads without fetching any document type
            ' it declares.
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.Load(XmlReader.Create(file, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore}))
            ' For twobars.dat this expects three nodes and two bars.
            Assert.Equal(3, doc.GetElementsByTagName("Sphere").Count)
            Dim bars As XmlNodeList = doc.GetElementsByTagName("Cylinder")
            Assert.Equal(2, bars.Count)
            ' Material 2 is green, as ColorSet2 gives it.
            Dim colour As String = bars(1).ParentNode.SelectSingleNode("Appearance/Material").Attributes("diffuseColor").Value
            ' Trim drops any spaces around the three colour components before comparing.
            Assert.Equal("0 1 0", colour.Trim())
        End Using
    End Sub
End Class
