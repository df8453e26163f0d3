''' <summary>
''' Exports the loaded model as an X3D scene, drawing each point 1..Npoint as a red sphere and each
''' element 1..Nelem as a cylinder between its two end nodes. Button1_Click takes the paths from the
''' text boxes, checks them and loads the data through DfileInputU, then calls DataPrep and
''' Fx3dOut2. Fx3dOut2 writes the file. For each element it calls ElemPrep to get placement and
''' rotation, NumTrans to format numbers, and optionally ColorSet2 for the color. The Load handler
''' and the two browse buttons share Fm and Fx3d, and the output name defaults to the input's base
''' name from FileName plus ".x3d".
''' </summary>
Public Class X3DModelOut
    ''' <summary>
    ''' Output path for the X3D file; it is filled by Load, Button3 and Button4, and Button1_Click
    ''' reads it again from TextBox2 before writing.
    ''' </summary>
    Private Fx3d As String
    ''' <summary>
    ''' ReDim gives indices 0..Nelem, but only 1..Nelem are set to 1, so index 0 keeps 0; this must
    ''' run after the data file is read so that Nelem is current.
    ''' </summary>
    Private Sub DataPrep()
        ReDim KdrawElem(Nelem)
        Dim ie As Integer

        For ie = 1 To Nelem
            KdrawElem(ie) = 1
        Next ie
    End Sub
    ''' <summary>
    ''' Maps a number onto one of 24 fixed RGB triples in 0..1, and the Mod wraps larger numbers:
    ''' nb=30 gives (29 Mod 24)+1=6, so 0.75, 0.39, 0. For nb=0 the expression is 0 and no Case
    ''' matches, so c1..c3 keep their previous values.
    ''' </summary>
    Private Sub ColorSet2(nb As Integer, ByRef c1 As Single, ByRef c2 As Single, ByRef c3 As Single)
        'カラー情報をc1, c2, c3にセット

        Select Case ((nb - 1) Mod 24) + 1
            Case 1
                c1 = 1
                c2 = 1
                c3 = 1
            Case 2
                c1 = 0
                c2 = 1
                c3 = 0
            Case 3
                c1 = 1
                c2 = 0.55
                c3 = 0
            Case 4
                c1 = 0
                c2 = 0
                c3 = 1
            Case 5
                c1 = 0.8
                c2 = 0
                c3 = 0
            Case 6
                c1 = 0.75
                c2 = 0.39
                c3 = 0
            Case 7
                c1 = 0.93
                c2 = 0.51
                c3 = 0.93
            Case 8
                c1 = 0
                c2 = 0
                c3 = 0.6
            Case 9
                c1 = 0.8
                c2 = 0.8
                c3 = 0.8
            Case 10
                c1 = 0
                c2 = 0.6
                c3 = 0
            Case 11
                c1 = 0.55
                c2 = 0
                c3 = 0
            Case 12
                c1 = 0.65
                c2 = 0.16
                c3 = 0.16
            Case 13
                c1 = 0
                c2 = 0.5
                c3 = 0.39
            Case 14
                c1 = 0.75
                c2 = 0.39
                c3 = 0.39
            Case 15
                c1 = 0.2
                c2 = 0.8
                c3 = 0.2
            Case 16
                c1 = 0.6
                c2 = 0
                c3 = 0.6
            Case 17
                c1 = 0.6
                c2 = 0.6
                c3 = 0.6
            Case 18
                c1 = 0.39
                c2 = 0.39
                c3 = 0.75
            Case 19
                c1 = 0.63
                c2 = 0.5
                c3 = 0
            Case 20
                c1 = 0.63
                c2 = 0.5
                c3 = 0.39
            Case 21
                c1 = 0.87
                c2 = 0.72
                c3 = 0.53
            Case 22
                c1 = 0.56
                c2 = 0.74
                c3 = 0.56
            Case 23
                c1 = 0.74
                c2 = 0.72
                c3 = 0.42
            Case 24
                c1 = 0.6
                c2 = 0.2
                c3 = 0.8
        End Select
    End Sub
    ''' <summary>
    ''' From end nodes NNelem(ie,1) and NNelem(ie,2) it returns the midpoint, the length rlenb and
    ''' two rotations for a cylinder whose axis is local y. angle1 about z turns that axis within
    ''' the xy plane, and angle2 about (rotx, roty, 0) then tilts it by the element's slope.
    ''' </summary>
    Private Sub ElemPrep(ie As Integer, ByRef angle1 As Single, ByRef angle2 As Single,
                           ByRef rlenb As Single, ByRef rotx As Single, ByRef roty As Single,
                           ByRef xb As Single, ByRef yb As Single, ByRef zb As Single)
        ' １つの部材の位置・向き等のデータを作る
        Dim i, ib1, ib2 As Integer
        Dim rad, ta, c, s, rcBa1 As Single
        Dim Ba(3) As Single

        rad = Pai / 2
        ib1 = NNelem(ie, 1)
        ib2 = NNelem(ie, 2)
        xb = CSng(0.5 * (Xdata(ib2) + Xdata(ib1)))
        yb = CSng(0.5 * (Ydata(ib2) + Ydata(ib1)))
        zb = CSng(0.5 * (Zdata(ib2) + Zdata(ib1)))

        Ba(1) = Xdata(ib2) - Xdata(ib1)
        Ba(2) = Ydata(ib2) - Ydata(ib1)
        Ba(3) = Zdata(ib2) - Zdata(ib1)

        ' After i=2, c holds dx²+dy², so rcBa1 is the length of the projection onto the xy plane;
        ' after i=3, rlenb is the full length.
        c = 0
        For i = 1 To 3
            c = c + Ba(i) * Ba(i)
            If (i = 2) Then rcBa1 = CSng(Math.Sqrt(c))
        Next i
        rlenb = CSng(Math.Sqrt(c))
        ' With coincident end nodes rlenb is 0, and Single division then yields NaN rather than an
        ' exception.
        For i = 1 To 3
            Ba(i) = Ba(i) / rlenb
        Next i

        ' s is the horizontal length of the unit vector, so Ba(1)/s below is the cosine of the
        ' direction's angle within the xy plane.
        s = rcBa1 / rlenb


        ' A vertical element (Ba(1)=Ba(2)=0) also lands here, with angle1 0 and tilt axis (-1, 0,
        ' 0).
        If (Ba(1) = 0) Then
            If (Ba(2) >= 0) Then
                angle1 = 0
                rotx = -1
            Else
                angle1 = -Pai
                rotx = 1
            End If
            roty = 0
        ElseIf (Ba(1) > 0) Then
            If (Ba(2) = 0) Then
                angle1 = -rad
                rotx = 0
                roty = 1
            Else
                ta = CSng(Math.Acos(Ba(1) / s))
                If (Ba(2) > 0) Then
                    angle1 = ta - rad
                Else
                    angle1 = -ta - rad
                End If
                rotx = -Ba(2)
                roty = Ba(1)
            End If
        Else
            ' Mirror case for negative x, where ta is measured from −x, so angle1 falls between 0
            ' and π. For example, (−1,1,0)/√2 gives π/4.
            If (Ba(2) = 0) Then
                angle1 = rad
                rotx = 0
                roty = -1
            Else
                ta = CSng(Math.Acos(-Ba(1) / s))
                If (Ba(2) > 0) Then
                    angle1 = rad - ta
                Else
                    angle1 = rad + ta
                End If
                rotx = -Ba(2)
                roty = Ba(1)
            End If
        End If
        ' The angle between the element and the xy plane: a horizontal element gives Acos(1)=0 and
        ' a vertical one π/2. The sign is flipped when the element rises in z.
        angle2 = CSng(Math.Acos(rcBa1 / rlenb))
        If (Ba(3) > 0) Then angle2 = -angle2

    End Sub
    ''' <summary>
    ''' Every opening Transform needs a matching "&lt;/Transform&gt;", which is why the closings
    ''' below come in groups of three and four.
    ''' </summary>
    Private Sub Fx3dOut2()
        Dim ie, i, idim, ixdat As Integer

        Dim xb, yb, zb As Single
        Dim angle1, angle2, rotx, roty, ItemMax, RateSize As Single
        Dim rPipe, rPipeH As Single
        Dim SphereR As String
        Dim CylinderRH As String
        Dim strIn As String
        Dim str3 As String
        Dim work(3) As String
        Dim matC(3) As Single
        Dim AxisMiddle(3) As Single
        Dim Red, Green, Blue As Single

        AxisCheck(1, Nelem, ItemMax, Xdata, Ydata, Zdata)
        ' Scales the model so that ItemMax spans 5 units; for example, ItemMax 20 gives 0.25.
        RateSize = CSng(5 / ItemMax)

        For idim = 1 To 3
            ' Negated midpoint of each axis range: x from 0 to 10 gives −5, so the innermost
            ' header transform centers the model at the origin.
            AxisMiddle(idim) = CSng(-0.5 * (AxisMax(idim) + AxisMin(idim)))
        Next idim
        'データの球を書く
        rPipe = CSng(0.015 * ItemMax)
        ' Both radii are fixed from ItemMax here, before the element loop reuses ItemMax for
        ' element lengths.
        rPipeH = CSng(0.5 * rPipe)
        SphereR = NumTrans(rPipe)
        CylinderRH = NumTrans(rPipeH)

        ' False makes the writer replace any existing file content.
        Dim wx = New System.IO.StreamWriter(Fx3d, False)
        'X3D ヘッダー 
        strIn = "<!DOCTYPE X3D PUBLIC 'ISO//Web3D//DTD X3D 3.0//EN' "
        strIn = strIn & "'https://www.web3d.org/specifications/x3d-3.0.dtd'>"
        wx.WriteLine(strIn)
        strIn = "<X3D profile='Interchange' version='3.0'>"
        wx.WriteLine(strIn)
        strIn = "<!-- " + Title + " -->"
        wx.WriteLine(strIn)
        strIn = "<head> </head>"
        wx.WriteLine(strIn)
        strIn = "<Scene>"
        wx.WriteLine(strIn)
        ' Nested transforms apply from the innermost outward: the centering translation, then the
        ' scale with its x rotation, then this y rotation, then the outer x rotation.
        strIn = "  <Transform rotation='1.0 0.0 0.0 0.524'>"
        wx.WriteLine(strIn)
        strIn = "  <Transform rotation='0.0 1.0 0.0 0.524'>"
        wx.WriteLine(strIn)
        strIn = "  <Transform scale='"
        Dim scale As String
        ' Str gives a non-negative number a leading space, which separates the three repeated
        ' scale values.
        scale = Str(RateSize)
        strIn = strIn + scale + scale + scale + "' rotation='1.0 0.0 0.0 -1.571'>"
        wx.WriteLine(strIn)
        strIn = "  <Transform translation='"
        For idim = 1 To 3
            ' An explicit space is added because Str gives negative values, such as these offsets,
            ' no leading space.
            strIn = strIn + " " + Str(AxisMiddle(idim))
        Next idim
        strIn = strIn & "'>"
        wx.WriteLine(strIn)

        'データの球を書く
        strIn = ""
        wx.WriteLine(strIn)
        ' Each point gets its own translation to model coordinates, and the leading spaces from
        ' NumTrans separate the three numbers.
        For i = 1 To Npoint
            matC(1) = Xdata(i)
            matC(2) = Ydata(i)
            matC(3) = Zdata(i)
            For ixdat = 1 To 3
                work(ixdat) = NumTrans(matC(ixdat))
            Next ixdat
            strIn = "  <Transform translation='"
            For ixdat = 1 To 3
                strIn = strIn & work(ixdat)
            Next ixdat
            strIn = strIn & "'>"
            wx.WriteLine(strIn)
            strIn = "  <Shape>"
            wx.WriteLine(strIn)
            strIn = "    <Sphere radius='" & SphereR & "' />"
            wx.WriteLine(strIn)
            strIn = "    <Appearance>"
            wx.WriteLine(strIn)
            strIn = "      <Material diffuseColor='1 0 0' />"
            wx.WriteLine(strIn)
            strIn = "    </Appearance>"
            wx.WriteLine(strIn)
            strIn = "  </Shape>"
            wx.WriteLine(strIn)
            strIn = "  </Transform>"
            wx.WriteLine(strIn)

        Next i
        strIn = ""
        wx.WriteLine(strIn)
        Red = 1.0
        Green = 1.0
        Blue = 1.0
        For ie = 1 To Nelem
            ' ItemMax is passed as rlenb, so from here on it holds this element's length and
            ' becomes the cylinder height below.
            ElemPrep(ie, angle1, angle2, ItemMax, rotx, roty, xb, yb, zb)

            'X3D円柱

            matC(1) = xb
            matC(2) = yb
            matC(3) = zb
            For ixdat = 1 To 3
                work(ixdat) = NumTrans(matC(ixdat))
            Next ixdat
            strIn = "  <Transform translation='"
            For ixdat = 1 To 3
                strIn = strIn & work(ixdat)
            Next ixdat
            strIn = strIn & "'>"
            wx.WriteLine(strIn)

            ' The tilt by angle2 wraps the turn by angle1 about z, so angle1 is applied to the
            ' cylinder first.
            matC(1) = rotx
            matC(2) = roty
            matC(3) = 0
            For ixdat = 1 To 3
                work(ixdat) = NumTrans(matC(ixdat))
            Next ixdat
            str3 = NumTrans(angle2)
            strIn = "  <Transform rotation='"
            For ixdat = 1 To 3
                strIn = strIn & work(ixdat)
            Next ixdat
            strIn = strIn & str3 + "'>"
            wx.WriteLine(strIn)

            matC(1) = 0
            matC(2) = 0
            matC(3) = 1
            str3 = NumTrans(angle1)
            strIn = "  <Transform rotation='"
            For ixdat = 1 To 3
                strIn = strIn & Str(matC(ixdat))
            Next ixdat
            strIn = strIn + str3 + "'>"
            wx.WriteLine(strIn)
            'ここから X3D円柱
            If (MultiColor > 0) Then
                ColorSet2(NumMat(ie), Red, Green, Blue)
            End If

            strIn = "  <Shape>"
            wx.WriteLine(strIn)
            str3 = NumTrans(ItemMax)
            strIn = "    <Cylinder radius='" & CylinderRH & "' height='" + str3 & "' />"
            wx.WriteLine(strIn)
            strIn = "    <Appearance>"
            wx.WriteLine(strIn)
            strIn = "      <Material diffuseColor='"
            strIn = strIn + Str(Red) + Str(Green) + Str(Blue) + "' />"
            wx.WriteLine(strIn)
            strIn = "    </Appearance>"
            wx.WriteLine(strIn)
            strIn = "    </Shape>"
            wx.WriteLine(strIn)
            strIn = "  </Transform>"
            ' These three closings match the translation and the two rotation transforms opened
            ' for this element.
            wx.WriteLine(strIn)
            wx.WriteLine(strIn)
            wx.WriteLine(strIn)
        Next ie

        strIn = ""
        wx.WriteLine(strIn)
        strIn = "  </Transform>"

        ' These four closings match the four header transforms opened before the spheres.
        wx.WriteLine(strIn)
        wx.WriteLine(strIn)
        wx.WriteLine(strIn)
        wx.WriteLine(strIn)
        ' The background sits directly inside Scene, outside all model transforms.
        strIn = "  <Background skyColor='0.7 1 1, 0.7 1 1' skyAngle='1.5708'"
        strIn = strIn & " groundColor='0.7 1 1, 0.7 1 1' groundAngle='1.5708' />"
        wx.WriteLine(strIn)
        strIn = "</Scene>"
        wx.WriteLine(strIn)
        strIn = "</X3D>"
        wx.WriteLine(strIn)
        wx.Close()
    End Sub
    ''' <summary>
    ''' Returns the value with a leading space so that numbers can be concatenated, and magnitudes
    ''' under 1e-6 become " 0". The format keeps up to six decimals and drops a leading zero, so 0.5
    ''' gives " .5" and 12.3456789 gives " 12.345679". It uses the current culture's decimal
    ''' separator.
    ''' </summary>
    Private Function NumTrans(cc As Single) As String
        Dim str As String
        If (Math.Abs(cc) < 0.000001) Then
            str = " 0"
        Else
            str = " " + cc.ToString("###.######")
        End If
        Return str
    End Function

    ''' <summary>
    ''' Checks run in order: the structure file must open (otherwise KfileOK=0 and stop), then
    ''' DfileInputU must read it, then the output path must open. Only after that does it reset
    ''' KdataChange, call TmpFileOut, set the draw flags, write the X3D and close the form.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Fm = TextBox1.Text
        Fx3d = TextBox2.Text
        Dim stF As IO.StreamReader
        Try
            stF = New System.IO.StreamReader(Fm)
            stF.Close()
        Catch
            KfileOK = 0
            MsgBox("構造ファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try
        Dim k As Integer
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            FileClose(k)
            MsgBox("入力データファイルを読み込めません！", , "ファイルエラー")
            Exit Sub
        End Try
        ' The X3D file is opened the same way first, so a path that cannot be written is reported
        ' while the form can still take another.
        Dim stW As IO.StreamWriter
        Try
            ' Opening the writer here already creates or empties the target file.
            stW = New System.IO.StreamWriter(Fx3d)
            stW.Close()
        Catch
            MsgBox("X3Dファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try
        KdataChange = 0
        TmpFileOut()

        ' DataPrep must follow DfileInputU so that Nelem reflects the loaded data.
        Call DataPrep()

        Call Fx3dOut2()

        MsgBox("X3Dファイルを出力しました。", , "ファイル出力完了")
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' A nonempty choice resets the output path to the chosen file's base name plus ".x3d",
    ''' replacing any earlier output choice.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim Fm0 As String
        Fm0 = ""
        OpenFileDialog1.Filter =
           "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"

        OpenFileDialog1.FilterIndex = 2

        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        Fm = OpenFileDialog1.FileName
        TextBox1.Text = Fm
        If (Fm <> "") Then
            FileName(Fm, Fm0)
            Fx3d = Fm0 & ".x3d"
            TextBox2.Text = Fx3d
        End If

    End Sub

    ''' <summary>
    ''' The suggested name is rebuilt from Fm each time, not from TextBox2. Whatever FileName the
    ''' dialog holds afterwards is copied back without checking ShowDialog's result.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click

        Dim Fx3d0 As String
        Dim strIn As String
        Fx3d0 = ""
        If (Fm <> "") Then
            FileName(Fm, Fx3d0)
            Fx3d = Fx3d0 & ".x3d"
        End If
        strIn = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter =
           strIn & "x3d)|*.x3d"

        SaveFileDialog1.FilterIndex = 2

        SaveFileDialog1.FileName = Fx3d

        ' CreatePrompt asks before a new file is created, and OverwritePrompt asks before an
        ' existing one is replaced.
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()

        Fx3d = SaveFileDialog1.FileName

        TextBox2.Text = Fx3d

    End Sub

    ''' <summary>
    ''' If no data file name is set yet, TmpFileIn is called first; the output box then gets the
    ''' derived ".x3d" name or is left empty.
    ''' </summary>
    Private Sub X3DModelOut_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Fm0 As String

        Fm0 = ""
        If (Fm = "") Then TmpFileIn()
        TextBox1.Text = Fm

        If (Fm <> "") Then
            FileName(Fm, Fm0)
            Fx3d = Fm0 & ".x3d"
            TextBox2.Text = Fx3d
        Else
            TextBox2.Text = ""
        End If
    End Sub

End Class
