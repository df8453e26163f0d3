' Keeps a 3-D bar-structure model and its on-screen view in module-level arrays and counts, with
' the routines that load, save, check, edit and draw them. DfileInputU and the DatSet resizers
' size and fill the model arrays, which DataCheck, VCosCalc, NvarPDSet and ElemDeleteB3D then read
' or rewrite. For drawing, Elem3DPrep sizes the view arrays and marks every element visible.
' TransMat, built by TmatrixCalA or TMatrixCos, is applied by ModelTrans, PerspecCalc projects the
' points, and ElemSort orders elements by DistComp depth tests. The AxisCheck routines and
' DrawScale fix the scale that XYCalc and MouseCalc convert with, and the KdrawElem flags choose
' which elements each of these routines visits.
Option Strict Off
Option Explicit On
Imports System
Imports System.Collections
Imports System.IO
Module Bars3Com
    Public ArrText As New ArrayList

    ''' <summary>
    ''' Slots 0 to 6. UseFileAIn fills from slot 1, and UseFileAOut stops writing at the first empty
    ''' slot.
    ''' </summary>
    Public UFileA(6) As String
    Public KnewUFileA As Integer

    Public InOut, InitDraw As Integer
    ''' <summary>
    ''' World window: the world point (XaxisMin, YaxisMin) maps to pixel (Xlower, Yupper) in XYCalc,
    ''' and MouseCalc maps pixels back.
    ''' </summary>
    Public XaxisMax, XaxisMin, YaxisMax, YaxisMin As Single
    ''' <summary>
    ''' Bounding box from AxisCheck, indexed 1 to 3 for X, Y, Z.
    ''' </summary>
    Public AxisMax(3), AxisMin(3) As Single
    ''' <summary>
    ''' XYscale is pixels per world unit, set by DrawScale, which also stores the
    ''' vertical-to-horizontal DPI ratio in Cfix.
    ''' </summary>
    Public XYscale, DistFactor, Cfix As Single
    Public Xlower, Ylower, Xupper, Yupper As Single
    ''' <summary>
    ''' First and last element index scanned by the drawing routines. Elem3DPrep sets them to 1 and
    ''' Nelem.
    ''' </summary>
    Public KE1, KE2, MultiColor As Integer
    ''' <summary>
    ''' Xmouse and Ymouse hold the two drag corners, index 1 for the start and 2 for the end.
    ''' MouseCalc overwrites the pixel values with world units in place.
    ''' </summary>
    Public KmousePoint, KmouseElem, KmouseDset As Integer
    Public KmouseDchange, Nsurfb As Integer
    Public Xmouse(2), Ymouse(2) As Single
    ''' <summary>
    ''' Single-precision π.
    ''' </summary>
    Public Const Pai As Single = 3.141593

    ''' <summary>
    ''' Multiplier applied to displacements when AxisSet builds the deformed shape. DispRateSet
    ''' derives it.
    ''' </summary>
    Public DispRatio As Single
    ''' <summary>
    ''' Eyeh is subtracted from heights in PerspecCalc and DistComp.
    ''' </summary>
    Public HFactor, EpsCalc, Eyeh, EyeAngle As Single
    ''' <summary>
    ''' Rlenmodel is added to model Y when DistComp measures distances.
    ''' </summary>
    Public Rlenmodel, Rlenmax As Single
    Public XRotate, YRotate, ZRotate As Single
    ''' <summary>
    ''' One row per support and one column per direction, 1 to 6: Jdirect is nonzero where a
    ''' direction is restrained, and Vdirect holds its value.
    ''' </summary>
    Public Jdirect(,) As Integer
    Public Vdirect(,) As Single
    ''' <summary>
    ''' Array sizes follow these counts. DfileInputU ReDims each array to its count, while
    ''' ElemDeleteB3D lowers the counts and leaves the arrays their old size.
    ''' </summary>
    Public Nelem, Npoint, Nbound As Integer
    Public Ndel As Integer
    Public Kdel() As Integer
    Public Nmat, Ndim, Mprop As Integer
    ''' <summary>
    ''' Nrest(ib) is the node number of support ib.
    ''' </summary>
    Public Ntype, Nrest(), Nall As Integer
    ''' <summary>
    ''' NNelem(ie, 1) and NNelem(ie, 2) are the two end nodes of element ie.
    ''' </summary>
    Public NNelem(,) As Integer
    Public AngleYBar() As Single
    ''' <summary>
    ''' CosYBar(ie, 1..3) is the direction vector that VCosCalc computes for each element.
    ''' </summary>
    Public CosYBar(,) As Single

    ''' <summary>
    ''' Input node coordinates, indexed 1 to Npoint.
    ''' </summary>
    Public Xdata(), Ydata(), Zdata() As Single
    Public Xmodel(), Ymodel(), Zmodel() As Single
    ''' <summary>
    ''' Deformed coordinates, built by AxisSet as input plus scaled displacement.
    ''' </summary>
    Public Xnew(), Ynew(), Znew() As Single
    ''' <summary>
    ''' Projected screen coordinates from PerspecCalc.
    ''' </summary>
    Public Xscreen(), Yscreen() As Single
    ''' <summary>
    ''' Viewing-frame coordinates from CoordiChange. Zview is the depth that PerspecCalc divides by.
    ''' </summary>
    Public Xview(), Yview(), Zview() As Single
    ''' <summary>
    ''' KdrawElem(ie) &gt; 0 marks element ie as visible. KEorder holds the NEdraw visible elements
    ''' in the order ElemSort gives.
    ''' </summary>
    Public KdrawElem(), KEorder() As Integer
    Public NEdraw, KnumSize As Integer
    Public Tdisp(,) As Single
    Public Tu() As Single

    ''' <summary>
    ''' Force(i, 1..Ndim) is the load on node KPforce(i).
    ''' </summary>
    Public Force(,) As Single
    Public Nforce, KPforce() As Integer

    ''' <summary>
    ''' 4x4 homogeneous transform using indices 1 to 4. Column 4 holds the translation that
    ''' ModelTrans adds.
    ''' </summary>
    Public TransMat(4, 4) As Single
    Public Nspring, Nspringb As Integer
    ''' <summary>
    ''' KPspring(i, 1) is the spring's node, and KPspring(i, 2) is a second node, or 0 when there is
    ''' none. Cspring and Fspring hold three values each, stored as alternating pairs in the file.
    ''' </summary>
    Public KPspring(,) As Integer
    Public Cspring(,) As Single
    Public Fspring(,) As Single

    Public Nvar, Nboundb, Nforceb, NKmax As Integer
    Public CenterPos(3), XE(2), YE(2), ZE(2) As Single
    ''' <summary>
    ''' KEsurf(i) is the element carrying surface load i. PnormYB, PnormZB and Ptang hold its three
    ''' components.
    ''' </summary>
    Public Nsurf, KEsurf() As Integer
    Public PnormYB() As Single
    Public PnormZB() As Single
    Public Ptang() As Single

    Public Kcomp(), KRcomp() As Integer
    ''' <summary>
    ''' NvarPD(ip) is 3 or 6, and LrD(ip) is the first consecutive index of node ip's variables.
    ''' NvarPDSet fills both.
    ''' </summary>
    Public NvarPD(), LrD() As Integer
    Public Cr As String

    ''' <summary>
    ''' DataMat(im, 1..Mprop) holds the properties of material im. NumMat(ie) selects the row for
    ''' element ie.
    ''' </summary>
    Public DataMat(,) As Single
    Public NumMat() As Integer
    Public NPrefer() As Integer
    ''' <summary>
    ''' TimCal with ktim &lt;= 0 stores the start time here, and later calls measure elapsed time
    ''' from it.
    ''' </summary>
    Public Timst As Date
    Public CalcRes As String
    Public DirOpen As String
    Public Fm As String
    Public Fy As String
    Public Title As String

    ''' <summary>
    ''' Multipliers for the X, Y and Z directions, indexed 1 to 3. They are read, written and
    ''' checked only when KindGrav &gt; 0.
    ''' </summary>
    Public GravMulti(3) As Single
    Public KindGrav As Integer
    Public KindPost As Integer

    Public KindDPL As Integer
    Public KnumSb As Integer
    Public KindElem() As Integer

    ''' <summary>
    ''' KdataChange &gt; 0 marks unsaved edits, and DataStoreCheck clears it. OptFileIn and
    ''' OptFileOut persist KdataBackup and Kscreen.
    ''' </summary>
    Public KdataBackup, KdataChange, KfileOK, Kscreen, Kvalue As Integer

    ''' <summary>
    ''' Turns ratio, which is the largest displacement divided by the model size, into a drawing
    ''' multiplier. The multiplier makes that displacement about 5% of the model size, rounded down
    ''' to one decimal or to two significant digits.
    ''' </summary>
    Public Sub AdjustRatio(ByRef ratio As Single)
        Dim k As Integer
        Dim rb As Single = 0.05F / ratio
        ' The displacement is already at least 5% of the model size, or it is zero and rb is
        ' infinite, so it is drawn unscaled.
        If rb < 1.0 Or Single.IsInfinity(rb) Then
            ratio = 1
            Exit Sub
        End If
        Dim rc As Single
        ' Between 1 and 10 one decimal is kept, so rb = 3.47 gives ratio = 3.4.
        If rb < 10.0 Then
            rc = rb * 10
            ratio = Int(rc) / 10.0
            Exit Sub
        End If
        rc = rb
        k = 0
        ' Divides rb down into [1, 10) and counts the powers of ten in k. For rb = 347 this ends
        ' with rc = 3.47 and k = 2, then rc becomes 34 and ratio = 34 * 10 = 340.
        Do
            rc /= 10
            k += 1
        Loop Until rc < 10
        rc = Int(rc * 10)
        ' k = 1 means rb was in [10, 100), where rc already has the right magnitude, so 34.7 gives
        ' 34.
        If k < 2 Then
            ratio = rc
            Exit Sub
        End If
        ratio = rc * 10 ^ (k - 1)
    End Sub

    ''' <summary>
    ''' Finds the X, Y, Z bounding box of the end nodes of visible elements k1..k2 into AxisMin and
    ''' AxisMax, reading xd, yd, zd, and returns its longest side in rlenmaxb. Shared nodes are
    ''' visited more than once, which leaves the box unchanged. If no element in the range is
    ''' visible, the box keeps its previous values.
    ''' </summary>
    Public Sub AxisCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmaxb As Single, ByRef xd() As Single, ByRef yd() As Single, ByRef zd() As Single)
        Dim np, ie, j As Integer
        Dim kfirst As Integer = 0
        Dim k As Integer
        Dim val As Single
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    ' The first visited node seeds both min and max, so no sentinel start values
                    ' are needed.
                    If kfirst = 0 Then
                        kfirst = 1
                        AxisMin(1) = xd(np)
                        AxisMin(2) = yd(np)
                        AxisMin(3) = zd(np)
                        For j = 1 To 3
                            AxisMax(j) = AxisMin(j)
                        Next
                    Else
                        For j = 1 To 3
                            Select Case j
                                Case 1
                                    val = xd(np)
                                Case 2
                                    val = yd(np)
                                Case 3
                                    val = zd(np)
                            End Select
                            ' ElseIf is enough because min <= max after seeding, so one value
                            ' cannot pass both tests.
                            If val < AxisMin(j) Then
                                AxisMin(j) = val
                            ElseIf val > AxisMax(j) Then
                                AxisMax(j) = val
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' The longest of the three extents wins: extents 4, 10 and 2 give rlenmaxb = 10.
        rlenmaxb = AxisMax(1) - AxisMin(1)
        For j = 2 To 3
            val = AxisMax(j) - AxisMin(j)
            If val > rlenmaxb Then
                rlenmaxb = val
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the same scan as AxisCheck over the projected Xscreen and Yscreen values and returns
    ''' the 2-D screen box. With no visible element in k1..k2 the four outputs keep the values
    ''' passed in.
    ''' </summary>
    Public Sub AxisCheck2(ByVal k1 As Integer, ByVal k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single)
        Dim np, ie As Integer
        Dim kfirst As Integer = 0
        Dim k As Integer
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    If kfirst = 0 Then
                        kfirst = 1
                        xmin = Xscreen(np)
                        xmax = xmin
                        ymin = Yscreen(np)
                        ymax = ymin
                    Else
                        If Xscreen(np) < xmin Then
                            xmin = Xscreen(np)
                        ElseIf Xscreen(np) > xmax Then
                            xmax = Xscreen(np)
                        End If
                        If Yscreen(np) < ymin Then
                            ymin = Yscreen(np)
                        ElseIf Yscreen(np) > ymax Then
                            ymax = Yscreen(np)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Variant of AxisCheck that reads Xmodel, Ymodel and Zmodel and writes into the caller's axmax
    ''' and axmin, indices 1 to 3, instead of the module's AxisMax and AxisMin.
    ''' </summary>
    Public Sub AxisCheckM(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single, ByRef axmax() As Single, ByRef axmin() As Single)
        Dim ie, j As Integer
        Dim kfirst As Integer = 0
        Dim k, np As Integer
        Dim val As Single
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    If kfirst = 0 Then
                        kfirst = 1
                        axmin(1) = Xmodel(np)
                        axmin(2) = Ymodel(np)
                        axmin(3) = Zmodel(np)
                        For j = 1 To 3
                            axmax(j) = axmin(j)
                        Next
                    Else
                        For j = 1 To 3
                            Select Case j
                                Case 1
                                    val = Xmodel(np)
                                Case 2
                                    val = Ymodel(np)
                                Case 3
                                    val = Zmodel(np)
                            End Select
                            If val < axmin(j) Then
                                axmin(j) = val
                            ElseIf val > axmax(j) Then
                                axmax(j) = val
                            End If
                        Next
                    End If
                Next
            End If
        Next
        rlenmax = axmax(1) - axmin(1)
        For j = 2 To 3
            val = axmax(j) - axmin(j)
            If val > rlenmax Then
                rlenmax = val
            End If
        Next
    End Sub

    ''' <summary>
    ''' 2-D box of the visible elements k1..k2 taken from caller-supplied arrays xdb and ydb. k2 is
    ''' ByRef but is only read.
    ''' </summary>
    Public Sub AxisCheckS(ByVal k1 As Integer, ByRef k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single, ByRef xdb() As Single, ByRef ydb() As Single)
        Dim np, ie As Integer
        Dim kfirst As Integer = 0
        Dim k As Integer
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    If kfirst = 0 Then
                        kfirst = 1
                        xmin = xdb(np)
                        xmax = xmin
                        ymin = ydb(np)
                        ymax = ymin
                    Else
                        If xdb(np) < xmin Then
                            xmin = xdb(np)
                        ElseIf xdb(np) > xmax Then
                            xmax = xdb(np)
                        End If
                        If ydb(np) < ymin Then
                            ymin = ydb(np)
                        ElseIf ydb(np) > ymax Then
                            ymax = ydb(np)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deformed position = input position + DispRatio * displacement, with tdb(i, 1..3) as node i's
    ''' X, Y, Z displacement. For example, Xdata = 2.0, tdb = 0.01 and DispRatio = 340 give Xnew =
    ''' 5.4. Xnew, Ynew and Znew must already hold Npoint + 1 slots.
    ''' </summary>
    Public Sub AxisSet(ByRef tdb(,) As Single)
        Dim i As Integer
        For i = 1 To Npoint
            Xnew(i) = Xdata(i) + DispRatio * tdb(i, 1)
            Ynew(i) = Ydata(i) + DispRatio * tdb(i, 2)
            Znew(i) = Zdata(i) + DispRatio * tdb(i, 3)
        Next
    End Sub

    ''' <summary>
    ''' Copies node coordinates into xbuf, ybuf and zbuf rounded to a power of ten about 2e-5 of the
    ''' model's longest side, using RoundTreat. It first marks every element visible so that
    ''' AxisCheck spans the whole model, which also replaces any earlier visibility selection. The
    ''' loops that pick the power need rlen &gt; 0 to finish.
    ''' </summary>
    Public Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
        ReDim KdrawElem(Nelem)
        Dim i, ie, kind, nb As Integer
        Dim zb, rlen As Single
        For ie = 1 To Nelem
            KdrawElem(ie) = 1
        Next
        AxisCheck(1, Nelem, rlen, Xdata, Ydata, Zdata)
        ' With rlen = 1000, zb = 0.02, the kind-1 loop ends at nb = 2, and coordinates round to
        ' 0.01. With rlen = 1e6, zb = 20, which gives kind 0 with nb = 1, so coordinates round to
        ' tens.
        zb = rlen * 0.00002
        nb = 0
        i = Int(zb)
        If i > 0 Then
            kind = 0
            Do While CInt(zb) >= 10
                nb += 1
                zb = zb * 0.1
            Loop
        Else
            kind = 1
            Do While CInt(zb) <= 0
                nb += 1
                zb *= 10
            Loop
        End If
        For i = 1 To Npoint
            xbuf(i) = Xdata(i)
            ybuf(i) = Ydata(i)
            zbuf(i) = Zdata(i)
        Next
        For i = 1 To Npoint
            ' Zero coordinates are skipped; RoundTreat would return 0 for them anyway.
            If Xdata(i) <> 0 Then
                RoundTreat(kind, nb, xbuf(i))
            End If
            If Ydata(i) <> 0 Then
                RoundTreat(kind, nb, ybuf(i))
            End If
            If Zdata(i) <> 0 Then
                RoundTreat(kind, nb, zbuf(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads nodal displacements from a results file. It skips to the displacement-output header
    ''' line, skips one more line, then reads Npoint comma-separated rows. Fields 1 to 3 go into
    ''' tfbuf(i, 1..3), and field 0 is not read. A file without the header line or with fewer rows
    ''' throws, and the file is closed either way.
    ''' </summary>
    Public Sub CfileDispU(ByVal fxx As String, ByRef tfbuf(,) As Single)
        Dim aline As String
        Dim i, j As Integer
        Dim sr As New StreamReader(fxx)
        Try
            ' VB compares Nothing as an empty string, so the IsNot Nothing test is what ends the
            ' loop at end of file.
            Do
                aline = sr.ReadLine()
            Loop While aline <> "＊＊ 変位等の出力 ＊＊" And aline IsNot Nothing
            aline = sr.ReadLine()
            Dim abuf() As String
            For i = 1 To Npoint
                aline = sr.ReadLine()
                abuf = aline.Split(","c)
                For j = 1 To 3
                    tfbuf(i, j) = CSng(abuf(j))
                Next
            Next
        Finally
            sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Picks a line colour from a cycle of 24 for a 1-based index kb: kb = 1 and kb = 25 both give
    ''' black. For kb = 0 the VB Mod gives -1, no case matches, and colorx keeps the value passed
    ''' in.
    ''' </summary>
    Public Sub ColorSet(ByVal kb As Integer, ByRef colorx As Color)
        Select Case (kb - 1) Mod 24
            Case 0
                colorx = Color.Black
            Case 1
                colorx = Color.Green
            Case 2
                colorx = Color.DarkOrange
            Case 3
                colorx = Color.FromArgb(0, 0, 128)
            Case 4
                colorx = Color.FromArgb(128, 0, 0)
            Case 5
                colorx = Color.FromArgb(192, 99, 0)
            Case 6
                colorx = Color.Violet
            Case 7
                colorx = Color.DarkBlue
            Case 8
                colorx = Color.FromArgb(90, 90, 90)
            Case 9
                colorx = Color.DarkGreen
            Case 10
                colorx = Color.DarkRed
            Case 11
                colorx = Color.Brown
            Case 12
                colorx = Color.FromArgb(0, 128, 99)
            Case 13
                colorx = Color.FromArgb(192, 99, 99)
            Case 14
                colorx = Color.LimeGreen
            Case 15
                colorx = Color.Purple
            Case 16
                colorx = Color.Gray
            Case 17
                colorx = Color.FromArgb(99, 99, 192)
            Case 18
                colorx = Color.FromArgb(160, 128, 0)
            Case 19
                colorx = Color.FromArgb(160, 128, 99)
            Case 20
                colorx = Color.BurlyWood
            Case 21
                colorx = Color.DarkSeaGreen
            Case 22
                colorx = Color.DarkKhaki
            Case 23
                colorx = Color.DarkOrchid
        End Select
    End Sub

    ''' <summary>
    ''' Maps model axes to the viewing frame: X stays X, model Z becomes view height, and model Y
    ''' shifted by rlenb becomes view depth. PerspecCalc divides by that depth, so rlenb must keep
    ''' every Zview nonzero; with rlenb = 10, a node at Y = -10 would give depth 0.
    ''' </summary>
    Public Sub CoordiChange(ByVal rlenb As Single)
        Dim i As Integer
        For i = 1 To Npoint
            Xview(i) = Xmodel(i)
            Yview(i) = Zmodel(i)
            Zview(i) = Ymodel(i) + rlenb
        Next
    End Sub

    ''' <summary>
    ''' Intersects screen segment 1, from (xbuf(1), ybuf(1)) to point 2, with segment 2 held in
    ''' xbufc and ybufc. On a hit, alphab and beta are the fractions along each segment from its
    ''' first point. Otherwise alphab stays -1 and beta keeps its incoming value. eps is the length
    ''' tolerance, and eps squared is the tolerance for products.
    ''' </summary>
    Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, ByVal eps As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal xbufc() As Single, ByVal ybufc() As Single)
        alphab = -1
        Dim a1, a2, b1, b2, dx2, dy2, det, prod, rl1, rl2 As Single
        Dim eps2 As Single = eps * eps
        ' (a1, b1) is a normal to segment 1, so its line is a1*x + b1*y = c1, and rl1 is the
        ' segment length.
        a1 = ybuf(2) - ybuf(1)
        b1 = -(xbuf(2) - xbuf(1))
        rl1 = Math.Sqrt(a1 * a1 + b1 * b1)
        a2 = ybufc(2) - ybufc(1)
        b2 = -(xbufc(2) - xbufc(1))
        rl2 = Math.Sqrt(a2 * a2 + b2 * b2)
        ' Segments shorter than eps have no usable direction and are treated as not crossing.
        If Not (rl1 < eps Or rl2 < eps) Then
            Dim c1, c2, xc, yc As Single
            ' Segment 1 horizontal and segment 2 vertical: the crossing is (xbufc(1), ybuf(1))
            ' without solving.
            If Math.Abs(a1) < eps And Math.Abs(b2) < eps Then
                xc = xbufc(1)
                yc = ybuf(1)
                b1 = xc - xbuf(1)
                b2 = yc - ybufc(1)
                ' A point lies between a segment's ends when its offsets to the two ends have
                ' opposite signs, making the product at most 0; eps2 also accepts touching. Only
                ' the coordinate that varies along each segment is tested.
                Dim p1 As Single = b1 * (xc - xbuf(2))
                prod = b2 * (yc - ybufc(2))
                If p1 < eps2 And prod < eps2 Then
                    ' Along an axis-parallel segment the distance from the first end is the single
                    ' offset. A segment from x = 0 to 4 crossed at x = 1 gives alphab = 1 / 4 =
                    ' 0.25.
                    alphab = Math.Abs(b1) / rl1
                    beta = Math.Abs(b2) / rl2
                    Exit Sub
                End If
            ElseIf Math.Abs(b1) < eps And Math.Abs(a2) < eps Then
                xc = xbuf(1)
                yc = ybufc(1)
                b1 = yc - ybuf(1)
                b2 = xc - xbufc(1)
                Dim p2 As Single = b1 * (yc - ybuf(2))
                prod = b2 * (xc - xbufc(2))
                If p2 < eps2 And prod < eps2 Then
                    alphab = Math.Abs(b1) / rl1
                    beta = Math.Abs(b2) / rl2
                    Exit Sub
                End If
            Else
                ' General case solved by Cramer's rule on the two line equations. |det| <= eps2
                ' means the lines are parallel or nearly so, and alphab stays -1.
                c1 = a1 * xbuf(1) + b1 * ybuf(1)
                c2 = a2 * xbufc(1) + b2 * ybufc(1)
                det = a1 * b2 - b1 * a2
                If Math.Abs(det) > eps2 Then
                    xc = (c1 * b2 - c2 * b1) / det
                    yc = (c2 * a1 - c1 * a2) / det
                    b1 = xc - xbuf(1)
                    b2 = yc - ybuf(1)
                    Dim p3 As Single = b1 * (xc - xbuf(2))
                    prod = b2 * (yc - ybuf(2))
                    ' The point must pass both coordinate tests for segment 1, then the same tests
                    ' for segment 2.
                    If p3 < eps2 And prod < eps2 Then
                        dx2 = xc - xbufc(1)
                        dy2 = yc - ybufc(1)
                        Dim p4 As Single = dx2 * (xc - xbufc(2))
                        prod = dy2 * (yc - ybufc(2))
                        If p4 < eps2 And prod < eps2 Then
                            ' Each fraction is the distance from the first end over the segment
                            ' length, so a crossing 3 units along a 12-unit segment gives 0.25.
                            alphab = Math.Sqrt(b1 * b1 + b2 * b2) / rl1
                            beta = Math.Sqrt(dx2 * dx2 + dy2 * dy2) / rl2
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the model and reports the problems in one message box. Each problem becomes a
    ''' numbered line in abuf, and num returns how many were found. When ten have been collected,
    ''' ErrorDisp shows them with a closing note and the sub returns at once. Otherwise the messages
    ''' found are shown at the end, or a confirmation box appears when none are found and kdisp = 1.
    ''' </summary>
    Public Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)
        Dim amsg, aerr, atail As String
        Dim id, ib, kflag, kskip, k, ie, im, ip, l, m, n1, n2, nb As Integer
        Dim xv, yv, zv As Single
        Dim abuf(10) As String
        amsg = ""
        atail = "になっています！"
        num = 0
        ' These four count checks run before any limit test, and at most four messages come from
        ' them, so abuf cannot overflow here.
        If Npoint < 2 Then
            num += 1
            aerr = "Error" + LTrim(Str(num))
            abuf(num) = aerr + "  節点数が不足です！"
        End If
        If Nelem < 1 Then
            num += 1
            aerr = "Error" + LTrim(Str(num))
            abuf(num) = aerr + "  要素数が" + Str(Nelem) + atail
        End If
        If Nbound < 1 Then
            num += 1
            aerr = "Error" + LTrim(Str(num))
            abuf(num) = aerr + "  拘束節点数が" + Str(Nbound) + atail
        End If
        If Nmat < 1 Then
            num += 1
            aerr = "Error" + LTrim(Str(num))
            abuf(num) = aerr + "  材料データ数が" + Str(Nmat) + atail
        End If
        Dim kdir() As Integer
        For ie = 1 To Nelem
            nb = NumMat(ie)
            If nb < 1 Or nb > Nmat Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  要素番号" + Str(ie) + "で"
                abuf(num) = aerr + " 材料番号が" + Str(nb) + atail
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            n1 = NNelem(ie, 1)
            n2 = NNelem(ie, 2)
            If n1 = n2 Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  要素番号" + Str(ie) + "で"
                abuf(num) = aerr + " ２つの節点番号が" + Str(n1) + atail
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            ' kflag becomes 1 when either end node of element ie also appears in some other
            ' element. An element that shares no node is reported, unless there is only one
            ' element. The search covers all elements for each end, so it costs time proportional
            ' to Nelem squared.
            kflag = 0
            For m = 1 To 2
                If m = 1 Then
                    nb = n1
                Else
                    nb = n2
                End If
                ' An out-of-range node is reported and not searched for, so it cannot set kflag.
                If nb < 1 Or nb > Npoint Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  要素番号" + Str(ie) + "で"
                    abuf(num) = aerr + "節点番号が" + Str(nb) + atail
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                ElseIf kflag = 0 And Nelem > 1 Then
                    For l = 1 To Nelem
                        If l <> ie AndAlso (nb = NNelem(l, 1) Or nb = NNelem(l, 2)) Then
                            kflag = 1
                            Exit For
                        End If
                    Next
                End If
            Next
            If kflag = 0 And Nelem > 1 Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  要素番号" + Str(ie) + "で"
                abuf(num) = aerr + " 節点が接続されていません！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            ' The element kind must be 1 to 4, and it is checked only for Ntype = 3, the only
            ' layout that reads KindElem.
            If Ntype = 3 AndAlso (KindElem(ie) < 1 Or KindElem(ie) > 4) Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  要素番号" + Str(ie) + "で"
                abuf(num) = aerr + " 要素種類の番号が間違っています！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
        Next
        ' Compares every pair of nodes for exactly equal coordinates, so nodes a tiny distance
        ' apart are not reported. The cost grows with Npoint squared.
        For ip = 1 To Npoint - 1
            For l = ip + 1 To Npoint
                xv = Xdata(ip) - Xdata(l)
                yv = Ydata(ip) - Ydata(l)
                zv = Zdata(ip) - Zdata(l)
                If xv = 0 And yv = 0 And zv = 0 Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  節点番号" + Str(ip) + "、" + Str(l) + "が"
                    abuf(num) = aerr + " 同じ座標位置" + atail
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        Next
        ' kdir(k) records whether any support restrains direction k. Only directions 1 to 3 are
        ' tested below.
        ReDim kdir(6)
        For ib = 1 To Nbound
            nb = Nrest(ib)
            If nb < 1 Or nb > Npoint Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  拘束番号" + Str(ib) + "で"
                abuf(num) = aerr + " 節点番号が" + Str(nb) + atail
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
            ' Each later support is compared once, so one node listed in three supports gives
            ' three pair messages.
            For l = ib + 1 To Nbound
                If nb = Nrest(l) Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  拘束番号" + Str(ib) + "、" + Str(l) + "で"
                    abuf(num) = aerr + " 節点番号" + Str(nb) + "が重複しています！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
            kflag = 0
            ' A support whose Jdirect(ib, 1..Ndim) values are all zero restrains nothing and is
            ' reported.
            For k = 1 To Ndim
                If Jdirect(ib, k) <> 0 Then
                    kflag = 1
                    kdir(k) = 1
                End If
            Next
            If kflag = 0 Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                aerr = aerr + "  拘束番号" + Str(ib) + "で"
                abuf(num) = aerr + " 拘束がありません！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
        Next
        ' m counts how many of X, Y and Z no support restrains. For m = 1 the message names the
        ' free direction, for m = 2 it names the two besides the one restrained, and m = 3 means
        ' none is restrained, which is also the result when Nbound = 0.
        kflag = 1
        m = 0
        For l = 1 To 3
            If kdir(l) = 0 Then
                kflag = 0
                m += 1
            End If
        Next
        If kflag = 0 Then
            Select Case m
                Case 1
                    For l = 1 To 3
                        If kdir(l) = 0 Then
                            Select Case l
                                Case 1
                                    amsg = "X方向が拘束されていません！"
                                Case 2
                                    amsg = "Y方向が拘束されていません！"
                                Case 3
                                    amsg = "Z方向の拘束がありません！"
                            End Select
                            Exit For
                        End If
                    Next
                Case 2
                    For l = 1 To 3
                        If kdir(l) > 0 Then
                            Select Case l
                                Case 1
                                    amsg = "Y,Z方向が拘束されていません！"
                                Case 2
                                    amsg = "X,Z方向が拘束されていません！"
                                Case 3
                                    amsg = "X,Y方向が拘束されていません！"
                            End Select
                            Exit For
                        End If
                    Next
                Case 3
                    amsg = "X,Y,Zの全方向が拘束されていません！"
            End Select
            num += 1
            aerr = "Error" + LTrim(Str(num))
            abuf(num) = aerr + "  " + amsg
            If num = 10 Then
                ErrorDisp(1, num, abuf)
                Exit Sub
            End If
        End If
        ' A value of zero or less is reported when kflag marks the property as required. For Ntype
        ' = 1 that is properties 1 to 4, 12 and 13, and for other types all 1..Mprop. Property 3
        ' is skipped unless KindGrav > 0.
        For im = 1 To Nmat
            For l = 1 To Mprop
                xv = DataMat(im, l)
                If Ntype = 1 Then
                    If l < 5 Then
                        kflag = 1
                    ElseIf l = 12 Or l = 13 Then
                        kflag = 1
                    Else
                        kflag = 0
                    End If
                Else
                    kflag = 1
                End If
                If xv <= 0 And kflag = 1 Then
                    kskip = 0
                    Select Case l
                        Case 1
                            amsg = " ヤング率が"
                        Case 2
                            amsg = " ポアソン比が"
                        Case 3
                            If KindGrav > 0 Then
                                amsg = " 比重量が"
                            Else
                                kskip = 1
                            End If
                        Case 4
                            amsg = " 面積が"
                        Case 5
                            amsg = " ＩyBが"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 6
                            amsg = " ＩzBが"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 7
                            amsg = " 捩り係数Kが"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 8
                            amsg = " Ｚy1が"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 9
                            amsg = " Ｚy2が"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 10
                            amsg = " Ｚz1が"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 11
                            amsg = " Ｚz2が"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                        Case 12
                            amsg = " Ｃsyが"
                        Case 13
                            amsg = " Ｃszが"
                        Case 14
                            amsg = " Ｚpが"
                            If Ntype = 1 Then
                                kskip = 1
                            End If
                    End Select
                    If kskip = 0 Then
                        num += 1
                        aerr = "Error" + LTrim(Str(num))
                        aerr = aerr + "  材料番号" + Str(im) + "で"
                        abuf(num) = aerr + amsg + Str(xv) + atail
                        If num = 10 Then
                            ErrorDisp(1, num, abuf)
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
        ' Load nodes and surface-load elements must exist. A surface load with all three
        ' components zero is reported as having no load.
        If Nforce > 0 Then
            For ib = 1 To Nforce
                nb = KPforce(ib)
                If nb < 1 Or nb > Npoint Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  荷重節点の番号" + Str(ib) + "で"
                    abuf(num) = aerr + " 節点番号が" + Str(nb) + atail
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        If Nsurf > 0 Then
            For ib = 1 To Nsurf
                nb = KEsurf(ib)
                If nb < 1 Or nb > Nelem Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  表面分布荷重の番号" + Str(ib) + "で"
                    abuf(num) = aerr + " 要素番号が" + Str(nb) + atail
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
                If PnormYB(ib) = 0 And PnormZB(ib) = 0 And Ptang(ib) = 0 Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  表面分布荷重の番号" + Str(ib) + "で"
                    abuf(num) = aerr + " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Node 1 of a spring must exist. Node 2 is optional, with 0 or below meaning none, but
        ' when given it must exist and differ from node 1. At least one of the three Cspring
        ' values must be nonzero.
        If Nspring > 0 Then
            For ib = 1 To Nspring
                For l = 1 To 2
                    nb = KPspring(ib, l)
                    If l = 1 Then
                        If nb < 1 Or nb > Npoint Then
                            num += 1
                            aerr = "Error" + LTrim(Str(num))
                            aerr = aerr + "  バネ支持No." + Str(ib) + "で"
                            abuf(num) = aerr + " 節点番号が" + Str(nb) + atail
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    ElseIf nb > 0 Then
                        If nb < 1 Or nb > Npoint Then
                            num += 1
                            aerr = "Error" + LTrim(Str(num))
                            aerr = aerr + "  バネ支持No." + Str(ib) + "で"
                            abuf(num) = aerr + " 節点番号2が" + Str(nb) + atail
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        ElseIf nb = KPspring(ib, 1) Then
                            num += 1
                            aerr = "Error" + LTrim(Str(num))
                            aerr = aerr + "  バネ支持No." + Str(ib) + "で"
                            abuf(num) = aerr + " 節点番号1、2共" + Str(nb) + atail
                            If num = 10 Then
                                ErrorDisp(1, num, abuf)
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                kflag = 0
                For l = 1 To 3
                    If Cspring(ib, l) <> 0 Then
                        kflag = 1
                        Exit For
                    End If
                Next
                If kflag = 0 Then
                    num += 1
                    aerr = "Error" + LTrim(Str(num))
                    aerr = aerr + "  バネNo." + Str(ib) + "で"
                    abuf(num) = aerr + " バネ定数がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, abuf)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' With self-weight on, at least one of the three GravMulti multipliers must be nonzero.
        If KindGrav > 0 Then
            kflag = 0
            For id = 1 To 3
                If GravMulti(id) <> 0 Then
                    kflag = 1
                    Exit For
                End If
            Next
            If kflag = 0 Then
                num += 1
                aerr = "Error" + LTrim(Str(num))
                abuf(num) = aerr + "  自重のX,Y,Z軸方向の倍率が設定されていません！"
                If num = 10 Then
                    ErrorDisp(1, num, abuf)
                    Exit Sub
                End If
            End If
        End If
        If num = 0 Then
            If kdisp = 1 Then
                aerr = "データのエラーチェックが終了しました！"
                MsgBox(aerr, MsgBoxStyle.OkOnly, "データＯＫ")
            End If
        Else
            ErrorDisp(0, num, abuf)
        End If
    End Sub

    ''' <summary>
    ''' Asks whether to drop unsaved edits when KdataChange &gt; 0. ix returns the MsgBox result, or
    ''' 0 when there were no edits. Answering Yes also clears KdataChange.
    ''' </summary>
    Public Sub DataStoreCheck(ByRef ix As Integer)
        ix = 0
        If KdataChange > 0 Then
            Dim amsg As String = Fm + "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(amsg, MsgBoxStyle.YesNo, "データ変更の警告")
            If ix = MsgBoxResult.Yes Then
                KdataChange = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a model file in the layout DfileOutU writes. The first line must be the program-name
    ''' label followed by Bars3D; otherwise a message is shown and nothing in the module changes.
    ''' Next come the title and eleven "label,value" lines in fixed order. Section header lines are
    ''' read and discarded. A missing line makes Split throw NullReferenceException, and a short
    ''' line makes indexing throw IndexOutOfRangeException; either leaves the model partly loaded.
    ''' The file is closed in every case.
    ''' </summary>
    Public Sub DfileInputU(ByVal fxx As String)
        Dim ib, i, j, ie, im, ip, k, h As Integer
        Dim sr As New StreamReader(fxx)
        Try
            Dim abuf() As String = sr.ReadLine().Split(","c)
            If abuf(0) <> "プログラム名" Then
                MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
            If abuf(1) <> "Bars3D" Then
                MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
            ' The whole second line is the title, with no splitting, so it may contain commas.
            Title = sr.ReadLine()
            abuf = sr.ReadLine().Split(","c)
            Ntype = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Npoint = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nelem = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nbound = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nmat = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nforce = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nsurf = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Nspring = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            KindGrav = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Ndim = CInt(abuf(1))
            abuf = sr.ReadLine().Split(","c)
            Mprop = CInt(abuf(1))
            ' Every model array is re-created at the new sizes without Preserve, so all earlier
            ' model data is gone even if reading fails later.
            ReDim KindElem(Nelem)
            ReDim NNelem(Nelem, 2)
            ReDim NumMat(Nelem)
            ReDim CosYBar(Nelem, 3)
            ReDim AngleYBar(Nelem)
            ReDim Xdata(Npoint)
            ReDim Ydata(Npoint)
            ReDim Zdata(Npoint)
            ReDim Nrest(Nbound)
            ReDim Jdirect(Nbound, 6)
            ReDim Vdirect(Nbound, 6)
            ReDim DataMat(Nmat, Mprop)
            ReDim KPforce(Nforce)
            ReDim Force(Nforce, 6)
            ReDim KEsurf(Nsurf)
            ReDim PnormYB(Nsurf)
            ReDim PnormZB(Nsurf)
            ReDim Ptang(Nsurf)
            ReDim KPspring(Nspring, 2)
            ReDim Cspring(Nspring, 3)
            ReDim Fspring(Nspring, 3)
            sr.ReadLine()
            ' For Ntype below 3 the columns are number, material, node 1, node 2 and angle. Ntype
            ' 3 inserts the element kind after the number, shifting the rest one column right.
            ' Column 0 is not read; the row position gives the element number.
            If Ntype < 3 Then
                For ie = 1 To Nelem
                    abuf = sr.ReadLine().Split(","c)
                    NumMat(ie) = CInt(abuf(1))
                    For k = 1 To 2
                        NNelem(ie, k) = CInt(abuf(k + 1))
                    Next
                    AngleYBar(ie) = CSng(abuf(4))
                Next
            Else
                For ie = 1 To Nelem
                    abuf = sr.ReadLine().Split(","c)
                    KindElem(ie) = CInt(abuf(1))
                    NumMat(ie) = CInt(abuf(2))
                    For k = 1 To 2
                        NNelem(ie, k) = CInt(abuf(k + 2))
                    Next
                    AngleYBar(ie) = CSng(abuf(5))
                Next
            End If
            sr.ReadLine()
            For ip = 1 To Npoint
                abuf = sr.ReadLine().Split(","c)
                Xdata(ip) = CSng(abuf(1))
                Ydata(ip) = CSng(abuf(2))
                Zdata(ip) = CSng(abuf(3))
            Next
            If Nbound > 0 Then
                ' Two support layouts are accepted. A header shorter than 10 characters selects
                ' two or three lines per support: the node is in column 3 of the first line, then
                ' flag/value pairs for directions 1 to 3 sit in columns 1 and 3, 5 and 7, 9 and
                ' 11. When Ndim > 3 another line gives directions 4 to Ndim the same way.
                ' Otherwise each support is one line as DfileOutU writes it.
                If Len(sr.ReadLine()) < 10 Then
                    For ib = 1 To Nbound
                        abuf = sr.ReadLine().Split(","c)
                        Nrest(ib) = CInt(abuf(3))
                        abuf = sr.ReadLine().Split(","c)
                        For k = 1 To 3
                            h = 4 * (k - 1)
                            Jdirect(ib, k) = CInt(abuf(h + 1))
                            Vdirect(ib, k) = CSng(abuf(h + 3))
                        Next
                        If Ndim > 3 Then
                            abuf = sr.ReadLine().Split(","c)
                            For k = 4 To Ndim
                                h = 4 * (k - 4)
                                Jdirect(ib, k) = CInt(abuf(h + 1))
                                Vdirect(ib, k) = CSng(abuf(h + 3))
                            Next
                        End If
                    Next
                Else
                    For ib = 1 To Nbound
                        abuf = sr.ReadLine().Split(","c)
                        Nrest(ib) = CInt(abuf(1))
                        For k = 1 To Ndim
                            ' Pairs follow the node column: h = 2k puts direction 1 in columns 2
                            ' and 3 and direction 2 in columns 4 and 5.
                            h = 2 * k
                            Jdirect(ib, k) = CInt(abuf(h))
                            Vdirect(ib, k) = CSng(abuf(h + 1))
                        Next
                    Next
                End If
            End If
            ' The material header is always present, as DfileOutU always writes it. Column 0 of
            ' each row is the material number and is skipped.
            sr.ReadLine()
            For im = 1 To Nmat
                abuf = sr.ReadLine().Split(","c)
                For k = 1 To Mprop
                    DataMat(im, k) = CSng(abuf(k))
                Next
            Next
            ' Optional sections have a header and rows only when their count is positive, matching
            ' DfileOutU.
            If Nforce > 0 Then
                sr.ReadLine()
                For i = 1 To Nforce
                    abuf = sr.ReadLine().Split(","c)
                    KPforce(i) = CInt(abuf(1))
                    For j = 1 To Ndim
                        Force(i, j) = CSng(abuf(j + 1))
                    Next
                Next
            End If
            If Nsurf > 0 Then
                sr.ReadLine()
                For i = 1 To Nsurf
                    abuf = sr.ReadLine().Split(","c)
                    KEsurf(i) = CInt(abuf(1))
                    PnormYB(i) = CSng(abuf(2))
                    PnormZB(i) = CSng(abuf(3))
                    Ptang(i) = CSng(abuf(4))
                Next
            End If
            If Nspring > 0 Then
                sr.ReadLine()
                For ib = 1 To Nspring
                    abuf = sr.ReadLine().Split(","c)
                    For k = 1 To 2
                        KPspring(ib, k) = CInt(abuf(k))
                    Next
                    ' After the two node columns, each row alternates Cspring and Fspring by
                    ' direction: columns 3 and 4, 5 and 6, 7 and 8.
                    For k = 1 To 3
                        h = 2 * k
                        Cspring(ib, k) = CSng(abuf(h + 1))
                        Fspring(ib, k) = CSng(abuf(h + 2))
                    Next
                Next
            End If
            If KindGrav > 0 Then
                sr.ReadLine()
                abuf = sr.ReadLine().Split(","c)
                For ib = 1 To 3
                    ' The gravity row has no leading index, so the three multipliers are columns 0
                    ' to 2.
                    GravMulti(ib) = CSng(abuf(ib - 1))
                Next
            End If
        Finally
            sr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole model as text in the layout DfileInputU reads: the identifier line, the
    ''' title, eleven label,value counts, then each section's header followed by its rows. Str
    ''' writes a period for decimals and puts a leading space before values that are not negative.
    ''' The element, node and material sections are always written, and the other sections only when
    ''' their count or flag is positive.
    ''' </summary>
    Public Sub DfileOutU(ByVal fxx As String)
        Dim aline As String
        Dim ib, i, j, ie, im, ip, k As Integer
        Dim sw As New StreamWriter(fxx)
        aline = "プログラム名,Bars3D"
        sw.WriteLine(aline)
        sw.WriteLine(Title)
        aline = "問題のタイプ," + Str(Ntype)
        sw.WriteLine(aline)
        aline = "節点数," + Str(Npoint)
        sw.WriteLine(aline)
        aline = "要素数," + Str(Nelem)
        sw.WriteLine(aline)
        aline = "拘束節点数," + Str(Nbound)
        sw.WriteLine(aline)
        aline = "材料データ数," + Str(Nmat)
        sw.WriteLine(aline)
        aline = "荷重節点数," + Str(Nforce)
        sw.WriteLine(aline)
        aline = "分布荷重個数," + Str(Nsurf)
        sw.WriteLine(aline)
        aline = "バネ支持個数," + Str(Nspring)
        sw.WriteLine(aline)
        aline = "自重の有無（0:なし、1:あり）," + Str(KindGrav)
        sw.WriteLine(aline)
        aline = "１節点当りの変数の数," + Str(Ndim)
        sw.WriteLine(aline)
        aline = "材料データの成分数," + Str(Mprop)
        sw.WriteLine(aline)
        If Ntype < 3 Then
            sw.WriteLine("要素データ (要素番号、材料番号、2節点番号、断面Y軸の角度)")
            For ie = 1 To Nelem
                aline = Str(ie) + ",  " + Str(NumMat(ie))
                For k = 1 To 2
                    aline = aline + ",  " + Str(NNelem(ie, k))
                Next
                aline = aline + ",  " + Str(AngleYBar(ie))
                sw.WriteLine(aline)
            Next
        Else
            sw.WriteLine("要素データ (要素番号、要素種類、材料番号、2節点番号、断面Y軸の角度)")
            For ie = 1 To Nelem
                aline = Str(ie) + ",  " + Str(KindElem(ie))
                aline = aline + ",  " + Str(NumMat(ie))
                For k = 1 To 2
                    aline = aline + ",  " + Str(NNelem(ie, k))
                Next
                aline = aline + ",  " + Str(AngleYBar(ie))
                sw.WriteLine(aline)
            Next
        End If
        aline = "節点データ（節点番号、X、Y、Z）"
        sw.WriteLine(aline)
        For ip = 1 To Npoint
            aline = Str(ip) + ",  " + Str(Xdata(ip))
            aline = aline + ",  " + Str(Ydata(ip)) + ",  " + Str(Zdata(ip))
            sw.WriteLine(aline)
        Next
        ' The long support header is what makes DfileInputU choose its one-line-per-support
        ' layout.
        If Nbound > 0 Then
            aline = "拘束節点データ（拘束No.、節点番号、X拘束・値、Y拘束・値、Z拘束・値"
            If Ntype = 1 Then
                aline += "）"
            Else
                aline += "θx拘束・値、θy拘束・値、θz拘束・値）"
            End If
            sw.WriteLine(aline)
            For ib = 1 To Nbound
                aline = Str(ib) + "," + Str(Nrest(ib))
                For k = 1 To Ndim
                    aline = aline + "," + Str(Jdirect(ib, k)) + "," + Str(Vdirect(ib, k))
                Next
                sw.WriteLine(aline)
            Next
        End If
        aline = "材料データ (材料No.､E､ν、γ、A、ＩyB、ＩzB、K、    Ｚy1、Ｚy2、"
        aline += "Ｚz1、Ｚz2、Ｃsy、Ｃsz、Ｚp）"
        sw.WriteLine(aline)
        For im = 1 To Nmat
            aline = Str(im)
            For k = 1 To Mprop
                ' Property 8 gets extra spaces only for alignment under its header. The reader
                ' splits on commas.
                If k = 8 Then
                    aline = aline + ",      " + Str(DataMat(im, k))
                Else
                    aline = aline + ",  " + Str(DataMat(im, k))
                End If
            Next
            sw.WriteLine(aline)
        Next
        If Nforce > 0 Then
            If Ntype = 1 Then
                aline = "荷重節点 (荷重番号、節点番号、Ｆx、Ｆy、Ｆz）"
            Else
                aline = "荷重節点 (荷重番号、節点番号、Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz）"
            End If
            sw.WriteLine(aline)
            For i = 1 To Nforce
                aline = Str(i) + ",  " + Str(KPforce(i))
                For j = 1 To Ndim
                    aline = aline + ",  " + Str(Force(i, j))
                Next
                sw.WriteLine(aline)
            Next
        End If
        If Nsurf > 0 Then
            aline = "表面分布荷重（荷重番号、要素番号、"
            aline += "部材Y､Z軸方向垂直分布荷重、接線分布荷重）"
            sw.WriteLine(aline)
            For i = 1 To Nsurf
                aline = Str(i)
                aline = aline + ",  " + Str(KEsurf(i))
                aline = aline + ",  " + Str(PnormYB(i))
                aline = aline + ",  " + Str(PnormZB(i))
                aline = aline + ",  " + Str(Ptang(i))
                sw.WriteLine(aline)
            Next
        End If
        If Nspring > 0 Then
            aline = "バネ支持データ（No.、節点番号1、節点番号2、"
            aline += "Ｋx、Ｆsx、Ｋy、Ｆsy、Ｋz、Ｆsz）"
            sw.WriteLine(aline)
            For ib = 1 To Nspring
                aline = Str(ib) + ",  " + Str(KPspring(ib, 1)) + ",  " + Str(KPspring(ib, 2))
                For k = 1 To 3
                    aline = aline + ",  " + Str(Cspring(ib, k))
                    aline = aline + ",  " + Str(Fspring(ib, k))
                Next
                sw.WriteLine(aline)
            Next
        End If
        If KindGrav > 0 Then
            aline = "自重のX､Y､Z軸方向の倍率"
            sw.WriteLine(aline)
            aline = Str(GravMulti(1))
            For ib = 2 To 3
                aline = aline + ",  " + Str(GravMulti(ib))
            Next
            sw.WriteLine(aline)
        End If
        sw.Close()
        aline = "データをファイルへ保存しました。"
        MsgBox(aline, MsgBoxStyle.OkOnly, "ファイル保存完了")
    End Sub

    ''' <summary>
    ''' Returns the largest absolute value in columns 1 to 3 of tdb over the end nodes of visible
    ''' elements k1..k2, or 0 when none is visible. Any further columns of tdb are not read.
    ''' </summary>
    Public Function DispMax(ByVal k1 As Integer, ByRef k2 As Integer, ByRef tdb(,) As Single) As Single
        Dim np, ie, k, j As Integer
        Dim dabs As Single
        Dim dmax As Single = 0
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    For j = 1 To 3
                        dabs = Math.Abs(tdb(np, j))
                        If dabs > dmax Then
                            dmax = dabs
                        End If
                    Next
                Next
            End If
        Next
        Return dmax
    End Function

    ''' <summary>
    ''' The display multiplier is the largest displacement over the model's longest side, both taken
    ''' over elements KE1..KE2, passed through AdjustRatio. For example, dmax = 0.002 and rlen = 10
    ''' give 0.0002, so rb = 250 and ratio = 25 * 10 = 250.
    ''' </summary>
    Public Sub DispRateSet(ByRef ratio As Single, ByVal tfdb(,) As Single)
        Dim rlen As Single
        AxisCheck(KE1, KE2, rlen, Xdata, Ydata, Zdata)
        Dim dmax As Single = DispMax(KE1, KE2, tfdb)
        ratio = dmax / rlen
        AdjustRatio(ratio)
    End Sub

    ''' <summary>
    ''' Decides which of elements k1 and k2 is nearer where their projections cross. ic = -1 means
    ''' they do not cross. Otherwise the crossing is interpolated on each element in model
    ''' coordinates, and ic = 0 when k1's point is nearer the model point (0, -Rlenmodel, Eyeh),
    ''' else 1. Ties give 1.
    ''' </summary>
    Private Sub DistComp(ByRef ic As Integer, ByVal k1 As Integer, ByVal k2 As Integer)
        Dim n1, n2, n3, n4 As Integer
        Dim alpha, dy, rl1, rl2, beta, dist2, xm, ym, zm As Single
        Dim xs1(2) As Single
        Dim xs2(2) As Single
        Dim ys1(2) As Single
        Dim ys2(2) As Single
        ic = -1
        n1 = NNelem(k1, 1)
        n2 = NNelem(k1, 2)
        xs1(1) = Xscreen(n1)
        ys1(1) = Yscreen(n1)
        xs1(2) = Xscreen(n2)
        ys1(2) = Yscreen(n2)
        Dim dx1 As Single = xs1(1) - xs1(2)
        dy = ys1(1) - ys1(2)
        rl1 = dx1 * dx1 + dy * dy
        n3 = NNelem(k2, 1)
        n4 = NNelem(k2, 2)
        xs2(1) = Xscreen(n3)
        ys2(1) = Yscreen(n3)
        xs2(2) = Xscreen(n4)
        ys2(2) = Yscreen(n4)
        Dim dx2 As Single = xs2(1) - xs2(2)
        dy = ys2(1) - ys2(2)
        rl2 = dx2 * dx2 + dy * dy
        If rl2 > rl1 Then
            rl1 = rl2
        End If
        ' rl1 and rl2 are squared lengths up to here, and the tolerance is 1e-4 of the longer
        ' length: screen lengths 300 and 400 give eps = 0.04.
        rl1 = 0.0001 * Math.Sqrt(rl1)
        CrosPoint(alpha, beta, rl1, xs1, ys1, xs2, ys2)
        If alpha >= 0 Then
            Dim w1 As Single = 1 - alpha
            ' alpha and beta are fractions along each element, so interpolating the two end nodes
            ' gives the model point behind the screen crossing.
            xm = w1 * Xmodel(n1) + alpha * Xmodel(n2)
            ym = w1 * Ymodel(n1) + alpha * Ymodel(n2) + Rlenmodel
            zm = w1 * Zmodel(n1) + alpha * Zmodel(n2) - Eyeh
            Dim dist1 As Single = xm * xm + ym * ym + zm * zm
            Dim w2 As Single = 1 - beta
            xm = w2 * Xmodel(n3) + beta * Xmodel(n4)
            ym = w2 * Ymodel(n3) + beta * Ymodel(n4) + Rlenmodel
            zm = w2 * Zmodel(n3) + beta * Zmodel(n4) - Eyeh
            dist2 = xm * xm + ym * ym + zm * zm
            ' Squared distances are compared, which needs no square root.
            If dist1 < dist2 Then
                ic = 0
                Exit Sub
            End If
            ic = 1
        End If
    End Sub

    ''' <summary>
    ''' Draws the drag rectangle between corners 1 and 2 of Xmouse and Ymouse, sorting each axis so
    ''' width and height are never negative whichever way the mouse moved. It needs pixel values, so
    ''' it must run before MouseCalc converts the corners.
    ''' </summary>
    Public Sub DrawFocusRect(ByRef gr As Graphics)
        Dim rect As Rectangle
        Dim p1, p2 As Point
        If Xmouse(1) <= Xmouse(2) Then
            p1.X = CInt(Xmouse(1))
            p2.X = CInt(Xmouse(2))
        Else
            p1.X = CInt(Xmouse(2))
            p2.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            p1.Y = CInt(Ymouse(1))
            p2.Y = CInt(Ymouse(2))
        Else
            p1.Y = CInt(Ymouse(2))
            p2.Y = CInt(Ymouse(1))
        End If
        rect.X = p1.X
        rect.Y = p1.Y
        rect.Width = p2.X - p1.X
        rect.Height = p2.Y - p1.Y
        gr.DrawRectangle(Pens.DarkGray, rect)
    End Sub

    ''' <summary>
    ''' Sets XYscale so that a world range xmin..xmax by ymin..ymax fits an area xlen by ylen, and
    ''' stores Cfix = dpiyb / dpixb. The smaller axis scale is kept so the whole range fits, and an
    ''' axis with zero range is ignored. For example, xlen 800, ylen 600, ranges 20 and 10 and Cfix
    ''' 1 give scales 40 and 60, so XYscale = 40. With Cfix &lt; 1 the Y scale is divided by Cfix;
    ''' otherwise the X scale is multiplied by it, as XYCalc expects.
    ''' </summary>
    Public Sub DrawScale(ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
        Cfix = dpiyb / dpixb
        Dim xrange As Single = xmax - xmin
        Dim yrange As Single = ymax - ymin
        Dim xscale, yscale As Single
        If Cfix < 1 Then
            If xrange <> 0 Then
                xscale = xlen / xrange
            End If
            If yrange <> 0 Then
                yscale = ylen / yrange / Cfix
            End If
        Else
            If xrange <> 0 Then
                xscale = Cfix * xlen / xrange
            End If
            If yrange <> 0 Then
                yscale = ylen / yrange
            End If
        End If
        If xrange = 0 Then
            XYscale = yscale
        ElseIf yrange = 0 Then
            XYscale = xscale
        ElseIf yscale < xscale Then
            XYscale = yscale
        Else
            XYscale = xscale
        End If
    End Sub

    ''' <summary>
    ''' Resizes the element arrays from neb to ne entries and keeps entries 1..neb, so neb must not
    ''' exceed ne. A manual copy is used because ReDim Preserve can change only the last dimension,
    ''' and NNelem grows in its first. CosYBar is not resized here.
    ''' </summary>
    Public Sub EDatSet(ByVal neb As Integer, ByVal ne As Integer)
        Dim i, j As Integer
        Dim kindb(neb) As Integer
        Dim nnb(neb, 2) As Integer
        Dim numb(neb) As Integer
        Dim angb(neb) As Single
        For i = 1 To neb
            kindb(i) = KindElem(i)
            numb(i) = NumMat(i)
            For j = 1 To 2
                nnb(i, j) = NNelem(i, j)
            Next
            angb(i) = AngleYBar(i)
        Next
        ReDim KindElem(ne)
        ReDim NNelem(ne, 2)
        ReDim NumMat(ne)
        ReDim AngleYBar(ne)
        For i = 1 To neb
            KindElem(i) = kindb(i)
            NumMat(i) = numb(i)
            For j = 1 To 2
                NNelem(i, j) = nnb(i, j)
            Next
            AngleYBar(i) = angb(i)
        Next
    End Sub

    ''' <summary>
    ''' Sizes the view arrays for Npoint nodes and Nelem elements, marks every element visible and
    ''' sets the scan range KE1..KE2 to 1..Nelem. It must run after the counts change and before the
    ''' drawing routines that index these arrays.
    ''' </summary>
    Public Sub Elem3DPrep()
        ReDim KdrawElem(Nelem)
        ReDim Xmodel(Npoint)
        ReDim Ymodel(Npoint)
        ReDim Zmodel(Npoint)
        ReDim Xscreen(Npoint)
        ReDim Yscreen(Npoint)
        ReDim Xview(Npoint)
        ReDim Yview(Npoint)
        ReDim Zview(Npoint)
        KE1 = 1
        KE2 = Nelem
        KnumSize = 8
        Dim i As Integer
        For i = KE1 To KE2
            KdrawElem(i) = 1
        Next
        Rlenmax = 0
        DistFactor = 0
    End Sub

    ''' <summary>
    ''' Deletes the elements listed in kdels(1..nx) and every node that no surviving element uses.
    ''' Nodes and elements are renumbered in their old order. Supports, nodal loads and springs on
    ''' removed nodes are dropped, as are surface loads on removed elements; the rest are pointed at
    ''' the new numbers. Arrays keep their size and only the counts shrink.
    ''' </summary>
    Public Sub ElemDeleteB3D(ByVal nx As Integer, ByRef kdels() As Integer)
        Dim i, np, k, ndir, nold, nnew As Integer
        Dim kuse(Npoint) As Integer
        Dim knewE(Nelem) As Integer
        Dim kdelE(Nelem) As Integer
        Dim knewP(Npoint) As Integer
        Dim xb(Npoint) As Single
        Dim yb(Npoint) As Single
        Dim zb(Npoint) As Single
        ' kdelE flags the elements to delete; listing an element twice in kdels does no harm.
        For i = 1 To nx
            kdelE(kdels(i)) = 1
        Next
        ' Coordinates are copied first because the compaction below overwrites Xdata in place.
        For i = 1 To Npoint
            xb(i) = Xdata(i)
            yb(i) = Ydata(i)
            zb(i) = Zdata(i)
        Next
        For i = 1 To Nelem
            If kdelE(i) = 0 Then
                For k = 1 To 2
                    np = NNelem(i, k)
                    kuse(np) = 1
                Next
            End If
        Next
        nnew = 0
        ' kuse is reused: after marking, kuse(nnew) = i maps a new number to an old one. nnew <=
        ' i, so no flag still to be read is overwritten. With nodes 1, 3 and 4 in use, knewP(3) =
        ' 2 and kuse(2) = 3.
        For i = 1 To Npoint
            If kuse(i) > 0 Then
                nnew += 1
                knewP(i) = nnew
                kuse(nnew) = i
            End If
        Next
        Npoint = nnew
        For i = 1 To Npoint
            Xdata(i) = xb(kuse(i))
            Ydata(i) = yb(kuse(i))
            Zdata(i) = zb(kuse(i))
        Next
        nnew = 0
        ' In-place compaction is safe because nnew <= i, so row i is read before any later write
        ' could reach it.
        For i = 1 To Nelem
            If kdelE(i) = 0 Then
                nnew += 1
                NumMat(nnew) = NumMat(i)
                For k = 1 To 2
                    nold = NNelem(i, k)
                    NNelem(nnew, k) = knewP(nold)
                Next
                If Ntype = 3 Then
                    KindElem(nnew) = KindElem(i)
                End If
                AngleYBar(nnew) = AngleYBar(i)
                knewE(i) = nnew
            End If
        Next
        Nelem = nnew
        If Nbound > 0 Then
            nnew = 0
            For i = 1 To Nbound
                nold = Nrest(i)
                If knewP(nold) > 0 Then
                    nnew += 1
                    Nrest(nnew) = knewP(nold)
                    ' Ntype 1 supports copy three direction columns, and other types copy six.
                    If Ntype = 1 Then
                        ndir = 3
                    Else
                        ndir = 6
                    End If
                    For k = 1 To ndir
                        Jdirect(nnew, k) = Jdirect(i, k)
                        Vdirect(nnew, k) = Vdirect(i, k)
                    Next
                End If
            Next
            Nbound = nnew
        End If
        If Nforce > 0 Then
            nnew = 0
            For i = 1 To Nforce
                nold = KPforce(i)
                If knewP(nold) > 0 Then
                    nnew += 1
                    KPforce(nnew) = knewP(nold)
                    For k = 1 To Ndim
                        Force(nnew, k) = Force(i, k)
                    Next
                End If
            Next
            Nforce = nnew
        End If
        If Nsurf > 0 Then
            nnew = 0
            For i = 1 To Nsurf
                nold = KEsurf(i)
                ' knewE is 0 for deleted elements, so their surface loads are dropped.
                If knewE(nold) > 0 Then
                    nnew += 1
                    KEsurf(nnew) = knewE(nold)
                    PnormYB(nnew) = PnormYB(i)
                    PnormZB(nnew) = PnormZB(i)
                    Ptang(nnew) = Ptang(i)
                End If
            Next
            Nsurf = nnew
        End If
        If Nspring > 0 Then
            nnew = 0
            For i = 1 To Nspring
                nold = KPspring(i, 1)
                np = KPspring(i, 2)
                ' Node 2 is 0 for a spring to the ground, and knewP(0) stays 0.
                If knewP(nold) > 0 And (np = 0 Or knewP(np) > 0) Then
                    nnew += 1
                    KPspring(nnew, 1) = knewP(nold)
                    KPspring(nnew, 2) = knewP(np)
                    For k = 1 To 3
                        Cspring(nnew, k) = Cspring(i, k)
                        Fspring(nnew, k) = Fspring(i, k)
                    Next
                End If
            Next
            Nspring = nnew
        End If
    End Sub

    ''' <summary>
    ''' Narrows the visible set to the elements whose two end nodes both lie inside the drag box,
    ''' given in the units of xsb and ysb. The box must satisfy Xmouse(1) &lt;= Xmouse(2) and
    ''' Ymouse(2) &lt;= Ymouse(1), which holds in world units after MouseCalc for a drag from upper
    ''' left to lower right. k1 and k2 return the lowest and highest selected element.
    ''' </summary>
    Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer, ByRef xsb() As Single, ByRef ysb() As Single)
        Dim kmax, kmin As Integer
        Dim np, kfound, ie, k As Integer
        Dim dxy As Single
        Dim kdrawb(Nelem) As Integer
        kfound = 0
        For ie = 1 To Nelem
            kdrawb(ie) = KdrawElem(ie)
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    Dim dx1 As Single = xsb(np) - Xmouse(1)
                    dxy = xsb(np) - Xmouse(2)
                    If dx1 >= 0 And dxy <= 0 Then
                        Dim dy1 As Single = ysb(np) - Ymouse(2)
                        dxy = ysb(np) - Ymouse(1)
                        If dy1 >= 0 And dxy <= 0 Then
                            ' The element counts only when its second node also passes. The first
                            ' node that fails clears the flag and leaves the loop.
                            If k = 2 Then
                                KdrawElem(ie) = 1
                                If kfound = 0 Then
                                    kfound = 1
                                    kmin = ie
                                    kmax = ie
                                ElseIf ie < kmin Then
                                    kmin = ie
                                ElseIf ie > kmax Then
                                    kmax = ie
                                End If
                            End If
                        Else
                            KdrawElem(ie) = 0
                            Exit For
                        End If
                    Else
                        KdrawElem(ie) = 0
                        Exit For
                    End If
                Next
            End If
        Next
        k1 = kmin
        k2 = kmax
        ' kmin stays at its default 0 when nothing was selected, so k1 = k2 = 0 and the earlier
        ' visibility is restored.
        If k1 = 0 Then
            For ie = 1 To Nelem
                KdrawElem(ie) = kdrawb(ie)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills KEorder with the visible elements in k1..k2, then reorders it with pairwise DistComp
    ''' tests. Whenever the element at slot i is nearer than a later element it crosses, the two
    ''' swap, so farther elements tend to come first and nearer ones are painted over them. Pairs
    ''' that do not cross keep their order. The pass makes about NEdraw squared / 2 DistComp calls.
    ''' </summary>
    Public Sub ElemSort(ByVal k1 As Integer, ByVal k2 As Integer)
        NEdraw = 0
        Dim ia, ib, ic, ie, i, j, n As Integer
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                NEdraw += 1
            End If
        Next
        ReDim KEorder(NEdraw)
        n = 0
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                n += 1
                KEorder(n) = ie
            End If
        Next
        For i = 1 To NEdraw - 1
            ia = KEorder(i)
            For j = i + 1 To NEdraw
                ib = KEorder(j)
                DistComp(ic, ia, ib)
                If ic = 0 Then
                    KEorder(i) = ib
                    KEorder(j) = ia
                    ia = ib
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Joins the first num messages with line breaks into one box. kind &gt; 0 appends one more
    ''' closing line, which DataCheck uses when it stops at ten.
    ''' </summary>
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByVal abuf() As String)
        Dim amsg As String
        Dim acr As String = vbCrLf
        amsg = ""
        Dim i As Integer
        For i = 1 To num
            amsg = amsg + abuf(i) + acr
        Next
        If kind > 0 Then
            amsg += "データチェックを打切りました！！"
        End If
        MsgBox(amsg, MsgBoxStyle.OkOnly, "データエラー")
    End Sub

    ''' <summary>
    ''' Returns fxx up to its last dot, so only the extension is cut. Without a dot, fxx is returned
    ''' whole.
    ''' </summary>
    Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
        Dim i As Integer = InStrRev(fxx, ".")
        If i > 0 Then
            fxb = Left(fxx, i - 1)
            Exit Sub
        End If
        fxb = fxx
    End Sub

    ''' <summary>
    ''' Resizes DataMat from nm1 to nm2 rows and keeps rows 1..nm1, so nm1 must not exceed nm2. The
    ''' copy is manual because ReDim Preserve can change only the last dimension.
    ''' </summary>
    Public Sub MDatSet2(ByVal nm1 As Integer, ByVal nm2 As Integer)
        Dim i, j As Integer
        Dim matb(nm1, Mprop) As Single
        For i = 1 To nm1
            For j = 1 To Mprop
                matb(i, j) = DataMat(i, j)
            Next
        Next
        ReDim DataMat(nm2, Mprop)
        For i = 1 To nm1
            For j = 1 To Mprop
                DataMat(i, j) = matb(i, j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies TransMat in place to points 1..nb: each point becomes the upper 3x3 block times (x,
    ''' y, z) plus column 4, a homogeneous transform with w = 1. vec keeps the original point, so
    ''' all three outputs use the values from before the transform.
    ''' </summary>
    Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
        Dim i, j, k As Integer
        Dim sum As Single
        Dim vec(3) As Single
        For i = 1 To nb
            vec(1) = xbuf(i)
            vec(2) = ybuf(i)
            vec(3) = zbuf(i)
            For k = 1 To 3
                sum = 0
                For j = 1 To 3
                    sum += TransMat(k, j) * vec(j)
                Next
                sum += TransMat(k, 4)
                Select Case k
                    Case 1
                        xbuf(i) = sum
                    Case 2
                        ybuf(i) = sum
                    Case 3
                        zbuf(i) = sum
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Converts both drag corners from pixels to world units in place, the inverse of XYCalc. A
    ''' second call would treat world values as pixels, so it runs once per drag. Pixel Y grows
    ''' downward, hence Yupper - ya. With XYscale 40, Cfix 1, Xlower 50 and XaxisMin 0, pixel 130
    ''' becomes 2.
    ''' </summary>
    Public Sub MouseCalc()
        Dim i As Integer
        Dim xa, xb, ya, yb As Single
        For i = 1 To 2
            xa = Xmouse(i)
            ya = Ymouse(i)
            If Cfix < 1 Then
                xb = (xa - Xlower) / XYscale + XaxisMin
                yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
            Else
                xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
                yb = (Yupper - ya) / XYscale + YaxisMin
            End If
            Xmouse(i) = xb
            Ymouse(i) = yb
        Next
    End Sub

    ''' <summary>
    ''' Same conversion for one point, returned through xb and yb.
    ''' </summary>
    Public Sub MouseCalcS(ByVal xa As Single, ByRef xb As Single, ByVal ya As Single, ByRef yb As Single)
        If Cfix < 1 Then
            xb = (xa - Xlower) / XYscale + XaxisMin
            yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
            Exit Sub
        End If
        xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
        yb = (Yupper - ya) / XYscale + YaxisMin
    End Sub

    ''' <summary>
    ''' Finds the end node of a visible element in k1..k2 nearest to (xb, yb) by squared distance in
    ''' xmb and ymb. kchk keeps shared nodes from being tested twice, and the first node wins a tie.
    ''' kp is 0 when nothing is visible.
    ''' </summary>
    Public Sub MousePointSearch(ByVal k1 As Integer, ByVal k2 As Integer, ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single, ByRef xmb() As Single, ByRef ymb() As Single)
        Dim np, ie, k As Integer
        Dim dy, dist, distmin As Single
        Dim kchk(Npoint) As Integer
        kp = 0
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    If kchk(np) = 0 Then
                        kchk(np) = 1
                        Dim dx As Single = xmb(np) - xb
                        dy = ymb(np) - yb
                        dist = dx * dx + dy * dy
                        If kp = 0 Or dist < distmin Then
                            kp = np
                            distmin = dist
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives each node 3 variables, or 6 when any element with KindElem &gt; 1 uses it, then
    ''' numbers the variables consecutively. Nodes with 3, 6 and 3 variables get LrD = 1, 4 and 10.
    ''' NvarPD and LrD must already hold Npoint + 1 slots.
    ''' </summary>
    Public Sub NvarPDSet()
        Dim i, nc, ip, k, np As Integer
        Dim nv As Integer
        For i = 1 To Npoint
            NvarPD(i) = 3
        Next
        For i = 1 To Nelem
            If KindElem(i) > 1 Then
                For k = 1 To 2
                    np = NNelem(i, k)
                    NvarPD(np) = 6
                Next
            End If
        Next
        nc = 0
        For ip = 1 To Npoint
            nv = NvarPD(ip)
            LrD(ip) = nc + 1
            For k = 1 To nv
                nc += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads three values, one per line, from a file in DirOpen. Val gives 0 for text that is not
    ''' numeric. Any exception, such as a missing file, is swallowed, and values not yet read keep
    ''' their current values.
    ''' </summary>
    Public Sub OptFileIn()
        Dim fname As String = DirOpen + "\Bars3Menu.tmp"
        Try
            Dim sr As New StreamReader(fname)
            KdataBackup = CInt(Val(sr.ReadLine()))
            Kscreen = CInt(Val(sr.ReadLine()))
            MultiColor = CInt(Val(sr.ReadLine()))
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the three values in the order OptFileIn reads them. Exceptions here reach the caller.
    ''' </summary>
    Public Sub OptFileOut()
        Dim fname As String = DirOpen + "\Bars3Menu.tmp"
        Dim sw As New StreamWriter(fname)
        sw.WriteLine(KdataBackup)
        sw.WriteLine(Kscreen)
        sw.WriteLine(MultiColor)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Resizes the node coordinate arrays from npb to np and keeps entries 1..npb, so npb must not
    ''' exceed np.
    ''' </summary>
    Public Sub PDatSet(ByVal npb As Integer, ByVal np As Integer)
        Dim i As Integer
        Dim xb(npb) As Single
        Dim yb(npb) As Single
        Dim zb(npb) As Single
        For i = 1 To npb
            xb(i) = Xdata(i)
            yb(i) = Ydata(i)
            zb(i) = Zdata(i)
        Next
        ReDim Xdata(np)
        ReDim Ydata(np)
        ReDim Zdata(np)
        For i = 1 To npb
            Xdata(i) = xb(i)
            Ydata(i) = yb(i)
            Zdata(i) = zb(i)
        Next
    End Sub

    ''' <summary>
    ''' Perspective projection: screen x = rlenscreen * xv / zv and screen y = rlenscreen * (yv -
    ''' Eyeh) / zv. With rlenscreen 100, xv 5 and zv 50, screen x is 10. kdone projects each shared
    ''' node once. Nodes used only by hidden elements keep their old screen values, and zv must not
    ''' be 0.
    ''' </summary>
    Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal rlenscreen As Single, ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, ByRef xsbuf() As Single, ByRef ysbuf() As Single)
        Dim np, ie, k As Integer
        Dim ratio As Single
        Dim kdone(Npoint) As Integer
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                For k = 1 To 2
                    np = NNelem(ie, k)
                    If kdone(np) = 0 Then
                        ratio = rlenscreen / zvbuf(np)
                        xsbuf(np) = ratio * xvbuf(np)
                        ysbuf(np) = ratio * (yvbuf(np) - Eyeh)
                        kdone(np) = 1
                    End If
                Next
            End If
        Next
    End Sub

    Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)
        ' CInt rounds both differences to whole numbers before the sign tests, and idx = 0 is
        ' treated as a move to the left.
        Dim idx As Integer = CInt(Xmouse(2) - Xmouse(1))
        Dim idy As Integer = CInt(Ymouse(2) - Ymouse(1))
        Dim isign As Integer
        Dim dist As Single
        Select Case kind
            ' Each kind accepts two opposite diagonals: kind 1 gives -1 for idx > 0 with idy >= 0
            ' and +1 for the reverse. Kind 2 gives -1 for idx > 0 with idy < 0 and +1 for the
            ' reverse. Kinds 3 and 4 flip the signs of kinds 1 and 2. Any other direction or kind
            ' leaves isign at 0, so theta = 0.
            Case 1
                If idx > 0 Then
                    If idy >= 0 Then
                        isign = -1
                    Else
                        kind = 0
                    End If
                ElseIf idy >= 0 Then
                    kind = 0
                Else
                    isign = 1
                End If
            Case 2
                If idx > 0 Then
                    If idy >= 0 Then
                        kind = 0
                    Else
                        isign = -1
                    End If
                ElseIf idy >= 0 Then
                    isign = 1
                Else
                    kind = 0
                End If
            Case 3
                If idx > 0 Then
                    If idy >= 0 Then
                        isign = 1
                    Else
                        kind = 0
                    End If
                ElseIf idy >= 0 Then
                    kind = 0
                Else
                    isign = -1
                End If
            Case 4
                If idx > 0 Then
                    If idy >= 0 Then
                        kind = 0
                    Else
                        isign = 1
                    End If
                ElseIf idy >= 0 Then
                    isign = -1
                Else
                    kind = 0
                End If
        End Select
        ' The angle grows with drag length: 3 per 50 units, so a drag of 50 gives a magnitude of
        ' 3.
        dist = Math.Sqrt(idx * idx + idy * idy)
        theta = isign * 3.0 * dist / 50.0
    End Sub

    ''' <summary>
    ''' Chooses a rounding power for a step zb in the same way as AxisValueTreat. kind 0 with nb
    ''' divisions by 10 until zb rounds below 10, or kind 1 with nb multiplications by 10 until it
    ''' rounds above 0. zb = 250 gives kind 0, nb = 2, and zb = 0.003 gives kind 1, nb = 3. The
    ''' kind-1 loop needs zb &gt; 0 to finish.
    ''' </summary>
    Public Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)
        Dim zc As Single = zb
        nb = 0
        If CInt(Int(zc)) > 0 Then
            kind = 0
            Do While CInt(zc) >= 10
                nb += 1
                zc = zc * 0.1
            Loop
        Else
            kind = 1
            Do While CInt(zc) <= 0
                nb += 1
                zc *= 10
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Rounds zb to a multiple of 10^nb for kind 0, or of 10^-nb for kind 1, and CInt sends halves
    ''' to the even neighbour. For kind 0 with nb = 2, 1234.5 becomes 1200; for kind 1 with nb = 2,
    ''' 0.1234 becomes 0.12. A scaled value outside the Integer range makes CInt throw
    ''' OverflowException.
    ''' </summary>
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)
        Dim iz As Integer
        If kind = 0 Then
            iz = CInt(CSng(zb * 10 ^ (-nb)))
            zb = iz * 10 ^ nb
            Exit Sub
        End If
        iz = CInt(CSng(zb * 10 ^ nb))
        zb = iz * 10 ^ (-nb)
    End Sub

    ''' <summary>
    ''' For springs with a second node, only the first-direction Cspring and Fspring values are
    ''' kept, and directions 2 and 3 are set to 0.
    ''' </summary>
    Public Sub SpringCheck2()
        Dim i, j As Integer
        For i = 1 To Nspring
            If KPspring(i, 2) > 0 Then
                For j = 2 To 3
                    Cspring(i, j) = 0
                    Fspring(i, j) = 0
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads two lines from a file in DirOpen into Fm and Fy. Any exception leaves values not yet
    ''' read unchanged.
    ''' </summary>
    Public Sub TmpFileIn()
        Dim fname As String = DirOpen + "\Bars3D.tmp"
        Try
            Dim sr As New StreamReader(fname)
            Fm = sr.ReadLine()
            Fy = sr.ReadLine()
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub TmpFileOut()
        Dim fname As String = DirOpen + "\Bars3D.tmp"
        Dim sw As New StreamWriter(fname)
        sw.WriteLine(Fm)
        sw.WriteLine(Fy)
        sw.Close()
    End Sub

    ''' <summary>
    ''' With ktim &lt;= 0, stores the current time in Timst. With ktim &gt; 0, formats the whole
    ''' seconds since then into timn as hours, minutes and seconds, with Str's leading spaces: 3725
    ''' s gives " 1h 2min 5s".
    ''' </summary>
    Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)
        Dim tnow As Date = Now
        If ktim > 0 Then
            Dim th, tm As Single
            Dim ts As Single = DateDiff(DateInterval.Second, Timst, tnow)
            th = Int(ts / 3600)
            ts -= th * 3600
            tm = Int(ts / 60)
            ts = Int(ts - tm * 60)
            timn = Str(th) + "h" + Str(tm) + "min" + Str(ts) + "s"
            Exit Sub
        End If
        Timst = tnow
    End Sub

    ''' <summary>
    ''' Replaces tr2buf with tr2buf times tr1buf, both 4x4 and 1-based. Under ModelTrans's
    ''' column-vector use, tr1buf then acts on a point before the old tr2buf. The copy in tb lets
    ''' the product go back into tr2buf while its old values are still being read.
    ''' </summary>
    Public Sub TmatMulti(ByRef tr1buf(,) As Single, ByRef tr2buf(,) As Single)
        Dim i, j, k As Integer
        Dim sum As Single
        Dim tb(4, 4) As Single
        For i = 1 To 4
            For j = 1 To 4
                tb(i, j) = tr2buf(i, j)
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                sum = 0
                For k = 1 To 4
                    sum += tb(i, k) * tr1buf(k, j)
                Next
                tr2buf(i, j) = sum
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds TransMat = T * Rx * Ry * Rz from the translation (xs, ys, zs) and angles xr, yr and
    ''' zr in degrees; cs first holds the degree-to-radian factor. Because ModelTrans multiplies
    ''' column vectors, a point turns about Z first, then Y, then X, and is translated last. The
    ''' ReDim clears TransMat before it is filled.
    ''' </summary>
    Public Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single, ByVal zs As Single, ByVal xr As Single, ByVal yr As Single, ByVal zr As Single)
        Dim i, j, k As Integer
        Dim cs, sn, rx, ry, rz As Single
        Dim tm(4, 4) As Single
        Dim tx(4, 4) As Single
        Dim ty(4, 4) As Single
        Dim tz(4, 4) As Single
        ReDim TransMat(4, 4)
        cs = 0.017453294
        rx = xr * cs
        ry = yr * cs
        rz = zr * cs
        For i = 1 To 4
            tm(i, i) = 1
        Next
        ' Column 4 of the identity carries the translation.
        tm(1, 4) = xs
        tm(2, 4) = ys
        tm(3, 4) = zs
        cs = Math.Cos(rx)
        sn = Math.Sin(rx)
        tx(1, 1) = 1
        tx(2, 2) = cs
        tx(2, 3) = -sn
        tx(3, 2) = sn
        tx(3, 3) = cs
        tx(4, 4) = 1
        cs = Math.Cos(ry)
        sn = Math.Sin(ry)
        ty(1, 1) = cs
        ty(1, 3) = sn
        ty(2, 2) = 1
        ty(3, 1) = -sn
        ty(3, 3) = cs
        ty(4, 4) = 1
        cs = Math.Cos(rz)
        sn = Math.Sin(rz)
        tz(1, 1) = cs
        tz(1, 2) = -sn
        tz(2, 1) = sn
        tz(2, 2) = cs
        tz(3, 3) = 1
        tz(4, 4) = 1
        ' Builds the product in three steps that alternate between TransMat and tm, reusing cs as
        ' the running sum.
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tx(k, j)
                Next
                TransMat(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += TransMat(i, k) * ty(k, j)
                Next
                tm(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tz(k, j)
                Next
                TransMat(i, j) = cs
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same rotation product as TmatrixCalA without the translation, written into trbuf, which must
    ''' allow indices 1 to 4: trbuf = Rx * Ry * Rz for angles in degrees.
    ''' </summary>
    Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim i, j, k As Integer
        Dim cs, sn, rx, ry, rz As Single
        Dim tm(4, 4) As Single
        Dim tx(4, 4) As Single
        Dim ty(4, 4) As Single
        Dim tz(4, 4) As Single
        cs = 0.017453294
        rx = xr * cs
        ry = yr * cs
        rz = zr * cs
        For i = 1 To 4
            tm(i, i) = 1
        Next
        cs = Math.Cos(rx)
        sn = Math.Sin(rx)
        tx(1, 1) = 1
        tx(2, 2) = cs
        tx(2, 3) = -sn
        tx(3, 2) = sn
        tx(3, 3) = cs
        tx(4, 4) = 1
        cs = Math.Cos(ry)
        sn = Math.Sin(ry)
        ty(1, 1) = cs
        ty(1, 3) = sn
        ty(2, 2) = 1
        ty(3, 1) = -sn
        ty(3, 3) = cs
        ty(4, 4) = 1
        cs = Math.Cos(rz)
        sn = Math.Sin(rz)
        tz(1, 1) = cs
        tz(1, 2) = -sn
        tz(2, 1) = sn
        tz(2, 2) = cs
        tz(3, 3) = 1
        tz(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tx(k, j)
                Next
                trbuf(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += trbuf(i, k) * ty(k, j)
                Next
                tm(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tz(k, j)
                Next
                trbuf(i, j) = cs
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same factor order as TmatrixCalD, but every sine has the opposite sign, so each factor is
    ''' the rotation by the negated angle: trbuf = Rx(-xr) * Ry(-yr) * Rz(-zr). The order stays X,
    ''' Y, Z, so this equals the inverse of TmatrixCalD's result only when at most one angle is
    ''' nonzero.
    ''' </summary>
    Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim i, j, k As Integer
        Dim cs, sn, rx, ry, rz As Single
        Dim tm(4, 4) As Single
        Dim tx(4, 4) As Single
        Dim ty(4, 4) As Single
        Dim tz(4, 4) As Single
        cs = 0.017453294
        rx = xr * cs
        ry = yr * cs
        rz = zr * cs
        For i = 1 To 4
            tm(i, i) = 1
        Next
        cs = Math.Cos(rx)
        sn = Math.Sin(rx)
        tx(1, 1) = 1
        tx(2, 2) = cs
        tx(2, 3) = sn
        tx(3, 2) = -sn
        tx(3, 3) = cs
        tx(4, 4) = 1
        cs = Math.Cos(ry)
        sn = Math.Sin(ry)
        ty(1, 1) = cs
        ty(1, 3) = -sn
        ty(2, 2) = 1
        ty(3, 1) = sn
        ty(3, 3) = cs
        ty(4, 4) = 1
        cs = Math.Cos(rz)
        sn = Math.Sin(rz)
        tz(1, 1) = cs
        tz(1, 2) = sn
        tz(2, 1) = -sn
        tz(2, 2) = cs
        tz(3, 3) = 1
        tz(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tx(k, j)
                Next
                trbuf(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += trbuf(i, k) * ty(k, j)
                Next
                tm(i, j) = cs
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tm(i, k) * tz(k, j)
                Next
                trbuf(i, j) = cs
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds TransMat = Rz * Ry * Rx from angles already in radians, so a vector turns about X
    ''' first, then Y, then Z. This is the opposite order to TmatrixCalA. VCosCalc reads the result.
    ''' </summary>
    Public Sub TMatrixCos(ByVal thetax As Single, ByVal thetay As Single, ByVal thetaz As Single)
        Dim i, j, k As Integer
        Dim cs, sn As Single
        Dim tyx(4, 4) As Single
        Dim tz(4, 4) As Single
        Dim ty(4, 4) As Single
        Dim tx(4, 4) As Single
        ReDim TransMat(4, 4)
        cs = Math.Cos(thetax)
        sn = Math.Sin(thetax)
        tx(1, 1) = 1
        tx(2, 2) = cs
        tx(2, 3) = -sn
        tx(3, 2) = sn
        tx(3, 3) = cs
        tx(4, 4) = 1
        cs = Math.Cos(thetay)
        sn = Math.Sin(thetay)
        ty(1, 1) = cs
        ty(1, 3) = sn
        ty(2, 2) = 1
        ty(3, 1) = -sn
        ty(3, 3) = cs
        ty(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += ty(i, k) * tx(k, j)
                Next
                tyx(i, j) = cs
            Next
        Next
        cs = Math.Cos(thetaz)
        sn = Math.Sin(thetaz)
        tz(1, 1) = cs
        tz(1, 2) = -sn
        tz(2, 1) = sn
        tz(2, 2) = cs
        tz(3, 3) = 1
        tz(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                cs = 0
                For k = 1 To 4
                    cs += tz(i, k) * tyx(k, j)
                Next
                TransMat(i, j) = cs
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maintains the recent-files list. UFileA(0) holds the file to add; slots 1 to 6 hold the
    ''' list, newest first. If the file already sits in slots 1 to 6, the entries above it move down
    ''' one and cover the old copy. Otherwise everything moves down and slot 6 drops out. Either way
    ''' the new file ends up in slot 1, and then the list is saved.
    ''' </summary>
    Public Sub UFileAddA()
        Dim i As Integer
        Dim kfound As Integer = 0
        For i = 1 To 6
            If UFileA(i) = UFileA(0) Then
                ' Moving slots 0..i-1 down one place puts UFileA(0) in slot 1 and covers the old
                ' copy at slot i. A list A, B, C with B added again becomes B, A, C.
                For j As Integer = i - 1 To 0 Step -1
                    UFileA(j + 1) = UFileA(j)
                Next
                kfound = 1
                Exit For
            End If
        Next
        If kfound = 0 Then
            For i = 5 To 0 Step -1
                UFileA(i + 1) = UFileA(i)
            Next
        End If
        UseFileAOut()
    End Sub

    ''' <summary>
    ''' Fills UFileA from slot 1 with one line per slot until end of file, and slots beyond the
    ''' lines read keep their old values. A seventh line would index past slot 6, and the empty
    ''' Catch swallows that exception, so the first six are kept.
    ''' </summary>
    Public Sub UseFileAIn()
        Dim fname As String = DirOpen + "\Bars3UFileA.tmp"
        Try
            Dim i As Integer
            Dim sr As New StreamReader(fname)
            i = 0
            Do While sr.Peek() <> -1
                i += 1
                UFileA(i) = sr.ReadLine()
            Loop
            sr.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' VB's = treats Nothing as "", so the loop stops at the first empty or Nothing slot and writes
    ''' no blank lines.
    ''' </summary>
    Public Sub UseFileAOut()
        Dim fname As String = DirOpen + "\Bars3UFileA.tmp"
        Dim i As Integer
        Dim sw As New StreamWriter(fname)
        For i = 1 To 6
            If UFileA(i) = "" Then
                Exit For
            End If
            sw.WriteLine(UFileA(i))
        Next
        sw.Close()
    End Sub

    ''' <summary>
    ''' For each element, rotates the unit vector (0, 0, 1) by TMatrixCos built from the element's
    ''' direction and its angle AngleYBar, and stores the result in CosYBar(ie, 1..3). The rotation
    ''' has no translation, so multiplying by (0, 0, 1, 1) picks TransMat's third column. At the
    ''' first element whose two ends coincide it shows a message, sets kh = 1 and stops, leaving
    ''' later rows unchanged.
    ''' </summary>
    Public Sub VCosCalc(ByRef kh As Integer)
        Dim ia, kver, ie, k, n1, n2 As Integer
        Dim dr, hsum, halfpi, rxy, thx, thy, thz As Single
        Dim vec(3) As Single
        Dim vb(4) As Single
        halfpi = 1.570796
        dr = 0.017453294
        kh = 0
        For ie = 1 To Nelem
            n1 = NNelem(ie, 1)
            n2 = NNelem(ie, 2)
            vec(1) = Xdata(n2) - Xdata(n1)
            vec(2) = Ydata(n2) - Ydata(n1)
            vec(3) = Zdata(n2) - Zdata(n1)
            If vec(1) = 0 And vec(2) = 0 And vec(3) = 0 Then
                kh = 1
                MsgBox("要素" + Str(ie) + "の両端節点が重なっています！", MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
            ' AngleYBar is in degrees and is converted with its sign reversed; the sign flips back
            ' if the element direction is reversed below.
            thx = -AngleYBar(ie) * dr
            ' The direction is flipped to point upward, vec(3) >= 0, before the angles are found.
            If vec(3) < 0 Then
                thx = -thx
                For k = 1 To 3
                    vec(k) = -vec(k)
                Next
            End If
            kver = 0
            ' A horizontal element has thy = 0. A vertical element has no azimuth, so it gets thy
            ' = pi / 2 and thz = 0, and kver skips the azimuth step.
            If vec(3) = 0 Then
                thy = 0
            ElseIf vec(1) = 0 And vec(2) = 0 Then
                thy = halfpi
                kver = 1
                thz = 0
            Else
                hsum = 0
                For k = 1 To 2
                    hsum += vec(k) * vec(k)
                Next
                rxy = Math.Sqrt(hsum)
                ' Elevation comes from the horizontal length rxy: vec = (3, 4, 5) gives rxy = 5
                ' and thy = -atan(1) = -pi / 4.
                thy = -Math.Atan(vec(3) / rxy)
            End If
            ' Azimuth of vec in the XY plane over all quadrants. Atan covers only (-pi/2, pi/2),
            ' so Pai is added when vec(1) < 0: (-1, 1) gives -pi/4 + pi = 3pi/4.
            If kver = 0 Then
                If vec(1) = 0 Then
                    If vec(2) > 0 Then
                        thz = halfpi
                    Else
                        thz = -halfpi
                    End If
                ElseIf vec(2) = 0 Then
                    If vec(1) > 0 Then
                        thz = 0
                    Else
                        thz = Pai
                    End If
                Else
                    thz = Math.Atan(vec(2) / vec(1))
                    If vec(1) < 0 Then
                        thz += Pai
                    End If
                End If
            End If
            TMatrixCos(thx, thy, thz)
            vb(1) = 0
            vb(2) = 0
            vb(3) = 1
            vb(4) = 1
            For ia = 1 To 3
                hsum = 0
                For k = 1 To 4
                    hsum += TransMat(ia, k) * vb(k)
                Next
                CosYBar(ie, ia) = hsum
            Next
        Next
    End Sub

    ''' <summary>
    ''' Converts a world point to pixels in place, the inverse of MouseCalcS: x = (xb - XaxisMin) *
    ''' XYscale + Xlower and y = Yupper - (yb - YaxisMin) * XYscale. Cfix multiplies the Y term when
    ''' below 1 and otherwise divides the X term. With XYscale 40, Cfix 1, Xlower 50 and XaxisMin 0,
    ''' xb = 2 gives 130.
    ''' </summary>
    Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)
        Dim dx As Single = xb - XaxisMin
        Dim dy As Single = yb - YaxisMin
        If Cfix < 1 Then
            xb = dx * XYscale + Xlower
            yb = Yupper - dy * XYscale * Cfix
            Exit Sub
        End If
        xb = dx * XYscale / Cfix + Xlower
        yb = Yupper - dy * XYscale
    End Sub
End Module
