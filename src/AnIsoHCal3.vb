' Runs a static finite-element stress analysis of a 3D orthotropic solid meshed with 20-node
' hexahedra, from inside the form's Load handler, and writes the results to a text file. The
' handler calls the steps in a fixed order. First come restraint merging, equation numbering and
' the load vectors (InitialSet1), then a band estimate and a sparse lower-triangle pattern
' (BandWidth, InitialSet2). Thermal loads, element assembly into Tk, springs and prescribed
' displacements follow, then a conjugate-gradient solve with or without incomplete-Cholesky
' preconditioning. The displacements in Tf drive Gauss-point stresses extrapolated to nodes,
' principal and equivalent stresses, reactions and tracked maxima. The class fields carry state
' between these steps: Lcomp maps node components to equations, Krowpos and Jcolnum index the
' stored entries of Tk, and Ek, D, B and NPrefer are scratch for one element at a time.
Option Strict Off
Option Explicit On

Public Class AnIsoHCal3

    ''' <summary>
    ''' Result-file writer, opened by ResFile1U and closed at the end of the Load handler; every
    ''' output routine writes through it.
    ''' </summary>
    Private SwK As System.IO.StreamWriter
    ''' <summary>
    ''' Nbound is the number of distinct restrained nodes after merging, Neff the number of
    ''' equations, and NumEff the number of stored lower-triangle entries of the global matrix.
    ''' </summary>
    Private Nbound, Neff, NumEff As Integer
    ''' <summary>
    ''' Progress scale: the bar shows 100·(a·Fw1 + b·Fw2)/Fw2 for a stage weighting with a + b = 1,
    ''' so with 0 and 100 it reads b·100.
    ''' </summary>
    Private Fw1, Fw2 As Single
    ''' <summary>
    ''' Krowpos(k) is the first stored entry of equation k, and Krowpos(Neff+1) is one past the
    ''' last. Jcolnum is each entry's column. Lcomp maps node component Ndim·(node−1)+c to its
    ''' equation, or 0 if eliminated. Nrest and Jdirect give the restrained nodes and their
    ''' restrained directions. KDispMax and KStMax hold the node of each maximum, and Nw counts
    ''' contributing elements per node in StressCalc.
    ''' </summary>
    Private Jcolnum(), Jdirect(,), KDispMax(3), Krowpos(), KStMax(10), Lcomp(), Nrest(), Nw() As Integer
    ''' <summary>
    ''' B is the 6×60 strain–displacement matrix of the current integration point, D the 6×6
    ''' elasticity matrix of the cached material, Db = D·B, and Dd the reciprocal pivots of the
    ''' incomplete factor.
    ''' </summary>
    Private B(,), D(,), Db(,), Dd() As Double
    Private DispMax(3) As Single
    ''' <summary>
    ''' Element stiffness; only the lower triangle (column ≤ row) is accumulated and read, except in
    ''' BForceCalc, which mirrors it before use.
    ''' </summary>
    Private Ek(20, 20) As Double
    ''' <summary>
    ''' Element displacements for stress recovery, in local node-major order x, y, z per node.
    ''' </summary>
    Private Eu() As Double
    ''' <summary>
    ''' Incomplete-Cholesky factor entries and pivots, stored in the same positions as the matching
    ''' entries of Tk.
    ''' </summary>
    Private Rld() As Double
    ''' <summary>
    ''' Sgaus holds the stresses at the 27 Gauss points of one element; Spoint holds the same values
    ''' extrapolated to its 20 nodes.
    ''' </summary>
    Private Sgaus(,), Spoint(,) As Double
    Private StMax(10) As Single
    Private TempIG(27) As Double
    ''' <summary>
    ''' Right-hand side per equation, replaced by the solution. Index 0 is never written by the
    ''' loops here, so components with Lcomp 0 read 0 from it.
    ''' </summary>
    Private Tf() As Double
    ''' <summary>
    ''' Every applied load (nodal, coordinate, surface, body and the thermal load of InitStrain) at
    ''' every node component, restrained ones included, indexed as Lcomp is. BForceCalc takes it off
    ''' K·u to give the reactions.
    ''' </summary>
    Private Fload() As Double
    ''' <summary>
    ''' Values of the global matrix's lower triangle, one per stored entry, with the diagonal last
    ''' in each row.
    ''' </summary>
    Private Tk() As Double
    ''' <summary>
    ''' Per-node sums of extrapolated stresses for the material currently being processed.
    ''' </summary>
    Private Tp(,) As Double
    ''' <summary>
    ''' Linear map from the 27 Gauss-point values to the 20 element nodes, filled by TrSet.
    ''' </summary>
    Private Tr(20, 27) As Single
    Private Ua() As Double
    ''' <summary>
    ''' Prescribed displacement value per restrained node and direction.
    ''' </summary>
    Private Vdirect(,) As Double

    Public Sub New()
        MyBase.New()
        '
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        '
        InitializeComponent()
        '
        ' InitializeComponent() 呼び出しの後で、初期化を追加します。
        '
    End Sub

#Region "計算処理の分岐"
    ''' <summary>
    ''' Half bandwidth in equation numbers. For each element, and for each spring joining two nodes,
    ''' the spread between the smallest and largest positive Lcomp among its components is taken,
    ''' and mb is the maximum plus one. Example: an element whose equations run from 5 to 40 gives
    ''' 35, so mb is at least 36. ICCGsolver and RestCond rely on every coupled pair (k, i)
    ''' satisfying k − i ≤ mb − 1.
    ''' </summary>
    Private Sub BandWidth(ByRef mb As Integer)

        Dim i, j, k, ke, kp, kt, kx, kcomp, kelem, nb, nh, nv As Integer
        '     バンド幅の計算
        '     原則として最大の要素域でのバンド幅を与える。
        '     mb:ハーフバンド幅
        If KindElem = 0 Then nv = 20
        mb = 0
        For j = 1 To Nelem
            ' nb holds the smallest and kx the largest positive equation number seen in this
            ' element; nb = 0 means none yet, since eliminated components have Lcomp 0 and are
            ' skipped.
            nb = 0
            kx = 0
            For k = 1 To nv
                kp = NNelem(j, k)
                ke = Ndim * (kp - 1)
                For kcomp = 1 To Ndim
                    ke = ke + 1
                    kt = Lcomp(ke)
                    If kt > 0 Then
                        If nb = 0 Then
                            nb = kt
                            kx = kt
                        ElseIf kt < nb Then
                            nb = kt
                        ElseIf kt > kx Then
                            kx = kt
                        End If
                    End If
                Next
            Next
            ' An element whose components are all eliminated leaves nb and kx at 0 and adds
            ' nothing.
            nh = kx - nb
            If nh > mb Then mb = nh
        Next
        If Nspring > 0 Then
            For i = 1 To Nspring
                ke = KPspring(i, 1)
                kt = KPspring(i, 2)
                ' A spring whose second node is 0 touches only one node's diagonal and cannot
                ' widen the band, so only two-node springs are measured.
                If kt > 0 Then
                    nb = 0
                    kx = 0
                    For j = 1 To 2
                        kp = KPspring(i, j)
                        ke = Ndim * (kp - 1)
                        For kcomp = 1 To Ndim
                            ke = ke + 1
                            kt = Lcomp(ke)
                            If kt > 0 Then
                                If nb = 0 Then
                                    nb = kt
                                    kx = kt
                                ElseIf kt < nb Then
                                    nb = kt
                                ElseIf kt > kx Then
                                    kx = kt
                                End If
                            End If
                        Next
                    Next
                    nh = kx - nb
                    If nh > mb Then mb = nh
                End If
            Next
        End If
        '最後に自分の節点を考慮
        mb = mb + 1
    End Sub

    ''' <summary>
    ''' Reaction at each restrained node: for every element using the node, the element stiffness
    ''' times its displacements is formed and that node's rows are summed, less the applied load
    ''' Fload. Directions that are not restrained print 0.
    ''' </summary>
    Private Sub BForceCalc()
        '     静的平衡式による拘束境界上の節点反力の計算
        Dim str1 As String
        Dim i, ie, ip, j, jk, jp, kcomp, ke, ke1, kp, kt, nv As Integer
        ' g collects the reaction of the current restrained node. ue and ureac hold one element's
        ' 60 displacement components and K·u, in the node-major order BMatrix uses.
        Dim g(Ndim), ureac(Nvar), ue(Nvar) As Single
        str1 = "＜節点番号、Ｆx、Ｆy、Ｆz＞"
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 拘束境界の節点反力 ＊＊")
        SwK.WriteLine(str1)
        If KindElem = 0 Then nv = 20
        ' ke1 is the material cache handed ByRef to ElemMatrix2. D is rebuilt only when the next
        ' element's material differs, and the value carries over between restrained nodes.
        ke1 = 0
        For jp = 1 To Nbound
            For j = 1 To Ndim
                g(j) = 0.0
            Next
            kt = Nrest(jp)
            ' Every element is searched for each restrained node; i becomes the node's local
            ' position (1..20) in the element, or stays 0 if the node is absent.
            For ie = 1 To Nelem
                i = 0
                For ip = 1 To nv
                    If NNelem(ie, ip) = kt Then
                        i = ip
                        Exit For
                    End If
                Next
                If i > 0 Then
                    j = 0
                    For ip = 1 To nv
                        kp = NNelem(ie, ip)
                        ke = Ndim * (kp - 1)
                        For kcomp = 1 To Ndim
                            j = j + 1
                            ' Components eliminated by a zero restraint have Lcomp 0 and read
                            ' Tf(0), so they enter as zero displacement.
                            ue(j) = Tf(Lcomp(ke + kcomp))
                        Next
                    Next

                    ' ElemMatrix2 fills only the lower triangle of Ek, so the upper triangle is
                    ' copied from it below before the full product K·u is formed.
                    Call ElemMatrix2(ie, ke1, ue)

                    For j = 1 To Nvar - 1
                        For jk = j + 1 To Nvar
                            Ek(j, jk) = Ek(jk, j)
                        Next
                    Next
                    For j = 1 To Nvar
                        Dim su2 As Single = 0.0
                        For jk = 1 To Nvar
                            su2 = su2 + Ek(j, jk) * ue(jk)
                        Next
                        ureac(j) = su2
                    Next
                    '  節点反力の算定
                    jk = Ndim * (i - 1)
                    ' Rows Ndim·(i−1)+1..Ndim·i of K·u are this element's forces on the node;
                    ' summing over all elements gives the internal nodal force.
                    For j = 1 To Ndim
                        jk = jk + 1
                        g(j) = g(j) + ureac(jk)
                    Next
                End If
            Next
            str1 = Str(kt)
            For j = 1 To Ndim
                ' Fload is indexed by raw node component, so loads at restrained components, which
                ' never reach Tf, still enter this balance.
                g(j) = g(j) - Fload(Ndim * (kt - 1) + j)
                If Jdirect(jp, j) = 0 Then g(j) = 0.0
                str1 = str1 & ",  " & Str(g(j))
            Next
            SwK.WriteLine(str1)
        Next
    End Sub
    ''' <summary>
    ''' Fills B for the current integration point from the per-node Dx, Dy, Dz values. Rows 1–3 give
    ''' normal strains x, y, z and rows 4–6 the shear pairs xy, yz, zx, matching the shear moduli on
    ''' D(4,4)..D(6,6). Local node i owns columns 3(i−1)+1..3(i−1)+3. Everything is cleared first
    ''' because only 9 of each node's 18 cells are set.
    ''' </summary>
    Private Sub BMatrix()
        '     変位、ひずみマトリックスの作成
        Dim i, j, jk, ke, nv As Integer
        If KindElem = 0 Then nv = 20
        For j = 1 To Nstress
            For jk = 1 To Nvar
                B(j, jk) = 0.0
            Next
        Next
        For i = 1 To nv
            ke = Ndim * (i - 1)
            B(1, ke + 1) = Dx(i)
            B(2, ke + 2) = Dy(i)
            B(3, ke + 3) = Dz(i)
            B(4, ke + 1) = Dy(i)
            B(4, ke + 2) = Dx(i)
            B(5, ke + 2) = Dz(i)
            B(5, ke + 3) = Dy(i)
            B(6, ke + 1) = Dz(i)
            B(6, ke + 3) = Dx(i)
        Next
    End Sub
    ''' <summary>
    ''' Plain conjugate gradient after the same diagonal scaling as ICCGsolver. erhs is just a copy
    ''' of the residual. It runs at most 2·nx iterations with the same stop test, since in floating
    ''' point CG needs somewhat more than nx.
    ''' </summary>
    Private Sub CGsolver(ByVal mb As Integer, ByVal nx As Integer, ByVal numef As Integer)
        'Complete Cholesky Decomposition with Conjugate Gradient Method
        Dim g As Graphics
        ' Progress text is drawn straight onto PictureBox2 on every iteration.
        ' Application.DoEvents keeps the form responsive, because the whole run happens inside the
        ' Load handler.
        g = PictureBox2.CreateGraphics
        Dim fu As Font
        fu = New Font("ＭＳ ゴシック", 9)
        Dim b As Brush
        b = New SolidBrush(Color.Black)
        Dim mx, jt, i, j, ik, ip, iter As Integer
        Dim ake, alpha, beta, bln, bun, rad, release As Double
        Dim timr1 As Single
        Application.DoEvents()
        Dim str1, str2 As String
        str2 = ""
        '     BELとBEUの作成
        For i = 1 To nx
            Dd(i) = 0.0
        Next
        Dim epssk(nx) As Double
        ' Diagonal scaling: with s_i = 1/√K_ii the system becomes S·K·S·y = S·f with unit
        ' diagonal, and u = S·y is recovered at the end. Each diagonal must be positive. Example:
        ' diagonals 4 and 16 give s = 0.5 and 0.25, so an off-diagonal 2 between them becomes
        ' 0.25.
        For i = 1 To nx
            ' The last stored entry of each row is its diagonal, because InitialSet2 lays out rows
            ' with columns ascending.
            jt = Krowpos(i + 1) - 1
            epssk(i) = 1.0 / Math.Sqrt(Tk(jt))
            Tk(jt) = 1.0
        Next
        For i = 1 To nx
            For ik = Krowpos(i) To Krowpos(i + 1) - 2
                j = Jcolnum(ik)
                Tk(ik) = Tk(ik) * epssk(i) * epssk(j)
            Next
            Tf(i) = Tf(i) * epssk(i)
        Next
        ' With Fw1 = 0 and Fw2 = 100, set by the Load handler, the bar moves to 50 here.
        timr1 = 0.5 * Fw1 + 0.5 * Fw2
        ProgressBar1.Value = 100 * timr1 / Fw2
        '     LDU分解の実施
        mx = 2 * nx
        ' Stop thresholds are relative to the initial residual norm: rad = 1e-8·|f| and ake =
        ' 100·rad. Example: |f| = 1000 gives rad = 1e-5 and ake = 1e-3.
        release = 0.00000001
        Dim dvec(nx), erhs(nx), evec(nx), rvec(nx) As Double
        bun = 0.0
        ' The iteration starts from u = 0, so the residual evec equals the scaled load; Tf is then
        ' reused to hold the iterate.
        For i = 1 To nx
            evec(i) = Tf(i)
            bun = bun + Tf(i) * Tf(i)
            Tf(i) = 0.0
        Next
        bun = Math.Sqrt(bun)
        rad = release * bun
        ake = 100.0 * rad
        For i = 1 To nx
            ' rvec is the search direction, starting as the residual.
            rvec(i) = evec(i)
        Next
        iter = 0
        Application.DoEvents()
        For ip = 1 To mx
            str1 = "ICCGｿﾙﾊﾞｰ  ik=" & Str(ip) & "  "
            jt = 1
            Call TimCal(jt, str2)
            str1 = str1 + str2
            g.Clear(Color.White)
            g.DrawString(str1, fu, b, 1, 1)
            bun = 0.0
            For i = 1 To nx
                ' bun = p·r is the numerator of the step length, and dvec is rebuilt below as K·p.
                bun = bun + rvec(i) * evec(i)
                dvec(i) = 0.0
            Next
            ' Symmetric product from lower-triangle storage: each off-diagonal K(i,j), j < i, adds
            ' to row i with p(j) and to row j with p(i), and the diagonal at the row end is added
            ' once.
            For i = 1 To nx
                For ik = Krowpos(i) To Krowpos(i + 1) - 2
                    j = Jcolnum(ik)
                    dvec(i) = dvec(i) + Tk(ik) * rvec(j)
                    dvec(j) = dvec(j) + Tk(ik) * rvec(i)
                Next
                dvec(i) = dvec(i) + Tk(Krowpos(i + 1) - 1) * rvec(i)
            Next
            bln = 0.0
            For i = 1 To nx
                bln = bln + rvec(i) * dvec(i)
            Next
            ' alpha = p·r / p·Kp minimises the energy along p; with an all-zero load both terms
            ' are 0 and alpha is NaN.
            alpha = bun / bln
            For i = 1 To nx
                Tf(i) = Tf(i) + alpha * rvec(i)
                evec(i) = evec(i) - alpha * dvec(i)
            Next
            For i = 1 To nx
                erhs(i) = evec(i)
            Next
            Application.DoEvents()
            '     ---   erhs     ----
            bln = 0.0
            bun = 0.0
            For i = 1 To nx
                bln = bln + erhs(i) * dvec(i)
                bun = bun + rvec(i) * dvec(i)
            Next
            ' beta = −(r_new·Kp)/(p·Kp) makes the new direction K-conjugate to the previous one.
            beta = -bln / bun
            bln = 0.0
            For i = 1 To nx
                rvec(i) = erhs(i) + beta * rvec(i)
                bln = bln + evec(i) * evec(i)
            Next
            bln = Math.Sqrt(bln)
            ' And binds tighter than Or, so this reads (ip > 5 And bln ≤ rad) Or (ip > 100 And bln
            ' ≤ ake). The strict tolerance counts after 5 iterations, and the 100-times looser one
            ' only after 100.
            If ip > 5 And bln <= rad Or ip > 100 And bln <= ake Then
                iter = 1
                Exit For
            End If
        Next
        ' Without convergence the message is shown and End terminates the process at once, so
        ' nothing after this call runs.
        If iter = 0 Then
            str1 = "ソルバー計算が収束しません！"
            MsgBox(str1, , "計算エラー")
            End
        End If
        ' Undo the scaling: the solution of the scaled system is multiplied by s_i to give
        ' displacements in the original variables.
        For i = 1 To nx
            Tf(i) = Tf(i) * epssk(i)
        Next
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Integrates one element over the 27 Gauss points (3 per direction). Depending on istage it
    ''' adds the thermal load (&lt; 0), accumulates the lower triangle of Bᵀ·D·B into Ek (0), or
    ''' computes each point's stress into Sgaus (&gt; 0). It relies on ElemMatrix having just set D,
    ''' the coordinates, node temperatures and NPrefer. It also relies on the Dx, Dy, Dz values
    ''' current after ShapeFunc and JacobElem for each point.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal istage As Integer)
        '     この解析プログラムでは 8 点要素積分による。
        Dim i, ie1, ie2, ir, [is], it, j, jj, jk, k, kp, mm, mn, mp, ns As Integer
        Dim det, detb, rint, rri, rrs, rrt As Double
        Dim ftn(3), tr(3) As Double
        mn = NumMat(ie)
        ' mm numbers the Gauss points 1..27 with the t index fastest; TempG, the Sgaus rows and
        ' the Tr columns in StressCalc follow this order.
        mm = 0
        For ir = 1 To Ngaus
            rri = PosGaus(ir)
            For [is] = 1 To Ngaus
                rrs = PosGaus([is])
                For it = 1 To Ngaus
                    mm = mm + 1
                    rrt = PosGaus(it)
                    Call ShapeFunc(1, rri, rrs, rrt)
                    Call JacobElem(ie, istage, mm, detb)
                    ' rint = det J·w_r·w_s·w_t is the point's volume weight. With weights 5/9,
                    ' 8/9, 5/9 and det J = 1, the centre point gets (8/9)³ ≈ 0.702.
                    rint = detb * WeightG(ir) * WeightG([is]) * WeightG(it)
                    Call BMatrix()

                    ' istage < 0 is the thermal load. KindTemp 0 takes the temperature change at
                    ' the Gauss point; any other value takes one value per element, indexed by its
                    ' material number.
                    If istage < 0 Then
                        '  初期ひずみの外力項のコントロール
                        If KindTemp = 0 Then
                            det = TempG(mm) - TempIG(mm)
                        Else
                            det = Temp(mn) - TempInit(mn)
                        End If
                        ' Only normal strains are thermal: ftn = α_i·ΔT for the three axes, and tr
                        ' = D(1:3,1:3)·ftn·rint is the weighted initial stress.
                        For i = 1 To 3
                            ftn(i) = Alpha(mn, i) * det
                        Next
                        For i = 1 To 3
                            tr(i) = 0.0
                            For j = 1 To 3
                                tr(i) = tr(i) + D(i, j) * ftn(j)
                            Next
                            tr(i) = tr(i) * rint
                        Next
                        ' With no shear in the initial stress, Bᵀ·σ0 for node mp reduces to
                        ' (Dx·σx, Dy·σy, Dz·σz). The force goes to Fload by raw node component
                        ' (three per node) and to Tf through NPrefer, which skips eliminated
                        ' components.
                        For mp = 1 To 20
                            k = 3 * (NNelem(ie, mp) - 1)
                            Fload(k + 1) = Fload(k + 1) + Dx(mp) * tr(1)
                            Fload(k + 2) = Fload(k + 2) + Dy(mp) * tr(2)
                            Fload(k + 3) = Fload(k + 3) + Dz(mp) * tr(3)
                            ie1 = 3 * (mp - 1) + 1
                            jj = NPrefer(ie1)
                            If jj > 0 Then
                                Tf(jj) = Tf(jj) + Dx(mp) * tr(1)
                            End If
                            ie2 = ie1 + 1
                            jj = NPrefer(ie2)
                            If jj > 0 Then
                                Tf(jj) = Tf(jj) + Dy(mp) * tr(2)
                            End If
                            ie2 = ie1 + 2
                            jj = NPrefer(ie2)
                            If jj > 0 Then
                                Tf(jj) = Tf(jj) + Dz(mp) * tr(3)
                            End If
                        Next
                    Else
                        ' Db = D·B serves both the stress Db·u and the stiffness product Bᵀ·Db.
                        For i = 1 To Nstress
                            For j = 1 To Nvar
                                Db(i, j) = 0.0
                                For k = 1 To Nstress
                                    det = D(i, k) * B(k, j)
                                    Db(i, j) = Db(i, j) + det
                                Next
                            Next
                            ' istage > 0: the stress at point mm is row i of Db times the element
                            ' displacements Eu that StressCalc loaded.
                            If istage > 0 Then
                                Sgaus(mm, i) = 0.0
                                ns = 0
                                For mp = 1 To 20
                                    For kp = 1 To Ndim
                                        ns = ns + 1
                                        det = Db(i, ns) * Eu(ns)
                                        Sgaus(mm, i) = Sgaus(mm, i) + det
                                    Next
                                Next
                            End If
                        Next
                        ' Only j ≤ i is accumulated; Store reads just this lower triangle, and
                        ' BForceCalc mirrors it.
                        If istage = 0 Then
                            For i = 1 To Nvar
                                For j = 1 To i
                                    For jk = 1 To Nstress
                                        det = B(jk, i) * Db(jk, j) * rint
                                        Ek(i, j) = Ek(i, j) + det
                                    Next
                                Next
                            Next
                        Else
                            '     残留応力の外力項のコントロール
                            If KindTemp = 0 Then
                                det = TempG(mm) - TempIG(mm)
                            Else
                                det = Temp(mn) - TempInit(mn)
                            End If
                            For i = 1 To 3
                                ftn(i) = Alpha(mn, i) * det
                            Next
                            For i = 1 To 3
                                tr(i) = 0.0
                                For j = 1 To 3
                                    tr(i) = tr(i) + D(i, j) * ftn(j)
                                Next
                            Next
                            ' The stress is taken from total minus thermal strain, σ = D·ε −
                            ' D·α·ΔT. Here the initial stress is not weighted by rint and comes
                            ' off only the three normal components.
                            For i = 1 To 3
                                Sgaus(mm, i) = Sgaus(mm, i) - tr(i)
                            Next
                        End If
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same Gauss-point stiffness integration as CoeffMatrix with istage 0, but it touches no
    ''' loads, temperatures or NPrefer, so BForceCalc can rebuild an element stiffness after the
    ''' solve.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal ie As Integer)
        '     この解析プログラムでは 8 点要素積分による。
        Dim i, j, jk, k, ir, [is], it, mp As Integer
        Dim rint, rri, rrs, rrt As Double
        Dim dtr As Double
        mp = 0
        For ir = 1 To Ngaus
            rri = PosGaus(ir)
            For [is] = 1 To Ngaus
                rrs = PosGaus([is])
                For it = 1 To Ngaus
                    mp = mp + 1
                    rrt = PosGaus(it)
                    Call ShapeFunc(1, rri, rrs, rrt)
                    Call JacobElem(ie, 0, mp, dtr)
                    rint = dtr * WeightG(ir) * WeightG([is]) * WeightG(it)
                    Call BMatrix()
                    For i = 1 To Nstress
                        For j = 1 To Nvar
                            Db(i, j) = 0.0
                            For k = 1 To Nstress
                                Db(i, j) = Db(i, j) + D(i, k) * B(k, j)
                            Next
                        Next
                    Next
                    For j = 1 To Nvar
                        For jk = 1 To j
                            For i = 1 To Nstress
                                Ek(j, jk) = Ek(j, jk) + B(i, j) * Db(i, jk) * rint
                            Next
                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Prepares one element and calls CoeffMatrix. It rebuilds D only when the material differs
    ''' from kb, and updates kb, so callers reuse D by passing the same variable each time. It
    ''' clears the lower triangle of Ek and gathers coordinates, temperatures (KindTemp 0) and the
    ''' local-to-equation map NPrefer. istage passes through: −1 thermal load, 0 stiffness, 1
    ''' stresses.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer, ByRef kb As Integer)
        '     要素の剛性マトリックスの作成
        '     kb:材料番号
        Dim i, j, jk, jp, kcomp, ke, kp, nv, sn As Integer
        Dim detd1, detd2, detd3, dj As Double
        If KindElem = 0 Then nv = 20
        sn = NumMat(ie)
        If sn <> kb Then
            '      応力−ひずみ変換マトリックスの作成
            For i = 1 To Nstress
                For j = 1 To Nstress
                    D(i, j) = 0.0
                Next
            Next
            kb = sn
            ' D is the inverse of the orthotropic compliance in closed form. dj is the compliance
            ' determinant, each normal entry is a cofactor over dj, and reciprocity gives each
            ' reverse Poisson ratio as Rnyu times a modulus ratio. Check with equal E and ν: dj =
            ' (1+ν)²(1−2ν)/E³, so D(1,1) = E(1−ν)/((1+ν)(1−2ν)) and D(1,2) = Eν/((1+ν)(1−2ν)). All
            ' moduli and dj must be non-zero.
            dj = 1.0 - 2.0 * Rnyu(sn, 1) * Rnyu(sn, 2) * Rnyu(sn, 3)
            detd1 = (EJoung(sn, 2) / EJoung(sn, 1)) * Rnyu(sn, 1) ^ 2
            detd2 = (EJoung(sn, 3) / EJoung(sn, 2)) * Rnyu(sn, 2) ^ 2
            detd3 = (EJoung(sn, 1) / EJoung(sn, 3)) * Rnyu(sn, 3) ^ 2
            dj = dj - detd1 - detd2 - detd3
            detd1 = EJoung(sn, 1) * EJoung(sn, 2) * EJoung(sn, 3)
            dj = dj / detd1
            detd2 = 1.0 / EJoung(sn, 3) - Rnyu(sn, 2) ^ 2 / EJoung(sn, 2)
            D(1, 1) = detd2 / EJoung(sn, 2) / dj
            detd2 = 1 / EJoung(sn, 1) - Rnyu(sn, 3) ^ 2 / EJoung(sn, 3)
            D(2, 2) = detd2 / EJoung(sn, 3) / dj
            detd2 = 1 / EJoung(sn, 2) - Rnyu(sn, 1) ^ 2 / EJoung(sn, 1)
            D(3, 3) = detd2 / EJoung(sn, 1) / dj
            detd1 = Rnyu(sn, 2) * Rnyu(sn, 3) / EJoung(sn, 2)
            detd2 = Rnyu(sn, 1) / EJoung(sn, 1)
            detd3 = (detd1 + detd2) / EJoung(sn, 3) / dj
            D(1, 2) = detd3
            D(2, 1) = detd3
            detd1 = Rnyu(sn, 1) * Rnyu(sn, 2) / EJoung(sn, 1)
            detd2 = Rnyu(sn, 3) / EJoung(sn, 3)
            detd3 = (detd1 + detd2) / EJoung(sn, 2) / dj
            D(1, 3) = detd3
            D(3, 1) = detd3
            detd1 = Rnyu(sn, 3) * Rnyu(sn, 1) / EJoung(sn, 3)
            detd2 = Rnyu(sn, 2) / EJoung(sn, 2)
            detd3 = (detd1 + detd2) / EJoung(sn, 1) / dj
            D(2, 3) = detd3
            D(3, 2) = detd3
            ' Shear is uncoupled: only the diagonal D(4,4)..D(6,6) is set, so normal and shear
            ' stresses never mix.
            D(4, 4) = Gshear(sn, 1)
            D(5, 5) = Gshear(sn, 2)
            D(6, 6) = Gshear(sn, 3)
        End If
        '    マトリックスの初期化
        For i = 1 To Nvar
            ' Only the lower triangle is cleared, which is all that CoeffMatrix writes and Store
            ' reads.
            For j = 1 To i
                Ek(i, j) = 0.0
            Next
        Next
        '
        '     座標と節点変位の収集
        j = 0
        For jp = 1 To nv
            i = NNelem(ie, jp)
            XE(jp) = Xdata(i)
            YE(jp) = Ydata(i)
            ZE(jp) = Zdata(i)
            If KindTemp = 0 Then
                TempE(jp) = Temp(i)
                TempIE(jp) = TempInit(i)
            End If
            ke = Ndim * (i - 1)
            For kcomp = 1 To Ndim
                j = j + 1
                ke = ke + 1
                ' NPrefer(j) is the equation number of local component j (node-major, three per
                ' node), or 0 for an eliminated component; CoeffMatrix and Store skip the zeros.
                NPrefer(j) = Lcomp(ke)
            Next
        Next
        '
        If KindElem = 0 Then Call CoeffMatrix(ie, istage)
    End Sub
    ''' <summary>
    ''' Twin of ElemMatrix for BForceCalc: the same material-cached D and lower-triangle clearing,
    ''' but it gathers only coordinates and integrates with CoeffMatrix2, leaving NPrefer and the
    ''' temperature arrays unchanged.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal ie As Integer, ByRef kb As Integer, ByVal zbuf() As Single)
        '     要素の剛性マトリックスの作成
        '     kb:材料番号
        Dim i, j, jk, jp, kp, nv, sn As Integer
        Dim detd1, detd2, detd3, dj As Double
        If KindElem = 0 Then nv = 20
        sn = NumMat(ie)
        If sn <> kb Then
            '      応力−ひずみ変換マトリックスの作成
            For i = 1 To Nstress
                For j = 1 To Nstress
                    D(i, j) = 0.0
                Next
            Next
            kb = sn
            dj = 1.0 - 2.0 * Rnyu(sn, 1) * Rnyu(sn, 2) * Rnyu(sn, 3)
            detd1 = (EJoung(sn, 2) / EJoung(sn, 1)) * Rnyu(sn, 1) ^ 2
            detd2 = (EJoung(sn, 3) / EJoung(sn, 2)) * Rnyu(sn, 2) ^ 2
            detd3 = (EJoung(sn, 1) / EJoung(sn, 3)) * Rnyu(sn, 3) ^ 2
            dj = dj - detd1 - detd2 - detd3
            detd1 = EJoung(sn, 1) * EJoung(sn, 2) * EJoung(sn, 3)
            dj = dj / detd1
            detd2 = 1.0 / EJoung(sn, 3) - Rnyu(sn, 2) ^ 2 / EJoung(sn, 2)
            D(1, 1) = detd2 / EJoung(sn, 2) / dj
            detd2 = 1 / EJoung(sn, 1) - Rnyu(sn, 3) ^ 2 / EJoung(sn, 3)
            D(2, 2) = detd2 / EJoung(sn, 3) / dj
            detd2 = 1 / EJoung(sn, 2) - Rnyu(sn, 1) ^ 2 / EJoung(sn, 1)
            D(3, 3) = detd2 / EJoung(sn, 1) / dj
            detd1 = Rnyu(sn, 2) * Rnyu(sn, 3) / EJoung(sn, 2)
            detd2 = Rnyu(sn, 1) / EJoung(sn, 1)
            detd3 = (detd1 + detd2) / EJoung(sn, 3) / dj
            D(1, 2) = detd3
            D(2, 1) = detd3
            detd1 = Rnyu(sn, 1) * Rnyu(sn, 2) / EJoung(sn, 1)
            detd2 = Rnyu(sn, 3) / EJoung(sn, 3)
            detd3 = (detd1 + detd2) / EJoung(sn, 2) / dj
            D(1, 3) = detd3
            D(3, 1) = detd3
            detd1 = Rnyu(sn, 3) * Rnyu(sn, 1) / EJoung(sn, 3)
            detd2 = Rnyu(sn, 2) / EJoung(sn, 2)
            detd3 = (detd1 + detd2) / EJoung(sn, 1) / dj
            D(2, 3) = detd3
            D(3, 2) = detd3
            D(4, 4) = Gshear(sn, 1)
            D(5, 5) = Gshear(sn, 2)
            D(6, 6) = Gshear(sn, 3)
        End If
        '    マトリックスの初期化
        For i = 1 To Nvar
            For j = 1 To i
                Ek(i, j) = 0.0
            Next
        Next
        '
        '     座標と節点変位の収集
        For jp = 1 To nv
            i = NNelem(ie, jp)
            XE(jp) = Xdata(i)
            YE(jp) = Ydata(i)
            ZE(jp) = Zdata(i)
        Next
        '
        If KindElem = 0 Then Call CoeffMatrix2(ie)
    End Sub
    ''' <summary>
    ''' Finds a root of the cubic in cbuf by false position on [xleft, xright]. The chord through
    ''' both ends gives the next x, and the end whose value has the same sign as f(x) moves to x. It
    ''' stops when |f(x)| drops below 1e-6 times |f| at the starting xanswer, after 100 steps, or
    ''' when both ends have equal values, returning xleft.
    ''' </summary>
    Private Sub EquaCalc(ByVal cbuf() As Double, ByRef xanswer As Double, _
    ByVal xleft As Double, ByVal xright As Double)
        'cbuf() ---- 高次方程式の係数, （次数=UBound(cbuf)）
        'xanswer ---- 高次方程式の範囲内の解（変数）
        'xleft, xright ---- 解の範囲の下限値、上限値
        Dim i, n As Integer
        Dim xdiv, yanswer, ydiv, yleft, yright As Double
        yanswer = EquaValue(cbuf, xanswer)
        ' If the start value is already an exact root, ydiv is 0, and only the step cap or equal
        ' end values end the loop.
        ydiv = Math.Abs(yanswer) * 0.000001
        n = 100
        i = 0
