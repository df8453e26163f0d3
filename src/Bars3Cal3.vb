''' <summary>
''' Runs a static analysis of a three-dimensional bar structure when the form loads, and writes
''' displacements, member forces, stresses and reactions to a result file. Ntype 1 gives three
''' unknowns per node, Ntype 2 gives six, and Ntype 3 mixes nodes of either count. Nodes are
''' renumbered by a coordinate sort to narrow the band, and the upper triangle of the stiffness is
''' kept in the skyline array Tk, addressed through Idiag. Each pass assembles loads and element and
''' spring stiffness, imposes restraints, factors Tk as LDLᵀ and solves into Tf. When NKmax is above
''' 1, passes repeat on moved geometry until the change ratio falls below EpsCalc.
''' </summary>
Public Class Bars3Cal3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Result file writer, opened by ResFile1U and closed at the end of Bars3Cal3_Load. Every
    ''' report method between those two writes through it, so none of them may run before ResFile1U.
    ''' </summary>
    Private SwK As IO.StreamWriter
    ''' <summary>
    ''' Count of entries in the skyline array Tk, found by the first pass of InitialSet2 and used to
    ''' size and clear Tk. It equals Idiag(Nall) after the second pass, because both passes count
    ''' the same column heights.
    ''' </summary>
    Private NumEff As Integer
    ''' <summary>
    ''' Fw1 and Fw2 are the start and end of the progress scale, set to 0 and 100 at load. A done
    ''' fraction u maps to the bar value 100·((1 − u)·Fw1 + u·Fw2)/Fw2, which is 100·u with those
    ''' values.
    ''' </summary>
    Private Fw1 As Single
    Private Fw2 As Single
    ''' <summary>
    ''' Blend fraction, set to 0.001 at load. For members with KindElem above 2, CoeffMatrix2,
    ''' HLoadSet2 and WeightLoad2 weight the one-end-pinned terms by 1 − Crate and the
    ''' both-ends-rigid terms by Crate.
    ''' </summary>
    Private Crate As Single
    ''' <summary>
    ''' Skyline index: Idiag(i) is the place in Tk of the diagonal of equation i. Column i of the
    ''' upper triangle fills Tk(Idiag(i−1)+1) to Tk(Idiag(i)) and ends at the diagonal. Entry (r, c)
    ''' with r ≤ c therefore sits at Idiag(c) − c + r and exists only when that place is above
    ''' Idiag(c−1). Idiag(0) stays 0.
    ''' </summary>
    Private Idiag() As Integer
    ''' <summary>
    ''' Element and node numbers where the largest and smallest value of each result item was found,
    ''' paired with Zfmax and Zfmin. FMaxMin fills them for stresses and forces. ResFile3 first
    ''' reallocates KPfmax and Zfmax to hold the displacement maxima.
    ''' </summary>
    Private KEfmax() As Integer
    Private KEfmin() As Integer
    Private KPfmax() As Integer
    Private KPfmin() As Integer
    ''' <summary>
    ''' Mixed model only: Lr(n) is the first equation number of original node n. InitialSet1 builds
    ''' it by walking the nodes in renumbered order and adding up their unknown counts.
    ''' </summary>
    Private Lr() As Integer
    ''' <summary>
    ''' Unknowns per node, 3 or 6, indexed by renumbered position, so for original node n it is read
    ''' as NvarP(Kcomp(n)).
    ''' </summary>
    Private NvarP() As Integer
    ''' <summary>
    ''' End forces and moments from member loads and self weight, indexed by member and by end 1 or
    ''' 2. The load routines add to them, ForceCalc adds them to the end forces from deformation,
    ''' and Bars3Cal3_Load clears them before each new pass.
    ''' </summary>
    Private BarForce(,) As Double
    Private BarYShear(,) As Double
    Private BarZShear(,) As Double
    Private BarYMoment(,) As Double
    Private BarZMoment(,) As Double
    ''' <summary>
    ''' Unit vectors of each member's local x axis (from end 1 toward end 2) and local z axis.
    ''' CosCalc computes the z axis as x × CosYBar.
    ''' </summary>
    Private CosXBar(,) As Double
    Private CosZBar(,) As Double
    ''' <summary>
    ''' Local end forces of the member being processed in ForceCalc: first stiffness times
    ''' displacement, then with the fixed-end values added.
    ''' </summary>
    Private EForce() As Double
    ''' <summary>
    ''' Global displacements at the member's equations, gathered from Tf by ElemMatrix when istage
    ''' is above 0. Slots beyond a three-unknown node's count hold 0.
    ''' </summary>
    Private Efb() As Double
    ''' <summary>
    ''' Element stiffness. The local terms are written first; when istage is 0 they are replaced by
    ''' the global matrix Transᵀ·Ek·Trans, which Store adds into Tk.
    ''' </summary>
    Private Ek(,) As Double
    ''' <summary>
    ''' Product of the local stiffness and Trans. ForceCalc multiplies it by Efb to get local end
    ''' forces directly from global displacements.
    ''' </summary>
    Private Ekb(,) As Double
    Private Eu() As Double
    ''' <summary>
    ''' Per restrained node and direction: holds the right-hand side captured before RestCond runs,
    ''' which ForceCalc2 later turns into the reaction. Only restrained directions are set, so the
    ''' others stay 0.
    ''' </summary>
    Private Fdirect(,) As Double
    Private RlenBar() As Double
    ''' <summary>
    ''' Right-hand side vector. Loads are placed or added here, and RestCond writes prescribed
    ''' values into it. Solver2 overwrites it with displacements, and ForceCalc2 finally overwrites
    ''' it with nodal forces.
    ''' </summary>
    Private Tf() As Double
    ''' <summary>
    ''' Displacements from the previous pass, used by CosCalc and VCosCalc2 to move member ends.
    ''' With KindDPL 2 it starts at the prescribed displacements.
    ''' </summary>
    Private Tfx() As Double
    ''' <summary>
    ''' Displacements from two passes back, used by RelaxCalc. It is allocated only when KindDPL is
    ''' 2.
    ''' </summary>
    Private Tfxx() As Double
    ''' <summary>
    ''' Upper triangle of the global stiffness in skyline order (see Idiag). Store adds to it,
    ''' SpringSet and RestCond change it, and Solver1 overwrites it with the factors D and U.
    ''' </summary>
    Private Tk() As Double
    ''' <summary>
    ''' Block-diagonal rotation whose 3 × 3 blocks have the member's local x, y and z axes as rows,
    ''' so Trans times a global vector gives local components.
    ''' </summary>
    Private Trans(,) As Double
    Private Zfmax() As Single
    Private Zfmin() As Single

