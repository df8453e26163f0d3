''' <summary>
''' The main menu and startup form. It sets the shared folder and line break, reads the option,
''' recent-files and last-file settings, and opens each tool while it stays open itself.
''' </summary>
Public Class Bars3Menu

    Private Sub Bars3Menu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DirOpen = IO.Path.GetDirectoryName(GetType(Bars3Menu).Assembly.Location)
        Cr = vbCrLf
        Call OptFileIn()
        Call UseFileAIn()
        Call TmpFileIn()
        CheckBox1.Checked = (MultiColor > 0)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim FBars3Dat1 = New Bars3Dat1
        FBars3Dat1.Show()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim FBars3Cal1 = New Bars3Cal1
        FBars3Cal1.Show()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim FBars3Vol = New Bars3Vol
        FBars3Vol.Show()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim FX3DModelOut = New X3DModelOut
        FX3DModelOut.Show()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim FBars3Draw = New Bars3Draw
        FBars3Draw.Show()
    End Sub

    ''' <summary>
    ''' Ends the program, unless the user keeps unsaved data by answering No.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim ix As Integer
        Call DataStoreCheck(ix)
        If ix = MsgBoxResult.No Then Exit Sub
        Me.Close()
    End Sub

    ''' <summary>
    ''' 材料別に色分け: bars and lines take their material's colour when MultiColor is 1.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            MultiColor = 1
        Else
            MultiColor = 0
        End If
        Call OptFileOut()
    End Sub
End Class