labelS:
        yleft = EquaValue(cbuf, xleft)
        yright = EquaValue(cbuf, xright)
        xdiv = yright - yleft
        If xdiv = 0.0 Then
            xanswer = xleft
            Exit Sub
        End If
        ' Chord root x = (xl·f(xr) − xr·f(xl)) / (f(xr) − f(xl)). Example: f = −2 at 0 and f = 6
        ' at 4 give x = (0·6 − 4·(−2))/8 = 1.
        xanswer = (xleft * yright - xright * yleft) / xdiv
        yanswer = EquaValue(cbuf, xanswer)
        If yanswer * yright > 0.0 Then
            xright = xanswer
        Else
            xleft = xanswer
        End If
        i = i + 1
        If Math.Abs(yanswer) < ydiv Or i = n Then
            Exit Sub
        Else
            GoTo labelS
        End If
    End Sub
    ''' <summary>
    ''' Evaluates the monic cubic x³ + c2·x² + c1·x + c0 with coefficients cbuf(0..2); StressOut
    ''' fills them from the stress invariants.
    ''' </summary>
    Private Function EquaValue(ByVal cbuf() As Double, ByVal xb As Double) As Double
        '    3次方程式（直交管の主応力計算式）-----------------------
        EquaValue = xb ^ 3 + cbuf(2) * xb * xb + cbuf(1) * xb + cbuf(0)
    End Function

    ''' <summary>
    ''' Applies loads given at arbitrary coordinates. ElemFA returns the element ie containing the
    ''' point, and each of its 20 nodes receives Shape(ip) times the force, with Shape as that call
    ''' left it. The share goes into Fload and, for free components, into Tf.
    ''' </summary>
    Private Sub FALoadSet()
        '    座標位置荷重の負荷
        ReDim KdrawElem(Nelem)
        Dim r1, r2, r3, rx, ry, rz As Single
        Dim j, ip, k1, ke, kcomp, ie, kp, nv As Integer
        If KindElem = 0 Then nv = 20
        Call AxisCheck(1, Nelem, Rlenmax, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        EpsL = Rlenmax * 0.00001
        '
        CInc = 3.0 : CRed = 0.2
        For j = 1 To NforceA
            ry = XFA(j) : rz = YFA(j) : rx = ZFA(j)

            Call ElemFA(ie, r1, r2, r3, ry, rz, rx)

            ' A point outside the structure closes the form and skips this routine's remaining
            ' loads. InitialSet1 still runs the other load routines, and the Load handler checks
            ' IsDisposed afterwards.
            If ie = 0 Then
                MsgBox("座標位置荷重の座標が構造外にあります！", , "データエラー")
                Me.Close()
                Exit Sub
            End If
            For ip = 1 To nv
                kp = NNelem(ie, ip)
                ke = Ndim * (kp - 1)
                For kcomp = 1 To Ndim
                    k1 = ke + kcomp
                    Fload(k1) = Fload(k1) + Shape(ip) * ForceA(j, kcomp)
                    If Lcomp(k1) > 0 Then
                        Tf(Lcomp(k1)) = Tf(Lcomp(k1)) + Shape(ip) * ForceA(j, kcomp)
                    End If
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Nodal loads are assigned, not added, so this must run before every other load routine;
    ''' InitialSet1 calls it first. If two entries name the same node, the later one replaces the
    ''' earlier in both Fload and Tf.
    ''' </summary>
    Private Sub FLoadSet()
        '     節点荷重の負荷
        Dim i, j, k, kp As Integer
        For i = 1 To Nforce
            kp = KPforce(i)
            k = Ndim * (kp - 1)
            For j = 1 To Ndim
                k = k + 1
                Fload(k) = Force(i, j)
                If Lcomp(k) > 0 Then Tf(Lcomp(k)) = Force(i, j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Body forces per element, with re = SpecWeight·volume at each of the 27 Gauss points and
    ''' re/AccGrav used as the mass. Gravity is lumped to nodes in proportion to Σ re·N_j² and
    ''' scaled so the nodal forces add up to the element weight, then multiplied per axis by
    ''' GravMulti. Rotation adds mass·ω²·coordinate with consistent weights N_j. Both loads go to
    ''' Fload and, for free components, to Tf.
    ''' </summary>
    Private Sub GLoadSet()
        '     物体力の負荷
        Dim mp, m1, m2, m3, mr1, mr2, i, j, jp, k, ke, ns, mn As Integer
        Dim nv, iplane, ip As Integer
        Dim alxg, work1, facterm, sumterm, termw, xrot, yrot As Double
        Dim vt(20), su2, re, nvrot, wv2, wvdl, vol, rh As Double
        Dim detb, rri, rrs, rrt As Double
        If KindElem = 0 Then
            nv = 20
        End If

        ' ω = Dpai·RevPS. iplane = 1 is passed to JacobElem only when rotation is on; otherwise it
        ' stays 0.
        If KindRevF > 0 Then
            iplane = 1
            nvrot = Dpai * RevPS
            wv2 = nvrot * nvrot
        End If
        k = 0

        For i = 1 To Nelem
            mn = NumMat(i)
            ' wvdl is reread only when the material changes between consecutive elements.
            If mn <> k Then
                wvdl = SpecWeight(mn)
                k = mn
            End If
            For j = 1 To nv
                vt(j) = 0.0
                jp = NNelem(i, j)
                XE(j) = Xdata(jp)
                YE(j) = Ydata(jp)
                ZE(j) = Zdata(jp)
            Next
            sumterm = 0.0
            facterm = 0.0
            If KindElem = 0 Then
                mp = 0
                For m1 = 1 To Ngaus
                    rri = PosGaus(m1)
                    For m2 = 1 To Ngaus
                        rrs = PosGaus(m2)
                        For m3 = 1 To Ngaus
                            mp = mp + 1
                            rrt = PosGaus(m3)
                            Call ShapeFunc(1, rri, rrs, rrt)
                            Call JacobElem(i, iplane, mp, detb)
                            vol = detb * WeightG(m1) * WeightG(m2) * WeightG(m3)
                            re = wvdl * vol
                            If KindGrav > 0 Then
                                ' sumterm is the element weight Σ re; vt(j) and facterm gather Σ
                                ' re·N_j² per node and in total.
                                sumterm = sumterm + re
                                For j = 1 To 20
                                    work1 = re * Shape(j) * Shape(j)
                                    facterm = facterm + work1
                                    vt(j) = vt(j) + work1
                                Next
                            End If
                            If KindRevF > 0 Then
                                termw = re / AccGrav
                                ' The rotation axis is x, y or z for KindRevF 1, 2 or 3. The
                                ' forces act in the two other directions (mr1, mr2), in proportion
                                ' to the Gauss point's XG, YG, ZG coordinates in those directions.
                                Select Case KindRevF
                                    Case 1
                                        mr1 = 2
                                        mr2 = 3
                                        xrot = YG(mp)
                                        yrot = ZG(mp)
                                    Case 2
                                        mr1 = 3
                                        mr2 = 1
                                        xrot = ZG(mp)
                                        yrot = XG(mp)
                                    Case 3
                                        mr1 = 1
                                        mr2 = 2
                                        xrot = XG(mp)
                                        yrot = YG(mp)
                                End Select
                                For j = 1 To 20
                                    su2 = termw * Shape(j)

                                    jp = NNelem(i, j)
                                    ke = Ndim * (jp - 1)
                                    ns = ke + mr1
                                    Fload(ns) = Fload(ns) + su2 * wv2 * xrot
                                    If Lcomp(ns) > 0 Then Tf(Lcomp(ns)) = Tf(Lcomp(ns)) + su2 * wv2 * xrot
                                    ns = ke + mr2
                                    Fload(ns) = Fload(ns) + su2 * wv2 * yrot
                                    If Lcomp(ns) > 0 Then Tf(Lcomp(ns)) = Tf(Lcomp(ns)) + su2 * wv2 * yrot
                                Next
                            End If

                        Next
                    Next
                Next
            End If
            ' rh = sumterm/facterm rescales the N² shares so they add up to the full weight.
            ' Example: weight 10 and Σ re·N_j² = 2 give rh = 5, so a node with share 0.3 gets 1.5
            ' before GravMulti. An element with facterm 0 gets no gravity load.
            If KindGrav > 0 And facterm <> 0.0 Then
                rh = sumterm / facterm
                For ip = 1 To nv
                    work1 = vt(ip) * rh
                    m1 = NNelem(i, ip)
                    ke = Ndim * (m1 - 1)
                    For jp = 1 To 3
                        ke = ke + 1
                        alxg = work1 * GravMulti(jp)
                        Fload(ke) = Fload(ke) + alxg
                        If Lcomp(ke) > 0 Then Tf(Lcomp(ke)) = Tf(Lcomp(ke)) + alxg
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Surface pressure loads. For each loaded face, SurfaceCond gives the face type kt, the 8
    ''' local node positions ie, and g, whose idirect entry is left unchanged below. SurfaceVector
    ''' gives a direction p from the face centre and two face nodes. A 3×3 Gauss rule over the face
    ''' then subtracts Pnorm·N·dA·p at each face node, so the load acts opposite to p.
    ''' </summary>
    Private Sub HLoadSet()
        Dim su As Double
        Dim i, n, i1, j, j1, j2, jp, k, k1, kcomp, ke, kt, kp, ljk, nv, ns, ip1, idirect As Integer
        Dim ie(8) As Integer
        Dim p(3), shx(3), shy(3), shz(3) As Single
        Dim g(3) As Double
        Dim rx, sxf, syf, szf, xax, xay As Double
        ' For 20-node elements: 8 face nodes, 20 element nodes, and 4 points averaged for the face
        ' centre (face positions 2, 4, 6, 8).
        If KindElem = 0 Then ip1 = 8 : nv = 20 : ns = 4
        For i = 1 To Nsurf
            ke = KPsurf(i, 1)
            k1 = KPsurf(i, 2)
            If KindElem = 0 Then Call SurfaceCond(k1, kt, ie, g)
            For jp = 1 To nv
                n = NNelem(ke, jp)
                XE(jp) = Xdata(n)
                YE(jp) = Ydata(n)
                ZE(jp) = Zdata(n)
            Next
            '    要素面の法線ベクトルの作成
            sxf = 0.0 : syf = 0.0 : szf = 0.0
            For j = 2 To ip1 Step 2
                k1 = ie(j)
                kp = NNelem(ke, k1)
                sxf = sxf + Xdata(kp)
                syf = syf + Ydata(kp)
                szf = szf + Zdata(kp)
                If j = 2 Then
                    shx(2) = Xdata(kp)
                    shy(2) = Ydata(kp)
                    shz(2) = Zdata(kp)
                ElseIf j = 4 Then
                    shx(3) = Xdata(kp)
                    shy(3) = Ydata(kp)
                    shz(3) = Zdata(kp)
                End If
            Next
            shx(1) = sxf / ns
            shy(1) = syf / ns
            shz(1) = szf / ns

            Call SurfaceVector(p, shx, shy, shz)

            If KindElem = 0 Then
                ' kt picks which two local coordinates vary over the face (j1, j2) and which stays
                ' fixed (idirect): 1 varies r and s, 2 varies r and t, 3 varies s and t.
                Select Case kt
                    Case 1
                        j1 = 1
                        j2 = 2
                        idirect = 3
                    Case 2
                        j1 = 1
                        j2 = 3
                        idirect = 2
                    Case 3
                        j1 = 2
                        j2 = 3
                        idirect = 1
                End Select
                ljk = 0
                For j = 1 To Ngaus
                    g(j1) = PosGaus(j)
                    For k1 = 1 To Ngaus
                        g(j2) = PosGaus(k1)
                        ljk = ljk + 1
                        Call ShapeFunc(1, g(1), g(2), g(3))
                        Call JacobElem2(ke, ljk, su, ie)

                        ' The area factor is the Euclidean length of column idirect of RinvJ, as
                        ' JacobElem2 left it for this point, times the two Gauss weights.
                        xax = 0.0
                        For jp = 1 To 3
                            xay = RinvJ(jp, idirect)
                            xax = xax + xay * xay
                        Next
                        xax = Math.Sqrt(xax) * WeightG(j) * WeightG(k1)

                        For jp = 1 To 8
                            i1 = ie(jp)
                            kp = NNelem(ke, i1)
                            ' Pnorm is this face's pressure, and Shape(i1) weights it to face node
                            ' i1 for a consistent nodal load.
                            rx = Pnorm(i) * Shape(i1) * xax
                            k = Ndim * (kp - 1)
                            For kcomp = 1 To 3
                                k = k + 1
                                Fload(k) = Fload(k) - rx * p(kcomp)
                                If Lcomp(k) > 0 Then Tf(Lcomp(k)) = Tf(Lcomp(k)) - rx * p(kcomp)
                            Next
                        Next
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Preconditioned conjugate gradient on the same diagonal scaling as CGsolver, with an
    ''' incomplete Cholesky factor kept in Rld on exactly the stored pattern of Tk, so no fill-in is
    ''' created. The factor is M = L·diag(Dd)·Lᵀ, where L holds Rld's off-diagonals and diagonals
    ''' d_i = 1/Dd(i). PreVecCalc applies M⁻¹ to each residual, and the loop is capped at nx/3
    ''' iterations.
    ''' </summary>
    Private Sub ICCGsolver(ByVal mb As Integer, ByVal nx As Integer, ByVal numef As Integer)
        'Incomplete Cholesky Decomposition with Conjugate Gradient Method
        Dim g As Graphics
        g = PictureBox2.CreateGraphics
        Dim fu As Font
        fu = New Font("ＭＳ ゴシック", 9)
        Dim b As Brush
        b = New SolidBrush(Color.Black)
        Dim i, ij, ik, ikend, ikendp, ip, j, k, kix, kk, kx, ncount As Integer
        Dim iter, kstop As Integer
        Dim kst, k1, k2 As Integer
        Dim jt As Integer
        Dim timr, timr1, timekf As Single
        Dim ake, alpha, beta, bln, bun, rad, release As Double
        Dim y1, y2 As Double
        Application.DoEvents()
        Dim str1, str2 As String
        str2 = ""
        '     前処理行列の作成
        For i = 1 To nx
            Dd(i) = 0.0
        Next
        ' Rld must start at 0: entries the factorization skips, being absent or with Tk = 0, stay
        ' 0 and are still read by PreVecCalc.
        For ij = 1 To numef
            Rld(ij) = 0.0
        Next

        Dim epssk(nx) As Double
        For i = 1 To nx
            jt = Krowpos(i + 1) - 1
            epssk(i) = 1.0 / Math.Sqrt(Tk(jt))
            Tk(jt) = 1.0
        Next
        For i = 1 To nx
            For ik = Krowpos(i) To Krowpos(i + 1) - 2
                j = Jcolnum(ik)
                Tk(ik) = Tk(ik) * epssk(i) * epssk(j)
            Next
            Tf(i) = Tf(i) * epssk(i)
        Next

        timr = nx / 10 - 0.001
        timr1 = timr
        ncount = 0
        '     前処理行列のスカイライン法による作成 ------------
        Application.DoEvents()
        j = 0
        ' The factorization goes by rows. Row i's off-diagonals were finished while earlier rows
        ' were processed, so its pivot is d_i = K_ii − Σ_k Dd(k)·L(i,k)².
        For i = 1 To nx
            y1 = 0.0
            For ik = Krowpos(i) To Krowpos(i + 1) - 2
                k = Jcolnum(ik)
                y2 = Rld(ik)
                y1 = y1 + Dd(k) * y2 * y2
            Next

            kx = Krowpos(i + 1) - 1
            Rld(kx) = Tk(kx) - y1

            ' An exactly zero pivot ends the application through End.
            If Rld(kx) = 0.0 Then
                str1 = "ソルバー計算で0割算が生じました！"
                MsgBox(str1, , "計算エラー")
                End
            Else
                Dd(i) = 1.0 / Rld(kx)
            End If

            ' Only rows k = i+1 .. i+mb−1 can hold column i, because BandWidth bounds every
            ' coupled pair by mb−1; near the end the range is cut at nx.
            ikend = mb - 1
            k = i + ikend
            If k > nx Then ikend = nx - i

            For ikendp = 2 To ikend + 1
                k = i + ikendp - 1

                Call StoreIndex(k, i, kstop)

                ' Only entries present in the pattern and non-zero in Tk are computed, as L(k,i) =
                ' K(k,i) − Σ Dd(k1)·L(i,k1)·L(k,k1) over columns k1 < i shared by rows i and k.
                ' Entries cleared by RestCond stay 0 in Rld.
                If kstop > 0 And Tk(kstop) <> 0.0 Then
                    kix = Krowpos(k)
                    y1 = 0.0
                    For ik = Krowpos(i) To Krowpos(i + 1) - 2

                        k1 = Jcolnum(ik)

                        ' Both rows list columns in ascending order, so shared columns are found
                        ' by a merge. kix resumes row k's scan after the last match, and the scan
                        ' stops once row k's column passes k1.
                        For kk = kix To Krowpos(k + 1) - 2
                            k2 = Jcolnum(kk)

                            If k1 = k2 Then
                                y1 = y1 + Dd(k1) * Rld(ik) * Rld(kk)
                                kix = kk + 1
                                Exit For
                            ElseIf k2 > k1 Then
                                Exit For
                            End If
                        Next
                    Next

                    Rld(kstop) = Tk(kstop) - y1
                End If
            Next

            ' timr ≈ nx/10, so the status text is redrawn about ten times during the
            ' factorization; e.g. nx = 5000 redraws every 500 rows.
            timr1 = timr1 - 1.0

            If timr1 <= 0.0 Then
                str1 = "不完全ｺﾚｽｷｰ分解  i=" & Str(i) & "  "
                jt = 1
                Call TimCal(jt, str2)
                str1 = str1 + str2
                g.Clear(Color.White)
                g.DrawString(str1, fu, b, 1, 1)
                ncount = ncount + 1
                timr1 = timr
            End If

            ' DoEvents runs once every 1000 rows, keeping the form responsive without slowing each
            ' row.
            If j < 999 Then
                j = j + 1
            Else
                Application.DoEvents()
                j = 0
            End If
        Next

        '     前処理行列の作成終了
        timr1 = 0.4 * Fw1 + 0.6 * Fw2
        ' With Fw1 = 0 and Fw2 = 100 the bar reads 60, and ReqTime estimates the remaining time as
        ' if 60 % of the work were done.
        ProgressBar1.Value = 100 * timr1 / Fw2
        timekf = TimeLap(Timst, Now)
        Call ReqTime(0.6, 0.4, timekf)

        ' At most nx/3 iterations, rounded by CInt; e.g. nx = 3000 allows 1000.
        iter = CInt(nx / 3)

        '     LDU分解の実施
        release = 0.00000001
        Dim dvec(nx), erhs(nx), evec(nx), rvec(nx) As Double
        bun = 0.0
        For i = 1 To nx
            evec(i) = Tf(i)
            bun = bun + Tf(i) * Tf(i)
            Tf(i) = 0.0
        Next
        bun = Math.Sqrt(bun)
        rad = release * bun
        ake = 100.0 * rad
        ' z0 = M⁻¹·r0 is the first search direction.
        Call PreVecCalc(nx, evec, rvec)
        kst = 0
        Application.DoEvents()
        For ip = 1 To iter
            str1 = "ICCGｿﾙﾊﾞｰ  ik=" & Str(ip) & "  "
            jt = 1
            Call TimCal(jt, str2)
            str1 = str1 + str2
            g.Clear(Color.White)
            g.DrawString(str1, fu, b, 1, 1)
            ' Same step as CGsolver (bun = p·r, dvec = K·p), with the preconditioned residual
            ' replacing the plain one further down.
            bun = 0.0
            For i = 1 To nx
                bun = bun + rvec(i) * evec(i)
                dvec(i) = 0.0
            Next
            For i = 1 To nx
                For ik = Krowpos(i) To Krowpos(i + 1) - 2
                    j = Jcolnum(ik)
                    dvec(i) = dvec(i) + Tk(ik) * rvec(j)
                    dvec(j) = dvec(j) + Tk(ik) * rvec(i)
                Next
                dvec(i) = dvec(i) + Tk(Krowpos(i + 1) - 1) * rvec(i)
            Next
            bln = 0.0
            For i = 1 To nx
                bln = bln + rvec(i) * dvec(i)
            Next
            alpha = bun / bln
            For i = 1 To nx
                Tf(i) = Tf(i) + alpha * rvec(i)
                evec(i) = evec(i) - alpha * dvec(i)
            Next
            ' erhs = M⁻¹·r_new drives the beta and direction updates in place of the plain
            ' residual.
            Call PreVecCalc(nx, evec, erhs)

            Application.DoEvents()
            '     ---   erhs     ----
            bln = 0.0
            bun = 0.0
            For i = 1 To nx
                bln = bln + erhs(i) * dvec(i)
                bun = bun + rvec(i) * dvec(i)
            Next
            beta = -bln / bun
            bln = 0.0
            For i = 1 To nx
                rvec(i) = erhs(i) + beta * rvec(i)
                bln = bln + evec(i) * evec(i)
            Next
            bln = Math.Sqrt(bln)
            If ip > 5 And bln <= rad Or ip > 100 And bln <= ake Then
                kst = 1
                Exit For
            End If
        Next
        If kst = 0 Then
            str1 = "ソルバー計算が収束しません！"
            MsgBox(str1, , "計算エラー")
            End
        End If
        ' Undo the diagonal scaling to return displacements in Tf.
        For i = 1 To nx
            Tf(i) = Tf(i) * epssk(i)
        Next
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the state that later steps index into. It sizes the element scratch arrays, merges
    ''' point and surface restraints into one list sorted by node (Nrest, Jdirect, Vdirect), numbers
    ''' the equations in Lcomp, sets the Gauss rule, and fills the load vectors Fload and Tf.
    ''' Components fixed at 0 leave the system, while non-zero prescribed values keep an equation
    ''' for RestCond.
    ''' </summary>
    Private Sub InitialSet1()
        '     初期設定（その１）
        Dim i, j, jj, jt, k, kjs, ip, ipnum, ipsum, k1, k2, jf As Integer
        Dim ike, ikg, item1, kelem, kt, num1, nv As Integer

        Dim ixt(), jxt(,) As Integer
        Dim vx(,) As Single
        ' For 20-node elements: 60 element unknowns, and nv = 8 face nodes per restrained surface.
        If KindElem = 0 Then Nvar = 60 : nv = 8
        Nstress = 6
        Nall = Ndim * Npoint
        ReDim NPrefer(Nvar)
        ReDim Ek(Nvar, Nvar), B(Nstress, Nvar), D(Nstress, Nstress)
        ReDim Db(Nstress, Nvar), Nw(Npoint), Eu(Nvar)
        ReDim Sgaus(27, Nstress), Spoint(20, Nstress), Tp(Npoint, Nstress)

        '     拘束境界点の情報編集でメモリー節約（その１）
        ipnum = NboundP
        ' Each restrained surface contributes its 8 face nodes, so ipnum is an upper bound before
        ' duplicates are merged.
        If NboundS > 0 Then ipnum = ipnum + nv * NboundS
        If ipnum > 0 Then
            ReDim ixt(ipnum), jxt(ipnum, Ndim), vx(ipnum, Ndim)
            ikg = 0
            '     集中荷重境界（onrest)の情報の取り出し（詳しい注釈は省略）
            If NboundP > 0 Then
                For i = 1 To NboundP
                    ikg = ikg + 1
                    ixt(ikg) = NrestP(i)
                    For j = 1 To Ndim
                        jxt(ikg, j) = JdirectP(i, j)
                        vx(ikg, j) = VdirectP(i, j)
                    Next
                Next
            End If
            '     面上境界（onrest2)の情報の取り出し
            If NboundS > 0 Then
                Dim im(8) As Integer
                For i = 1 To NboundS
                    kelem = KBsurf(i, 1)
                    kt = KBsurf(i, 2)
                    If KindElem = 0 Then Call SurfaceSet(kelem, kt, im)
                    For ip = 1 To nv
                        ikg = ikg + 1
                        ixt(ikg) = im(ip)
                        For j = 1 To Ndim
                            jxt(ikg, j) = JdirectS(i, j)
                            vx(ikg, j) = VdirectS(i, j)
                        Next
                    Next
                Next
            End If
            ' Duplicates are merged into the first occurrence. For each direction restrained in
            ' the later entry, the first takes it over if it was free there or if the later value
            ' is larger, and the later entry is dropped by setting its node to 0. Example: node 7
            ' with x fixed at 0 from a point and at 0.5 from a surface keeps x = 0.5.
            num1 = ipnum - 1
            For i = 1 To num1
                kjs = i + 1
                For ipsum = kjs To ipnum
                    If ixt(i) = ixt(ipsum) Then
                        '     重複する拘束条件の工夫
                        For k = 1 To Ndim
                            If jxt(ipsum, k) > 0 Then
                                item1 = 0
                                If jxt(i, k) = 0 Then
                                    item1 = 1
                                ElseIf vx(ipsum, k) > vx(i, k) Then
                                    item1 = 1
                                End If
                                If item1 > 0 Then
                                    jxt(i, k) = 1
                                    vx(i, k) = vx(ipsum, k)
                                End If
                            End If
                        Next
                        ixt(ipsum) = 0
                    End If
                Next
            Next
            '     物理的な固定自由度の節点番号の決定
            Nbound = 0
            ' Nbound counts the surviving distinct nodes.
            For i = 1 To ipnum
                If ixt(i) > 0 Then Nbound = Nbound + 1
            Next
            ReDim Nrest(Nbound)
            ReDim Jdirect(Nbound, Ndim), Vdirect(Nbound, Ndim)
            '     拘束条件のあるi番目の値の取り出し
            For i = 1 To Nbound
                ' Each pass takes the smallest remaining node number and clears it, so Nrest ends
                ' up ascending, at a cost of Nbound × ipnum comparisons.
                k = 0
                For k1 = 1 To ipnum
                    If ixt(k1) > 0 Then
                        If k = 0 Then
                            ikg = k1
                            k = 1
                        ElseIf ixt(k1) < ixt(ikg) Then
                            ikg = k1
                        End If
                    End If
                Next
                Nrest(i) = ixt(ikg)
                For j = 1 To Ndim
                    Jdirect(i, j) = jxt(ikg, j)
                    Vdirect(i, j) = vx(ikg, j)
                Next
                ixt(ikg) = 0
            Next
        End If
        '
        '     Neff:FEMで定義した変数の数（Nnode)
        '     Nall:境界条件考慮前のLcomp(Nall)
        '     Lcomp:境界条件考慮後の連続番号(Lcomp)
        ReDim Lcomp(Nall)
        '     拘束条件を除く全ての成分の変数を1とする。
        For i = 1 To Nall
            Lcomp(i) = 1
        Next

        '     Lcomp:拘束境界を考慮する（0固定成分のLcomp(i)=0とする。）
        '     （誘導型対称式により処理する方法）
        If Nbound > 0 Then
            For i = 1 To Nbound
                ike = Ndim * (Nrest(i) - 1)
                For j = 1 To Ndim
                    If Jdirect(i, j) > 0 Then
                        If Vdirect(i, j) = 0.0 Then
                            Lcomp(ike + j) = 0
                        End If
                    End If
                Next
            Next
        End If
        ' Components are renumbered in node and component order, each survivor taking the next
        ' equation number, so Lcomp rises with node and component, which the ascending column
        ' order built in InitialSet2 depends on. Example: three nodes with node 1's x fixed at 0
        ' give Lcomp = 0, 1, 2, …, 8 and Neff = 8.
        Neff = 0
        For i = 1 To Nall
            If Lcomp(i) > 0 Then
                Neff = Neff + 1
                Lcomp(i) = Neff
            End If
        Next

        '     拘束条件を誘導型対称マトリックスの形で組み込まれた節点荷重
        ReDim Tf(Neff), Fload(Nall)
        '     ガウスごとの点の位置 (PosGaus)
        PosGaus(3) = 0.7745967
        ' Three-point Gauss–Legendre rule: points ±√0.6 and 0 with weights 5/9, 5/9 and 8/9, exact
        ' up to degree 5 in each direction.
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0.0
        '     ガウスごとの点の重み (WeightG)
        WeightG(1) = 0.5555556
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889
        '     節点荷重の入力（座標定義）
        If Nforce > 0 Then
            ' FLoadSet assigns rather than adds, so it must precede the other load routines and
            ' InitStrain.
            Call FLoadSet()
        End If

        '     座標位置荷重の場合
        If NforceA > 0 Then
            Call FALoadSet()
        End If

        '     面積分に基づく荷重（熱流束)の処理
        If Nsurf > 0 Then
            Call HLoadSet()
        End If

        '     物体力の負荷
        If KindGrav > 0 Or KindRevF > 0 Then
            Call GLoadSet()
        End If

    End Sub
    ''' <summary>
    ''' Builds the sparse lower-triangle pattern in two passes over the nodes. The first counts the
    ''' entries (NumEff) to size Tk, Jcolnum and, for ICCG, Rld. The second fills Krowpos and
    ''' Jcolnum. A row holds the free components of every node that shares an element or spring with
    ''' its node and is numbered no higher. Columns ascend with the diagonal last, as StoreIndex,
    ''' the solvers and PreVecCalc assume.
    ''' </summary>
    Private Sub InitialSet2()
        '     初期設定（その２）
        Dim memry, memryi As Single
        Dim i, jj, j, k, ip, ic, ie, ie1, ie2, icomp, ir As Integer
        Dim ijs, ik1, ik2, item1, ncomp, nv As Integer
        Dim istop(Npoint), nns As Integer
        If KindElem = 0 Then nv = 20
        ncomp = 0
        For ip = 1 To Npoint
            ' Only istop(1..ip) is reset and read; marks above ip left from earlier nodes are
            ' never looked at.
            For j = 1 To ip
                istop(j) = 0
            Next
            ' Every element is searched for each node, so this pass costs about Npoint × Nelem ×
            ' 20 comparisons.
            For ie = 1 To Nelem
                item1 = 0
                For j = 1 To nv
                    If NNelem(ie, j) = ip Then item1 = 1 : Exit For
                Next
                If item1 > 0 Then
                    For j = 1 To nv
                        jj = NNelem(ie, j)
                        istop(jj) = 1
                    Next
                End If
            Next
            If Nspring > 0 Then
                For j = 1 To Nspring
                    ik1 = KPspring(j, 1)
                    ik2 = KPspring(j, 2)
                    If ik1 = ip Then
                        If ik2 > 0 Then
                            jj = ik2
                            If jj <= ip Then istop(jj) = 1
                        End If
                    ElseIf ik2 = ip Then
                        jj = ik1
                        If jj <= ip Then istop(jj) = 1
                    End If
                Next
            End If
            nns = 0
            ie1 = Ndim * (ip - 1)
            For icomp = 1 To Ndim
                If Lcomp(ie1 + icomp) > 0 Then
                    '      ここから Lcomp,Rld がいるぞー2
                    For j = 1 To ip
                        If istop(j) > 0 Then
                            ie2 = Ndim * (j - 1)
                            ' Earlier nodes contribute all their free components, and the node
                            ' itself only components up to icomp, so the diagonal closes the row.
                            ' Example: two nodes sharing an element with all six components free
                            ' give rows of 1 to 6 entries, 21 in all.
                            If j < ip Then
                                ijs = Ndim
                            Else
                                ijs = icomp
                            End If
                            For ir = 1 To ijs
                                If Lcomp(ie2 + ir) > 0 Then
                                    nns = nns + 1
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ncomp = ncomp + nns
        Next

        '     ncomp:Tkを決定するための変数
        '         （ただし、istopも再定義している!!!!)
        '     最小二乗法を用いた場合： 12
        '     コレスキー分解を用いた場合：20
        '     に比例した配列変数が必要
        NumEff = ncomp
        ' The bytes per entry follow the array types: 8 for a Double in Tk plus 4 for an Integer
        ' in Jcolnum, and another 8 for Rld with ICCG.
        memryi = 1000 * FreeMemoryGet()
        If KindSolver = 0 Then
            memry = 12.0 * NumEff * 1.05
        Else
            memry = 20.0 * NumEff * 1.05
        End If
        If memry > memryi Then
            ' The figure is shown in tenths, rounded up after dividing by 10^9; e.g. 2.5e9 gives
            ' 2.6.
            memry = (Int(memry / 100000000) + 1) / 10
            MsgBox("変数の数が大き過ぎるため、配列変数のメモリーが足りません！" & _
                   Chr(13) & Chr(10) & "反復法で必要な空きメモリー容量は約" & Str(memry) & "ＧＢです。", , "メモリー不足")
            End
        End If

        ReDim Tk(NumEff)
        ReDim Jcolnum(NumEff)
        ' Rld is needed only by ICCGsolver and PreVecCalc.
        If KindSolver > 0 Then
            ReDim Rld(NumEff)
        End If
        ncomp = 0
        k = 0
        For ip = 1 To Npoint
            For j = 1 To ip
                istop(j) = 0
            Next
            For ie = 1 To Nelem
                ic = 0
                For j = 1 To nv
                    If NNelem(ie, j) = ip Then
                        ic = 1
                        Exit For
                    End If
                Next
                If ic > 0 Then
                    For j = 1 To nv
                        jj = NNelem(ie, j)
                        istop(jj) = 1
                    Next
                End If
            Next
            If Nspring > 0 Then
                For j = 1 To Nspring
                    ik1 = KPspring(j, 1)
                    ik2 = KPspring(j, 2)
                    If ik1 = ip Then
                        If ik2 > 0 Then
                            jj = ik2
                            If jj <= ip Then istop(jj) = 1
                        End If
                    ElseIf ik2 = ip Then
                        jj = ik1
                        If jj <= ip Then istop(jj) = 1
                    End If
                Next
            End If
            ie1 = Ndim * (ip - 1)
            For icomp = 1 To Ndim
                If Lcomp(ie1 + icomp) > 0 Then
                    '      ここから Lcomp,Rld がいるぞー3
                    k = k + 1
                    ' Row k starts right after the entries stored so far.
                    Krowpos(k) = ncomp + 1
                    For j = 1 To ip
                        If istop(j) > 0 Then
                            ie2 = Ndim * (j - 1)
                            If j < ip Then
                                ijs = Ndim
                            Else
                                ijs = icomp
                            End If
                            For ir = 1 To ijs
                                If Lcomp(ie2 + ir) > 0 Then
                                    ncomp = ncomp + 1
                                    Jcolnum(ncomp) = Lcomp(ie2 + ir)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' The end marker Krowpos(Neff+1) lets every row end be written as Krowpos(k+1) − 1,
            ' the diagonal's position.
            If ip = Npoint Then Krowpos(k + 1) = ncomp + 1
        Next
    End Sub

    ''' <summary>
    ''' Thermal loads: ElemMatrix with istage −1 makes CoeffMatrix add the integrated Bᵀ·D·α·ΔT of
    ''' every element to Fload and Tf. kb = 0 forces D to be built for the first element. This needs
    ''' Lcomp, Tf and Fload from InitialSet1 and must run before the solve.
    ''' </summary>
    Private Sub InitStrain()
        '     初期ひずみ（初期応力）の処理

        Dim g As Graphics
        g = PictureBox2.CreateGraphics
        Dim fu As Font
        fu = New Font("ＭＳ ゴシック", 9)
        Dim b As Brush
        b = New SolidBrush(Color.Black)
        Dim str1, str2 As String
        str2 = ""
        str1 = "初期応力の荷重計算  "
        Dim jt As Integer = 1
        Call TimCal(jt, str2)
        str1 = str1 + str2
        g.Clear(Color.White)
        g.DrawString(str1, fu, b, 1, 1)

        Dim kb, ie As Integer
        kb = 0
        For ie = 1 To Nelem
            Call ElemMatrix(ie, -1, kb)
        Next
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Applies the inverse of M = L·diag(Dd)·Lᵀ to rvec into crvec in three steps. Forward
    ''' substitution uses L, with d_i = Rld at the row end. Multiplication by d_i follows, as
    ''' division by Dd. Back substitution with Lᵀ finishes column by column.
    ''' </summary>
    Private Sub PreVecCalc(ByVal nx As Integer, ByVal rvec() As Double, ByRef crvec() As Double)
        '     ベクトルノ計算
        '     ----- nx:変数の数 -----
        Dim i, j, ik As Integer
        For i = 1 To nx
            crvec(i) = rvec(i)
        Next
        For i = 1 To nx
            For ik = Krowpos(i) To Krowpos(i + 1) - 2
                j = Jcolnum(ik)
                crvec(i) = crvec(i) - Rld(ik) * crvec(j)
            Next
            crvec(i) = crvec(i) / Rld(Krowpos(i + 1) - 1)
        Next
        For i = 1 To nx
            crvec(i) = crvec(i) / Dd(i)
        Next
        ' Once z_i is final, its contribution L(i,j)·z_i is removed from every earlier j listed in
        ' row i.
        For i = nx To 1 Step -1
            crvec(i) = crvec(i) / Rld(Krowpos(i + 1) - 1)
            For ik = Krowpos(i) To Krowpos(i + 1) - 2
                j = Jcolnum(ik)
                crvec(j) = crvec(j) - Rld(ik) * crvec(i)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws the estimated remaining time on PictureBox1. With b1 seconds elapsed and fraction
    ''' crate done, the remaining fraction rmesh needs b1·rmesh/crate. Example: 60 s at 0.7 done
    ''' gives 60·0.3/0.7 ≈ 25.7 s.
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        '     残り時間の評価
        Dim g As Graphics
        Dim str1, tim1 As String
        g = PictureBox1.CreateGraphics
        Dim ftim As Single
        tim1 = ""
        ' A negative elapsed time is taken as crossing midnight, and 86400 s are added.
        If b1 < 0 Then b1 = b1 + 86400
        ftim = b1 * rmesh / crate
        Call TimConv(tim1, ftim)
        str1 = "残り " + tim1
        g.Clear(Color.White)
        g.DrawString(str1, New Font("ＭＳ ゴシック", 9), Brushes.Black, 1, 1)
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the result file Fy through SwK and writes the header, title and input file name; every
    ''' later output step writes to this writer.
    ''' </summary>
    Private Sub ResFile1U()
        SwK = New System.IO.StreamWriter(Fy)
        SwK.WriteLine("＜＜異方性3D熱応力解析の計算結果＞＞")
        SwK.WriteLine(Title)
        Dim str1 As String
        str1 = "［入力データファイル］," + Fm
        SwK.WriteLine(str1)
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    ''' <summary>
    ''' Writes the solver kind and the sizes Neff, mb and NumEff; the one-or-two array note matches
    ''' Rld being allocated only for ICCG.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        '     連立方程式の係数解析と配列変数の定義
        Dim str1 As String
        '     出力（その２）
        If KindSolver = 0 Then
            str1 = "＊＊＊ 計算結果（反復法、前処理なし） ＊＊＊"
        Else
            str1 = "＊＊＊ 計算結果（反復法、前処理有り） ＊＊＊"
        End If
        SwK.WriteLine(str1)
        str1 = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        If KindSolver = 0 Then
            str1 = str1 & "（１個）"
        Else
            str1 = str1 & "（２個）"
        End If
        SwK.WriteLine(str1)
        str1 = "   " & Str(Neff) & ",   " & Str(mb) & _
                ",   " & Str(NumEff)
        SwK.WriteLine(str1)
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    ''' <summary>
    ''' Writes each node's displacements from Tf, which holds the unscaled solution by now;
    ''' components removed by zero restraints read Tf(0) and print 0. DispMax keeps the signed value
    ''' of largest magnitude per axis and KDispMax its node, the first node winning on ties.
    ''' </summary>
    Private Sub ResFile3()
        '     出力（その３）
        Dim str1 As String
        Dim i, ie, j, k As Integer
        Dim ured(3) As Single

        SwK.WriteLine("＊＊ 変位の出力 ＊＊")
        SwK.WriteLine("＜節点番号、δX、δY、δZ＞")
        For i = 1 To Npoint
            k = Ndim * (i - 1)
            For j = 1 To 3
                ured(j) = Tf(Lcomp(k + j))
                If Math.Abs(ured(j)) > Math.Abs(DispMax(j)) Then
                    DispMax(j) = ured(j)
                    KDispMax(j) = i
                End If
            Next
            str1 = Str(i) & ",  " & Str(ured(1)) & _
            ",  " & Str(ured(2))
            str1 = str1 & ",  " & Str(ured(3))
            SwK.WriteLine(str1)
        Next
    End Sub
    ''' <summary>
    ''' Writes the maxima table and builds the same lines, joined by Cr, in CalcRes for the closing
    ''' message box. Space pads each label to column 10 and the value to column 30; e.g. "δX,  " (5
    ''' characters) gets 5 spaces.
    ''' </summary>
    Private Sub ResFile4()
        '     最大値データの出力
        Dim str1, str2 As String
        Dim i As Integer
        str2 = "-------------------------------------------------------"
        str1 = "注）σmax、σminは正負込みの最大、最小。その他は絶対値の最大。"

        SwK.WriteLine(str2)
        SwK.WriteLine("＜最大値データ＞")
        SwK.WriteLine(str1)
        CalcRes = "＜最大値データ＞" + Cr + str1

        str1 = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(str1)
        CalcRes = CalcRes + Cr + str1

        For i = 1 To 3
            Select Case i
                Case 1
                    str1 = "δX"
                Case 2
                    str1 = "δY"
                Case 3
                    str1 = "δZ"
            End Select
            str1 = str1 & ",  "
            str1 = str1 & Space(10 - Len(str1)) + Str(DispMax(i)) & ",  "
            str1 = str1 & Space(30 - Len(str1)) + Str(KDispMax(i))
            SwK.WriteLine(str1)
            CalcRes = CalcRes + Cr + str1
        Next
        For i = 1 To 10
            Select Case i
                Case 1
                    str1 = "σx"
                Case 2
                    str1 = "σy"
                Case 3
                    str1 = "σz"
                Case 4
                    str1 = "τxy"
                Case 5
                    str1 = "τyz"
                Case 6
                    str1 = "τzx"
                Case 7
                    str1 = "σmax"
                Case 8
                    str1 = "σmin"
                Case 9
                    str1 = "τmax"
                Case 10
                    str1 = "σmises"
            End Select
            str1 = str1 & ",  "
            str1 = str1 & Space(10 - Len(str1)) + Str(StMax(i)) & ",  "
            str1 = str1 & Space(30 - Len(str1)) + Str(KStMax(i))
            SwK.WriteLine(str1)
            CalcRes = CalcRes + Cr + str1
        Next
    End Sub
    ''' <summary>
    ''' Imposes u_k = ub on equation k while keeping the matrix symmetric. Each stored coupling in
    ''' row k and column k moves K·ub to the other equation's right-hand side and is zeroed. Then
    ''' the diagonal becomes 1 and Tf(k) = ub, replacing any load there. It must run after all
    ''' assembly, and a later call cannot change an earlier restraint's Tf because that coupling is
    ''' already zero.
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        '     拘束条件の処理（変位）
        Dim i, ik, ki, m2 As Integer
        ' Row 1 has no entries left of the diagonal.
        If k > 1 Then
            For ki = Krowpos(k) To Krowpos(k + 1) - 2
                If ki > 0 Then
                    If ub <> 0.0 Then
                        i = Jcolnum(ki)
                        Tf(i) = Tf(i) - Tk(ki) * ub
                    End If
                    Tk(ki) = 0.0
                End If
            Next
        End If
        ' Column k's entries below the diagonal lie only in rows k+1..k+mb−1, and StoreIndex
        ' returns 0 where the pattern has none. Example: Neff = 100, k = 98, mb = 10 give m2 = 3,
        ' i.e. rows 99 and 100.
        If k < Neff Then
            m2 = mb
            If k + mb - 1 > Neff Then m2 = Neff - k + 1
            For ik = 2 To m2
                Call StoreIndex(k + ik - 1, k, ki)
                If ki > 0 Then
                    If ub <> 0.0 Then
                        i = k + ik - 1
                        Tf(i) = Tf(i) - Tk(ki) * ub
                    End If
                    Tk(ki) = 0.0
                End If
            Next
        End If
        ki = Krowpos(k + 1) - 1
        Tk(ki) = 1.0
        Tf(k) = ub
    End Sub
    ''' <summary>
    ''' Adds springs to the assembled matrix and loads. A spring whose second node is 0 subtracts
    ''' Cspring(i, j) from each free diagonal of its node and adds Fspring(i, j) to the load. A
    ''' two-node spring uses rcos from CosCalc2 on the two node positions. Its own-node entries get
    ''' −k·c_j·c_jx and its cross entries +k·c_j·c_jx. Fspring(i,1)·c goes to the first node and its
    ''' negative to the second.
    ''' </summary>
    Private Sub SpringSet()
        '     バネ要素
        Dim i, j, jk, jx, ke, ke1, ke2, kl, kp, kt As Integer
        Dim rcos(3), ft1(3), ft2(3), cn1(3), cn2(3), rs As Single
        For i = 1 To Nspring
            If KPspring(i, 2) = 0 Then
                ke = Ndim * (KPspring(i, 1) - 1)
                For j = 1 To 3
                    ke = ke + 1
                    jk = Lcomp(ke)
                    If jk > 0 Then
                        kt = Krowpos(jk + 1) - 1
                        Tk(kt) = Tk(kt) - Cspring(i, j)
                        Tf(jk) = Tf(jk) + Fspring(i, j)
                    End If
                Next
            Else
                ke1 = KPspring(i, 1)
                ke2 = KPspring(i, 2)
                ft1(1) = Xdata(ke1)
                ft1(2) = Ydata(ke1)
                ft1(3) = Zdata(ke1)
                ft2(1) = Xdata(ke2)
                ft2(2) = Ydata(ke2)
                ft2(3) = Zdata(ke2)

                Call CosCalc2(ft1, ft2, rcos)

                For j = 1 To 3
                    cn1(j) = Cspring(i, 1) * rcos(j)
                    cn2(j) = Fspring(i, 1) * rcos(j)
                Next

                ke1 = Ndim * (ke1 - 1)
                ke2 = Ndim * (ke2 - 1)

                For kp = 1 To 2

                    If kp = 1 Then
                        ke = ke1
                        rs = 1.0
                    Else
                        ke = ke2
                        rs = -1.0
                    End If

                    For j = 1 To 3
                        ke = ke + 1
                        jk = Lcomp(ke)
                        If jk > 0 Then
                            kt = Krowpos(jk + 1) - 1
                            Tk(kt) = Tk(kt) - cn1(j) * rcos(j)
                            Tf(jk) = Tf(jk) + rs * cn2(j)
                            ' Within a node, entry (jx, j) with jx > j sits in the row of the
                            ' later component, whose equation number is larger because Lcomp rises
                            ' with component.
                            If j < 3 Then
                                For jx = j + 1 To 3
                                    kt = ke + jx - j
                                    kl = Lcomp(kt)
                                    If kl > 0 Then
                                        Call StoreIndex(kl, jk, kt)
                                        Tk(kt) = Tk(kt) - cn1(j) * rcos(jx)
                                    End If
                                Next
                            End If
                            ' Cross terms are stored once, from the lower-numbered node's
                            ' component into the higher node's row, where InitialSet2 reserved
                            ' them by marking spring partners numbered no higher.
                            If kp = 1 And ke1 < ke2 Then
                                For jx = 1 To 3
                                    kt = ke2 + jx
                                    kl = Lcomp(kt)
                                    If kl > 0 Then
                                        Call StoreIndex(kl, jk, kt)
                                        Tk(kt) = Tk(kt) + cn1(j) * rcos(jx)
                                    End If
                                Next
                            ElseIf kp = 2 And ke2 < ke1 Then
                                For jx = 1 To 3
                                    kt = ke1 + jx
                                    kl = Lcomp(kt)
                                    If kl > 0 Then
                                        Call StoreIndex(kl, jk, kt)
                                        Tk(kt) = Tk(kt) + cn1(j) * rcos(jx)
                                    End If
                                Next
                            End If
                        End If
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the lower triangle of Ek into Tk through NPrefer. Each pair of free local components
    ''' maps to the global entry (larger equation, smaller equation), since local order need not
    ''' match global order. Components with NPrefer 0 are skipped, which is how zero restraints drop
    ''' out of the system.
    ''' </summary>
    Private Sub Store()
        Dim ie1, ie2, jj, kbx, kk As Integer

        For ie1 = 1 To Nvar
            jj = NPrefer(ie1)
            If jj > 0 Then
                For ie2 = 1 To ie1
                    kk = NPrefer(ie2)
                    If kk > 0 Then
                        If jj < kk Then
                            Call StoreIndex(kk, jj, kbx)
                            Tk(kbx) = Tk(kbx) + Ek(ie1, ie2)
                        Else
                            Call StoreIndex(jj, kk, kbx)
                            Tk(kbx) = Tk(kbx) + Ek(ie1, ie2)
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds the storage position of entry (row i, column j ≤ i) by scanning row i's ascending
    ''' columns, stopping once past j and returning kbx = 0 if the entry is absent. The scan
    ''' includes the diagonal, so (i, i) gives Krowpos(i+1) − 1.
    ''' </summary>
    Private Sub StoreIndex(ByVal i As Integer, ByVal j As Integer, ByRef kbx As Integer)
        '      保存インデックスの計算
        Dim k, kk As Integer
        kbx = 0
        kk = Krowpos(i)
        For k = kk To (Krowpos(i + 1) - 1)
            If Jcolnum(k) = j Then
                kbx = k
                Exit Sub
            ElseIf Jcolnum(k) > j Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Computes nodal stresses material by material. For each element of the material,
    ''' displacements go into Eu and ElemMatrix with istage 1 fills Sgaus. Tr from TrSet maps those
    ''' stresses to the 20 nodes, and the nodal values are summed in Tp and counted in Nw. Each node
    ''' is written with the mean over that material's elements, so a node shared by two materials
    ''' appears in both tables.
    ''' </summary>
    Private Sub StressCalc()
        '     応力の計算
        Dim g As Graphics
        g = PictureBox2.CreateGraphics
        Dim str1, str2 As String
        Dim i, ie, j, jk, js, k, ke, mp, ip, im, ns1, ns2 As Integer
        Dim rtr As Double
        Dim sx, sy, sz, txy, tyz, tzx As Double
        Dim fu As Font
        fu = New Font("ＭＳ ゴシック", 9)
        Dim b As Brush
        b = New SolidBrush(Color.Black)
        str2 = ""
        str1 = "応力 計算中   "
        Dim jt As Integer = 1
        Call TimCal(jt, str2)
        str1 = str1 + str2
        g.Clear(Color.White)
        g.DrawString(str1, fu, b, 1, 1)
        '     応力換算マトリックスの作成
        If KindElem = 0 Then
            ns1 = 27
            ns2 = 20
            Call TrSet(Tr)

        End If
        '   kb:メモリー行列のアクセス度合い(=0のときはElemmatrix内で節上情報の読込み)
        Dim kb As Integer = 1
        ' kb above is passed as the istage argument, so 1 selects the stress branch of
        ' CoeffMatrix. kn is StressOut's first-call flag for σmax/σmin, shared across materials.
        Dim kn As Integer = 0
        Dim kmat As Integer
        For kmat = 1 To Nmat
            ' kb2 is the material cache for D; resetting it per material makes the first element
            ' rebuild D, which the rest of the pass then shares.
            Dim kb2 As Integer = 0
            If Nmat > 1 Then
                SwK.WriteLine("----------------------------------------------")
                str1 = "材料番号," + Str(kmat)
                SwK.WriteLine(str1)
            End If
            For i = 1 To Npoint
                Nw(i) = 0
                For j = 1 To Nstress
                    Tp(i, j) = 0.0
                Next
            Next
            Application.DoEvents()
            j = 0
            For ie = 1 To Nelem
                '     要素の材料 NumMap(ie)=Kmatマテリアルch条件
                If NumMat(ie) = kmat Then
                    mp = 0
                    For ip = 1 To ns2
                        i = NNelem(ie, ip)
                        ke = Ndim * (i - 1)
                        For js = 1 To Ndim
                            mp = mp + 1
                            ke = ke + 1
                            Eu(mp) = Tf(Lcomp(ke))
                        Next
                    Next

                    Call ElemMatrix(ie, kb, kb2)

                    For im = 1 To ns2
                        For jk = 1 To Nstress
                            Spoint(im, jk) = 0.0
                        Next
                        For mp = 1 To ns1
                            ' Spoint(node, comp) = Σ_mp Tr(node, mp)·Sgaus(mp, comp), a fixed
                            ' linear map from Gauss-point values to nodal values.
                            rtr = Tr(im, mp)
                            For jk = 1 To Nstress
                                Spoint(im, jk) = Spoint(im, jk) + rtr * Sgaus(mp, jk)
                            Next
                        Next
                    Next
                    For ip = 1 To ns2
                        k = NNelem(ie, ip)
                        Nw(k) = Nw(k) + 1
                        For jk = 1 To Nstress
                            Tp(k, jk) = Tp(k, jk) + Spoint(ip, jk)
                        Next
                    Next
                End If
                ' DoEvents runs every 100 elements here and every 1000 nodes below.
                If j < 99 Then
                    j = j + 1
                Else
                    Application.DoEvents()
                    j = 0
                End If
            Next

            str1 = "＜節点番号、σx、σy、σz、τxy、τyz、τzx、"
            str1 = str1 & "σmax、σmin、τmax、σmises＞"
            SwK.WriteLine("-----------------------------------------------")
            SwK.WriteLine("＊＊ 節点応力の出力 ＊＊")
            SwK.WriteLine(str1)

            Application.DoEvents()
            j = 0
            For k = 1 To Npoint
                ' Nodes not used by this material (Nw = 0) are not written.
                If Nw(k) > 0 Then
                    sx = Tp(k, 1) / Nw(k)
                    sy = Tp(k, 2) / Nw(k)
                    sz = Tp(k, 3) / Nw(k)
                    txy = Tp(k, 4) / Nw(k)
                    tyz = Tp(k, 5) / Nw(k)
                    tzx = Tp(k, 6) / Nw(k)
                    Call StressOut(kn, k, sx, sy, sz, txy, tyz, tzx)
                End If
                If j < 999 Then
                    j = j + 1
                Else
                    Application.DoEvents()
                    j = 0
                End If
            Next

        Next

        g.Dispose()
    End Sub
    ''' <summary>
    ''' Writes one node's six components, principal stresses, maximum shear and von Mises stress,
    ''' then updates StMax and KStMax. The principal stresses are the outer roots of λ³ − I1·λ² +
    ''' I2·λ − I3 = 0, and sa holds −I1, I2 and −I3 as the coefficients EquaValue reads.
    ''' </summary>
    Private Sub StressOut(ByRef init As Integer, ByVal ip As Integer, _
    ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, _
    ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double)
        '     節点における応力値の表示
        Dim str1 As String
        Dim jp As Integer
        Dim su1, su2, su3, sdz, smax, smin As Double
        Dim u(10) As Single, sa(2) As Double
        u(1) = sx
        u(2) = sy
        u(3) = sz
        u(4) = txy
        u(5) = tyz
        u(6) = tzx

        '     主応力（σmax、σmin)の計算
        sa(2) = -(sx + sy + sz)

        su1 = sx * sy + sy * sz + sz * sx
        su2 = txy * txy + tyz * tyz + tzx * tzx
        sa(1) = su1 - su2

        su1 = sx * sy * sz
        su2 = sx * tyz * tyz + sy * tzx * tzx + sz * txy * txy
        su3 = 2.0 * txy * tyz * tzx
        sa(0) = -(su1 - su2 + su3)

        ' The roots of the cubic's derivative, (−sa2 ± √(sa2² − 3·sa1))/3, lie between its roots,
        ' so the largest root is right of smax and the smallest left of smin.
        su1 = sa(2) ^ 2 - 3.0 * sa(1)
        su2 = Math.Sqrt(su1)
        smin = (-sa(2) - su2) / 3.0
        smax = (-sa(2) + su2) / 3.0

        su1 = sx : su2 = sx

        For jp = 1 To 5
            Select Case jp
                Case 1
                    su3 = sy
                Case 2
                    su3 = sz
                Case 3
                    su3 = txy
                Case 4
                    su3 = tyz
                Case 5
                    su3 = tzx
            End Select
            If su3 > su1 Then
                su1 = su3
            ElseIf su3 < su2 Then
                su2 = su3
            End If
        Next

        ' sdz is the spread between the largest and smallest of the six components; it widens each
        ' starting point into a bracket for EquaCalc.
        sdz = su1 - su2

        ' Worked case, uniaxial σx = 100: the cubic is λ²(λ − 100). smax ≈ 66.7 gives the bracket
        ' [66.7, 166.7] and σmax = 100, while smin = 0 is already a root, so σmin = 0. Then τmax =
        ' 50, and the Mises value is √(0.5·(100² + 100²)) = 100.
        su1 = smax : su2 = smax : su3 = smax + sdz
        Call EquaCalc(sa, su1, su2, su3)
        u(7) = su1

        su1 = smin : su2 = smin - sdz : su3 = smin
        Call EquaCalc(sa, su1, su2, su3)
        u(8) = su1

        u(9) = 0.5 * (u(7) - u(8))

        su1 = 0.5 * ((sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2)
        su1 = su1 + 3.0 * (txy ^ 2 + tyz ^ 2 + tzx ^ 2)
        u(10) = Math.Sqrt(su1)
        str1 = Str(ip)

        For jp = 1 To 10
            str1 = str1 & ",  " & Str(u(jp))
        Next
        SwK.WriteLine(str1)

        ' σmax and σmin take the first node's values while init is 0, then the signed extreme.
        ' init is set only after σmin, so both are seeded on the same call. The other eight
        ' entries keep the signed value of largest magnitude.
        For jp = 1 To 10
            Select Case jp
                Case 7
                    If init = 0 Or u(7) > StMax(7) Then
                        StMax(7) = u(7)
                        KStMax(7) = ip
                    End If
                Case 8
                    If init = 0 Or u(8) < StMax(8) Then
                        StMax(8) = u(8)
                        KStMax(8) = ip
                        init = 1
                    End If
                Case Else
                    If Math.Abs(u(jp)) > Math.Abs(StMax(jp)) Then
                        StMax(jp) = u(jp)
                        KStMax(jp) = ip
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds, adding 1 to the seconds before CInt rounds
    ''' them. Example: 3725.4 gives 1 h, 2 min and CInt(6.4) = 6, printed " 1h 2min 6s" since Str
    ''' puts a space before positive numbers.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        '     実時間の表示
        Dim iu1, iu2 As Single
        iu1 = Int(rsec / 3600)
        rsec = rsec - iu1 * 3600
        iu2 = Int(rsec / 60)
        rsec = CInt(rsec + 1 - iu2 * 60)
        tima = Str(iu1) + "h" + Str(iu2) + "min" + Str(rsec) + "s"
    End Sub
    ''' <summary>
    ''' Elapsed seconds from date1 to date2, using time of day with milliseconds and adding one day
    ''' when the calendar dates differ. Example: 23:59:50 to 00:00:10 the next day gives 86410 −
    ''' 86390 = 20.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As Date, ByVal date2 As Date) As Single
        '   経過時間計算（単位：秒）
        Dim sec1, sec2 As Single
        If date1.Date <> date2.Date Then sec2 = 86400
        sec1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        sec1 = sec1 + 0.001 * date1.Millisecond
        sec2 = sec2 + 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        sec2 = sec2 + 0.001 * date2.Millisecond

        TimeLap = sec2 - sec1
    End Function

#End Region

    ''' <summary>
    ''' Runs the whole analysis when the form loads, in an order each step depends on. It opens the
    ''' result file, numbers equations and loads (InitialSet1), lays out the matrix (BandWidth,
    ''' InitialSet2) and adds thermal loads. It then assembles every element through ElemMatrix and
    ''' Store, adds springs and imposes prescribed displacements. Finally it solves, writes results,
    ''' closes the file and shuts the form.
    ''' </summary>
    Private Sub AnIsoHCal3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim g As Graphics
        g = PictureBox2.CreateGraphics
        Dim fu As Font
        fu = New Font("ＭＳ ゴシック", 9)
        Dim b As Brush
        b = New SolidBrush(Color.Black)

        ' Show makes the form visible while the computation runs inside this handler, and the
        ' DoEvents calls below keep it repainting.
        Show()
        Dim str1, str2 As String
        Dim j, jj, kj, kp, k2, mb As Integer
        Dim kb As Integer
        Dim ub As Double
        str2 = ""

        '     初期処理
        Dim ks As Integer = 0
        Call TimCal(ks, str2)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        ' These endpoints give the progress formula its scale; see the fields Fw1 and Fw2.
        Fw1 = 0.0
        Fw2 = 100.0
        Call ResFile1U()
        '
        '     初期設定（その１）
        str1 = "初期設定処理  "
        ks = 1
        Call TimCal(ks, str2)
        str1 = str1 + str2
        g.Clear(Color.White)
        g.DrawString(str1, fu, b, 1, 1)
        Call InitialSet1()
        ' A data error found by InitialSet1 has closed the form; the run stops there.
        If IsDisposed Then SwK.Close() : Exit Sub

        Application.DoEvents()
        Call BandWidth(mb)


        ' Krowpos needs Neff from InitialSet1 plus one slot for the end marker, and Dd holds one
        ' pivot per equation.
        ReDim Krowpos(Neff + 1)

        ReDim Dd(Neff)
        Call InitialSet2()

        Call ResFile2(mb)

        '     初期ひずみの処理（温度荷重の場合)
        Call InitStrain()

        '     剛性マトリックスの計算
        j = 0
        ' kp = 0 is the istage argument for stiffness assembly, and kb starts at 0 so D is built
        ' for the first element and reused while materials repeat.
        kp = 0
        Application.DoEvents()
        For kj = 1 To Nelem
            str1 = "要素" + Str(kj) + "   "
            ks = 1
            Call TimCal(ks, str2)
            str1 = str1 + str2
            g.Clear(Color.White)
            g.DrawString(str1, fu, b, 1, 1)
            Call ElemMatrix(kj, kp, kb)

            Call Store()

            If j < 99 Then
                j = j + 1
            Else
                Application.DoEvents()
                j = 0
            End If
        Next

        '     バネ要素
        If Nspring > 0 Then Call SpringSet()

        Dim timr1 As Single
        timr1 = 0.7 * Fw1 + 0.3 * Fw2
        ProgressBar1.Value = 100 * timr1 / Fw2
        Dim dtmp9 As Date
        dtmp9 = Now
        Dim timekf As Single
        timekf = TimeLap(Timst, dtmp9)
        Call ReqTime(0.7, 0.3, timekf)

        ' Only prescribed components still in the system (Lcomp > 0, i.e. non-zero values) need
        ' RestCond; zero ones were removed in InitialSet1.
        For j = 1 To Nbound
            kp = Nrest(j)
            kj = Ndim * (kp - 1)
            For jj = 1 To Ndim
                If Jdirect(j, jj) > 0 Then
                    k2 = Lcomp(kj + jj)
                    If k2 > 0 Then
                        ub = Vdirect(j, jj)
                        Call RestCond(k2, mb, ub)
                    End If
                End If
            Next
        Next

        '     連立方程式の解法

        If KindSolver = 0 Then
            ' KindSolver 0 selects plain CG; any other value selects ICCG, which also needs the
            ' Rld array allocated for that case in InitialSet2.
            Call CGsolver(mb, Neff, NumEff)
        Else
            Call ICCGsolver(mb, Neff, NumEff)
        End If

        timr1 = 0.2 * Fw1 + 0.8 * Fw2
        ProgressBar1.Value = 100 * timr1 / Fw2

        Dim dtmp8 As Date
        dtmp8 = Now
        timekf = TimeLap(Timst, dtmp8)
        Call ReqTime(0.8, 0.2, timekf)

        '     変位を出力する。
        Call ResFile3()

        '     応力を求める
        Application.DoEvents()
        Call StressCalc()
        '     物体力等荷重が付加されている場合の反力の出力
        Application.DoEvents()

        ' ResFile3 and StressCalc only read Tf, so BForceCalc still sees the solved displacements.
        Call BForceCalc()
        '     最大値データを出力する。
        Application.DoEvents()

        Call ResFile4()

        ProgressBar1.Value = 100

        Dim memf As Single
        ks = 1
        Call TimCal(ks, str2)
        memf = Int(FreeMemoryGet() / 1000.0)
        str1 = "END   " + str2 + "   " + Str(memf) + "MB free"
        SwK.WriteLine(str1)
        SwK.Close()

        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        Label3.Text = str1


        str1 = "計算が終了しました。"
        Me.BringToFront()
        ' In batch mode no dialog is shown, and Kfinish = 1 signals completion instead.
        If KindBatch = 0 Then
            str1 &= Chr(13) & Chr(10) & CalcRes
            MsgBox(str1, , "計算確認")
        Else
            Kfinish = 1
        End If
        g.Dispose()
        Me.Close()
    End Sub

End Class