#Region "ユーザー定義のメソッド"

    ''' <summary>
    ''' Band width in equations for Ntype 1 and 2. nb is the largest gap between renumbered node
    ''' numbers joined by a member or by a spring with two nodes, and mb = Ndim·(nb + 1).
    ''' </summary>
    Private Sub BandWidth2(ByRef mb As Integer, ByVal kcbuf() As Integer)
        '　計算点通し番号による非ゼロのバンド幅を求める
        '　　called by PnumImproveNew
        Dim ie As Integer
        Dim ic As Integer
        Dim k1 As Integer
        Dim k2 As Integer
        Dim kc1 As Integer
        Dim kc2 As Integer
        Dim krest As Integer
        Dim nb As Integer

        nb = 0
        For ie = 1 To Nelem
            k1 = NNelem(ie, 1)
            k2 = NNelem(ie, 2)
            kc1 = kcbuf(k1)
            kc2 = kcbuf(k2)
            krest = System.Math.Abs(kc1 - kc2)
            If krest > nb Then
                nb = krest
            End If
        Next ie

        If Nspring > 0 Then
            For ic = 1 To Nspring
                k1 = KPspring(ic, 1)
                k2 = KPspring(ic, 2)
                ' A spring whose second node is 0 touches only one node, so it adds nothing to the
                ' band.
                If k2 > 0 Then
                    kc1 = kcbuf(k1)
                    kc2 = kcbuf(k2)
                    krest = System.Math.Abs(kc1 - kc2)
                    If krest > nb Then
                        nb = krest
                    End If
                End If
            Next ic
        End If

        ' With renumbered ends 4 and 7 the gap is 3, so for Ndim 6 the band is 6·4 = 24 equations:
        ' the diagonal plus every unknown up to the farthest coupled node.
        mb = Ndim * (nb + 1)
    End Sub

    ''' <summary>
    ''' Band width for the mixed model, where nodes have 3 or 6 unknowns. For each member or
    ''' two-node spring it sums nvarb over all renumbered positions from the lower end to the higher
    ''' end.
    ''' </summary>
    Private Sub BandWidth3(ByRef mb As Integer, ByVal kcbuf() As Integer, ByVal nvarb() As Integer)
        '　変数の順による非ゼロのバンド幅を求める
        '　　called by PnumImproveNew
        Dim ie As Integer
        Dim ic As Integer
        Dim kc1 As Integer
        Dim kc2 As Integer
        Dim kn1 As Integer
        Dim kn2 As Integer
        Dim i As Integer
        Dim krest As Integer
        Dim k1 As Integer
        Dim k2 As Integer
        Dim nb As Integer

        nb = 0
        For ie = 1 To Nelem
            k1 = NNelem(ie, 1)
            k2 = NNelem(ie, 2)
            kn1 = kcbuf(k1)
            kn2 = kcbuf(k2)
            ' Orders the two positions so the sum below runs upward; ic serves only as a swap
            ' buffer here.
            If kn1 > kn2 Then
                ic = kn1
                kn1 = kn2
                kn2 = ic
            End If
            krest = 0
            ' The range is inclusive, so positions 2, 3, 4 with 3, 6, 3 unknowns give 12. Both end
            ' nodes are already counted, which is why mb takes nb without adding one.
            For i = kn1 To kn2
                krest = krest + nvarb(i)
            Next i
            If krest > nb Then
                nb = krest
            End If
        Next ie

        If Nspring > 0 Then
            For ic = 1 To Nspring
                kc1 = KPspring(ic, 1)
                kc2 = KPspring(ic, 2)
                If kc2 > 0 Then
                    kn1 = kcbuf(kc1)
                    kn2 = kcbuf(kc2)
                    If kn1 > kn2 Then
                        ie = kn1
                        kn1 = kn2
                        kn2 = ie
                    End If
                    krest = 0
                    For i = kn1 To kn2
                        krest = krest + nvarb(i)
                    Next i
                    If krest > nb Then
                        nb = krest
                    End If
                End If
            Next ic
        End If

        mb = nb
    End Sub

    ''' <summary>
    ''' Builds the member stiffness for Ntype 1 (axial only) and Ntype 2 (full frame) from the
    ''' material row and RlenBar, then rotates it with Trans. Only non-zero terms are written, so Ek
    ''' and Trans must be zeroed and Trans filled first, as ElemMatrix does.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal istage As Integer, ByVal ie As Integer)
        '   called by ElemMatrix
        Dim coee, coee1, coee2, coee3 As Double, amm As Double
        Dim dl2, dl3 As Double, eg, axle As Double, xll As Double
        Dim dl As Double, ai, ei As Double, ey, ez As Double
        Dim ay, ip, ga As Double
        Dim nmat As Integer
        Dim i, j, k As Integer

        nmat = NumMat(ie)
        ' The formulas take material column 1 as Young's modulus and column 4 as the area. Column
        ' 5 enters the bending terms of the local z displacements (unknowns 3, 5, 9, 11), column 6
        ' those of the local y displacements (2, 6, 8, 12), and column 7 the torsion.
        eg = DataMat(nmat, 1)
        amm = DataMat(nmat, 2)
        ay = DataMat(nmat, 4)
        ai = DataMat(nmat, 5)
        ip = DataMat(nmat, 6)
        axle = DataMat(nmat, 7)

        ' coee is E/(2·(1 + ν)), the shear modulus formula with column 2 as ν. ga = coee·J/L is
        ' then the torsion stiffness.
        coee = eg / (2.0# * (1.0# + amm))
        xll = RlenBar(ie)
        dl2 = xll * xll
        dl3 = xll * dl2
        ei = eg * ay / xll
        coee1 = 12.0# * eg * ip / dl3
        coee2 = 6.0# * eg * ip / dl2
        ey = 12.0# * eg * ai / dl3
        ez = 6.0# * eg * ai / dl2
        ga = coee * axle / xll
        dl = 4.0# * eg * ai / xll
        ' xll is reused: once the length-based terms above are done, it becomes 4·E·I/L for the
        ' local y bending. Any new term needing the length must therefore be computed before this
        ' line.
        xll = 4.0# * eg * ip / xll

        Select Case Ntype
            ' Truss member: local unknowns 1–3 belong to end 1 and 4–6 to end 2, with stiffness
            ' only along the axis.
            Case 1
                Ek(1, 1) = ei
                Ek(1, 4) = -ei
                Ek(4, 1) = -ei
                Ek(4, 4) = ei
            ' Frame member: unknowns 1–6 are end 1 (three translations, then three rotations) and
            ' 7–12 are end 2. Example with E·A/L = 100: Ek(1,1) = Ek(7,7) = 100 and Ek(1,7) =
            ' −100.
            Case 2
                Ek(1, 1) = ei
                Ek(1, 7) = -ei
                Ek(7, 1) = -ei
                Ek(2, 2) = coee1
                Ek(2, 6) = coee2
                Ek(6, 2) = coee2
                Ek(2, 8) = -coee1
                Ek(8, 2) = -coee1
                Ek(2, 12) = coee2
                Ek(12, 2) = coee2
                Ek(3, 3) = ey
                Ek(3, 5) = -ez
                Ek(5, 3) = -ez
                Ek(3, 9) = -ey
                Ek(9, 3) = -ey
                Ek(3, 11) = -ez
                Ek(11, 3) = -ez
                Ek(4, 4) = ga
                Ek(4, 10) = -ga
                Ek(10, 4) = -ga
                Ek(5, 5) = dl
                Ek(5, 9) = ez
                Ek(9, 5) = ez
                Ek(5, 11) = dl / 2.0#
                Ek(11, 5) = dl / 2.0#
                Ek(6, 6) = xll
                Ek(6, 8) = -coee2
                Ek(8, 6) = -coee2
                Ek(6, 12) = xll / 2.0#
                Ek(12, 6) = xll / 2.0#
                Ek(7, 7) = ei
                Ek(8, 8) = coee1
                Ek(8, 12) = -coee2
                Ek(12, 8) = -coee2
                Ek(9, 9) = ey
                Ek(9, 11) = ez
                Ek(11, 9) = ez
                Ek(10, 10) = ga
                Ek(11, 11) = dl
                Ek(12, 12) = xll
        End Select

        ' Ekb = Ek·Trans, so Ekb times global displacements gives local end forces; ForceCalc
        ' relies on Ekb after a call with istage 1.
        For j = 1 To Nvar
            For k = 1 To Nvar
                coee3 = 0.0#
                For i = 1 To Nvar
                    coee3 = coee3 + Ek(j, i) * Trans(i, k)
                Next i
                Ekb(j, k) = coee3
            Next k
        Next j

        ' Only the assembly pass (istage 0) completes Transᵀ·Ekb. With istage above 0 Ek stays
        ' local, and only Ekb matters to the caller.
        If istage = 0 Then
            For j = 1 To Nvar
                For k = 1 To Nvar
                    coee3 = 0.0#
                    For i = 1 To Nvar
                        coee3 = coee3 + Trans(i, j) * Ekb(i, k)
                    Next i
                    Ek(j, k) = coee3
                Next k
            Next j
        End If
    End Sub

    ''' <summary>
    ''' Mixed-model member stiffness chosen by KindElem: 1 axial only, 2 both ends rigid, 3 rigid at
    ''' end 2 only, 4 rigid at end 1 only. Kinds 3 and 4 mix their one-end-pinned terms with a Crate
    ''' share of the fully rigid terms. The result is then rotated as in CoeffMatrix.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal istage As Integer, ByVal ie As Integer)
        '   called by ElemMatrix
        Dim coeff, coeff1, coeff2, coeff3 As Double, amm As Double
        Dim dl2, dl3 As Double, eg, axle As Double, xll As Double
        Dim dl As Double, ai, ei As Double, ey, ez As Double
        Dim ay, ip, ga, ep As Double
        Dim kind, nmat As Integer
        Dim cra1 As Single
        Dim i, j, k As Integer

        cra1 = CSng(1.0# - Crate)
        kind = KindElem(ie)
        nmat = NumMat(ie)
        eg = DataMat(nmat, 1)
        amm = DataMat(nmat, 2)
        ay = DataMat(nmat, 4)
        ai = DataMat(nmat, 5)
        ip = DataMat(nmat, 6)
        axle = DataMat(nmat, 7)

        coeff = eg / (2.0# * (1.0# + amm))
        xll = RlenBar(ie)
        dl2 = xll * xll
        dl3 = xll * dl2
        ei = eg * ay / xll
        ga = coeff * axle / xll
        ' Kinds 3 and 4 start from the one-end-pinned bending stiffness, with factors 3·E·I/L³,
        ' 3·E·I/L² and 3·E·I/L in place of the rigid factors 12, 6 and 4.
        If kind = 2 Then
            coeff1 = 12.0# * eg * ip / dl3
            coeff2 = 6.0# * eg * ip / dl2
            ey = 12.0# * eg * ai / dl3
            ez = 6.0# * eg * ai / dl2
            dl = 4.0# * eg * ai / xll
            ep = 4.0# * eg * ip / xll
        Else
            coeff1 = 3.0# * eg * ip / dl3
            coeff2 = 3.0# * eg * ip / dl2
            ey = 3.0# * eg * ai / dl3
            ez = 3.0# * eg * ai / dl2
            dl = 3.0# * eg * ai / xll
            ep = 3.0# * eg * ip / xll
        End If
        ' Axial terms are the same for every kind, so a kind 1 member gets only these four
        ' entries.
        Ek(1, 1) = ei
        Ek(1, 7) = -ei
        Ek(7, 1) = -ei
        Ek(7, 7) = ei
        Select Case kind
            Case 2
                Ek(2, 2) = coeff1
                Ek(2, 6) = coeff2
                Ek(6, 2) = coeff2
                Ek(2, 8) = -coeff1
                Ek(8, 2) = -coeff1
                Ek(2, 12) = coeff2
                Ek(12, 2) = coeff2
                Ek(3, 3) = ey
                Ek(3, 5) = -ez
                Ek(5, 3) = -ez
                Ek(3, 9) = -ey
                Ek(9, 3) = -ey
                Ek(3, 11) = -ez
                Ek(11, 3) = -ez
                Ek(4, 4) = ga
                Ek(4, 10) = -ga
                Ek(10, 4) = -ga
                Ek(5, 5) = dl
                Ek(5, 9) = ez
                Ek(9, 5) = ez
                Ek(5, 11) = dl / 2.0#
                Ek(11, 5) = dl / 2.0#
                Ek(6, 6) = ep
                Ek(6, 8) = -coeff2
                Ek(8, 6) = -coeff2
                Ek(6, 12) = ep / 2.0#
                Ek(12, 6) = ep / 2.0#
                Ek(8, 8) = coeff1
                Ek(8, 12) = -coeff2
                Ek(12, 8) = -coeff2
                Ek(9, 9) = ey
                Ek(9, 11) = ez
                Ek(11, 9) = ez
                Ek(10, 10) = ga
                Ek(11, 11) = dl
                Ek(12, 12) = ep
            ' Kind 3: end 1 rotations 4–6 get no terms, so that end turns freely, and the bending
            ' terms couple the translations with end 2 rotations 11 and 12.
            Case 3
                Ek(2, 2) = coeff1
                Ek(2, 8) = -coeff1
                Ek(2, 12) = coeff2
                Ek(3, 3) = ey
                Ek(3, 9) = -ey
                Ek(3, 11) = -ez
                Ek(8, 2) = -coeff1
                Ek(8, 8) = coeff1
                Ek(8, 12) = -coeff2
                Ek(9, 3) = -ey
                Ek(9, 9) = ey
                Ek(9, 11) = ez
                Ek(11, 3) = -ez
                Ek(11, 9) = ez
                Ek(11, 11) = dl
                Ek(12, 2) = coeff2
                Ek(12, 8) = -coeff2
                Ek(12, 12) = ep
            ' Kind 4 mirrors kind 3: end 2 rotations 10–12 get no terms, and end 1 rotations 5 and
            ' 6 carry the coupling.
            Case 4
                Ek(2, 2) = coeff1
                Ek(2, 6) = coeff2
                Ek(2, 8) = -coeff1
                Ek(3, 3) = ey
                Ek(3, 5) = -ez
                Ek(3, 9) = -ey
                Ek(5, 3) = -ez
                Ek(5, 5) = dl
                Ek(5, 9) = ez
                Ek(6, 2) = coeff2
                Ek(6, 6) = ep
                Ek(6, 8) = -coeff2
                Ek(8, 2) = -coeff1
                Ek(8, 6) = -coeff2
                Ek(8, 8) = coeff1
                Ek(9, 3) = -ey
                Ek(9, 5) = ez
                Ek(9, 9) = ey
        End Select

        ' For kinds 3 and 4 each bending entry becomes (1 − Crate)·pinned + Crate·rigid, so the
        ' free end's rotation rows are no longer all zero. Example with Crate 0.001: Ek(2,2) =
        ' 0.999·3·E·I/L³ + 0.001·12·E·I/L³ = 3.009·E·I/L³.
        If kind > 2 Then
            coeff1 = 12.0# * eg * ip / dl3
            coeff2 = 6.0# * eg * ip / dl2
            ey = 12.0# * eg * ai / dl3
            ez = 6.0# * eg * ai / dl2
            dl = 4.0# * eg * ai / xll
            ep = 4.0# * eg * ip / xll
            Ek(2, 2) = cra1 * Ek(2, 2) + Crate * coeff1
            Ek(2, 6) = cra1 * Ek(2, 6) + Crate * coeff2
            Ek(6, 2) = Ek(2, 6)
            Ek(2, 8) = cra1 * Ek(2, 8) - Crate * coeff1
            Ek(8, 2) = Ek(2, 8)
            Ek(2, 12) = cra1 * Ek(2, 12) + Crate * coeff2
            Ek(12, 2) = Ek(2, 12)
            Ek(3, 3) = cra1 * Ek(3, 3) + Crate * ey
            Ek(3, 5) = cra1 * Ek(3, 5) - Crate * ez
            Ek(5, 3) = Ek(3, 5)
            Ek(3, 9) = cra1 * Ek(3, 9) - Crate * ey
            Ek(9, 3) = Ek(3, 9)
            Ek(3, 11) = cra1 * Ek(3, 11) - Crate * ez
            Ek(11, 3) = Ek(3, 11)
            ' Torsion and the (5,11) coupling are zero in the pinned terms, so only the Crate
            ' share is set for them.
            Ek(4, 4) = Crate * ga
            Ek(4, 10) = -Crate * ga
            Ek(10, 4) = Ek(4, 10)
            Ek(5, 5) = cra1 * Ek(5, 5) + Crate * dl
            Ek(5, 9) = cra1 * Ek(5, 9) + Crate * ez
            Ek(9, 5) = Ek(5, 9)
            Ek(5, 11) = Crate * 0.5 * dl
            Ek(11, 5) = Ek(5, 11)
            Ek(6, 6) = cra1 * Ek(6, 6) + Crate * ep
            Ek(6, 8) = cra1 * Ek(6, 8) - Crate * coeff2
            Ek(8, 6) = Ek(6, 8)
            Ek(6, 12) = cra1 * Ek(6, 12) + Crate * 0.5 * ep
            Ek(12, 6) = Ek(6, 12)
            Ek(8, 8) = cra1 * Ek(8, 8) + Crate * coeff1
            Ek(8, 12) = cra1 * Ek(8, 12) - Crate * coeff2
            Ek(12, 8) = Ek(8, 12)
            Ek(9, 9) = cra1 * Ek(9, 9) + Crate * ey
            Ek(9, 11) = cra1 * Ek(9, 11) + Crate * ez
            Ek(11, 9) = Ek(9, 11)
            Ek(10, 10) = Crate * ga
            Ek(11, 11) = cra1 * Ek(11, 11) + Crate * dl
            Ek(12, 12) = cra1 * Ek(12, 12) + Crate * ep
        End If

        ' As in CoeffMatrix: Ekb = Ek·Trans is always formed, and Ek is turned global only for
        ' istage 0.
        For j = 1 To Nvar
            For k = 1 To Nvar
                coeff3 = 0.0#
                For i = 1 To Nvar
                    coeff3 = coeff3 + Ek(j, i) * Trans(i, k)
                Next i
                Ekb(j, k) = coeff3
            Next k
        Next j

        If istage = 0 Then
            For j = 1 To Nvar
                For k = 1 To Nvar
                    coeff3 = 0.0#
                    For i = 1 To Nvar
                        coeff3 = coeff3 + Trans(i, j) * Ekb(i, k)
                    Next i
                    Ek(j, k) = coeff3
                Next k
            Next j
        End If
    End Sub

    ''' <summary>
    ''' Sets each member's length, local x axis and local z axis. With KindDPL above 0 the end
    ''' positions are moved by the displacements in Tfx, so every pass after the first uses the
    ''' deformed geometry. CosYBar must already hold the local y axis for the cross product.
    ''' </summary>
    Private Sub CosCalc()
        '   called by Bars3Cal3_Load
        Dim i, ib, ii, ie As Integer, aval(3) As Double, len, rel As Double

        For ie = 1 To Nelem
            ib = NNelem(ie, 1)
            ii = NNelem(ie, 2)
            aval(1) = Xdata(ii) - Xdata(ib)
            aval(2) = Ydata(ii) - Ydata(ib)
            aval(3) = Zdata(ii) - Zdata(ib)
            '   附加条件による付加変位を加えて長さを計算する
            If KindDPL > 0 Then
                ' Equation offset of each end: Ndim·(renumbered position − 1) in the fixed-size
                ' models and Lr − 1 in the mixed one. The first three unknowns of a node are its
                ' translations.
                If Ntype < 3 Then
                    ib = Ndim * (Kcomp(ib) - 1)
                    ii = Ndim * (Kcomp(ii) - 1)
                Else
                    ib = Lr(ib) - 1
                    ii = Lr(ii) - 1
                End If
                aval(1) = aval(1) + Tfx(ii + 1) - Tfx(ib + 1)
                aval(2) = aval(2) + Tfx(ii + 2) - Tfx(ib + 2)
                aval(3) = aval(3) + Tfx(ii + 3) - Tfx(ib + 3)
            End If
            len = 0.0#
            For i = 1 To 3
                len = len + aval(i) * aval(i)
            Next i
            rel = System.Math.Sqrt(len)
            RlenBar(ie) = rel

            For i = 1 To 3
                CosXBar(ie, i) = aval(i) / rel
            Next i

            ' Cross product CosZ = CosX × CosY, one component at a time. Example: x axis (1, 0, 0)
            ' and y axis (0, 1, 0) give z axis (0, 0, 1).
            len = CosXBar(ie, 2) * CosYBar(ie, 3)
            CosZBar(ie, 1) = len - CosXBar(ie, 3) * CosYBar(ie, 2)
            len = CosXBar(ie, 3) * CosYBar(ie, 1)
            CosZBar(ie, 2) = len - CosXBar(ie, 1) * CosYBar(ie, 3)
            len = CosXBar(ie, 1) * CosYBar(ie, 2)
            CosZBar(ie, 3) = len - CosXBar(ie, 2) * CosYBar(ie, 1)
        Next ie
    End Sub

    ''' <summary>
    ''' Unit vector from point aval1 to point aval2, returned in acos(1..3). SpringSet uses it as
    ''' the line of action of a two-node spring.
    ''' </summary>
    Private Sub CosCalc2(ByVal aval1() As Single, ByVal aval2() As Single, ByRef acos() As Single)
        '   called by SpringSet
        Dim i As Integer
        Dim len, rel As Single
        Dim work(3) As Single

        '　複数の点から点１の始点を求める
        For i = 1 To 3
            work(i) = aval2(i) - aval1(i)
        Next i
        len = 0.0#
        For i = 1 To 3
            len = len + work(i) * work(i)
        Next i
        rel = CSng(System.Math.Sqrt(len))

        For i = 1 To 3
            acos(i) = work(i) / rel
        Next i
    End Sub

    ''' <summary>
    ''' Writes the stored upper band of Tk row by row to a file in DirOpen, at most five non-zero
    ''' entries per printed line, then halts with Stop. kdouble = Idiag(i) − (i − j) is entry (j,
    ''' i), printed only when it lies inside column i's profile.
    ''' </summary>
    Private Sub Debug1(ByVal mh As Integer, ByVal nx As Integer)
        'called by Solver

        Dim pp As Single, coeff As Double
        Dim str1, str2 As String
        Dim nk, i, j, k, kdouble, nc As Integer

        nk = FreeFile()
        str2 = DirOpen & "\Bars3debug1.dat"
        FileOpen(nk, str2, OpenMode.Output)
        str1 = "＜＜剛性マトリックスデータ＞＞"
        WriteLine(nk, str1)

        For j = 1 To nx
            str1 = "行" & Str(j)
            WriteLine(nk, str1)
            k = j + mh - 1
            If k > nx Then
                k = nx
            End If
            nc = 0
            For i = j To k
                kdouble = Idiag(i) - (i - j)
                If kdouble > Idiag(i - 1) Then
                    coeff = Tk(kdouble)
                    pp = CSng(coeff)
                    If pp <> 0.0F Then
                        If nc = 0 Then
                            str1 = Str(i) & ",  " & Str(pp)
                        Else
                            str1 = str1 & ",    " & Str(i) & ",  " & Str(pp)
                        End If
                        If nc = 4 Then
                            PrintLine(nk, str1)
                            nc = 0
                        Else
                            nc = nc + 1
                        End If
                    End If
                End If
            Next i
            If nc > 0 Then
                PrintLine(nk, str1)
            End If
        Next j

        FileClose(nk)
        Stop
    End Sub

    ''' <summary>
    ''' Writes each entry of Tf with its equation number to a file in DirOpen, then halts with Stop.
    ''' </summary>
    Private Sub Debug2()

        Dim str1, str2 As String
        Dim i, j As Integer

        i = FreeFile()
        str2 = DirOpen & "\Bars3Ddebug2.dat"
        FileOpen(i, str2, OpenMode.Output)
        str1 = "右辺ベクトル"
        WriteLine(i, str1)
        WriteLine(i, "行番号、右辺値")
        For j = 1 To Nall
            str1 = Str(j)
            str1 = str1 & ",  " & Str(Tf(j))
            PrintLine(i, str1)
        Next j

        FileClose(i)
        Stop
    End Sub

    ''' <summary>
    ''' Prepares one member for Store or ForceCalc. It fills NPrefer with the global equation of
    ''' each local unknown and copies displacements into Efb when istage is above 0. It then clears
    ''' Ek and Trans, builds Trans and builds the stiffness. Local unknowns are numbered end 1
    ''' first, then end 2.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer)

        Dim col As Integer = 0
        Dim ik As Integer
        Dim i, j, k As Integer
        Dim m As Integer
        Dim indv As Integer

        For k = 1 To 2
            ik = NNelem(ie, k)
            ' Fixed-size models: each end has Ndim consecutive equations, starting after
            ' Ndim·(renumbered position − 1). The loop fills 2·Ndim slots, which must match Nvar.
            If Ntype < 3 Then
                indv = Ndim * (Kcomp(ik) - 1)
                For j = 1 To Ndim
                    col = col + 1
                    indv = indv + 1
                    NPrefer(col) = indv
                    If istage > 0 Then Efb(col) = Tf(indv)
                Next
            Else
                ' Mixed model: every end has six slots, but only the first NvarP of them map to
                ' equations. Example: a three-unknown node fills slots 1–3 and sets 4–6 to 0, so
                ' Store skips them and Efb holds 0 there.
                indv = Lr(ik) - 1
                m = NvarP(Kcomp(ik))
                For j = 1 To 6
                    col = col + 1
                    indv = indv + 1
                    If j > m Then
                        NPrefer(col) = 0
                    Else
                        NPrefer(col) = indv
                    End If
                    If istage > 0 Then
                        If j > m Then
                            Efb(col) = 0.0#
                        Else
                            Efb(col) = Tf(indv)
                        End If
                    End If
                Next
            End If
        Next

        ' Clearing is needed for every member, because the stiffness routines write only their
        ' non-zero entries and TransMatrix only its diagonal blocks. Without it, values from the
        ' previous member would remain.
        For i = 1 To Nvar
            For j = 1 To Nvar
                Ek(i, j) = 0.0#
                Trans(i, j) = 0.0#
            Next
        Next
        TransMatrix(ie)

        If Ntype < 3 Then
            CoeffMatrix(istage, ie)
        Else
            CoeffMatrix2(istage, ie)
        End If

    End Sub

    ''' <summary>
    ''' Puts each nodal load record into Tf at its node's Ndim equations. It assigns rather than
    ''' adds, so it must run before the additive member and self-weight loads, and a second record
    ''' for the same node replaces the first.
    ''' </summary>
    Private Sub FLoadSet()
        '   節点集中荷重の処理
        '　　called by LoadSet
        Dim i, j As Integer
        Dim indf As Integer

        For i = 1 To Nforce
            indf = Ndim * (Kcomp(KPforce(i)) - 1)
            For j = 1 To Ndim
                indf = indf + 1
                Tf(indf) = Force(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Mixed-model version of FLoadSet: starts at Lr − 1 and copies only the node's NvarP
    ''' components, so components 4–6 of a record on a three-unknown node are ignored.
    ''' </summary>
    Private Sub FLoadSet2()
        '   節点集中荷重の処理
        '　　called by LoadSet
        Dim i, j, indf As Integer

        For i = 1 To Nforce
            indf = Lr(KPforce(i)) - 1
            For j = 1 To NvarP(Kcomp(KPforce(i)))
                indf = indf + 1
                Tf(indf) = Force(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Tracks the largest and smallest value of each result item over all member ends, recording
    ''' element ie and node ii. The first call (ic = 0) seeds every tracked slot with the current
    ''' values and sets ic to 1. Later calls replace a slot only when the new value lies beyond it.
    ''' </summary>
    Private Sub FMaxMin(ByRef ic As Integer, ByVal ie As Integer, _
                        ByVal ii As Integer, ByVal jj As Integer, ByVal zbuf() As Single)
        '   called by ForceCalc
        '  最大最小値の設定
        Dim j As Integer
        Dim zz As Single

        Select Case ic
            ' Ntype 1 items: 0 is the axial stress zbuf(0); 1–3 are the axial force and two shears
            ' from EForce; 4 is the shear stress zbuf(1), tracked as a maximum only.
            Case 0
                If Ntype = 1 Then
                    For j = 0 To 4
                        Select Case j
                            Case 0
                                zz = zbuf(0)
                            Case 4
                                zz = zbuf(1)
                            Case Else
                                zz = EForce(jj + j)
                        End Select
                        If j < 4 Then
                            KEfmax(j) = ie
                            KEfmin(j) = ie
                            KPfmax(j) = ii
                            KPfmin(j) = ii
                            Zfmax(j) = zz
                            Zfmin(j) = zz
                        Else
                            KEfmax(4) = ie
                            KPfmax(4) = ii
                            Zfmax(4) = zz
                        End If
                    Next j
                Else
                    ' Other models have 11 items: 0 is the axial stress and 1–6 are the EForce
                    ' forces and moments. zbuf(1) and zbuf(2) give the max and min of item 7,
                    ' zbuf(3) and zbuf(4) those of item 8, and zbuf(5) and zbuf(6) the maxima of
                    ' items 9 and 10.
                    For j = 0 To 12
                        Select Case j
                            Case 0
                                zz = zbuf(0)
                            Case 1 To 6
                                zz = EForce(jj + j)
                            Case Else
                                zz = zbuf(j - 6)
                        End Select
                        If j < 7 Then
                            ' The seed records element 1. ForceCalc seeds on its first member,
                            ' which is element 1, so this equals ie.
                            KEfmax(j) = 1
                            KEfmin(j) = 1
                            KPfmax(j) = ii
                            KPfmin(j) = ii
                            Zfmax(j) = zz
                            Zfmin(j) = zz
                        ElseIf j < 11 Then
                            Select Case j
                                Case 7
                                    KEfmax(7) = 1
                                    KPfmax(7) = ii
                                    Zfmax(7) = zz
                                Case 8
                                    KEfmin(7) = 1
                                    KPfmin(7) = ii
                                    Zfmin(7) = zz
                                Case 9
                                    KEfmax(8) = 1
                                    KPfmax(8) = ii
                                    Zfmax(8) = zz
                                Case 10
                                    KEfmin(8) = 1
                                    KPfmin(8) = ii
                                    Zfmin(8) = zz
                            End Select
                        Else
                            KEfmax(j - 2) = 1
                            KPfmax(j - 2) = ii
                            Zfmax(j - 2) = zz
                        End If
                    Next j

                End If

                ic = 1
            Case Else
                If Ntype = 1 Then
                    For j = 0 To 4
                        Select Case j
                            Case 0
                                zz = zbuf(0)
                            Case 4
                                zz = zbuf(1)
                            Case Else
                                zz = EForce(jj + j)
                        End Select
                        If j < 4 Then
                            ' A value below the minimum cannot also be above the maximum, because
                            ' the seed set both to the same value, so nothing is lost by using
                            ' ElseIf.
                            If zz < Zfmin(j) Then
                                KEfmin(j) = ie
                                KPfmin(j) = ii
                                Zfmin(j) = zz
                            ElseIf zz > Zfmax(j) Then
                                KEfmax(j) = ie
                                KPfmax(j) = ii
                                Zfmax(j) = zz
                            End If
                        ElseIf zz > Zfmax(4) Then
                            KEfmax(4) = ie
                            KPfmax(4) = ii
                            Zfmax(4) = zz
                        End If
                    Next j

                Else
                    For j = 0 To 12
                        Select Case j
                            Case 0
                                zz = zbuf(0)
                            Case 1 To 6
                                zz = EForce(jj + j)
                            Case Else
                                zz = zbuf(j - 6)
                        End Select
                        If j < 7 Then
                            If zz < Zfmin(j) Then
                                KEfmin(j) = ie
                                KPfmin(j) = ii
                                Zfmin(j) = zz
                            ElseIf zz > Zfmax(j) Then
                                KEfmax(j) = ie
                                KPfmax(j) = ii
                                Zfmax(j) = zz
                            End If
                        ElseIf j < 11 Then
                            Select Case j
                                Case 7
                                    If zz > Zfmax(7) Then
                                        KEfmax(7) = ie
                                        KPfmax(7) = ii
                                        Zfmax(7) = zz
                                    End If
                                Case 8
                                    If zz < Zfmin(7) Then
                                        KEfmin(7) = ie
                                        KPfmin(7) = ii
                                        Zfmin(7) = zz
                                    End If
                                Case 9
                                    If zz > Zfmax(8) Then
                                        KEfmax(8) = ie
                                        KPfmax(8) = ii
                                        Zfmax(8) = zz
                                    End If
                                Case 10
                                    If zz < Zfmin(8) Then
                                        KEfmin(8) = ie
                                        KPfmin(8) = ii
                                        Zfmin(8) = zz
                                    End If
                            End Select
                        Else
                            If zz > Zfmax(j - 2) Then
                                KEfmax(j - 2) = ie
                                KPfmax(j - 2) = ii
                                Zfmax(j - 2) = zz
                            End If
                        End If
                    Next j
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Computes end forces and stresses of each member from the solved displacements in Tf, writes
    ''' one line per member end through ForceOut and tracks extremes with FMaxMin. It must run
    ''' before ForceCalc2, which overwrites Tf with nodal forces.
    ''' </summary>
    Private Sub ForceCalc()
        Dim i As Integer, j As Integer, ie As Integer, ii As Integer
        Dim k As Integer, kvar As Integer
        Dim m As Integer, mm As Integer
        Dim ic As Integer, kni As Integer, ini As Integer, ir As Integer
        Dim zbuf(6) As Single, abuf(6) As Double
        Dim coeff, cof2, cof3, cosf2, cosf3 As Double
        Dim ay1, ay2, az1, az2 As Double
        Dim area As Double

        ' Sized to 10 so items 0–10 fit. This also discards the displacement maxima that ResFile3
        ' left in KPfmax and Zfmax.
        ReDim KEfmax(10)
        ReDim KEfmin(10)
        ReDim KPfmax(10)
        ReDim KPfmin(10)
        ReDim Zfmax(10)
        ReDim Zfmin(10)

        System.Windows.Forms.Application.DoEvents()

        k = 0
        ir = 1
        ic = 0

        ' kni is the element matrix size (6 or 12), and kvar is the number of forces per end taken
        ' from it.
        If Ntype = 1 Then
            kni = 6
            kvar = 3
        Else
            kni = 12
            kvar = 6
        End If
        For ie = 1 To Nelem
            ' istage 1 leaves Ekb = local stiffness × Trans and Efb = the member's global
            ' displacements, so Ekb·Efb below gives local end forces.
            ElemMatrix(ie, ir)

            For i = 1 To kni
                coeff = 0.0#
                For j = 1 To kni
                    coeff = coeff + Ekb(i, j) * Efb(j)
                Next j
                EForce(i) = coeff
            Next i

            m = NumMat(ie)
            area = DataMat(m, 4)

            For j = 1 To 2
                ii = NNelem(ie, j)
                ' ini is the offset of end j in EForce: 0 for end 1 and Ndim for end 2.
                ini = Ndim * (j - 1)
                For i = 1 To kvar
                    abuf(i) = EForce(ini + i)
                Next i
                ' The axial term at end 1 is negated so that tension is positive at both ends.
                ' Example: with E·A/L = 100 and axial end movements 0 and 0.01, end 1 gets −1
                ' before the flip and end 2 gets +1.
                If j = 1 Then
                    abuf(1) = -abuf(1)
                End If
                ' Fixed-end values from member loads and self weight are added to the forces from
                ' deformation.
                EForce(ini + 1) = abuf(1) + BarForce(ie, j)
                EForce(ini + 2) = abuf(2) + BarYShear(ie, j)
                EForce(ini + 3) = abuf(3) + BarZShear(ie, j)
                ' Axial stress = axial force / area (material column 4).
                zbuf(0) = CSng(EForce(ini + 1) / area)
                mm = 0
                ' mm = 1 when the end carries moments: every frame member, and mixed-model members
                ' with KindElem above 1.
                Select Case Ntype
                    Case 2
                        mm = 1    ' @2000-8-27
                    Case 3
                        If KindElem(ie) > 1 Then mm = 1
                End Select
                ' A truss member in the mixed model has no bending, so both combined stresses
                ' zbuf(3) and zbuf(4) equal the axial stress and the other slots stay 0.
                If mm = 0 Then
                    If Ntype = 3 Then
                        For i = 1 To 6
                            zbuf(i) = 0.0#
                        Next i
                        zbuf(3) = zbuf(0)
                        zbuf(4) = zbuf(0)
                    End If
                Else
                    EForce(ini + 4) = abuf(4)
                    EForce(ini + 5) = abuf(5) + BarYMoment(ie, j)
                    EForce(ini + 6) = abuf(6) + BarZMoment(ie, j)
                    ' Bending stresses on two faces about each axis: My is divided by material
                    ' columns 8 and 9, Mz by columns 10 and 11, with the first face of each
                    ' negated.
                    ay1 = -EForce(ini + 5) / DataMat(m, 8)
                    ay2 = EForce(ini + 5) / DataMat(m, 9)
                    az1 = -EForce(ini + 6) / DataMat(m, 10)
                    az2 = EForce(ini + 6) / DataMat(m, 11)
                    ' zbuf(1) and zbuf(2) start from the first face combination and end as the
                    ' largest and smallest of the four sums. Example: sums 5, −2, 3, 1 give 5 and
                    ' −2.
                    zbuf(1) = CSng(ay1 + az1)
                    zbuf(2) = zbuf(1)
                    zbuf(3) = CSng(ay1 + az2)
                    zbuf(4) = CSng(ay2 + az1)
                    zbuf(5) = CSng(ay2 + az2)
                    For i = 3 To 5
                        If zbuf(i) > zbuf(1) Then
                            zbuf(1) = zbuf(i)
                        ElseIf zbuf(i) < zbuf(2) Then
                            zbuf(2) = zbuf(i)
                        End If
                    Next i
                    ' Combined stresses are the max and min bending stress plus the axial stress.
                    ' zbuf(6) is |torsion moment| / material column 14.
                    zbuf(3) = zbuf(1) + zbuf(0)
                    zbuf(4) = zbuf(2) + zbuf(0)
                    zbuf(6) = CSng(System.Math.Abs(EForce(ini + 4)) / DataMat(m, 14))
                End If
                ' Shear stress is the resultant shear times a factor averaged from material
                ' columns 12 and 13, weighted by |Fy| and |Fz|, divided by the area. Example: Fy
                ' 3, Fz 4 and factors 1.5 and 1.2 give 5 × (4.5 + 4.8)/7 ≈ 6.64 before dividing by
                ' the area.
                cof2 = System.Math.Abs(EForce(ini + 2))
                cof3 = System.Math.Abs(EForce(ini + 3))
                coeff = System.Math.Sqrt(cof2 * cof2 + cof3 * cof3)
                cosf2 = cof2 + cof3
                ' With no shear force the factor is set to 0, which avoids dividing by zero.
                If cosf2 = 0.0# Then
                    cosf3 = 0.0#
                Else
                    cosf3 = (cof2 * DataMat(m, 12) + cof3 * DataMat(m, 13)) / cosf2
                End If
                ' The shear stress goes into zbuf(1) for trusses and zbuf(5) for the other models,
                ' matching the column layout of ForceOut.
                If Ntype = 1 Then
                    zbuf(1) = CSng(cosf3 * coeff / area)
                Else
                    zbuf(5) = CSng(cosf3 * coeff / area)
                End If

                ForceOut(ie, ii, ini, zbuf)
                FMaxMin(ic, ie, ii, ini, zbuf)
            Next j
            ' DoEvents runs every hundredth member to keep the form responsive during long runs.
            If k < 99 Then
                k = k + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                k = 0
            End If
        Next ie

    End Sub

    ''' <summary>
    ''' Recomputes nodal forces as K·u with the member stiffness alone. It then sets restrained
    ''' equations back to the captured loads, turns Fdirect into reactions, and writes both tables.
    ''' Tk is rebuilt from scratch, so the factors, spring terms and restraint changes are gone
    ''' afterwards.
    ''' </summary>
    Private Sub ForceCalc2(ByVal mb As Integer)
        Dim str1 As String
        Dim i, j, k As Integer, jj As Integer
        Dim kduni, kdouble, kvar As Integer
        Dim m, mn As Integer
        Dim ie, kn, ir As Integer
        Dim ff As Double
        Dim qf As Double
        Dim avbuf(Nall) As Double


        ' Clears the factors left by Solver1, since Store adds into Tk.
        For j = 1 To NumEff
            Tk(j) = 0.0#
        Next j

        System.Windows.Forms.Application.DoEvents()


        k = 0
        ir = 0
        For ie = 1 To Nelem
            ElemMatrix(ie, ir)
            Store()


            If k < 99 Then
                k = k + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                k = 0
            End If
        Next ie

        System.Windows.Forms.Application.DoEvents()
        k = 0

        ' Row kn of K·u from the symmetric skyline. It first takes entries (kn, kn..kn+m−1),
        ' stored in the later columns, then entries (kn−1 down to kn−mb+1, kn) read back from
        ' column kn. Each term is used only when it lies inside its column's profile.
        For kn = 1 To Nall

            ff = 0.0#
            m = mb
            mn = kn + mb - 1
            If mn > Nall Then
                m = Nall - kn + 1
            End If
            For j = 1 To m
                kduni = kn + j - 1
                kvar = Idiag(kduni) - kduni
                kdouble = kvar + kn
                If kdouble > Idiag(kduni - 1) Then
                    ff = ff + Tk(kdouble) * Tf(kduni)
                End If
            Next j
            m = kn - 1
            If m > (mb - 1) Then
                m = mb - 1
            End If
            If m > 0 Then
                kvar = Idiag(kn) - kn
                For j = 1 To m
                    kduni = kn - j
                    kdouble = kvar + kduni
                    If kdouble > Idiag(kn - 1) Then
                        ff = ff + Tk(kdouble) * Tf(kduni)
                    End If
                Next j
            End If
            ' Results go to avbuf because later rows still need the displacements in Tf; Tf is
            ' overwritten only after every row is done.
            avbuf(kn) = ff
            If k < 999 Then
                k = k + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                k = 0
            End If
        Next kn

        For i = 1 To Nall
            Tf(i) = avbuf(i)
        Next i

        ' At each restrained direction, qf is K·u. Tf gets back the load captured before
        ' restraints, and Fdirect becomes K·u minus that load. Example: K·u 12 and captured load 2
        ' give Tf 2 and reaction 10.
        For kn = 1 To Nbound
            If Ntype < 3 Then
                kduni = Ndim * (Kcomp(Nrest(kn)) - 1)
                If Ntype = 1 Then
                    kvar = 3
                Else
                    kvar = 6
                End If
            Else
                kdouble = Nrest(kn)
                kduni = Lr(kdouble) - 1
                kvar = NvarP(Kcomp(kdouble))
            End If
            For k = 1 To kvar
                If Jdirect(kn, k) > 0 Then
                    kdouble = kduni + k
                    qf = Tf(kdouble)
                    Tf(kdouble) = Fdirect(kn, k)
                    Fdirect(kn, k) = qf - Tf(kdouble)
                End If
            Next k
        Next kn

        If Ntype = 1 Then
            str1 = "＜節点番号，Ｆx、Ｆy、Ｆz＞"
        Else
            str1 = "＜節点番号，Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz＞"
        End If
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＊＊ 全節点の荷重出力 ＊＊")
        SwK.WriteLine(str1)

        System.Windows.Forms.Application.DoEvents()
        ' All nodes are printed in original numbering, each from its own equations.
        For i = 1 To Npoint
            If Ntype < 3 Then
                jj = Ndim * (Kcomp(i) - 1)
                If Ntype = 1 Then
                    k = 3
                Else
                    k = 6
                End If
            Else
                jj = Lr(i) - 1
                k = NvarP(Kcomp(i))
            End If
            ForceOut2(i, jj, k)
        Next i

        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＊＊ 拘束節点の反力 ＊＊")
        SwK.WriteLine(str1)
        For kn = 1 To Nbound
            i = Nrest(kn)
            If Ntype < 3 Then
                jj = Ndim * (Kcomp(i) - 1)
                If Ntype = 1 Then
                    k = 3
                Else
                    k = 6
                End If
            Else
                jj = Lr(i) - 1
                k = NvarP(Kcomp(i))
            End If
            ' Copies the reaction into Tf for every direction of the node before printing.
            ' Unrestrained directions print 0 because Fdirect was never set there.
            For j = 1 To k
                kduni = jj + j
                Tf(kduni) = Fdirect(kn, j)
            Next j
            ForceOut2(i, jj, k)
        Next kn
    End Sub

    ''' <summary>
    ''' Writes one member end: element and node number, axial stress, then forces 1–3 from offset
    ''' jj. Trusses add the shear stress; other models add moments 4–6 and zbuf(1..6), in the layout
    ''' of the header that ResFile3 writes.
    ''' </summary>
    Private Sub ForceOut(ByVal ie As Integer, ByVal ii As Integer, _
                         ByVal jj As Integer, ByVal zbuf() As Single)
        Dim i As Integer
        Dim str1 As String
        Dim xx As Single

        str1 = Str(ie) & ",  " & Str(ii) & ",  " & Str(zbuf(0))
        For i = 1 To 3
            xx = EForce(jj + i)
            str1 = str1 & ",  " & Str(xx)
        Next i

        Select Case Ntype
            Case 1
                str1 = str1 & ",  " & Str(zbuf(1))
            Case Else
                For i = 4 To 6
                    xx = EForce(jj + i)
                    str1 = str1 & ",  " & Str(xx)
                Next i
                For i = 1 To 6
                    If i = 1 Then
                        str1 = str1 & ",     " & Str(zbuf(i))
                    Else
                        str1 = str1 & ",  " & Str(zbuf(i))
                    End If
                Next i
        End Select

        SwK.WriteLine(str1)
    End Sub

    ''' <summary>
    ''' Writes a node number followed by nb values of Tf starting after offset jj.
    ''' </summary>
    Private Sub ForceOut2(ByVal ip As Integer, ByVal jj As Integer, ByVal nb As Integer)
        Dim i As Integer
        Dim str1 As String
        Dim xx As Single

        str1 = Str(ip)
        For i = 1 To nb
            xx = Tf(jj + i)
            str1 = str1 & ",  " & Str(xx)
        Next i

        SwK.WriteLine(str1)
    End Sub

    ''' <summary>
    ''' Applies uniform member loads per unit length along local y (PnormYB), z (PnormZB) and x
    ''' (Ptang). Half of w·L goes to each end as a global vector. For Ntype 2 the ends also get
    ''' opposite moments of w·L²/12. Example: w = 2, L = 3 gives 3 at each end and moments of 1.5.
    ''' The same end values are added to the Bar arrays, as WeightLoad adds its own, so a second
    ''' record on the same member adds to the first.
    ''' </summary>
    Private Sub HLoadSet()
        '   表面分布荷重の処理
        '　　called by LoadSet
        Dim i, j, k, ie, kk As Integer
        Dim p1, p2, p3, coee1, coee2 As Double
        Dim indf(2) As Integer

        For i = 1 To Nsurf
            ie = KEsurf(i)
            For j = 1 To 2
                k = NNelem(ie, j)
                ' Equation offsets use Ndim·(position − 1), so this routine serves only Ntype 1
                ' and 2; LoadSet sends the mixed model to HLoadSet2.
                indf(j) = Ndim * (Kcomp(k) - 1)
            Next j
            coee2 = 0.5 * PnormYB(i) * RlenBar(ie)
            p1 = coee2 * CosYBar(ie, 1)
            p2 = coee2 * CosYBar(ie, 2)
            p3 = coee2 * CosYBar(ie, 3)
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + p1
                Tf(kk + 2) = Tf(kk + 2) + p2
                Tf(kk + 3) = Tf(kk + 3) + p3
            Next j
            ' The Bar arrays store the end values with the opposite sign to the shares added to
            ' Tf, except for the axial load, where end 1 takes + and end 2 takes −.
            BarYShear(ie, 1) = BarYShear(ie, 1) - coee2
            BarYShear(ie, 2) = BarYShear(ie, 2) - coee2
            If Ntype = 2 Then
                coee1 = coee2 * RlenBar(ie) / 6.0#
                p1 = coee1 * CosZBar(ie, 1)
                p2 = coee1 * CosZBar(ie, 2)
                p3 = coee1 * CosZBar(ie, 3)
                For j = 1 To 2
                    kk = indf(j)
                    If j = 2 Then
                        p1 = -p1
                        p2 = -p2
                        p3 = -p3
                    End If
                    Tf(kk + 4) = Tf(kk + 4) + p1
                    Tf(kk + 5) = Tf(kk + 5) + p2
                    Tf(kk + 6) = Tf(kk + 6) + p3
                Next j
                BarZMoment(ie, 1) = BarZMoment(ie, 1) - coee1
                BarZMoment(ie, 2) = BarZMoment(ie, 2) + coee1
            End If
            coee2 = 0.5 * PnormZB(i) * RlenBar(ie)
            p1 = coee2 * CosZBar(ie, 1)
            p2 = coee2 * CosZBar(ie, 2)
            p3 = coee2 * CosZBar(ie, 3)
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + p1
                Tf(kk + 2) = Tf(kk + 2) + p2
                Tf(kk + 3) = Tf(kk + 3) + p3
            Next j
            BarZShear(ie, 1) = BarZShear(ie, 1) - coee2
            BarZShear(ie, 2) = BarZShear(ie, 2) - coee2
            If Ntype = 2 Then
                ' For the load along local z, the end moments turn about local y in the opposite
                ' sense, hence the minus sign.
                coee1 = -coee2 * RlenBar(ie) / 6.0#
                p1 = coee1 * CosYBar(ie, 1)
                p2 = coee1 * CosYBar(ie, 2)
                p3 = coee1 * CosYBar(ie, 3)
                For j = 1 To 2
                    kk = indf(j)
                    If j = 2 Then
                        p1 = -p1
                        p2 = -p2
                        p3 = -p3
                    End If
                    Tf(kk + 4) = Tf(kk + 4) + p1
                    Tf(kk + 5) = Tf(kk + 5) + p2
                    Tf(kk + 6) = Tf(kk + 6) + p3
                Next j
                BarYMoment(ie, 1) = BarYMoment(ie, 1) - coee1
                BarYMoment(ie, 2) = BarYMoment(ie, 2) + coee1
            End If
            coee2 = 0.5 * Ptang(i) * RlenBar(ie)
            p1 = coee2 * CosXBar(ie, 1)
            p2 = coee2 * CosXBar(ie, 2)
            p3 = coee2 * CosXBar(ie, 3)
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + p1
                Tf(kk + 2) = Tf(kk + 2) + p2
                Tf(kk + 3) = Tf(kk + 3) + p3
            Next j
            BarForce(ie, 1) = BarForce(ie, 1) + coee2
            BarForce(ie, 2) = BarForce(ie, 2) - coee2
        Next i
    End Sub

    ''' <summary>
    ''' Mixed-model uniform member loads. End shares of w·L and fixed-end moments depend on
    ''' KindElem. Kinds 1 and 2 share equally; kinds 3 and 4 use a 3/8 and 5/8 split with w·L²/8 at
    ''' the rigid end, then blend toward the rigid case by Crate. Only kinds above 1 receive
    ''' moments.
    ''' </summary>
    Private Sub HLoadSet2()
        '   表面分布荷重の処理
        '　　called by LoadSet
        Dim i, j, k, ie, kk As Integer
        Dim coee2 As Double
        Dim cra1 As Single
        Dim coee3, coee4, coee5, coee6 As Double
        Dim indf(2) As Integer
        Dim coee8(2) As Double

        cra1 = CSng(1.0# - Crate)
        For i = 1 To Nsurf
            ie = KEsurf(i)
            For j = 1 To 2
                k = NNelem(ie, j)
                indf(j) = Lr(k) - 1
            Next j
            k = KindElem(ie)
            ' Kind 3 (end 2 rigid) gives 3/8 and 5/8 of w·L and a moment w·L²/8; kind 4 swaps the
            ' shares. Other kinds take half each with w·L²/12, computed as coee8(1)·L/6. Example
            ' with w 8, L 2: 6, 10 and 4 for kind 3, or 8, 8 and about 2.667.
            Select Case k
                Case 3
                    coee8(1) = 3 * PnormYB(i) * RlenBar(ie) / 8.0#
                    coee8(2) = 5 * PnormYB(i) * RlenBar(ie) / 8.0#
                    coee6 = PnormYB(i) * RlenBar(ie) * RlenBar(ie) / 8.0#
                Case 4
                    coee8(1) = 5 * PnormYB(i) * RlenBar(ie) / 8.0#
                    coee8(2) = 3 * PnormYB(i) * RlenBar(ie) / 8.0#
                    coee6 = PnormYB(i) * RlenBar(ie) * RlenBar(ie) / 8.0#
                Case Else
                    coee8(1) = 0.5 * PnormYB(i) * RlenBar(ie)
                    coee8(2) = coee8(1)
                    coee6 = coee8(1) * RlenBar(ie) / 6.0#
            End Select
            If KindElem(ie) = 2 Then
                coee3 = coee6
                coee4 = coee6
            ElseIf KindElem(ie) > 2 Then
                coee2 = Crate * 0.5 * PnormYB(i) * RlenBar(ie)
                coee8(1) = cra1 * coee8(1) + coee2
                coee8(2) = cra1 * coee8(2) + coee2
                If KindElem(ie) = 3 Then
                    coee3 = coee2 * RlenBar(ie) / 6.0#
                    coee4 = cra1 * coee6 + coee3
                Else
                    coee4 = coee2 * RlenBar(ie) / 6.0#
                    coee3 = cra1 * coee6 + coee4
                End If
            End If
            ' The end 1 moment is added and the end 2 moment subtracted along the local z axis, so
            ' the pair has opposite senses.
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + coee8(j) * CosYBar(ie, 1)
                Tf(kk + 2) = Tf(kk + 2) + coee8(j) * CosYBar(ie, 2)
                Tf(kk + 3) = Tf(kk + 3) + coee8(j) * CosYBar(ie, 3)
                If KindElem(ie) > 1 Then
                    If j = 1 Then
                        Tf(kk + 4) = Tf(kk + 4) + coee3 * CosZBar(ie, 1)
                        Tf(kk + 5) = Tf(kk + 5) + coee3 * CosZBar(ie, 2)
                        Tf(kk + 6) = Tf(kk + 6) + coee3 * CosZBar(ie, 3)
                    Else
                        Tf(kk + 4) = Tf(kk + 4) - coee4 * CosZBar(ie, 1)
                        Tf(kk + 5) = Tf(kk + 5) - coee4 * CosZBar(ie, 2)
                        Tf(kk + 6) = Tf(kk + 6) - coee4 * CosZBar(ie, 3)
                    End If
                End If
            Next j
            ' As in HLoadSet, the Bar arrays keep the end values with the opposite sign, with the
            ' end 2 moment entered as positive.
            BarYShear(ie, 1) = BarYShear(ie, 1) - coee8(1)
            BarYShear(ie, 2) = BarYShear(ie, 2) - coee8(2)
            If KindElem(ie) > 1 Then
                BarZMoment(ie, 1) = BarZMoment(ie, 1) - coee3
                BarZMoment(ie, 2) = BarZMoment(ie, 2) + coee4
            End If
            Select Case KindElem(ie)
                Case 3
                    coee8(1) = 3 * PnormZB(i) * RlenBar(ie) / 8.0#
                    coee8(2) = 5 * PnormZB(i) * RlenBar(ie) / 8.0#
                    ' For the local z load the moments turn about local y, so coee6 and the
                    ' blended terms carry the opposite sign.
                    coee6 = -PnormZB(i) * RlenBar(ie) * RlenBar(ie) / 8.0#
                Case 4
                    coee8(1) = 5 * PnormZB(i) * RlenBar(ie) / 8.0#
                    coee8(2) = 3 * PnormZB(i) * RlenBar(ie) / 8.0#
                    coee6 = -PnormZB(i) * RlenBar(ie) * RlenBar(ie) / 8.0#
                Case Else
                    coee8(1) = 0.5 * PnormZB(i) * RlenBar(ie)
                    coee8(2) = coee8(1)
                    coee6 = -coee8(1) * RlenBar(ie) / 6.0#
            End Select
            If KindElem(ie) = 2 Then
                coee3 = coee6
                coee4 = coee6
            ElseIf KindElem(ie) > 2 Then
                coee2 = Crate * 0.5 * PnormZB(i) * RlenBar(ie)
                coee8(1) = cra1 * coee8(1) + coee2
                coee8(2) = cra1 * coee8(2) + coee2
                If KindElem(ie) = 3 Then
                    coee3 = -coee2 * RlenBar(ie) / 6.0#
                    coee4 = cra1 * coee6 + coee3
                Else
                    coee4 = -coee2 * RlenBar(ie) / 6.0#
                    coee3 = cra1 * coee6 + coee4
                End If
            End If
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + coee8(j) * CosZBar(ie, 1)
                Tf(kk + 2) = Tf(kk + 2) + coee8(j) * CosZBar(ie, 2)
                Tf(kk + 3) = Tf(kk + 3) + coee8(j) * CosZBar(ie, 3)
                If KindElem(ie) > 1 Then
                    If j = 1 Then
                        Tf(kk + 4) = Tf(kk + 4) + coee3 * CosYBar(ie, 1)
                        Tf(kk + 5) = Tf(kk + 5) + coee3 * CosYBar(ie, 2)
                        Tf(kk + 6) = Tf(kk + 6) + coee3 * CosYBar(ie, 3)
                    Else
                        Tf(kk + 4) = Tf(kk + 4) - coee4 * CosYBar(ie, 1)
                        Tf(kk + 5) = Tf(kk + 5) - coee4 * CosYBar(ie, 2)
                        Tf(kk + 6) = Tf(kk + 6) - coee4 * CosYBar(ie, 3)
                    End If
                End If
            Next j
            BarZShear(ie, 1) = BarZShear(ie, 1) - coee8(1)
            BarZShear(ie, 2) = BarZShear(ie, 2) - coee8(2)
            If KindElem(ie) > 1 Then
                BarYMoment(ie, 1) = BarYMoment(ie, 1) - coee3
                BarYMoment(ie, 2) = BarYMoment(ie, 2) + coee4
            End If

            ' The axial load splits equally between the ends for every kind.
            coee2 = 0.5 * Ptang(i) * RlenBar(ie)
            coee3 = coee2 * CosXBar(ie, 1)
            coee4 = coee2 * CosXBar(ie, 2)
            coee5 = coee2 * CosXBar(ie, 3)
            For j = 1 To 2
                kk = indf(j)
                Tf(kk + 1) = Tf(kk + 1) + coee3
                Tf(kk + 2) = Tf(kk + 2) + coee4
                Tf(kk + 3) = Tf(kk + 3) + coee5
            Next j
            BarForce(ie, 1) = BarForce(ie, 1) + coee2
            BarForce(ie, 2) = BarForce(ie, 2) - coee2

        Next i
    End Sub

    ''' <summary>
    ''' Sizes the per-member and per-equation arrays from Ntype, Npoint, Nelem and Nbound, and
    ''' builds Lr for the mixed model. For KindDPL 2 it also preloads Tfx with the prescribed
    ''' displacements. ReDim gives fresh zeroed arrays, so this must run once before loads and
    ''' assembly.
    ''' </summary>
    Private Sub InitialSet1()

        If Ntype = 1 Then
            Nvar = 6
        Else
            Nvar = 12
        End If
        Dim kd As Integer
        Dim i, k, jj, j, m As Integer


        ' Nall is the number of equations: Ndim per node in the fixed-size models, or the sum of
        ' NvarP in the mixed one.
        If Ntype < 3 Then
            Nall = Ndim * Npoint
        Else      'for Ntype=3 Nall=Sum of NvarP 
            Nall = 0
            For i = 1 To Npoint
                Nall = Nall + NvarP(i)
            Next i
        End If


        ReDim CosXBar(Nelem, 3), CosZBar(Nelem, 3), RlenBar(Nelem), _
         Ek(Nvar, Nvar), Ekb(Nvar, Nvar), Trans(Nvar, Nvar), EForce(Nvar), Efb(Nvar), NPrefer(Nvar), Eu(Nvar), _
         Tf(Nall), BarForce(Nelem, 2), BarYShear(Nelem, 2), BarZShear(Nelem, 2), _
         BarYMoment(Nelem, 2), BarZMoment(Nelem, 2), Fdirect(Nbound, 6)

        If KindDPL > 0 Then
            ReDim Tfx(Nall)
        End If

        ' Lr(j) for original node j is 1 plus the unknowns of all nodes placed before it. Example:
        ' positions 1–3 with 3, 6 and 3 unknowns give Lr 1, 4 and 10, and Nall 12.
        If Ntype = 3 Then
            ReDim Lr(Npoint)
            m = 0
            For i = 1 To Npoint
                For j = 1 To Npoint
                    If Kcomp(j) = i Then
                        Lr(j) = m + 1
                        m = m + NvarP(i)
                        Exit For
                    End If
                Next j
            Next i
        End If

        ' KindDPL 2 starts the geometry update from the prescribed displacements, so the first
        ' CosCalc already moves restrained ends by Vdirect.
        If KindDPL = 2 Then
            ReDim Tfxx(Nall)
            For j = 1 To Nbound
                If Ntype < 3 Then
                    m = Ndim * (Kcomp(Nrest(j)) - 1)
                    If Ntype = 1 Then
                        k = 3
                    Else
                        k = 6
                    End If
                Else
                    jj = Nrest(j)
                    m = Lr(jj) - 1
                    k = NvarP(Kcomp(jj))
                End If

                For kd = 1 To k
                    If Jdirect(j, kd) > 0 Then
                        i = m + kd
                        Tfx(i) = Vdirect(j, kd)
                    End If
                Next kd
            Next j
        End If

    End Sub

    ''' <summary>
    ''' Builds the skyline layout for the node order chosen by PnumImproveNew. For each renumbered
    ''' node i it finds istart, the lowest-numbered node up to i joined to i by a member or two-node
    ''' spring. The columns of node i then reach up to istart's first equation. The first pass
    ''' counts NumEff, and the second fills Idiag.
    ''' </summary>
    Private Sub InitialSet2(ByVal mb As Integer)
        Dim kcbuf(Npoint) As Integer
        Dim istart As Integer
        Dim ic As Integer
        Dim kc As Integer
        Dim ie As Integer
        Dim k As Integer
        Dim k1 As Integer
        Dim ii As Integer
        Dim kdouble As Integer
        Dim i, j, m, n As Integer
        Dim kr As Integer
        Dim kd As Integer
        Dim ll As Integer

        m = 0

        ' kd = Ndim·(Ndim − 1)/2 is the number of entries the triangle of node i's own block
        ' leaves out of a full n·Ndim·Ndim rectangle.
        kd = Ndim * (Ndim - 1) / 2
        For i = 1 To Npoint
            ' Only positions i − mb + 1 to i are cleared and searched. A connected node lies at
            ' most nb positions back, which is within the band mb, so older marks outside the
            ' window do no harm.
            ll = i - mb + 1
            If ll < 0 Then ll = 1
            For ic = ll To i
                kcbuf(ic) = 0
            Next ic
            ' KRcomp turns the position back into the original node number used in NNelem.
            kc = KRcomp(i)
            For ie = 1 To Nelem
                kr = 0
                For k = 1 To 2
                    If NNelem(ie, k) = kc Then
                        kr = 1
                        Exit For
                    End If
                Next k
                If kr > 0 Then
                    For k = 1 To 2
                        ' Marks every end at or before position i of each member touching the
                        ' node, including the node itself.
                        kdouble = Kcomp(NNelem(ie, k))
                        If kdouble <= i Then
                            kcbuf(kdouble) = 1
                        End If
                    Next k
                End If
            Next ie
            If Nspring > 0 Then
                For ic = 1 To Nspring
                    k1 = KPspring(ic, 1)
                    ii = KPspring(ic, 2)
                    If k1 = kc Then
                        If ii > 0 Then
                            kdouble = Kcomp(ii)
                            If kdouble <= i Then
                                kcbuf(kdouble) = 1
                            End If
                        End If
                    ElseIf ii = kc Then
                        kdouble = Kcomp(k1)
                        If kdouble <= i Then
                            kcbuf(kdouble) = 1
                        End If
                    End If
                Next ic
            End If
            ' istart becomes the lowest marked position in the window.
            istart = 0
            For ic = ll To i
                If kcbuf(ic) > 0 Then
                    istart = ic
                    Exit For
                End If
            Next ic
            ' A node with no member and no two-point spring leaves istart at 0, and the run ends
            ' here through End.
            If istart = 0 Then
                MsgBox("対象列が見当たらないエラーが発生しました！", MsgBoxStyle.OkOnly, "計算エラー")
                End
            End If

            ' Fixed-size models: node i spans n nodes, so its Ndim columns have heights (n −
            ' 1)·Ndim + 1 up to n·Ndim. Example: Ndim 6 and n 2 give 7 + … + 12 = 57 = 72 − 15.
            If Ntype < 3 Then
                n = i - istart + 1
                m = m + n * Ndim * Ndim - kd
            Else
                n = 0
                ' In the mixed model, the column of the ii-th variable of node i holds all
                ' variables of nodes istart to i − 1, plus ii of its own. n totals these heights
                ' over the node's variables.
                For ii = 1 To NvarP(i)
                    For ic = istart To i
                        If ic < i Then
                            n = n + NvarP(ic)
                        Else
                            n = n + ii
                        End If
                    Next ic
                Next ii
                m = m + n
            End If
        Next i

        ' Idiag is sized by Nall, which InitialSet1 set.
        NumEff = m
        ReDim Tk(NumEff), Idiag(Nall)
        ' The second pass repeats the same search, now storing the running total at each diagonal
        ' in Idiag, which is why the final total matches NumEff.
        m = 0
        kd = 0
        For i = 1 To Npoint
            ll = i - mb + 1
            If ll < 0 Then ll = 1
            For ic = ll To i
                kcbuf(ic) = 0
            Next ic
            kc = KRcomp(i)
            For ie = 1 To Nelem
                kr = 0
                For k = 1 To 2
                    If NNelem(ie, k) = kc Then
                        kr = 1
                        Exit For
                    End If
                Next k
                If kr > 0 Then
                    For k = 1 To 2
                        kdouble = Kcomp(NNelem(ie, k))
                        If kdouble <= i Then
                            kcbuf(kdouble) = 1
                        End If
                    Next k
                End If
            Next ie
            If Nspring > 0 Then
                For ic = 1 To Nspring
                    k1 = KPspring(ic, 1)
                    ii = KPspring(ic, 2)
                    If k1 = kc Then
                        If ii > 0 Then
                            kdouble = Kcomp(ii)
                            If kdouble <= i Then
                                kcbuf(kdouble) = 1
                            End If
                        End If
                    ElseIf ii = kc Then
                        kdouble = Kcomp(k1)
                        If kdouble <= i Then
                            kcbuf(kdouble) = 1
                        End If
                    End If
                Next ic
            End If
            istart = 0
            For ic = ll To i
                If kcbuf(ic) > 0 Then
                    istart = ic
                    Exit For
                End If
            Next ic
            If Ntype < 3 Then
                ' Column k of node i holds all Ndim unknowns of nodes istart to i − 1 and the
                ' first k unknowns of node i.
                For k = 1 To Ndim
                    kd = kd + 1
                    For ii = istart To i
                        If ii = i Then
                            n = k
                        Else
                            n = Ndim
                        End If
                        For j = 1 To n
                            m = m + 1
                        Next j
                    Next ii
                    Idiag(kd) = m
                Next k
            Else
                For k = 1 To NvarP(i)
                    kd = kd + 1
                    For ii = istart To i
                        If ii < i Then
                            m = m + NvarP(ii)
                        Else
                            m = m + k
                        End If
                    Next ii
                    Idiag(kd) = m
                Next k
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Nodal loads go in first and member loads second: FLoadSet assigns while HLoadSet adds, so
    ''' this order keeps both.
    ''' </summary>
    Private Sub LoadSet()
        '  外力の設定
        '　　called by Bars3Cal3_Load

        If Nforce > 0 Then

            If Ntype < 3 Then
                FLoadSet()
            Else
                FLoadSet2()
            End If

        End If

        '　　表面分布荷重の設定
        If Nsurf > 0 Then
            If Ntype < 3 Then
                HLoadSet()
            Else
                HLoadSet2()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Breaks ties left by the primary sort. Within each run of equal primary values in work, it
    ''' orders nodes by the secondary coordinate kbuf(2), then orders equal secondary values by
    ''' kbuf(3), and writes the new order back into nsort.
    ''' </summary>
    Private Sub MiniSort2(ByVal kbuf() As Integer, ByRef nsort() As Integer, ByVal work() As Single, _
                          ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        ' called by ShellSort2
        Dim ie As Integer
        Dim ii As Integer
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim kz As Integer
        Dim kbuf1 As Integer
        Dim lz As Single
        Dim iw1 As Integer
        Dim iw2 As Integer
        Dim km As Integer
        Dim ll As Integer
        Dim nbuf1(10) As Integer
        Dim nbuf2(10) As Integer, nsort2(10) As Integer
        Dim work1(10) As Single, work2(10) As Single

        '  work(.) 同値 の走査
        i = 1
label_2:
        ' A run starts where two neighbours are equal; kz ends as the last position holding the
        ' same value.
        If work(i) = work(i + 1) Then
            lz = work(i)
            '   n : 同値のnumber
            n = i
            '   同値でなくなるまで同値領域を広げる
            For ie = i + 1 To Npoint
                If lz <> work(ie) Then
                    Exit For
                End If
                kz = ie
            Next ie

            '      同値の処理
            n1 = kz - n + 1
            ' nbuf1 holds positions 1..n1 inside the run and is sorted by the secondary key, which
            ' work1 holds.
            ReDim nbuf1(n1), work1(n1)
            j = 0
            For ie = n To kz
                j = j + 1
                nbuf1(j) = j
                ' i is reused here as the original node number at this position.
                i = nsort(ie)
                kbuf1 = kbuf(2)
                Select Case kbuf1
                    Case 1
                        work1(j) = xbuf(i)
                    Case 2
                        work1(j) = ybuf(i)
                    Case 3
                        work1(j) = zbuf(i)
                End Select
            Next ie

            '   sort nsort(.)
            Call ShellSortStd(n1, nbuf1, work1)

            '      iw(.),work1(.) で同値の走査
            iw1 = 1
label_6:
            ' The same run scan on the secondary keys: each run found is sorted by the tertiary
            ' key, and its positions are rearranged in nbuf1.
            If work1(iw1) = work1(iw1 + 1) Then
                lz = work1(iw1)
                iw2 = iw1
                '   同値でなくなるまで同値領域を広げる
                For ii = iw1 + 1 To n1
                    If lz <> work1(ii) Then
                        Exit For
                    End If
                    km = ii
                Next ii

                '      同値の処理
                n2 = km - iw2 + 1
                ReDim nbuf2(n2), work2(n2), nsort2(n2)
                j = 0
                For ii = iw2 To km
                    j = j + 1
                    nsort2(j) = nbuf1(ii)
                    nbuf2(j) = j
                    ' nbuf1(ii) is a position inside the primary run, so n + nbuf1(ii) − 1 is its
                    ' place in nsort.
                    i = nsort(n + nbuf1(ii) - 1)
                    kbuf1 = kbuf(3)
                    Select Case kbuf1
                        Case 1
                            work2(j) = xbuf(i)
                        Case 2
                            work2(j) = ybuf(i)
                        Case 3
                            work2(j) = zbuf(i)
                    End Select
                Next ii

                '   sort nsort2(.)
                Call ShellSortStd(n2, nbuf2, work2)
                ' nbuf2 gives the sorted order of the sub-run, and nsort2 maps it back to
                ' positions in the primary run.
                For ii = 1 To n2
                    j = iw2 + ii - 1
                    nbuf1(j) = nsort2(nbuf2(ii))
                Next ii
                '   to the next of same element in work1(.)
                iw1 = km + 1
            Else
                iw1 = iw1 + 1
            End If
            If iw1 < n1 Then GoTo label_6
            ' Positions are turned into node numbers before anything is written back. Reading
            ' nsort in a separate loop first keeps the writes from overwriting entries that are
            ' still to be read.
            For ii = 1 To n1
                ll = n + nbuf1(ii) - 1
                nbuf1(ii) = nsort(ll)
            Next ii

            For ii = 1 To n1
                ll = n + ii - 1
                nsort(ll) = nbuf1(ii)
            Next ii

            '   次の不等号まで進める
            i = kz + 1
        Else
            i = i + 1
        End If
        ' The scan stops at Npoint − 1 because a run needs a following element to compare with.
        If i < Npoint Then GoTo label_2

    End Sub

    ''' <summary>
    ''' Sets 3 unknowns for every node and 6 for each end of a member with KindElem above 1, indexed
    ''' by renumbered position.
    ''' </summary>
    Private Sub NvarPSet()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        For i = 1 To Npoint
            NvarP(Kcomp(i)) = 3
        Next i
        For i = 1 To Nelem
            If KindElem(i) > 1 Then
                For j = 1 To 2
                    k = NNelem(i, j)
                    NvarP(Kcomp(k)) = 6
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Same as NvarPSet but for a trial numbering kcbuf, writing into nvarb, so PnumImproveNew can
    ''' measure a candidate order without touching NvarP.
    ''' </summary>
    Private Sub NvarPSet2(ByVal kcbuf() As Integer, ByRef nvarb() As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        For i = 1 To Npoint
            nvarb(kcbuf(i)) = 3
        Next i
        For i = 1 To Nelem
            If KindElem(i) > 1 Then
                For j = 1 To 2
                    k = NNelem(i, j)
                    nvarb(kcbuf(k)) = 6
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Chooses the node numbering. It measures the band of the input order, then tries three sorts
    ''' whose primary key is x, y and z in turn; the secondary key is whichever other axis has the
    ''' larger extent. The narrowest trial replaces the input order only when strictly narrower.
    ''' Results: Kcomp (original to position), KRcomp (its inverse), NvarP and mb.
    ''' </summary>
    Private Sub PnumImproveNew(ByRef mb As Integer, ByVal xbuf() As Single, _
                                  ByVal ybuf() As Single, ByVal zbuf() As Single)
        '　called by Bars3Cal3_Load
        Dim rlen As Single
        Dim ip As Integer
        Dim ic As Integer
        Dim ie As Integer
        Dim ix As Integer
        Dim iy As Integer
        Dim j As Integer
        Dim jj As Integer
        Dim imx As Integer   ' for changing option @2000-8-27
        Dim mbs As Integer
        Dim kbuf(3) As Integer
        Dim kcobuf(3) As Integer
        Dim ncbufb(Npoint) As Integer
        Dim ncbuf(Npoint) As Integer
        Dim wbuf(3) As Single
        Dim i As Integer

        ReDim Kcomp(Npoint)
        ReDim KRcomp(Npoint)
        ReDim NvarP(Npoint)

        ' Identity numbering, so mbs measures the band of the input order.
        For i = 1 To Npoint
            Kcomp(i) = i
        Next i

        If Ntype = 3 Then NvarPSet2(Kcomp, NvarP)
        If Ntype < 3 Then
            BandWidth2(mbs, Kcomp)
        Else
            BandWidth3(mbs, Kcomp, NvarP)
        End If

        ' Every member is flagged in KdrawElem before AxisCheck, and AxisMax and AxisMin are read
        ' right after it.
        For ie = 1 To Nelem
            KdrawElem(ie) = 1
        Next ie
        Call AxisCheck(1, Nelem, rlen, xbuf, ybuf, zbuf)

        imx = 0
        ' Example: extents x 10, y 4, z 2 give the key orders (x, y, z), (y, x, z) and (z, x, y).
        For ie = 1 To 3
            kbuf(1) = ie
            Select Case ie
                Case 1
                    ix = 2
                    iy = 3
                Case 2
                    ix = 3
                    iy = 1
                Case 3
                    ix = 1
                    iy = 2
            End Select
            wbuf(ix) = AxisMax(ix) - AxisMin(ix)
            wbuf(iy) = AxisMax(iy) - AxisMin(iy)
            If wbuf(ix) > wbuf(iy) Then
                kbuf(2) = ix
                kbuf(3) = iy
            Else
                kbuf(2) = iy
                kbuf(3) = ix
            End If
            Call ShellSort2(kbuf, ncbuf, xbuf, ybuf, zbuf)
            If (Ntype = 3) Then NvarPSet2(ncbuf, ncbufb)
            If Ntype < 3 Then
                BandWidth2(mb, ncbuf)
            Else
                BandWidth3(mb, ncbuf, ncbufb)
            End If

            ic = 0
            ' The first trial is always kept; later ones are kept only when strictly narrower, so
            ' ties favour the earlier axis.
            If ie = 1 Or mb < imx Then ic = 1
            If ic > 0 Then
                For j = 1 To 3
                    kcobuf(j) = kbuf(j)
                Next j
                imx = mb
            End If
        Next ie

        ' ncbuf holds the last trial, not the best one, so the best keys are sorted again before
        ' copying.
        If imx < mbs Then
            For j = 1 To 3
                kbuf(j) = kcobuf(j)
            Next j
            Call ShellSort2(kbuf, ncbuf, xbuf, ybuf, zbuf)
            If Ntype = 3 Then NvarPSet2(ncbuf, ncbufb)
            If Ntype < 3 Then
                BandWidth2(mb, ncbuf)
            Else
                BandWidth3(mb, ncbuf, ncbufb)
            End If

            For ip = 1 To Npoint
                Kcomp(ip) = ncbuf(ip)
            Next ip
            If Ntype = 3 Then
                For j = 1 To Npoint
                    NvarP(j) = ncbufb(j)
                Next j
            End If
        Else
            ' No trial beat the input order, so the identity numbering stays and the band is mbs.
            mb = mbs
        End If

        ' KRcomp is the inverse numbering: KRcomp(Kcomp(n)) = n.
        For ip = 1 To Npoint
            jj = Kcomp(ip)
            KRcomp(jj) = ip
        Next ip

    End Sub

    ''' <summary>
    ''' Damped update used from the second pass on when KindDPL is not 1. If the new change tfb −
    ''' tfx exceeds the last change tfx − tfxx, it is cut to the last change's size, or to a fifth
    ''' if that was 0. Then tfb = (tfb + 3·tfx + tfxx)/5. Example: 10, 6, 5 cut the step of 4 to 1,
    ''' giving 7, then (7 + 18 + 5)/5 = 6.
    ''' </summary>
    Private Sub RelaxCalc(ByRef tfb As Double, ByVal tfx As Double, ByVal tfxx As Double)
        Dim dif1, dif2, dif3 As Double

        dif1 = tfb - tfx
        dif2 = Math.Abs(dif1)
        dif3 = Math.Abs(tfx - tfxx)
        If (dif2 > dif3) Then
            If (dif3 = 0.0#) Then
                dif3 = 0.2 * dif2
            End If
            tfb = tfx + (dif1 * dif3 / dif2)
        End If
        tfb = (tfb + 3.0# * tfx + tfxx) / 5.0#
    End Sub

    ''' <summary>
    ''' Damped update for the first pass. A change larger than half of |tfx| is cut to that size and
    ''' the result is averaged with tfx. Example: tfb 10, tfx 4: the step of 6 is cut to 2, giving
    ''' 6, then 5. With tfx 0 the step is quartered and halved, so 8 becomes 1.
    ''' </summary>
    Private Sub RelaxCalc2(ByRef tfb As Double, ByVal tfx As Double)
        Dim dif1, dif2, dif3, w2 As Double

        w2 = 0.5
        dif1 = tfb - tfx
        dif2 = Math.Abs(dif1)
        dif3 = Math.Abs(tfx)
        If (dif2 > w2 * dif3) Then
            If (dif3 = 0.0#) Then
                dif3 = 0.5 * dif2
            End If
            tfb = tfx + (dif1 * w2 * dif3 / dif2)
            tfb = 0.5 * (tfb + tfx)
        End If
    End Sub

    ''' <summary>
    ''' uf1 is the completed fraction and uf2 the rest. Remaining time = elapsed × uf2 / uf1.
    ''' Example: 30 s elapsed, uf2 0.75, uf1 0.25 gives 90 s.
    ''' </summary>
    Private Sub ReqTime(ByVal uf1 As Single, ByVal uf2 As Single, ByVal rsec As Single)

        Dim gr1 As System.Drawing.Graphics = PictureBox1.CreateGraphics()
        Dim str2 As String, timb As String = ""

        ' A negative elapsed time is wrapped by one day's seconds (24·3600).
        If rsec < 0 Then
            rsec = rsec + 86400.0F
        End If
        rsec = rsec * uf2 / uf1
        Call TimConv(timb, rsec)
        str2 = "残り " & timb

        ' Draws the estimate on PictureBox1 and disposes of the graphics object on every call.
        gr1.Clear(System.Drawing.Color.White)
        gr1.DrawString(str2, New System.Drawing.Font("ＭＳ ゴシック", 9), _
            System.Drawing.Brushes.Black, 1.0F, 1.0F)
        gr1.Dispose()

    End Sub

    ''' <summary>
    ''' Opens SwK on the result path and writes the header: the analysis kind for Ntype, Title, the
    ''' input data line and a separator.
    ''' </summary>
    Private Sub ResFile1U()
        Dim str1 As String
        SwK = New IO.StreamWriter(Fy)

        str1 = "＜＜部材３次元体の構造解析結果＞＞"
        Select Case Ntype
            Case 1
                str1 = str1 & "トラス"
            Case 2
                str1 = str1 & "ラーメン"
            Case 3
                str1 = str1 & "トラス・ラーメン混合"
        End Select
        SwK.WriteLine(str1)
        SwK.WriteLine(Title)
        str1 = "［入力データファイル］," & Fm
        SwK.WriteLine(str1)
        SwK.WriteLine("--------------------------------------------------")

    End Sub

    ''' <summary>
    ''' Writes the band width and NumEff under the results heading.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        Dim str1 As String
        SwK.WriteLine("＊＊＊ 計算結果 ＊＊＊")
        str1 = "バンド幅," & Str(mb)
        SwK.WriteLine(str1)
        str1 = "保存配列のインデックス数," & Str(NumEff)
        SwK.WriteLine(str1)
        SwK.WriteLine("--------------------------------------------------")

    End Sub

    ''' <summary>
    ''' Writes the iteration summary when KindDPL is above 0, one displacement line per node, and
    ''' the largest absolute value of each component with its node. It then writes the header for
    ''' the member table ForceCalc produces next. iconv 0 reports a run that did not converge. This
    ''' method also starts CalcRes.
    ''' </summary>
    Private Sub ResFile3(ByVal iconv As Integer, ByVal nk As Integer, ByVal eps As Single)
        Dim str1, str2, str3 As String
        Dim i, j, k, kk As Integer
        Dim xx As Single, xz As Integer
        Dim dispb(6) As Single

        ' Reused as displacement trackers for components 0–6.
        ReDim KPfmax(6), Zfmax(6)


        If KindDPL > 0 Then
            If KindDPL = 1 Then
                SwK.WriteLine("大変形計算を適用")
            Else
                SwK.WriteLine("後変形計算を適用")
            End If
            If iconv = 0 Then
                str1 = "非収束計算回数," & Str(nk)
                SwK.WriteLine(str1)
            Else
                str1 = "収束計算回数," & Str(nk)
                SwK.WriteLine(str1)
            End If
            str1 = "誤差率," & Str(eps)
            SwK.WriteLine(str1)
            SwK.WriteLine("--------------------------------------------------")
        End If

        SwK.WriteLine("＊＊ 変位等の出力 ＊＊")
        If Ntype = 1 Then
            SwK.WriteLine("＜節点番号，δX、δY、δZ＞")
        Else
            SwK.WriteLine("＜節点番号，δX、δY、δZ、θx、θy、θz＞")
        End If


        If Ntype = 1 Then
            xz = 3
        Else
            xz = 6
        End If

        k = 0
        ' Nodes print in original numbering, with their equations found through Kcomp or Lr.
        For i = 1 To Npoint
            If Ntype < 3 Then
                kk = Ndim * (Kcomp(i) - 1)
            Else
                kk = Lr(i) - 1
                xz = NvarP(Kcomp(i))
            End If
            str1 = Str(i)
            xx = 0.0F
            For j = 1 To xz
                dispb(j) = Tf(kk + j)
                ' Component 0 is the squared length of the translation; it is compared as a square
                ' and its root is taken after the loop. Example: (3, 4, 0) stores 25 and reports
                ' 5.
                If j < 4 Then
                    xx = xx + dispb(j) * dispb(j)
                End If
                str1 = str1 & ",  " & Str(dispb(j))
            Next j
            dispb(0) = xx
            SwK.WriteLine(str1)
            ' The first node seeds every component; later nodes replace a value only when theirs
            ' is larger in absolute value.
            If k = 0 Then
                For j = 0 To xz
                    KPfmax(j) = 1
                    Zfmax(j) = dispb(j)
                Next j
                k = 1
            Else
                For j = 0 To xz
                    If System.Math.Abs(dispb(j)) > System.Math.Abs(Zfmax(j)) Then
                        KPfmax(j) = i
                        Zfmax(j) = dispb(j)
                    End If
                Next j
            End If
        Next i

        Zfmax(0) = CSng(System.Math.Sqrt(Zfmax(0)))
        '   最大変位をセットする
        str1 = "注）絶対値の最大。"
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＜変位の最大値データ＞")
        SwK.WriteLine(str1)
        ' CalcRes gathers the summary shown in the final message box; only components 0–3 go into
        ' it.
        CalcRes = "＜変位の最大値データ＞" & Cr & str1
        str1 = "変位項目、  最大値、        節点番号"
        SwK.WriteLine(str1)
        CalcRes = CalcRes & Cr & str1
        For j = 0 To xz
            Select Case j
                Case 0
                    str1 = "全δ"
                Case 1
                    str1 = "δX"
                Case 2
                    str1 = "δY"
                Case 3
                    str1 = "δZ"
                Case 4
                    str1 = "θx"
                Case 5
                    str1 = "θy"
                Case 6
                    str1 = "θz"
            End Select
            If j = 0 Then
                k = 7
            Else
                k = 8
            End If
            str1 = str1 & "," & Space(k)
            str2 = Str(Zfmax(j))
            str3 = Space(16 - Len(str2))
            str1 = str1 & str2 & "," & str3
            str1 = str1 & Str(KPfmax(j))
            SwK.WriteLine(str1)
            If j < 4 Then
                CalcRes = CalcRes & Cr & str1
            End If
        Next j
        ' Column header for the ForceOut lines; it must match ForceOut's order.
        If Ntype = 1 Then
            str1 = "＜要素No.、節点No.、σf、軸力、ＦyB、ＦzB"
            str1 = str1 & "、  τA＞"
        Else
            str1 = "＜要素No.、節点No.、σf、軸力、ＦyB、ＦzB、ＭxB、ＭyB、ＭzB"
            str1 = str1 & "、     σbU、σbL、σAU、σAL、τA、τp＞"
        End If
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＊＊ 応力・軸力等の出力 ＊＊")
        SwK.WriteLine(str1)
    End Sub

    ''' <summary>
    ''' Writes the extremes FMaxMin collected: the max for every item, and the min only where it is
    ''' tracked. Values and element numbers are padded to fixed widths, and selected lines are added
    ''' to CalcRes.
    ''' </summary>
    Private Sub ResFile4()
        Dim str1, str2, str3, abuf As String, i, j As Integer
        abuf = ""
        str1 = "注）正負の最大、最小。"
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＜応力・軸力等の最大・最小値データ＞")
        SwK.WriteLine(str1)
        CalcRes = CalcRes & Cr & "＜応力の最大・最小値データ＞"
        CalcRes = CalcRes & Cr & str1
        str1 = "変数項目、    変数値、         要素番号、   節点番号"
        SwK.WriteLine(str1)
        CalcRes = CalcRes & Cr & str1

        Dim nchar As Integer
        ' Truss: items 0–4 with minima for 0–3. CalcRes gets the max of items 0 and 4 and the min
        ' of item 0.
        If Ntype = 1 Then
            '   最大五品目 Axial-stress, axial force, Fy, Fz, and ta0
            For i = 0 To 4
                Select Case i
                    Case 0
                        abuf = "軸σf "
                        nchar = 5
                    Case 1
                        abuf = "軸力 "
                        nchar = 6
                    Case 2
                        abuf = "剪断ＦyB "
                        nchar = 2
                    Case 3
                        abuf = "剪断ＦzB "
                        nchar = 2
                    Case 4
                        abuf = "剪断τA "
                        nchar = 3
                End Select
                For j = 1 To 2
                    '     max.
                    Select Case j
                        Case 1
                            str1 = abuf & "max," & Space(nchar)
                            str2 = Str(Zfmax(i))
                            ' Space(16 − Len) pads the value so the element column lines up;
                            ' element numbers are padded to 12.
                            str3 = Space(16 - Len(str2))
                            str1 = str1 & str2 & "," & str3
                            str2 = Str(KEfmax(i))
                            str3 = Space(12 - Len(str2))
                            str1 = str1 & str2 & "," & str3
                            str1 = str1 & Str(KPfmax(i))
                            SwK.WriteLine(str1)
                            If i = 0 Or i > 3 Then CalcRes = CalcRes & Cr & str1
                            '     min.
                        Case 2
                            If i < 4 Then
                                str1 = abuf & "min," & Space(nchar)
                                str2 = Str(Zfmin(i))
                                str3 = Space(16 - Len(str2))
                                str1 = str1 & str2 & "," & str3
                                str2 = Str(KEfmin(i))
                                str3 = Space(12 - Len(str2))
                                str1 = str1 & str2 & "," & str3
                                str1 = str1 & Str(KPfmin(i))
                                SwK.WriteLine(str1)
                                If i = 0 Then CalcRes = CalcRes & Cr & str1
                            End If
                    End Select
                Next j
            Next i
        Else
            '   Strength data.
            '   最大十一品目 Axial-stress,etc. ,.
            For i = 0 To 10
                ' Other models: items 0–10, with minima for 0–8 only, since 9 and 10 are tracked
                ' as maxima. CalcRes gets items 0 and 7–10.
                Select Case i
                    Case 0
                        abuf = "軸σf "
                        nchar = 5
                    Case 1
                        abuf = "軸力 "
                        nchar = 6
                    Case 2
                        abuf = "剪断ＦyB "
                        nchar = 2
                    Case 3
                        abuf = "剪断ＦzB "
                        nchar = 2
                    Case 4
                        abuf = "捩りＭxB "
                        nchar = 2
                    Case 5
                        abuf = "曲げＭyB "
                        nchar = 2
                    Case 6
                        abuf = "曲げＭzB "
                        nchar = 2
                    Case 7
                        abuf = "曲げσb "
                        nchar = 3
                    Case 8
                        abuf = "合計σA "
                        nchar = 3
                    Case 9
                        abuf = "剪断τA "
                        nchar = 3
                    Case 10
                        abuf = "捩りτp "
                        nchar = 3
                End Select
                For j = 1 To 2
                    '     max.
                    Select Case j
                        Case 1
                            str1 = abuf & "max," & Space(nchar)
                            str2 = Str(Zfmax(i))
                            str3 = Space(16 - Len(str2))
                            str1 = str1 & str2 & "," & str3
                            str2 = Str(KEfmax(i))
                            str3 = Space(12 - Len(str2))
                            str1 = str1 & str2 & "," & str3
                            str1 = str1 & Str(KPfmax(i))
                            SwK.WriteLine(str1)
                            If i = 0 Or i > 6 Then CalcRes = CalcRes & Cr & str1
                            '     min.
                        Case 2
                            If i < 9 Then
                                str1 = abuf & "min," & Space(nchar)
                                str2 = Str(Zfmin(i))
                                str3 = Space(16 - Len(str2))
                                str1 = str1 & str2 & "," & str3
                                str2 = Str(KEfmin(i))
                                str3 = Space(12 - Len(str2))
                                str1 = str1 & str2 & "," & str3
                                str1 = str1 & Str(KPfmin(i))
                                SwK.WriteLine(str1)
                                If i = 0 Or i > 6 Then CalcRes = CalcRes & Cr & str1
                            End If
                    End Select
                Next j
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Imposes u_k = ub on equation k in the skyline. Every stored entry in column k above the
    ''' diagonal and in row k to its right is moved to the right-hand side as −K·ub and zeroed. Then
    ''' the diagonal becomes 1 and Tf(k) = ub. Example: K(2,3) = 5 and ub 0.1 take 0.5 from Tf(2).
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        'called by Bars3Cal3_Load
        Dim j As Integer, kj As Integer, kk As Integer

        If k > 1 Then
            kj = k - mb + 1
            If kj < 1 Then
                kj = 1
            End If

            ' kj is reassigned inside both loops, but For evaluates its bounds once, so the loop
            ' ranges are unaffected. Rewriting these as While loops would change that.
            For j = kj To k - 1
                kk = k - j
                kj = Idiag(k) - kk
                If kj > Idiag(k - 1) Then
                    If ub <> 0.0# Then Tf(j) = Tf(j) - Tk(kj) * ub
                    Tk(kj) = 0.0#
                End If
            Next j
        End If

        ' Row k to the right: entry (k, k+j−1) lives in column k+j−1 and exists only if that
        ' column's profile reaches row k.
        If k < Nall Then
            kj = mb
            If k + mb - 1 > Nall Then
                kj = Nall - k + 1
            End If
            For j = 2 To kj
                kk = Idiag(k + j - 1) - j + 1
                If kk > Idiag(k + j - 2) Then
                    If ub <> 0.0# Then
                        kj = k + j - 1
                        Tf(kj) = Tf(kj) - Tk(kk) * ub
                    End If
                    Tk(kk) = 0.0#
                End If
            Next j
        End If

        ' With every other entry of row and column k zeroed, this makes the equation read u_k = ub
        ' exactly, and no other equation still refers to u_k.
        Tk(Idiag(k)) = 1.0#
        Tf(k) = ub

    End Sub

    ''' <summary>
    ''' Returns in kcbuf the position of each node after sorting by the keys in kbuf. The primary
    ''' key is read from Xdata, Ydata or Zdata, while MiniSort2 reads the secondary and tertiary
    ''' keys from xbuf, ybuf and zbuf.
    ''' </summary>
    Private Sub ShellSort2(ByVal kbuf() As Integer, ByRef kcbuf() As Integer, _
                           ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        Dim buf1(Npoint) As Integer
        Dim work(Npoint) As Single

        Dim i As Integer

        Select Case kbuf(1)
            Case 1
                For i = 1 To Npoint
                    buf1(i) = i
                    work(i) = Xdata(i)
                Next i

            Case 2
                For i = 1 To Npoint
                    buf1(i) = i
                    work(i) = Ydata(i)
                Next i

            Case 3
                For i = 1 To Npoint
                    buf1(i) = i
                    work(i) = Zdata(i)
                Next i
        End Select

        Call ShellSortStd(Npoint, buf1, work)

        Call MiniSort2(kbuf, buf1, work, xbuf, ybuf, zbuf)

        ' buf1 lists nodes in sorted order, and inverting it gives each node's position. Example:
        ' the order (3, 1, 2) gives kcbuf(3) = 1, kcbuf(1) = 2 and kcbuf(2) = 3.
        For i = 1 To Npoint
            kcbuf(buf1(i)) = i
        Next i

    End Sub

    ''' <summary>
    ''' Shell sort into ascending work, moving nsort along with it. The gap halves from nx/2 down to
    ''' 1, with an insertion sort at each gap. Equal keys are shifted too, so their order is not
    ''' kept. An nx of 1 or less leaves both arrays unchanged.
    ''' </summary>
    Private Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)

        Dim ie As Integer
        Dim i As Integer, j As Integer
        Dim lz As Single
        Dim nz As Integer

        ie = nx
        Do While ie > 1
            ie = ie \ 2
            For j = ie + 1 To nx
                lz = work(j)
                nz = nsort(j)
                i = j - ie
label_5:
                '   まだ途中で不等号を満たして下さい
                If work(i) < lz Then GoTo label_6
                ' Shifts a larger or equal key up by one gap and steps back until a smaller key or
                ' the start is reached.
                work(i + ie) = work(i)
                nsort(i + ie) = nsort(i)
                i = i - ie
                If i > 0 Then GoTo label_5
label_6:
                work(i + ie) = lz
                nsort(i + ie) = nz
            Next j
        Loop
    End Sub

    ''' <summary>
    ''' Factors Tk in place as LDLᵀ, column by column. For column i and each row j in its profile,
    ''' it subtracts Σ U(k,i)·D(k)·U(k,j) over the rows both columns reach. It then divides by D(j)
    ''' when j &lt; i, or leaves D(i) on the diagonal. Column 1 needs no work, so i starts at 2.
    ''' </summary>
    Private Sub Solver1()
        Dim gr1 As System.Drawing.Graphics = PictureBox2.CreateGraphics()
        Dim myFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim i, j, k, jk, ij, ik, istart, mm, kduni, kb, kvar, m2 As Integer
        Dim ff, kv As Single, rm As Single, zcount As Single, uf2 As Single
        Dim qff As Double
        Dim str1, str2 As String

        str2 = ""
        str1 = "ｿﾙﾊﾞｰ1 計算中   "
        Call TimCal(1, str2)
        str1 = str1 & str2
        gr1.Clear(System.Drawing.Color.White)
        gr1.DrawString(str1, myFont, myBrush, 1.0F, 1.0F)
        System.Windows.Forms.Application.DoEvents()
        mm = 0
        rm = 0.8F
        zcount = Nall / 10.0# - 0.001
        kv = zcount
        For i = 2 To Nall
            ' kduni + j addresses entry (j, i), and kb is the first row stored in column i.
            kduni = Idiag(i) - i
            kb = Idiag(i - 1) - kduni + 1
            For j = kb To i
                qff = 0.0#
                ij = Idiag(j) - j
                ' m2 is the first row of column j, so the sum starts where both columns have
                ' entries.
                m2 = Idiag(j - 1) - ij + 1
                If m2 > kb Then
                    istart = m2
                Else
                    istart = kb
                End If
                jk = kduni + j
                If istart <= (j - 1) Then
                    For k = istart To j - 1
                        m2 = kduni + k
                        kvar = Idiag(k)
                        ik = ij + k
                        qff = qff + Tk(m2) * Tk(kvar) * Tk(ik)
                    Next k
                End If
                ' When j equals i the diagonal becomes D(i); otherwise the entry becomes U(j,i).
                If j = i Then
                    m2 = Idiag(i)
                    Tk(m2) = Tk(m2) - qff
                Else
                    kvar = Idiag(j)
                    Tk(jk) = (Tk(jk) - qff) / Tk(kvar)
                End If
            Next j
            ' In a single linear run the solver also drives the progress bar, about every tenth of
            ' the equations, from 26 toward 80 percent as rm drops by 0.06 each time. Example:
            ' Nall 100 updates after every 10 rows.
            If KindDPL = 0 Then
                kv = kv - 1
                If kv <= 0 Then
                    rm = rm - 0.06
                    uf2 = 1.0F - rm
                    ff = rm * Fw1 + uf2 * Fw2
                    ProgressBar1.Value = CInt(100.0F * ff / Fw2)
                    kv = zcount
                End If
            End If
            ' DoEvents runs every thousandth column to keep the form responsive.
            If mm < 999 Then
                mm = mm + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                mm = 0
            End If
        Next i
        gr1.Dispose()

    End Sub

    ''' <summary>
    ''' Solves with the factors from Solver1. The forward pass computes y_j = f_j − Σ U(i,j)·y_i,
    ''' each entry is divided by D with a stop on a zero pivot, and the backward pass computes x_j =
    ''' y_j − Σ U(j,i)·x_i over the next mh − 1 columns. Tf ends up holding the displacements.
    ''' </summary>
    Private Sub Solver2(ByVal mh As Integer)
        '   For 3-D frame structure.
        Dim gr1 As System.Drawing.Graphics = PictureBox2.CreateGraphics()
        Dim myFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim i, j, jd, jk, ji, jm, ijn As Integer
        Dim qff As Double
        Dim sf1, msf1 As String

        sf1 = ""
        msf1 = "ｿﾙﾊﾞｰ2 計算中   "
        Call TimCal(1, sf1)
        msf1 = msf1 & sf1
        gr1.Clear(System.Drawing.Color.White)
        gr1.DrawString(msf1, myFont, myBrush, 1.0F, 1.0F)

        System.Windows.Forms.Application.DoEvents()
        For j = 2 To Nall
            qff = 0.0#
            jk = Idiag(j) - j
            ji = Idiag(j - 1) - jk + 1
            ' ji is the first row of column j, so a column holding only its diagonal adds nothing.
            If ji < j Then
                For i = ji To j - 1
                    ijn = jk + i
                    qff = qff + Tk(ijn) * Tf(i)
                Next i
            End If
            Tf(j) = Tf(j) - qff
        Next j

        ' A zero pivot ends the program through End after the message.
        For j = 1 To Nall
            jd = Idiag(j)
            If Tk(jd) = 0.0# Then
                msf1 = "ｿﾙﾊﾞｰ2でﾋﾟﾎﾞｯﾄが0になりました！"
                MsgBox(msf1, MsgBoxStyle.OkOnly, "計算エラー")
                End
            End If
            Tf(j) = Tf(j) / Tk(jd)
        Next j

        j = Nall - 1
label_16:

        If j >= 1 Then
            ji = j + 1
            jd = ji + mh - 1
            If jd > Nall Then jd = Nall
            qff = 0.0#
            For i = ji To jd
                ' The left side is the first row of column i, so U(j,i) is used only when column i
                ' reaches row j.
                If Idiag(i - 1) - Idiag(i) + i + 1 <= j Then
                    jm = Idiag(i) - i + j
                    qff = qff + Tk(jm) * Tf(i)
                End If
            Next i
            Tf(j) = Tf(j) - qff
            j = j - 1
            GoTo label_16
        End If

        gr1.Dispose()

    End Sub

    ''' <summary>
    ''' Adds springs after element assembly and before restraints. A spring with second node 0
    ''' changes only the first three diagonals of its node. A spring joining two nodes acts along
    ''' the line between their input coordinates: it changes both nodes' translational blocks and
    ''' the block coupling them, with loads of opposite sign at the two ends.
    ''' </summary>
    Private Sub SpringSet()
        '   バネの処理
        '　　called by Bars3Cal3_Load
        Dim i, j, j1, j2, ub, kk, ka, kb As Integer
        Dim kc, ii, kdouble As Integer
        Dim sgn As Single
        Dim cosu(3), a1(3), b1(3), qa(3), pa(3) As Single

        For i = 1 To Nspring
            If KPspring(i, 2) = 0 Then
                '  バネの片端が基礎と繋がっている場合(一箇所の基礎問題)
                If Ntype < 3 Then
                    kdouble = Ndim * (Kcomp(KPspring(i, 1)) - 1)
                Else
                    kdouble = Lr(KPspring(i, 1)) - 1
                End If
                ' Subtracts Cspring(i, j) from the diagonal of each translation and adds
                ' Fspring(i, j) to the right-hand side.
                For j = 1 To 3
                    kdouble = kdouble + 1
                    ub = Idiag(kdouble)
                    Tk(ub) = Tk(ub) - Cspring(i, j)
                    Tf(kdouble) = Tf(kdouble) + Fspring(i, j)
                Next j
            Else
                '  バネが二箇所で繋がっている場合
                kc = KPspring(i, 1)
                ii = KPspring(i, 2)
                a1(1) = Xdata(kc)
                a1(2) = Ydata(kc)
                a1(3) = Zdata(kc)
                b1(1) = Xdata(ii)
                b1(2) = Ydata(ii)
                b1(3) = Zdata(ii)
                '　複数の点から点１の始点を求める
                Call CosCalc2(a1, b1, cosu)

                '   バネ数直角成分決定
                For j = 1 To 3
                    ' qa and pa are the spring constant and load of component 1 projected onto the
                    ' spring line.
                    qa(j) = Cspring(i, 1) * cosu(j)
                    pa(j) = Fspring(i, 1) * cosu(j)
                Next j

                '   バネ荷重の処理
                If Ntype < 3 Then
                    kc = Ndim * (Kcomp(kc) - 1)
                    ii = Ndim * (Kcomp(ii) - 1)
                Else
                    kc = Lr(kc) - 1
                    ii = Lr(ii) - 1
                End If
                ' ub is reused as an end counter: 1 for node kc with load sign +, 2 for node ii
                ' with sign −. Diagonal blocks get −C·cᵢ·cⱼ and the coupling block gets +C·cᵢ·cⱼ.
                For ub = 1 To 2
                    If ub = 1 Then
                        kk = kc
                        sgn = 1.0F
                    Else
                        kk = ii
                        sgn = -1.0F
                    End If
                    '   バネ
                    For j1 = 1 To 3
                        kk = kk + 1
                        ka = Idiag(kk)
                        Tk(ka) = Tk(ka) - qa(j1) * cosu(j1)
                        Tf(kk) = Tf(kk) + sgn * pa(j1)
                        ' Only entries above the diagonal are stored: within a node's block only
                        ' j2 > j1, and the coupling block goes to the node with the lower
                        ' equations, hence the two branches on kc < ii. These entries exist in Tk
                        ' because InitialSet2 counts two-node springs as connections.
                        If j1 < 3 Then
                            For j2 = j1 + 1 To 3
                                kb = kk + j2 - j1
                                ka = Idiag(kb) - kb + kk
                                Tk(ka) = Tk(ka) - qa(j1) * cosu(j2)
                            Next j2
                        End If
                        If ub = 1 And kc < ii Then
                            For j2 = 1 To 3
                                kb = ii + j2
                                ka = Idiag(kb) - kb + kk
                                Tk(ka) = Tk(ka) + qa(j1) * cosu(j2)
                            Next j2
                        ElseIf ub = 2 And ii < kc Then
                            For j2 = 1 To 3
                                kb = kc + j2
                                ka = Idiag(kb) - kb + kk
                                Tk(ka) = Tk(ka) + qa(j1) * cosu(j2)
                            Next j2

                        End If
                    Next j1
                Next ub

            End If

        Next i

    End Sub

    ''' <summary>
    ''' Adds the global element matrix Ek into Tk through NPrefer. Only Ek(i, j) with j ≥ i is read,
    ''' and each pair is sent to (smaller, larger) equation, which suffices because Ek is symmetric.
    ''' Slots mapped to 0 are skipped.
    ''' </summary>
    Private Sub Store()
        Dim i, j, k, l, kn, k0, k1 As Integer

        For i = 1 To Nvar
            k0 = NPrefer(i)
            If k0 <= 0 Then GoTo label_120
            For j = i To Nvar
                k1 = NPrefer(j)
                If k1 <= 0 Then GoTo label_110
                If k0 <= k1 Then
                    k = k0
                    l = k1
                Else
                    k = k1
                    l = k0
                End If
                kn = Idiag(l) - l + k
                Tk(kn) = Tk(kn) + Ek(i, j)
label_110:
            Next j
label_120:
        Next i

    End Sub

    ''' <summary>
    ''' Splits seconds into hours, minutes and seconds, rounding the seconds after adding 1.
    ''' Example: 3725.4 gives 1 h, 2 min and CInt(6.4) = 6 s.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        Dim rhour, rmin As Single

        rhour = Int(rsec / 3600.0F)
        rsec = rsec - rhour * 3600.0F
        rmin = Int(rsec / 60.0F)
        rsec = CInt(rsec + 1.0F - rmin * 60.0F)
        tima = Str(rhour) & "h" & Str(rmin) & "min" & Str(rsec) & "s"

    End Sub

    ''' <summary>
    ''' Seconds from date1 to date2 by time of day, adding one day when the dates differ. Example:
    ''' 23:59:50 to 00:00:10 the next day gives 86410 − 86390 = 20.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As DateTime, ByVal date2 As DateTime) As Single

        Dim ss1, ss2 As Single

        ss2 = 0.0F
        If (date1.Date <> date2.Date) Then
            ss2 = 24 * 3600.0F
        End If
        ss1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        ss1 = ss1 + 0.001 * date1.Millisecond
        ss2 = ss2 + 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        ss2 = ss2 + 0.001 * date2.Millisecond

        TimeLap = ss2 - ss1
    End Function

    ''' <summary>
    ''' Copies the three local axes as rows into each diagonal 3 × 3 block of Trans: two blocks for
    ''' the truss, four otherwise. ElemMatrix zeroes Trans first, because the off-diagonal blocks
    ''' are never written.
    ''' </summary>
    Private Sub TransMatrix(ByVal ie As Integer)

        Dim ddd As Double
        Dim i, j As Integer
        Dim cosa(3, 3) As Double
        '   called by ElemMatrix

        For i = 1 To 3
            For j = 1 To 3
                Select Case j
                    Case 1
                        ddd = CosXBar(ie, i)
                    Case 2
                        ddd = CosYBar(ie, i)
                    Case 3
                        ddd = CosZBar(ie, i)
                End Select
                cosa(j, i) = ddd
            Next
        Next

        For i = 1 To 3
            For j = 1 To 3
                ddd = cosa(i, j)
                Trans(i, j) = ddd
                Trans(i + 3, j + 3) = ddd
                If Ntype > 1 Then
                    Trans(i + 6, j + 6) = ddd
                    Trans(i + 9, j + 9) = ddd
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recomputes each member's local y axis from the deformed chord before a new pass. It takes
    ''' the chord plus the displacement difference from Tfx, the roll angle from AngleYBar, an
    ''' elevation angle and an in-plane angle, which TMatrixCos turns into TransMat. CosYBar is then
    ''' read from TransMat applied to (0, 0, 1, 1).
    ''' </summary>
    Private Sub VCosCalc2()
        Dim c3 As Single, cosw As Single
        Dim aval1(3) As Single, sbuf(4) As Single
        Dim phase As Single, fact As Single
        Dim rcose As Single
        Dim i, j, js As Integer, k1, k2 As Integer

        phase = 1.570796F
        fact = 0.017453294F
        For js = 1 To Nelem
            k1 = NNelem(js, 1)
            k2 = NNelem(js, 2)
            aval1(1) = Xdata(k2) - Xdata(k1)
            aval1(2) = Ydata(k2) - Ydata(k1)
            aval1(3) = Zdata(k2) - Zdata(k1)
            '   附加条件による付加変位を加えて長さを計算する
            If Ntype < 3 Then
                k1 = Ndim * (Kcomp(k1) - 1)
                k2 = Ndim * (Kcomp(k2) - 1)
            Else
                k1 = Lr(k1) - 1
                k2 = Lr(k2) - 1
            End If
            aval1(1) = aval1(1) + Tfx(k2 + 1) - Tfx(k1 + 1)
            aval1(2) = aval1(2) + Tfx(k2 + 2) - Tfx(k1 + 2)
            aval1(3) = aval1(3) + Tfx(k2 + 3) - Tfx(k1 + 3)
            '  震動軸を求める
            sbuf(4) = -AngleYBar(js) * fact
            ' A chord with a negative z component is reversed and the roll negated, so the angles
            ' below are always found for a chord with z ≥ 0.
            If aval1(3) < 0.0# Then
                sbuf(4) = -sbuf(4)
                '  y軸を0度とすれば
                For i = 1 To 3
                    aval1(i) = -aval1(i)
                Next i
            End If

            j = 0
            ' The level and vertical tests and the angles all read the deformed chord in aval1.
            If aval1(3) = 0.0# Then
                sbuf(2) = 0.0F
            Else
                ' A chord along z gets elevation phase and in-plane angle 0, and j = 1 skips the
                ' in-plane branch.
                If aval1(1) = 0.0# And aval1(2) = 0.0# Then
                    sbuf(2) = phase
                    j = 1
                    sbuf(3) = 0.0F
                Else
                    rcose = 0.0#
                    For i = 1 To 2
                        rcose = rcose + aval1(i) * aval1(i)
                    Next i
                    c3 = CSng(System.Math.Sqrt(rcose))
                    ' Elevation is −atan(z component / horizontal length).
                    sbuf(2) = -CSng(System.Math.Atan(aval1(3) / c3))
                End If
            End If

            '   方向余弦を求める
            If j = 0 Then
                ' In-plane angle from atan(y/x): the axis cases are set directly, and Pai is added
                ' when x is negative.
                If aval1(1) = 0.0# Then
                    If aval1(2) > 0.0# Then
                        sbuf(3) = phase
                    Else
                        sbuf(3) = -phase
                    End If
                ElseIf aval1(2) = 0.0# Then
                    If aval1(1) > 0.0# Then
                        sbuf(3) = 0.0F
                    Else
                        sbuf(3) = Pai
                    End If
                Else
                    sbuf(3) = CSng(System.Math.Atan(aval1(2) / aval1(1)))
                    If aval1(1) < 0.0# Then sbuf(3) = sbuf(3) + Pai
                End If
            End If
            '   新しい座標系の座標をセットする
            '   直角成分への変換マトリクス
            TMatrixCos(sbuf(4), sbuf(2), sbuf(3))

            '   方向余弦を与える
            sbuf(1) = 0.0F
            ' Rows 1–3 of TransMat times (0, 0, 1, 1) sum their third and fourth columns into
            ' CosYBar.
            sbuf(2) = 0.0F
            sbuf(3) = 1.0F
            sbuf(4) = 1.0F
            For i = 1 To 3
                cosw = 0.0F
                For j = 1 To 4
                    cosw = cosw + TransMat(i, j) * sbuf(j)
                Next j
                CosYBar(js, i) = cosw
            Next i
        Next js
    End Sub

    ''' <summary>
    ''' Self weight for Ntype 1 and 2. Each member's weight is material column 3 × column 4 ×
    ''' length; each GravMulti component of it is split onto the local y, z and x axes and applied
    ''' half at each end. Ntype 2 also gets end moments of (half share)·L/6. Like HLoadSet, it adds
    ''' to Tf and the Bar arrays.
    ''' </summary>
    Private Sub WeightLoad()
        '   自重の処理
        '   called by Bars3Cal3_Load

        Dim i As Integer, j As Integer, k As Integer, n As Integer
        Dim swy As Double, p1 As Double, p2 As Double, p3 As Double
        Dim cof1 As Double, cof2 As Double, cof3 As Double
        Dim gss As Double, dens As Double, coa As Double
        Dim ph As Double, pm As Double
        Dim indf(2) As Integer, indv As Integer, m As Integer

        ' Material columns are reread only when the material number changes from the previous
        ' member; m starting at 0 forces the first read.
        m = 0
        For i = 1 To Nelem
            n = NumMat(i)
            If n <> m Then
                m = n
                dens = DataMat(n, 3)
                gss = DataMat(n, 4)
            End If
            ' Members whose column 3 value is not above 0 get no self weight.
            If dens > 0.0# Then
                For j = 1 To 2
                    k = NNelem(i, j)
                    indf(j) = Ndim * (Kcomp(k) - 1)
                Next j
                swy = dens * gss * RlenBar(i)

                For j = 1 To 3
                    If GravMulti(j) <> 0.0F Then

                        ' cof1–cof3 are coa projected onto the local axes, since component j of
                        ' each axis vector is its share of global direction j. Example: weight 12,
                        ' GravMulti (0, 0, −1) and local y along global z give cof2 = −12. That
                        ' puts −6 at each end and, for Ntype 2, pm = −6·L/6 = −L.
                        coa = swy * GravMulti(j)

                        '   y軸
                        cof2 = coa * CosYBar(i, j)
                        '   z軸
                        cof3 = coa * CosZBar(i, j)
                        '   x軸
                        cof1 = coa * CosXBar(i, j)

                        '  １軸を中心としたY軸方向の自重の処
                        If cof2 <> 0.0# Then
                            '    Y軸方向
                            ph = 0.5 * cof2
                            p1 = ph * CosYBar(i, 1)
                            p2 = ph * CosYBar(i, 2)
                            p3 = ph * CosYBar(i, 3)
                            For k = 1 To 2
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + p1
                                Tf(indv + 2) = Tf(indv + 2) + p2
                                Tf(indv + 3) = Tf(indv + 3) + p3
                            Next k
                            BarYShear(i, 1) = BarYShear(i, 1) - ph
                            BarYShear(i, 2) = BarYShear(i, 2) - ph
                            If Ntype = 2 Then
                                ' pm = ph·L/6 equals w·L²/12 for w = 2·ph/L, and its sign flips at
                                ' end 2.
                                pm = ph * RlenBar(i) / 6.0#
                                p1 = pm * CosZBar(i, 1)
                                p2 = pm * CosZBar(i, 2)
                                p3 = pm * CosZBar(i, 3)
                                For k = 1 To 2
                                    indv = indf(k)
                                    If k = 2 Then
                                        p1 = -p1
                                        p2 = -p2
                                        p3 = -p3
                                    End If
                                    Tf(indv + 4) = Tf(indv + 4) + p1
                                    Tf(indv + 5) = Tf(indv + 5) + p2
                                    Tf(indv + 6) = Tf(indv + 6) + p3
                                Next k
                                BarZMoment(i, 1) = BarZMoment(i, 1) - pm
                                BarZMoment(i, 2) = BarZMoment(i, 2) + pm
                            End If
                        End If

                        '  １軸を中心としたZ軸方向の自重の処理
                        If cof3 <> 0.0# Then
                            '    Z軸方向
                            ph = 0.5 * cof3
                            p1 = ph * CosZBar(i, 1)
                            p2 = ph * CosZBar(i, 2)
                            p3 = ph * CosZBar(i, 3)
                            For k = 1 To 2
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + p1
                                Tf(indv + 2) = Tf(indv + 2) + p2
                                Tf(indv + 3) = Tf(indv + 3) + p3
                            Next k
                            BarZShear(i, 1) = BarZShear(i, 1) - ph
                            BarZShear(i, 2) = BarZShear(i, 2) - ph
                            If Ntype = 2 Then
                                ' Moments from the local z share turn about local y in the
                                ' opposite sense, hence the minus sign.
                                pm = -ph * RlenBar(i) / 6.0#
                                p1 = pm * CosYBar(i, 1)
                                p2 = pm * CosYBar(i, 2)
                                p3 = pm * CosYBar(i, 3)
                                For k = 1 To 2
                                    indv = indf(k)
                                    If k = 2 Then
                                        p1 = -p1
                                        p2 = -p2
                                        p3 = -p3
                                    End If
                                    Tf(indv + 4) = Tf(indv + 4) + p1
                                    Tf(indv + 5) = Tf(indv + 5) + p2
                                    Tf(indv + 6) = Tf(indv + 6) + p3
                                Next k
                                BarYMoment(i, 1) = BarYMoment(i, 1) - pm
                                BarYMoment(i, 2) = BarYMoment(i, 2) + pm
                            End If
                        End If

                        '   軸方向の集中荷重の処理
                        If cof1 <> 0.0# Then
                            ' Axial share: half at each end along the member, with end 1 + and end
                            ' 2 − in BarForce.
                            ph = 0.5 * cof1
                            p1 = ph * CosXBar(i, 1)
                            p2 = ph * CosXBar(i, 2)
                            p3 = ph * CosXBar(i, 3)
                            For k = 1 To 2
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + p1
                                Tf(indv + 2) = Tf(indv + 2) + p2
                                Tf(indv + 3) = Tf(indv + 3) + p3
                            Next k
                            BarForce(i, 1) = BarForce(i, 1) + ph
                            BarForce(i, 2) = BarForce(i, 2) - ph
                        End If
                    End If
                Next j
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Self weight for the mixed model. It works like WeightLoad, but equations come from Lr, end
    ''' shares and moments follow KindElem as in HLoadSet2, and only members with KindElem above 1
    ''' get moments. cof2 and cof3 are total weights, so cof·L/8 and cof·L/12 equal w·L²/8 and
    ''' w·L²/12.
    ''' </summary>
    Private Sub WeightLoad2()
        '   自重の処理
        '   called by Bars3Cal3_Load

        Dim i As Integer, j As Integer, k As Integer, n As Integer
        Dim swy As Double, p1 As Double, p2 As Double, p3 As Double
        Dim cof1 As Double, cof2 As Double, cof3 As Double
        Dim gss As Double, dens As Double, coa As Double
        Dim coee4 As Double, coee5 As Double, coee8(2) As Double
        Dim indf(2) As Integer, indv As Integer, m As Integer
        Dim coey As Double, cra1 As Single, coez As Double

        cra1 = CSng(1.0# - Crate)
        m = 0
        For i = 1 To Nelem
            n = NumMat(i)
            If n <> m Then
                m = n
                dens = DataMat(n, 3)
                gss = DataMat(n, 4)
            End If
            If dens > 0.0# Then
                For j = 1 To 2
                    k = NNelem(i, j)
                    indf(j) = Lr(k) - 1
                Next j
                swy = dens * gss * RlenBar(i)

                For j = 1 To 3
                    If GravMulti(j) <> 0.0F Then

                        coa = swy * GravMulti(j)
                        '   y軸
                        cof2 = coa * CosYBar(i, j)
                        '   z軸
                        cof3 = coa * CosZBar(i, j)
                        '   x軸
                        cof1 = coa * CosXBar(i, j)

                        '  １軸を中心としたY軸方向の自重の処理
                        If cof2 <> 0.0# Then
                            ' Example, kind 3 with cof2 16, L 2 and Crate 0.001: the shares 6 and
                            ' 10 blend to 6.002 and 9.998. coee4 = 0.001·16·2/12 ≈ 0.00267 and
                            ' coee5 = 0.999·4 + 0.00267 ≈ 3.99867, the same as a load of 8 per
                            ' length in HLoadSet2.
                            Select Case KindElem(i)
                                Case 3
                                    ' Analysis with internal force for parabolic variation.
                                    coee8(1) = 0.375# * cof2
                                    coee8(2) = 0.625# * cof2
                                    coey = cof2 * RlenBar(i) / 8.0#
                                Case 4
                                    ' Analysis with internal force for parabolic variation.
                                    coee8(1) = 0.625# * cof2
                                    coee8(2) = 0.375# * cof2
                                    coey = cof2 * RlenBar(i) / 8.0#
                                Case Else ' 1, 2
                                    ' Analysis with internal force for linear variation.
                                    coee8(1) = 0.5# * cof2
                                    coee8(2) = coee8(1)
                                    coey = cof2 * RlenBar(i) / 12.0#
                            End Select
                            If KindElem(i) = 2 Then
                                coee4 = coey
                                coee5 = coey
                            ElseIf KindElem(i) > 2 Then
                                ' p1 is reused here as the Crate share of the rigid half split.
                                p1 = Crate * 0.5 * cof2
                                coee8(1) = cra1 * coee8(1) + p1
                                coee8(2) = cra1 * coee8(2) + p1
                                If KindElem(i) = 3 Then
                                    coee4 = Crate * cof2 * RlenBar(i) / 12.0#
                                    coee5 = cra1 * coey + coee4
                                Else
                                    coee5 = Crate * cof2 * RlenBar(i) / 12.0#
                                    coee4 = cra1 * coey + coee5
                                End If
                            End If
                            '    Y軸方向
                            For k = 1 To 2
                                ' The end 1 moment is added and the end 2 moment subtracted along
                                ' local z, as in HLoadSet2.
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + coee8(k) * CosYBar(i, 1)
                                Tf(indv + 2) = Tf(indv + 2) + coee8(k) * CosYBar(i, 2)
                                Tf(indv + 3) = Tf(indv + 3) + coee8(k) * CosYBar(i, 3)
                                If KindElem(i) > 1 Then
                                    If k = 1 Then
                                        Tf(indv + 4) = Tf(indv + 4) + coee4 * CosZBar(i, 1)
                                        Tf(indv + 5) = Tf(indv + 5) + coee4 * CosZBar(i, 2)
                                        Tf(indv + 6) = Tf(indv + 6) + coee4 * CosZBar(i, 3)
                                    Else
                                        Tf(indv + 4) = Tf(indv + 4) - coee5 * CosZBar(i, 1)
                                        Tf(indv + 5) = Tf(indv + 5) - coee5 * CosZBar(i, 2)
                                        Tf(indv + 6) = Tf(indv + 6) - coee5 * CosZBar(i, 3)
                                    End If
                                End If
                            Next k
                            BarYShear(i, 1) = BarYShear(i, 1) - coee8(1)
                            BarYShear(i, 2) = BarYShear(i, 2) - coee8(2)
                            If KindElem(i) > 1 Then
                                BarZMoment(i, 1) = BarZMoment(i, 1) - coee4
                                BarZMoment(i, 2) = BarZMoment(i, 2) + coee5
                            End If
                        End If

                        '  １軸を中心としたZ軸方向の自重の処理
                        If cof3 <> 0.0# Then
                            Select Case KindElem(i)
                                Case 3
                                    ' Analysis with internal force for parabolic variation.
                                    coee8(1) = 0.375# * cof3
                                    coee8(2) = 0.625# * cof3
                                    coez = -cof3 * RlenBar(i) / 8.0#
                                Case 4
                                    ' Analysis with internal force for parabolic variation.
                                    coee8(1) = 0.625# * cof3
                                    coee8(2) = 0.375# * cof3
                                    coez = -cof3 * RlenBar(i) / 8.0#
                                Case Else ' 1, 2
                                    ' Analysis with internal force for linear variation.
                                    coee8(1) = 0.5# * cof3
                                    coee8(2) = coee8(1)
                                    coez = -cof3 * RlenBar(i) / 12.0#
                            End Select
                            If KindElem(i) = 2 Then
                                coee4 = coez
                                coee5 = coez
                            ElseIf KindElem(i) > 2 Then
                                p1 = Crate * 0.5 * cof3
                                coee8(1) = cra1 * coee8(1) + p1
                                coee8(2) = cra1 * coee8(2) + p1
                                If KindElem(i) = 3 Then
                                    coee4 = -Crate * cof3 * RlenBar(i) / 12.0#
                                    coee5 = cra1 * coez + coee4
                                Else
                                    coee5 = -Crate * cof3 * RlenBar(i) / 12.0#
                                    coee4 = cra1 * coez + coee5
                                End If
                            End If
                            '    Z軸方向
                            For k = 1 To 2
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + coee8(k) * CosZBar(i, 1)
                                Tf(indv + 2) = Tf(indv + 2) + coee8(k) * CosZBar(i, 2)
                                Tf(indv + 3) = Tf(indv + 3) + coee8(k) * CosZBar(i, 3)
                                If KindElem(i) > 1 Then
                                    If k = 1 Then
                                        Tf(indv + 4) = Tf(indv + 4) + coee4 * CosYBar(i, 1)
                                        Tf(indv + 5) = Tf(indv + 5) + coee4 * CosYBar(i, 2)
                                        Tf(indv + 6) = Tf(indv + 6) + coee4 * CosYBar(i, 3)
                                    Else
                                        Tf(indv + 4) = Tf(indv + 4) - coee5 * CosYBar(i, 1)
                                        Tf(indv + 5) = Tf(indv + 5) - coee5 * CosYBar(i, 2)
                                        Tf(indv + 6) = Tf(indv + 6) - coee5 * CosYBar(i, 3)
                                    End If
                                End If
                            Next k
                            BarZShear(i, 1) = BarZShear(i, 1) - coee8(1)
                            BarZShear(i, 2) = BarZShear(i, 2) - coee8(2)
                            If KindElem(i) > 1 Then
                                BarYMoment(i, 1) = BarYMoment(i, 1) - coee4
                                BarYMoment(i, 2) = BarYMoment(i, 2) + coee5
                            End If
                        End If

                        '   軸方向の集中荷重の処理
                        If cof1 <> 0.0# Then
                            ' coez is reused for the axial half share.
                            coez = 0.5 * cof1
                            p1 = coez * CosXBar(i, 1)
                            p2 = coez * CosXBar(i, 2)
                            p3 = coez * CosXBar(i, 3)
                            For k = 1 To 2
                                indv = indf(k)
                                Tf(indv + 1) = Tf(indv + 1) + p1
                                Tf(indv + 2) = Tf(indv + 2) + p2
                                Tf(indv + 3) = Tf(indv + 3) + p3
                            Next k
                            BarForce(i, 1) = BarForce(i, 1) + coez
                            BarForce(i, 2) = BarForce(i, 2) - coez
                        End If
                    End If
                Next j
            End If
        Next i

    End Sub
#End Region

#Region "メインプログラム"

    ''' <summary>
    ''' Runs the whole analysis when the form loads, then closes the form. It opens the result file,
    ''' renumbers nodes, and sizes the arrays and skyline. Each pass then builds member axes, loads
    ''' and self weight, assembles, adds springs and restraints, factors and solves, with a
    ''' convergence check when NKmax &gt; 1. Finally it reports displacements, member forces,
    ''' extremes and nodal forces.
    ''' </summary>
    Private Sub Bars3Cal3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        Dim gr1 As System.Drawing.Graphics = PictureBox1.CreateGraphics()
        Dim myFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim str1, str2 As String
        Dim j, ic, ir, k, k9, ncv, kv, kd, kvar, kj, kp As Integer
        Dim ncba, mb As Integer
        Dim uf1, uf2, dlt1, zt As Single, zp As Single
        Dim de1, de2, de3, dkd As Double, kel As Double, xx1 As Double, xabs As Double
        Dim ted As Date

        ' Show and Refresh make the form and its labels visible before the long run on this
        ' thread; the DoEvents calls later keep it repainting.
        Me.Show()
        Crate = 0.001F
        str2 = ""
        Call TimCal(0, str2)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""

        Refresh()

        Fw1 = 0.0F
        Fw2 = 100.0F

        Call ResFile1U()

        '   設定値のセット
        str1 = "初期設定処理  "
        Call TimCal(1, str2)
        str1 = str1 & str2
        gr1.Clear(System.Drawing.Color.White)
        gr1.DrawString(str1, myFont, myBrush, 1.0F, 1.0F)

        ' Coordinate buffers filled by AxisValueTreat for the renumbering and erased once it is
        ' done.
        Dim Xd(Npoint), Yd(Npoint), Zd(Npoint) As Single
        Call AxisValueTreat(Xd, Yd, Zd)

        '   節点通し番号の変更
        Call PnumImproveNew(mb, Xd, Yd, Zd)
        Erase Xd
        Erase Yd
        Erase Zd

        System.Windows.Forms.Application.DoEvents()
        '  初期設定
        Call InitialSet1()
        ' InitialSet2 needs mb from PnumImproveNew and Nall and Lr from InitialSet1.
        Call InitialSet2(mb)
        Call ResFile2(mb)
        '  計算実行
        uf1 = 0.0F
        ' Each pass advances uf1 by dlt1, a fifth of it after assembly and the rest after solving,
        ' so NKmax passes reach 0.8, or 80 percent. Example: NKmax 4 shows 4 and then 20 percent
        ' during pass 1.
        dlt1 = CSng(0.8 / NKmax)
        ' k is the pass number; NKmax 1 gives a single linear solve.
        For k = 1 To NKmax
            '  要素座標の計算
            Call CosCalc()

            '  外力等が含まれていればSetup
            Call LoadSet()

            ' Self weight comes after LoadSet because both add to Tf and the Bar arrays, while
            ' FLoadSet assigns.
            If KindGrav > 0 Then
                If Ntype < 3 Then
                    '  自重の処理、常にチェックする
                    Call WeightLoad()
                Else
                    '  自重の処理、常にチェックする
                    Call WeightLoad2()
                End If
            End If

            '  要素計算
            str1 = "要素計算中   "
            Call TimCal(1, str2)
            str1 = str1 & str2
            gr1.Clear(System.Drawing.Color.White)
            gr1.DrawString(str1, myFont, myBrush, 1.0F, 1.0F)
            System.Windows.Forms.Application.DoEvents()
            ic = 0
            ' ir = 0 makes ElemMatrix return the global matrix for Store.
            ir = 0

            For j = 1 To Nelem
                Call ElemMatrix(j, ir)

                '  保存
                Call Store()

                If ic < 99 Then
                    ic = ic + 1
                Else
                    System.Windows.Forms.Application.DoEvents()
                    ic = 0
                End If
            Next j

            ' Springs need Tk assembled and Tf loaded, and they must come before the restraints so
            ' that RestCond also clears their terms.
            If Nspring > 0 Then
                '  バネの処理
                Call SpringSet()
            End If

            '標準プログレスバーの値を再設定する
            uf1 = CSng(uf1 + 0.2 * dlt1)
            zp = (1.0F - uf1) * Fw1 + uf1 * Fw2
            ProgressBar1.Value = CInt(100.0F * zp / Fw2)

            '  条件の設定
            ' The first round captures the loads at every restrained equation, before any RestCond
            ' moves K·u of a prescribed value into them; the second round imposes the values.
            For kp = 1 To 2
                For j = 1 To Nbound
                    If Ntype < 3 Then
                        kj = Ndim * (Kcomp(Nrest(j)) - 1)
                        If Ntype = 1 Then
                            kv = 3
                        Else
                            kv = 6
                        End If
                    Else
                        kvar = Nrest(j)
                        kj = Lr(kvar) - 1
                        kv = NvarP(Kcomp(kvar))
                    End If

                    For kd = 1 To kv
                        If Jdirect(j, kd) > 0 Then
                            de3 = Vdirect(j, kd)
                            kvar = kj + kd
                            ' ForceCalc2 later subtracts the captured load from K·u to get the
                            ' reaction.
                            If kp = 1 Then
                                Fdirect(j, kd) = Tf(kvar)
                            Else
                                Call RestCond(kvar, mb, de3)
                            End If
                        End If
                    Next kd
                Next j
            Next kp

            '  計算１
            Call Solver1()

            '  計算2
            Call Solver2(mb)

            System.Windows.Forms.Application.DoEvents()
            '標準プログレスバーの値を再設定する
            uf1 = CSng(uf1 + 0.8 * dlt1)
            zp = (1.0F - uf1) * Fw1 + uf1 * Fw2
            ProgressBar1.Value = CInt(100.0F * zp / Fw2)
            ted = Now()
            '   Calculation time..............
            de1 = TimeLap(Timst, ted)
            ' uf1 and uf2 are the done and remaining fractions for ReqTime's estimate.
            uf2 = 1.0F - uf1
            Call ReqTime(uf1, uf2, de1)

            '  誤差チェック
            If NKmax > 1 Then
                ' de2 becomes the largest change |Tf − Tfx| and de3 the largest |Tfx|; their ratio
                ' is the error tested against EpsCalc.
                de2 = 0.0#
                de3 = 0.0#
                For j = 1 To Nall
                    kel = System.Math.Abs(Tf(j) - Tfx(j))
                    If kel > de2 Then
                        de2 = kel
                    End If
                    '    相対変位の比較
                    xabs = System.Math.Abs(Tfx(j))
                    If xabs > de3 Then
                        de3 = xabs
                    End If
                    '    大変形計算時の処理
                    If KindDPL = 1 Then
                        ' KindDPL 1 takes the new displacements as they are. Otherwise the first
                        ' pass uses RelaxCalc2 and later passes use RelaxCalc, and Tfxx keeps the
                        ' value Tfx held before.
                        Tfx(j) = Tf(j)
                    Else
                        If k = 1 Then
                            xx1 = Tf(j)
                            dkd = Tfx(j)
                            Call RelaxCalc2(xx1, dkd)
                        Else
                            xx1 = Tf(j)
                            dkd = Tfx(j)
                            kel = Tfxx(j)
                            Call RelaxCalc(xx1, dkd, kel)
                        End If
                        Tfxx(j) = dkd
                        Tfx(j) = xx1

                    End If
                Next j

                ' The ratio is tested from the second pass on. Example: a change of 0.002 over a
                ' size of 0.4 gives 0.005, which counts as converged when EpsCalc is above that.
                If k > 1 Then
                    zt = CSng(de2 / de3)
                    If zt < EpsCalc Then
                        ncba = 1
                        ncv = k
                        Exit For
                    End If
                End If

                ' Before another pass, new local y axes are built from the updated Tfx, then
                ' everything the load and assembly routines add into is cleared.
                If k < NKmax Then
                    '   計算回数の上限をチェック
                    '     新しい座標系のｾｯﾄ
                    Call VCosCalc2()
                    '   初期設定
                    For j = 1 To Nall
                        Tf(j) = 0.0#
                    Next j
                    For j = 1 To NumEff
                        Tk(j) = 0.0#
                    Next j
                    For j = 1 To Nelem
                        For kd = 1 To 2
                            BarForce(j, kd) = 0.0#
                            BarYShear(j, kd) = 0.0#
                            BarZShear(j, kd) = 0.0#
                            BarYMoment(j, kd) = 0.0#
                            BarZMoment(j, kd) = 0.0#
                        Next kd
                    Next j
                    For kd = 1 To Nbound
                        For k9 = 1 To 6
                            Fdirect(kd, k9) = 0.0#
                        Next k9
                    Next kd
                Else
                    ' The last pass was reached without convergence, so ncba stays 0 and the
                    ' report says so.
                    ncv = k
                    Exit For
                End If
            Else
                ' A single pass has nothing to compare against, so the run counts as converged.
                ncba = 1
                Exit For
            End If


        Next k

        '  最終
        Call ResFile3(ncba, ncv, zt)

        '  応力の検討
        Call ForceCalc()

        ' ResFile4 prints the extremes that ForceCalc just gathered. ForceCalc2 comes last because
        ' it replaces the displacements in Tf with nodal forces.
        Call ResFile4()

        '  外力の確認
        Call ForceCalc2(mb)

        '再び標準プログレスバーを表示する
        ProgressBar1.Value = 100

        Call TimCal(1, str2)
        str1 = "END   " & str2
        SwK.WriteLine(str1)
        ' ncba above 0 means the run converged or was a single pass; the message then includes
        ' CalcRes.
        If ncba > 0 Then
            Label1.Text = "計算終了！"
            Label2.Text = "計算結果をファイルへ出力しました。"
            Label3.Text = str1
            str1 = "計算が終了しました。"
            If KindDPL > 0 Then str1 = str1 & Cr & "繰返し計算回数" & Str(ncv)
            str1 = str1 & Cr & CalcRes
        Else
            str1 = "計算が収束しませんでした！"
            SwK.WriteLine(str1)
            If KindDPL > 0 Then str1 = str1 & Cr & "繰返し計算回数" & Str(ncv)
            str1 = str1 & Cr & "計算結果をファイルへ出力しました。"
        End If

        ' SwK is closed before the message box, so the file is complete before the box waits for
        ' the user.
        SwK.Close()

        Me.BringToFront()
        MsgBox(str1, MsgBoxStyle.OkOnly, "計算確認")
        gr1.Dispose()
        Me.Close()
    End Sub
#End Region
End Class
