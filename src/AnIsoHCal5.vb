' Runs a three-dimensional anisotropic thermal stress analysis with 20-node elements (KindElem =
' 0) when the form loads, writing displacements, nodal stresses, reactions and peak values to a
' text result file through SwK. The Load handler drives a fixed sequence: renumber nodes, build
' the constraint lists, equation numbering and load vectors (InitialSet1), lay out skyline storage
' (InitialSet2), add the thermal load (InitStrain), assemble element and spring stiffness into Tk,
' impose prescribed displacements, factor and solve in place, then recover stresses and reactions.
' The methods share state through class fields rather than arguments: Lcomp maps each node
' component to an equation number, Idiag locates each skyline column's diagonal in Tk, and Tf
' holds first the right-hand side and then the solved displacements. Element routines reuse the
' scratch arrays D, B, Db and Ek, so each element's results must be consumed before the next
' element is processed.
Option Strict Off
Option Explicit On
Public Class AnIsoHCal5
    Inherits System.Windows.Forms.Form
    '-------------------------------------------------------------------異方性熱応力解析計算B-Force計算
    Private SwK As IO.StreamWriter
    ''' <summary>
    ''' Nbound is the number of distinct constrained nodes after point and surface constraints are
    ''' merged; NBvar is the number of fixed directions over those nodes, which sizes KBfix and
    ''' VBfix.
    ''' </summary>
    Private Nbound As Integer, NBvar As Integer
    ''' <summary>
    ''' Neff is the number of equations (node components minus those fixed at exactly zero); NumEff
    ''' is the total number of skyline entries stored in Tk.
    ''' </summary>
    Private Neff As Integer, NumEff As Integer
    ''' <summary>
    ''' Fw1 and Fw2 are the progress bar's endpoints, 0 and 100 as Load sets them; a bar value is
    ''' 100 times a weighted mix of the two divided by Fw2.
    ''' </summary>
    Private Fw1 As Single, Fw2 As Single
    ''' <summary>
    ''' Idiag(k) is the Tk position of equation k's diagonal; column k is stored contiguously from
    ''' its top row down to the diagonal, so its height is Idiag(k) - Idiag(k-1) and the entry at
    ''' row r of column k sits at Idiag(k) - k + r.
    ''' </summary>
    Private Idiag() As Integer              'マトリックスのインデックス
    ''' <summary>
    ''' Jdirect(j, n) is nonzero when direction n of constrained node Nrest(j) is fixed, and
    ''' Vdirect(j, n) holds the prescribed value for it.
    ''' </summary>
    Private Jdirect(,) As Integer
    ''' <summary>
    ''' KBfix lists the global component index, Ndim*(code-1)+direction, of every fixed direction in
    ''' ascending code order, with VBfix holding the matching value; KDispMax holds the node of each
    ''' largest displacement.
    ''' </summary>
    Private KBfix() As Integer, KDispMax(3) As Integer
    ''' <summary>
    ''' KStMax(i) is the node at which StMax(i) was found; Lcomp(c) is the equation number of global
    ''' component c, or 0 when that component is fixed at zero.
    ''' </summary>
    Private KStMax(10) As Integer, Lcomp() As Integer
    ''' <summary>
    ''' Nrest lists the constrained node numbers in ascending order; Nw(code) counts how many
    ''' elements of the current material added a stress at that node.
    ''' </summary>
    Private Nrest() As Integer, Nw() As Integer
    ''' <summary>
    ''' B is the 6 x 60 strain-displacement matrix of the current integration point, D the 6 x 6
    ''' material matrix of the current material, and Db their product D·B.
    ''' </summary>
    Private B(,) As Double, D(,) As Double, Db(,) As Double
    Private DispMax(3) As Single
    ''' <summary>
    ''' Ek is the element stiffness, of which the element routines fill only the upper triangle
    ''' (column index at least the row index); Eu is the element's displacement vector in local
    ''' order during stress recovery.
    ''' </summary>
    Private Ek(,) As Double, Eu() As Double
    ''' <summary>
    ''' Sgaus(iw, k) holds stress component k at integration point iw, one of 27; Spoint(i, k) holds
    ''' the same component carried to element node i.
    ''' </summary>
    Private Sgaus(,) As Double, Spoint(,) As Double
    ''' <summary>
    ''' Tf is the right-hand side and, after Solver2, the displacement per equation; nothing in this
    ''' class writes Tf(0), so Tf(Lcomp(c)) reads as zero displacement for components removed at
    ''' zero. Tk holds the skyline matrix and, after Solver1, its factors; Tp sums nodal stresses by
    ''' code number.
    ''' </summary>
    Private StMax(10) As Single, Tf() As Double, Tk() As Double, Tp(,) As Double
    ''' <summary>
    ''' Tr is filled by TrSet in StressCalc and used there as the weight of integration point n in
    ''' the stress at element node i.
    ''' </summary>
    Private Tr(20, 27) As Single
    Private VBfix() As Double, Vdirect(,) As Double
    ''' <summary>
    ''' Every applied load (nodal, coordinate, surface, body and the thermal load of InitStrain) at
    ''' every node component, restrained ones included, indexed as Lcomp is. BForceCalc takes it off
    ''' K·u to give the reactions.
    ''' </summary>
    Private Fload() As Double
    ''' <summary>
    ''' The reaction at each constrained node is the sum, over every element touching it, of that
    ''' node's rows of K_e·u_e, less the applied load Fload. Directions not fixed print as 0.
    ''' </summary>
    Private Sub BForceCalc()
        Dim b1 As String
        Dim i, j, k, isum, jsum, ncode, ne, mfix As Integer
        Dim n1 As Integer, nc As Integer, np As Integer, kp As Integer
        Dim Rarea As Single, trf As Single
        Dim Rbfo(Ndim) As Single, Rv(Nvar) As Single
        Dim Tv(Nvar) As Single
        b1 = "＜節点番号、Ｆx、Ｆy、Ｆz＞"
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 拘束境界の節点反力 ＊＊")
        SwK.WriteLine(b1)
        ' n1 is set to 20 for KindElem = 0, and the element scan below compares mfix with each of
        ' those 20 node numbers.
        If KindElem = 0 Then n1 = 20
        ' kp is handed to ElemMatrix2 as its material cache, so D is rebuilt only when an
        ' element's material differs from the last one built; starting at 0 forces the first
        ' build.
        kp = 0
        For k = 1 To Nbound
            For j = 1 To Ndim
                Rbfo(j) = 0.0
            Next j
            mfix = Nrest(k)
            For ne = 1 To Nelem
                '構造点判定
                nc = 0
                ' nc becomes the local position (1 to 20) of the constrained node in element ne,
                ' or stays 0 when the element does not touch it.
                For j = 1 To n1
                    If NNelem(ne, j) = mfix Then nc = j : Exit For
                Next j
                If nc > 0 Then
                    ' Tv gathers the element's solved displacements in local order, three per
                    ' node; components removed at zero read Tf(0), which stays zero, so they count
                    ' as no displacement.
                    ncode = 0             '要素内の全自由度の荷重変形下の節点応力をTvに設定
                    For j = 1 To n1
                        np = NNelem(ne, j)
                        i = Ndim * (Kcomp(np) - 1)
                        For isum = 1 To Ndim
                            ncode = ncode + 1 : Tv(ncode) = Tf(Lcomp(i + isum))
                        Next isum
                    Next j
                    '要素剛性マトリックスから単位変位分の節点応力を求めRvに設定
                    ElemMatrix2(ne, kp, Tv)
                    ' Mirroring the upper triangle makes Ek full, so the product with Tv can use
                    ' whole rows.
                    For j = 2 To Nvar
                        For i = 1 To j - 1
                            Ek(j, i) = Ek(i, j)
                        Next i
                    Next j
                    For j = 1 To Nvar
                        trf = 0.0
                        For i = 1 To Nvar
                            trf = trf + Ek(j, i) * Tv(i)
                        Next i
                        Rv(j) = trf
                    Next j
                    ' Rows Ndim*(nc-1)+1 to Ndim*nc of Ek·u belong to the constrained node; for
                    ' example nc = 3 picks rows 7, 8 and 9, which are added to the running sums
                    ' over all touching elements.
                    i = Ndim * (nc - 1)
                    For ncode = 1 To Ndim
                        i = i + 1 : Rbfo(ncode) = Rbfo(ncode) + Rv(i)
                    Next ncode
                End If
            Next ne
            b1 = Str(mfix)
            For j = 1 To Ndim
                ' Fload is indexed by code number, so this node's three entries start at
                ' Ndim*(Kcomp(mfix)-1)+1, the same layout the load routines used when building it.
                Rbfo(j) = Rbfo(j) - Fload(Ndim * (Kcomp(mfix) - 1) + j)
                If Jdirect(k, j) = 0 Then Rbfo(j) = 0.0
                b1 = b1 & ",  " & Str(Rbfo(j))
            Next j
            SwK.WriteLine(b1)
        Next k
    End Sub
    ''' <summary>
    ''' Fills B for the current integration point from the Dx, Dy and Dz values of the 20 nodes;
    ''' rows 1 to 3 take the normal strains and rows 4 to 6 the xy, yz and zx shear pairs, matching
    ''' the order of D's shear terms and of the printed τxy, τyz, τzx. Everything is cleared first
    ''' because only nine of each node's eighteen entries are written.
    ''' </summary>
    Private Sub BMatrix()
        Dim i, j, k As Integer, n1 As Integer
        '--------------------------------------------------Bマトリックス設定
        If KindElem = 0 Then n1 = 20
        '----------------------------
        For k = 1 To Nstress
            For i = 1 To Nvar : B(k, i) = 0.0 : Next i
        Next k
        For j = 1 To n1
            ' i is the offset of node j's three columns, so node 2 writes columns 4 to 6.
            i = Ndim * (j - 1)
            B(1, i + 1) = Dx(j)
            B(2, i + 2) = Dy(j)
            B(3, i + 3) = Dz(j)
            B(4, i + 1) = Dy(j)
            B(4, i + 2) = Dx(j)
            B(5, i + 2) = Dz(j)
            B(5, i + 3) = Dy(j)
            B(6, i + 1) = Dz(j)
            B(6, i + 3) = Dx(j)
        Next j
    End Sub

    ''' <summary>
    ''' Integrates over one element with a 3 x 3 x 3 Gauss rule, iw numbering the 27 points in ig,
    ''' jg, lg order, and acts by istage: below zero it adds the thermal load to Fload and Tf, at
    ''' zero it accumulates B transposed·D·B into Ek's upper triangle, above zero it stores the
    ''' stress at each point in Sgaus. ElemMatrix must run first, since it sets D, NPrefer and the
    ''' element coordinates used here.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal istage As Integer)
        Dim idim, ig, jg, jgp, lg, lgp, kd, ncode, itemp, mn As Integer
        Dim i, j, iw As Integer, nm As Integer
        Dim vol, zeta, zetagp As Double, tp, tpave As Double, tpx(3), spx(3) As Double
        Dim trf, tg, tgp, Rgs, Rds As Double
        '--------------------------------------------------------ガウス積分点毎の要素内座標を求める
        nm = NumMat(ie) : iw = 0
        For ig = 1 To Ngaus
            tg = PosGaus(ig)
            For jg = 1 To Ngaus
                tgp = PosGaus(jg)
                For lg = 1 To Ngaus
                    iw = iw + 1 : Rgs = PosGaus(lg)
                    ShapeFunc(1, tg, tgp, Rgs)
                    JacobElem(ie, istage, iw, vol)
                    ' zeta is the point's weight, the vol from JacobElem times the three
                    ' one-dimensional Gauss weights; at the point ig = jg = lg = 1 it is 0.5555556
                    ' cubed times vol.
                    zeta = vol * WeightG(ig) _
                    * WeightG(jg) * WeightG(lg)
                    BMatrix()
                    If istage < 0 Then        '残留応力のTfを設定
                        If KindTemp = 0 Then
                            ' With KindTemp = 0 the temperature rise comes per integration point
                            ' from TempG and TempIG; otherwise a single rise per material,
                            ' Temp(nm) - TempInit(nm), covers the whole element.
                            tp = TempG(iw) - TempIG(iw)
                        Else
                            tp = Temp(nm) - TempInit(nm)
                        End If
                        For idim = 1 To 3
                            ' tpx is the free thermal strain along each axis, Alpha of material nm
                            ' times the rise; shear takes no thermal strain.
                            tpx(idim) = Alpha(nm, idim) * tp
                        Next idim
                        '----------------
                        For idim = 1 To 3
                            ' spx is the first three rows of D times tpx, the normal thermal
                            ' stresses, scaled by zeta so the sum over the 27 points integrates
                            ' them.
                            spx(idim) = 0.0
                            For itemp = 1 To 3
                                spx(idim) = spx(idim) + D(idim, itemp) * tpx(itemp)
                            Next itemp
                            spx(idim) = spx(idim) * zeta
                        Next idim
                        ' Because spx has no shear part, B transposed times it reduces per node to
                        ' (Dx·σx, Dy·σy, Dz·σz). The same amount goes to Fload by code-based
                        ' index, so BForceCalc can subtract it, and to Tf through NPrefer,
                        ' skipping components with no equation.
                        For idim = 1 To 20
                            kd = 3 * (Kcomp(NNelem(ie, idim)) - 1)
                            Fload(kd + 1) = Fload(kd + 1) + Dx(idim) * spx(1)
                            Fload(kd + 2) = Fload(kd + 2) + Dy(idim) * spx(2)
                            Fload(kd + 3) = Fload(kd + 3) + Dz(idim) * spx(3)
                            kd = 3 * (idim - 1)
                            ncode = NPrefer(kd + 1)
                            If ncode > 0 Then Tf(ncode) = Tf(ncode) + Dx(idim) * spx(1)
                            ncode = NPrefer(kd + 2)
                            If ncode > 0 Then Tf(ncode) = Tf(ncode) + Dy(idim) * spx(2)
                            ncode = NPrefer(kd + 3)
                            If ncode > 0 Then Tf(ncode) = Tf(ncode) + Dz(idim) * spx(3)
                        Next idim
                    Else                     '要素剛性マトリックスたBの直接積を設定
                        '-----------------------------B-dB
                        For mn = 1 To Nstress
                            ' Db = D·B is built once per point and reused both for the stiffness
                            ' and for the stress D·B·Eu.
                            For i = 1 To Nvar
                                Db(mn, i) = 0.0
                                For j = 1 To Nstress
                                    trf = D(mn, j) * B(j, i)
                                    Db(mn, i) = Db(mn, i) + trf
                                Next j
                            Next i
                            If istage > 0 Then   '単位熱荷重のサブケースＢx△Tiを設定
                                ' Sgaus(iw, mn) starts as row mn of Db times the element
                                ' displacements Eu, the total stress before the thermal part is
                                ' taken out.
                                Sgaus(iw, mn) = 0.0 : jgp = 0
                                For idim = 1 To 20
                                    For itemp = 1 To Ndim
                                        jgp = jgp + 1
                                        trf = Db(mn, jgp) * Eu(jgp)
                                        Sgaus(iw, mn) = Sgaus(iw, mn) + trf
                                    Next itemp
                                Next idim
                            End If
                        Next mn
                        ' Only columns from lgp upward are summed, so Ek's lower triangle stays as
                        ' ElemMatrix left it.
                        If istage = 0 Then                    '要素剛性マトリックスを設定
                            For lgp = 1 To Nvar
                                For jgp = lgp To Nvar
                                    For mn = 1 To Nstress
                                        trf = B(mn, lgp) * Db(mn, jgp) * zeta
                                        Ek(lgp, jgp) = Ek(lgp, jgp) + trf
                                    Next mn
                                Next jgp
                            Next lgp
                        Else                                   'σi0をσiに設定(σi0=Db・ΔT)
                            ' For stress recovery the thermal stress D·α·ΔT is subtracted from the
                            ' three normal components while shear stays as computed; the
                            ' calculation repeats the thermal-load one above but without zeta,
                            ' since stress is wanted pointwise.
                            If KindTemp = 0 Then
                                tp = TempG(iw) - TempIG(iw)
                            Else
                                tp = Temp(nm) - TempInit(nm)
                            End If
                            For idim = 1 To 3
                                tpx(idim) = Alpha(nm, idim) * tp
                            Next idim
                            For idim = 1 To 3
                                spx(idim) = 0.0
                                For itemp = 1 To 3
                                    spx(idim) = spx(idim) + D(idim, itemp) * tpx(itemp)
                                Next itemp
                            Next idim
                            For idim = 1 To 3
                                Sgaus(iw, idim) = Sgaus(iw, idim) - spx(idim)
                            Next idim
                        End If
                    End If
                Next lg
            Next jg
        Next ig
    End Sub

    ''' <summary>
    ''' Builds only the plain element stiffness: the same 27-point loop as CoeffMatrix at stage 0,
    ''' accumulating B transposed·D·B·zeta into the upper triangle of Ek for ElemMatrix2 and so for
    ''' the reaction calculation; JacobElem is always called with stage 0 here.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal ie As Integer)
        Dim ig, jg, jgp, lg, lgp, iw As Integer
        Dim i, n, nc As Integer, nq As Integer, nm As Integer
        Dim vol, zeta, zetagp As Double, trf As Double, tg, tgp, Rgs As Double
        '--------------------------------------------------------ガウス積分点毎の要素内座標を求める
        iw = 0
        For ig = 1 To Ngaus
            tg = PosGaus(ig)
            For jg = 1 To Ngaus
                tgp = PosGaus(jg)
                For lg = 1 To Ngaus
                    iw = iw + 1 : Rgs = PosGaus(lg)
                    ShapeFunc(1, tg, tgp, Rgs)
                    JacobElem(ie, 0, iw, vol)
                    zeta = vol * WeightG(ig) * WeightG(jg) * WeightG(lg)
                    BMatrix()
                    '--------------------------------------------D-B
                    For lgp = 1 To Nstress
                        For n = 1 To Nvar
                            Db(lgp, n) = 0.0
                            For i = 1 To Nstress
                                Db(lgp, n) = Db(lgp, n) + D(lgp, i) * B(i, n)
                            Next i
                        Next n
                    Next lgp
                    '----------------------------------------------------要素剛性マトリックスKeeを設定
                    For nc = 1 To Nvar
                        For nm = nc To Nvar
                            For i = 1 To Nstress
                                ' Lower-triangle entries are not touched; BForceCalc mirrors them
                                ' before using Ek.
                                Ek(nc, nm) = Ek(nc, nm) + B(i, nc) * Db(i, nm) * zeta
                            Next i
                        Next nm
                    Next nc
                Next lg
            Next jg
        Next ig
    End Sub

    ''' <summary>
    ''' Dumps Tf(n1) to Tf(n2) as index and value pairs into AnIsoHdebug2.dat in DirOpen, five pairs
    ''' per line, then halts at Stop.
    ''' </summary>
    Private Sub Debug2(ByVal n1 As Integer, ByVal n2 As Integer)
        Dim b1, c1 As String
        Dim kd, kp As Integer, nf As Integer
        nf = FreeFile()
        c1 = DirOpen & "\AnIsoHdebug2.dat"
        FileOpen(nf, c1, OpenMode.Output)
        b1 = "Tfﾍﾞｸﾄﾙ" : WriteLine(nf, b1)
        kp = 0 : b1 = ""
        For kd = n1 To n2
            b1 = b1 & "  " & Str(kd) & ",  " & Str(Tf(kd))
            ' kp counts the pairs already on the line; when it is 4 the fifth pair has just been
            ' added, so the line is written and a new one begun.
            If kp = 4 Then PrintLine(nf, b1) : kp = 0 : b1 = "" Else kp = kp + 1
        Next kd
        If kp > 0 Then PrintLine(nf, b1)
        FileClose(nf) : Stop
    End Sub
    ''' <summary>
    ''' Prepares one element for CoeffMatrix: rebuilds D when the element's material differs from
    ''' the cached kb, which it updates through ByRef, clears Ek's upper triangle, copies node
    ''' coordinates and, for KindTemp = 0, nodal temperatures into the element arrays, and maps the
    ''' 60 local components to equation numbers in NPrefer; istage passes straight on to
    ''' CoeffMatrix.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer, ByRef kb As Integer, ByVal mh As Integer)
        Dim i As Integer, j As Integer, len As Integer, ncode As Integer
        Dim mtype As Integer, n As Integer, n1 As Integer
        Dim ta As Double, tb As Double, tc As Double, td As Double
        '--------------------------------------------------------材料物性 Hook行列 Tee
        If KindElem = 0 Then n1 = 20
        '-------------------------------------------------------材料番号取得
        mtype = NumMat(ie)
        ' Because of this cache a caller starts kb at 0 before a run of elements; Load,
        ' InitStrain, BForceCalc and each material pass of StressCalc all do so.
        If mtype <> kb Then
            '-------------------------------異方性行列
            For i = 1 To Nstress
                For j = 1 To Nstress
                    D(i, j) = 0.0
                Next j
            Next i
            kb = mtype
            ' With ν and E meaning this material's Rnyu and EJoung, ta collects 1 - 2ν1ν2ν3 minus
            ' three E-ratio·ν² terms, divided by E1·E2·E3; it is the common denominator of every
            ' normal-stress entry, so it and each EJoung value must be nonzero.
            ta = 1.0 - 2.0 * Rnyu(mtype, 1) * Rnyu(mtype, 2) * Rnyu(mtype, 3)
            tb = EJoung(mtype, 2) / EJoung(mtype, 1) * Rnyu(mtype, 1) ^ 2
            tc = EJoung(mtype, 3) / EJoung(mtype, 2) * Rnyu(mtype, 2) ^ 2
            td = EJoung(mtype, 1) / EJoung(mtype, 3) * Rnyu(mtype, 3) ^ 2
            ta = ta - tb - tc - td
            tb = EJoung(mtype, 1) * EJoung(mtype, 2) * EJoung(mtype, 3)
            ta = ta / tb
            tc = 1.0 / EJoung(mtype, 3) - Rnyu(mtype, 2) ^ 2 / EJoung(mtype, 2)
            ' Each normal entry is a cofactor over ta, for example D(1,1) = (1/E3 - ν2²/E2)/E2/ta,
            ' in the index order of EJoung and Rnyu.
            D(1, 1) = tc / EJoung(mtype, 2) / ta
            tc = 1.0F / EJoung(mtype, 1) - Rnyu(mtype, 3) ^ 2 / EJoung(mtype, 3)
            D(2, 2) = tc / EJoung(mtype, 3) / ta
            tc = 1.0F / EJoung(mtype, 2) - Rnyu(mtype, 1) ^ 2 / EJoung(mtype, 1)
            D(3, 3) = tc / EJoung(mtype, 1) / ta
            tb = Rnyu(mtype, 2) * Rnyu(mtype, 3) / EJoung(mtype, 2)
            tc = Rnyu(mtype, 1) / EJoung(mtype, 1)
            td = (tb + tc) / EJoung(mtype, 3) / ta
            ' Off-diagonal normal terms are set in symmetric pairs, so D stays symmetric and B
            ' transposed·D·B gives a symmetric Ek whose upper triangle is enough.
            D(1, 2) = td : D(2, 1) = td
            tb = Rnyu(mtype, 1) * Rnyu(mtype, 2) / EJoung(mtype, 1)
            tc = Rnyu(mtype, 3) / EJoung(mtype, 3)
            td = (tb + tc) / EJoung(mtype, 2) / ta
            D(1, 3) = td : D(3, 1) = td
            tb = Rnyu(mtype, 3) * Rnyu(mtype, 1) / EJoung(mtype, 3)
            tc = Rnyu(mtype, 2) / EJoung(mtype, 2)
            td = (tb + tc) / EJoung(mtype, 1) / ta
            D(2, 3) = td : D(3, 2) = td
            ' Shear terms sit alone on the diagonal, so shear and normal parts are uncoupled; rows
            ' 4 to 6 take Gshear 1 to 3 in the same order as B's xy, yz and zx rows.
            D(4, 4) = Gshear(mtype, 1)
            D(5, 5) = Gshear(mtype, 2)
            D(6, 6) = Gshear(mtype, 3)
        End If
        '----------------------------------------------------要素剛性マトリックスKekを初期化
        For i = 1 To Nvar
            For j = i To Nvar
                Ek(i, j) = 0.0
            Next j
        Next i
        '-------------------------------------------------------要素情報の設定
        len = 0
        ' len runs 1 to 60 in node-then-direction order, matching the column order of B and Ek, so
        ' NPrefer(len) is the equation number, or 0 when fixed at zero, for local component len.
        For i = 1 To n1
            n = NNelem(ie, i)
            XE(i) = Xdata(n) : YE(i) = Ydata(n)
            ZE(i) = Zdata(n)
            If KindTemp = 0 Then
                TempE(i) = Temp(n) : TempIE(i) = TempInit(n)
            End If
            ncode = Ndim * (Kcomp(n) - 1)
            For j = 1 To Ndim
                len = len + 1 : ncode = ncode + 1 : NPrefer(len) = Lcomp(ncode)
            Next j
        Next i
        If KindElem = 0 Then CoeffMatrix(ie, istage)
    End Sub

    ''' <summary>
    ''' Does the material, Ek and coordinate setup of ElemMatrix for reaction recovery, without
    ''' temperatures or NPrefer, then calls CoeffMatrix2 for the stiffness alone; the kb cache works
    ''' the same way as in ElemMatrix.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal ie As Integer, ByRef kb As Integer, ByVal zbuf() As Single)
        Dim i As Integer, j As Integer, n As Integer, ncode As Integer
        Dim mtype As Integer, n1 As Integer
        Dim ta As Double, tb As Double, tc As Double, td As Double
        '--------------------------------------------------------材料物性 Hook行列 Tee
        If KindElem = 0 Then n1 = 20
        '-------------------------------------------------------材料番号取得
        mtype = NumMat(ie)
        If mtype <> kb Then
            '-------------------------------異方性行列
            For i = 1 To Nstress
                For j = 1 To Nstress
                    D(i, j) = 0.0
                Next j
            Next i
            kb = mtype
            ta = 1.0 - 2.0 * Rnyu(mtype, 1) * Rnyu(mtype, 2) * Rnyu(mtype, 3)
            tb = EJoung(mtype, 2) / EJoung(mtype, 1) * Rnyu(mtype, 1) ^ 2
            tc = EJoung(mtype, 3) / EJoung(mtype, 2) * Rnyu(mtype, 2) ^ 2
            td = EJoung(mtype, 1) / EJoung(mtype, 3) * Rnyu(mtype, 3) ^ 2
            ta = ta - tb - tc - td
            tb = EJoung(mtype, 1) * EJoung(mtype, 2) * EJoung(mtype, 3)
            ta = ta / tb
            tc = 1.0 / EJoung(mtype, 3) - Rnyu(mtype, 2) ^ 2 / EJoung(mtype, 2)
            D(1, 1) = tc / EJoung(mtype, 2) / ta
            tc = 1.0F / EJoung(mtype, 1) - Rnyu(mtype, 3) ^ 2 / EJoung(mtype, 3)
            D(2, 2) = tc / EJoung(mtype, 3) / ta
            tc = 1.0F / EJoung(mtype, 2) - Rnyu(mtype, 1) ^ 2 / EJoung(mtype, 1)
            D(3, 3) = tc / EJoung(mtype, 1) / ta
            tb = Rnyu(mtype, 2) * Rnyu(mtype, 3) / EJoung(mtype, 2)
            tc = Rnyu(mtype, 1) / EJoung(mtype, 1)
            td = (tb + tc) / EJoung(mtype, 3) / ta
            D(1, 2) = td : D(2, 1) = td
            tb = Rnyu(mtype, 1) * Rnyu(mtype, 2) / EJoung(mtype, 1)
            tc = Rnyu(mtype, 3) / EJoung(mtype, 3)
            td = (tb + tc) / EJoung(mtype, 2) / ta
            D(1, 3) = td : D(3, 1) = td
            tb = Rnyu(mtype, 3) * Rnyu(mtype, 1) / EJoung(mtype, 3)
            tc = Rnyu(mtype, 2) / EJoung(mtype, 2)
            td = (tb + tc) / EJoung(mtype, 1) / ta
            D(2, 3) = td : D(3, 2) = td
            D(4, 4) = Gshear(mtype, 1)
            D(5, 5) = Gshear(mtype, 2)
            D(6, 6) = Gshear(mtype, 3)
        End If
        '-------------------------------------------------------要素剛性マトリックスKekを初期化
        For i = 1 To Nvar
            For j = i To Nvar
                Ek(i, j) = 0.0
            Next j
        Next i
        '-------------------------------------------------------要素情報の設定
        ncode = 0
        For i = 1 To n1
            n = NNelem(ie, i)
            XE(i) = Xdata(n) : YE(i) = Ydata(n)
            ZE(i) = Zdata(n)
        Next i
        If KindElem = 0 Then CoeffMatrix2(ie)
    End Sub

    ''' <summary>
    ''' Finds a root of the monic cubic in cbuf by false position between xleft and xright, which
    ''' must bracket a sign change; each step replaces the end whose value has the same sign as the
    ''' new point. It stops when |f| falls below 1e-6 times |f| at the incoming xanswer, or after
    ''' 100 steps, so the incoming guess only sets that tolerance.
    ''' </summary>
    Private Sub EquaCalc(ByVal cbuf() As Double, ByRef xanswer As Double, ByVal xleft As Double, ByVal xright As Double)
        'cbuf: 3次方程式の係数
        'xleft,xright: xanswerの範囲
        Dim i As Integer, ibox As Integer
        Dim val, ym, y1, y2 As Double
        val = EquaValue(cbuf, xanswer) : ym = Math.Abs(val) * 1.0E-06
        ibox = 100 : i = 0
        Do
            y1 = EquaValue(cbuf, xleft) : y2 = EquaValue(cbuf, xright)
            val = y2 - y1
            ' Equal end values would make the secant step divide by zero, so xleft is returned as
            ' the answer.
            If val = 0.0 Then xanswer = xleft : Exit Sub
            xanswer = (xleft * y2 - xright * y1) / val : val = EquaValue(cbuf, xanswer)
            If val * y2 > 0 Then xright = xanswer Else xleft = xanswer
            i = i + 1
        Loop Until Math.Abs(val) < ym Or i = ibox
    End Sub
    ''' <summary>
    ''' Evaluates x³ + cbuf(2)x² + cbuf(1)x + cbuf(0), the leading coefficient being fixed at 1; for
    ''' example cbuf(0..2) = (-6, 11, -6) at x = 2 gives 8 - 24 + 22 - 6 = 0.
    ''' </summary>
    Private Function EquaValue(ByVal cbuf() As Double, ByVal xb As Double) As Double
        EquaValue = xb ^ 3 + cbuf(2) * xb * xb + cbuf(1) * xb + cbuf(0)
    End Function

    ''' <summary>
    ''' Spreads each load given at a coordinate over the 20 nodes of the element that holds the
    ''' point, in proportion to Shape, adding it to Fload and, for components with an equation, to
    ''' Tf. A point outside every element stops the run with a message and closes the form, which
    ''' Load detects through IsDisposed.
    ''' </summary>
    Private Sub FALoadSet()
        Dim distmin As Single, ie As Integer, ii As Integer
        Dim j As Integer, i As Integer
        Dim ncode As Integer, nc As Integer, np As Integer
        Dim gx As Single, gy As Single, gz As Single, trfx As Single
        Dim rx, ry, rz As Single
        Dim n1 As Integer
        '-----------------------------
        If KindElem = 0 Then n1 = 20
        '-----------------------------
        Call AxisCheck(1, Nelem, Rlenmax, _
        AxisMax, AxisMin, Xdata, Ydata, Zdata)
        ' EpsL, 1e-5 times the Rlenmax found by AxisCheck, and CInc and CRed are set before the
        ' element searches begin.
        EpsL = Rlenmax * 1.0E-05
        CInc = 3.0 : CRed = 0.2
        For j = 1 To NforceA
            rx = XFA(j) : ry = YFA(j) : rz = ZFA(j)
            Call ElemFA(ie, gx, gy, gz, rx, ry, rz)
            If ie = 0 Then
                MsgBox("座標位置荷重の座標が構造外にあります！", MsgBoxStyle.OkOnly, "データエラー")
                Me.Close()
                Exit Sub
            End If
            '主要節点に荷重(1,Ndim)を加える
            For i = 1 To n1
                np = NNelem(ie, i)                  '主要節点のコード番号
                ncode = Ndim * (Kcomp(np) - 1)
                For ii = 1 To Ndim
                    '要素位置荷重を節点荷重に分配
                    nc = ncode + ii
                    ' Shape is used as it stands after ElemFA returns for this point, with no
                    ' further ShapeFunc call, so each load's share sums across the 20 nodes as
                    ' Shape does.
                    Fload(nc) = Fload(nc) + Shape(i) * ForceA(j, ii)
                    If Lcomp(nc) > 0 Then _
                    Tf(Lcomp(nc)) = Tf(Lcomp(nc)) _
                    + Shape(i) * ForceA(j, ii)
                Next ii
            Next i
        Next j
    End Sub
    ''' <summary>
    ''' Places nodal loads by plain assignment rather than addition, so it has to run before the
    ''' other load routines, and a node listed twice keeps only its last load; InitialSet1 calls it
    ''' first.
    ''' </summary>
    Private Sub FLoadSet()
        Dim i As Integer, j As Integer
        Dim ncode As Integer, np As Integer
        '----------------------------------
        '節点荷重のTf(L)
        For j = 1 To Nforce
            np = KPforce(j)
            ncode = Ndim * (Kcomp(np) - 1)
            For i = 1 To Ndim
                ncode = ncode + 1
                Fload(ncode) = Force(j, i)
                If Lcomp(ncode) > 0 Then Tf(Lcomp(ncode)) = Force(j, i)
            Next i
        Next j
    End Sub
    ''' <summary>
    ''' Adds body loads element by element: gravity as the element weight lumped to its nodes, and
    ''' centrifugal force for rotation about one axis chosen by KindRevF. Both integrate over the 27
    ''' Gauss points and go into Fload and, for components with an equation, into Tf.
    ''' </summary>
    Private Sub GLoadSet()
        Dim ig, jg, kg, lg, ie As Integer, ip As Integer, iw As Integer
        Dim i As Integer, j As Integer, kq As Integer
        Dim ncode, inode, itemp, mfix As Integer
        Dim trfv, trf, rov, grav, ome2, grx, wsum As Double
        Dim wxsum, rlen, rmass, rmass2 As Double
        Dim phi, psi, psiz, vol, zeta As Double
        Dim b(20) As Double, rlb As Double
        Dim mh, ms, n As Integer, n1 As Integer, n2 As Integer
        Dim mb As Integer, ml As Integer
        '-------------------------------------------------------
        If KindElem = 0 Then ms = 20
        '-------------------------------------------------------遠心荷重-------------------
        If KindRevF > 0 Then
            ' ml is 1 only when a rotational load is on and is JacobElem's second argument in the
            ' loop below; ome2 is the square of Dpai times RevPS.
            ml = 1
            grav = Dpai * RevPS
            ome2 = grav * grav
        End If
        mb = 0
        For ie = 1 To Nelem
            n = NumMat(ie)
            ' rov, the SpecWeight of the element's material, is reloaded only when the material
            ' changes from the previous element.
            If n <> mb Then rov = SpecWeight(n) : mb = n
            '-------------------------------------------------要素情報の設定
            For i = 1 To ms
                b(i) = 0.0
                ip = NNelem(ie, i)
                XE(i) = Xdata(ip)
                YE(i) = Ydata(ip)
                ZE(i) = Zdata(ip)
            Next i
            '---------------------------------------
            wsum = 0.0 : wxsum = 0.0
            ' wsum integrates the element weight, while wxsum and each b(i) integrate weight times
            ' Shape(i) squared; the nodal shares are later scaled so that they sum to wsum.
            If KindElem = 0 Then
                '-------------------------------------------------ガウス積分点毎の要素内座標を求める
                kg = 0
                For ig = 1 To Ngaus
                    phi = PosGaus(ig)
                    For jg = 1 To Ngaus
                        psi = PosGaus(jg)
                        For lg = 1 To Ngaus
                            kg = kg + 1 : psiz = PosGaus(lg)
                            ShapeFunc(1, phi, psi, psiz)
                            JacobElem(ie, ml, kg, vol)
                            zeta = vol * WeightG(ig) * WeightG(jg) * WeightG(lg)
                            trfv = rov * zeta
                            '---------------------------------
                            If KindGrav > 0 Then
                                wsum = wsum + trfv
                                For i = 1 To 20
                                    trf = trfv * Shape(i)
                                    trf = trf * Shape(i)
                                    wxsum = wxsum + trf : b(i) = b(i) + trf
                                Next i
                            End If
                            '------------------------------------------------------
                            '遠心力、地球引力の設定
                            If KindRevF > 0 Then
                                ' rmass2 turns the point's weight into mass through AccGrav; each
                                ' node then gets rmass2·Shape·ome2 times a coordinate value in two
                                ' directions.
                                rmass2 = trfv / AccGrav
                                ' KindRevF 1, 2 and 3 load directions (2, 3), (3, 1) and (1, 2),
                                ' using the YG/ZG, ZG/XG and XG/YG values of point kg
                                ' respectively.
                                Select Case KindRevF
                                    Case 1
                                        n1 = 2 : n2 = 3 : rlb = YG(kg) : rlen = ZG(kg)
                                    Case 2
                                        n1 = 3 : n2 = 1 : rlb = ZG(kg) : rlen = XG(kg)
                                    Case 3
                                        n1 = 1 : n2 = 2 : rlb = XG(kg) : rlen = YG(kg)
                                End Select
                                For i = 1 To 20
                                    trf = rmass2 * Shape(i) : ip = NNelem(ie, i)
                                    inode = Ndim * (Kcomp(ip) - 1)
                                    ncode = inode + n1 : If Lcomp(ncode) > 0 Then Tf(Lcomp(ncode)) = Tf(Lcomp(ncode)) + trf * ome2 * rlb
                                    Fload(ncode) = Fload(ncode) + trf * ome2 * rlb
                                    ncode = inode + n2 : If Lcomp(ncode) > 0 Then Tf(Lcomp(ncode)) = Tf(Lcomp(ncode)) + trf * ome2 * rlen
                                    Fload(ncode) = Fload(ncode) + trf * ome2 * rlen
                                Next i
                            End If
                        Next lg
                    Next jg
                Next ig
            End If
            ' Scaling example for two nodes: b = (1, 3) and wsum = 8 give rmass = 8/4 = 2, so the
            ' nodes get 2 and 6, keeping the element total of 8; each share is then split into
            ' three directions by GravMulti.
            If KindGrav > 0 And wxsum <> 0.0 Then
                rmass = wsum / wxsum
                For i = 1 To ms
                    trfv = b(i) * rmass
                    ip = NNelem(ie, i)
                    inode = Ndim * (Kcomp(ip) - 1)
                    For iw = 1 To 3
                        inode = inode + 1 : trf = trfv * GravMulti(iw)
                        Fload(inode) = Fload(inode) + trf
                        If Lcomp(inode) > 0 Then Tf(Lcomp(inode)) = Tf(Lcomp(inode)) + trf
                    Next iw
                Next i
            End If
        Next ie
    End Sub
    ''' <summary>
    ''' Turns each surface pressure into nodal forces: SurfaceCond supplies the face code, its eight
    ''' nodes in mcode and the fixed natural coordinate, a direction vector Rbuf is formed from
    ''' points of the face, and a 3 x 3 Gauss rule over the face adds -Pnorm·Shape·area factor·Rbuf
    ''' to Fload and Tf for each face node.
    ''' </summary>
    Private Sub HLoadSet()
        Dim i, nsemi, ncode As Integer
        Dim mcode(8), nmax As Integer, j As Integer
        Dim im, jm, km As Integer, ie, ig, jg, [is] As Integer
        Dim np, mi, mj, mk, mf, ms, ns, kp As Integer
        Dim trfx, temp, rvs, ords As Double, arels, deter, rmass As Double
        Dim Rbuf(3), rx, ry, rz As Single
        Dim Rxcen(3), Rycen(3), Rzcen(3) As Single
        Dim Rpval(3), Rbsx, Rbsy, Rbsz As Single
        Dim Rtenx, Rteny, Rtenz As Single, Rsval(3), Rxsurf(3, 2), Rysurf(3, 2) As Single
        Dim Rzsurf(3, 2), Rnormal As Single
        Dim Rgs(3), Rgsdash(3), vxu, vyu, vzu As Double
        Dim n1 As Integer, sua As Integer
        Dim RvSurf As Double
        '----------------------------------
        If KindElem = 0 Then
            ns = 8 : ms = 20 : sua = 4
        End If
        '-----------------------------
        '---------------------------------------------------------表面分布力----- {Rinvj}-{dx,dy,dz}
        For [is] = 1 To Nsurf
            ie = KPsurf([is], 1) : j = KPsurf([is], 2)
            If KindElem = 0 Then
                Call SurfaceCond(j, im, mcode, Rgs)
            End If
            For i = 1 To ms
                np = NNelem(ie, i) : XE(i) = Xdata(np)
                YE(i) = Ydata(np)
                ZE(i) = Zdata(np)
            Next i
            '--------------------------------------------------表面ベクトルｎの計算
            vxu = 0.0 : vyu = 0.0 : vzu = 0.0
            ' Averages the nodes at even positions 2, 4, 6 and 8 of mcode, dividing by sua = 4,
            ' into point 1 and keeps positions 2 and 4 as points 2 and 3; SurfaceVector turns
            ' these three points into Rbuf.
            For i = 2 To ns Step 2
                j = mcode(i)
                np = NNelem(ie, j)
                vxu = vxu + Xdata(np)
                vyu = vyu + Ydata(np)
                vzu = vzu + Zdata(np)
                Select Case i
                    Case 2
                        Rxcen(2) = Xdata(np)
                        Rycen(2) = Ydata(np)
                        Rzcen(2) = Zdata(np)
                    Case 4
                        Rxcen(3) = Xdata(np)
                        Rycen(3) = Ydata(np)
                        Rzcen(3) = Zdata(np)
                End Select
            Next i
            Rxcen(1) = vxu / sua : Rycen(1) = vyu / sua : Rzcen(1) = vzu / sua
            Call SurfaceVector(Rbuf, Rxcen, Rycen, Rzcen)
            '------------------------------------Gauss積分による面力の算定
            If KindElem = 0 Then
                '------------------------------------------------------------座標比U、U'の設定
                Select Case im
                    Case 1
                        mi = 1 : mj = 2 : mk = 3
                    Case 2
                        mi = 1 : mj = 3 : mk = 2
                    Case 3
                        mi = 2 : mj = 3 : mk = 1
                End Select
                '-----------------------------------------------------------
                kp = 0
                ' mi and mj are the natural coordinates varied across the face, and mk is the one
                ' held at the value SurfaceCond placed in Rgs.
                For ig = 1 To Ngaus
                    Rgs(mi) = PosGaus(ig)
                    For jg = 1 To Ngaus
                        Rgs(mj) = PosGaus(jg) : kp = kp + 1
                        ShapeFunc(1, Rgs(1), Rgs(2), Rgs(3))
                        JacobElem2(ie, kp, deter, mcode)
                        ' rvs becomes the length of column mk of RinvJ as left by JacobElem2,
                        ' times the two Gauss weights, and serves as the face's area factor at
                        ' this point.
                        rvs = 0.0
                        For jm = 1 To 3
                            trfx = RinvJ(jm, mk) : rvs = rvs + trfx * trfx
                        Next jm
                        '------------------------------------------------Ｊをガウ積分
                        rvs = Math.Sqrt(rvs) * WeightG(ig) * WeightG(jg)
                        ' im is reused here as the face-node counter; its face code was consumed
                        ' by the Select Case before the Gauss loops began.
                        For im = 1 To 8
                            n1 = mcode(im)            '接点mcode
                            ncode = Kcomp(NNelem(ie, n1))
                            trfx = Pnorm([is]) * Shape(n1) * rvs
                            mf = Ndim * (ncode - 1)
                            For j = 1 To 3
                                mf = mf + 1
                                ' The minus sign makes a positive Pnorm push opposite to Rbuf.
                                Fload(mf) = Fload(mf) - trfx * Rbuf(j)
                                If Lcomp(mf) > 0 Then Tf(Lcomp(mf)) = Tf(Lcomp(mf)) - trfx * Rbuf(j)
                            Next j
                        Next im
                    Next jg
                Next ig
            End If
        Next [is]
    End Sub
    ''' <summary>
    ''' Sets the sizes and the equation numbering and builds the load vectors: it merges point and
    ''' face constraints into one entry per node, orders them, lists the fixed components in KBfix
    ''' and VBfix, numbers the remaining components in Lcomp, allocates Tf and Fload, sets the Gauss
    ''' rule and then calls whichever load routines apply.
    ''' </summary>
    Private Sub InitialSet1()
        Dim i, j, ie, [is], n, nqz, ij, nt, nc, mk, isb, nj, ni, nk, nm, nd, ig As Integer
        Dim n1 As Integer
        Dim mp(), nqq() As Integer, RFix(,) As Integer, Rbcod(,) As Single
        '------------------------------------------------------------Kekの設定
        If KindElem = 0 Then
            ' Nvar = 60 is 20 nodes times 3 directions; n1 = 8 is the number of node entries
            ' SurfaceSet supplies per face constraint.
            Nvar = 60 : n1 = 8
        End If
        Nstress = 6
        Nall = Ndim * Npoint
        ReDim NPrefer(Nvar)
        ReDim Ek(Nvar, Nvar)
        ReDim B(Nstress, Nvar), D(Nstress, Nstress)
        ReDim Db(Nstress, Nvar), Nw(Npoint)
        ReDim Eu(Nvar), Sgaus(27, Nstress), Spoint(20, Nstress)
        ReDim Tp(Npoint, Nstress)
        '-------------------------------------------------------拘束境界条件の統合処理
        nqz = NboundP
        ' Each face constraint adds eight node entries, so nqz is an upper bound on the distinct
        ' constrained nodes before merging.
        If NboundS > 0 Then nqz = nqz + n1 * NboundS    '中間節点を追加
        If nqz > 0 Then                                                   'nqz:拘束指定数
            '--------------------------------------------------------サーフェス条件をNfixに展開
            ReDim mp(nqz), RFix(nqz, Ndim), Rbcod(nqz, Ndim)
            i = 0
            If NboundP > 0 Then
                For j = 1 To NboundP
                    i = i + 1 : mp(i) = NrestP(j)
                    '---------------------------------３軸方向の固定コードチェック
                    For n = 1 To Ndim
                        RFix(i, n) = JdirectP(j, n)
                        Rbcod(i, n) = VdirectP(j, n)
                    Next n
                Next j
            End If
            If NboundS > 0 Then
                ReDim nqq(8)
                For [is] = 1 To NboundS
                    ie = KBsurf([is], 1) : ij = KBsurf([is], 2)
                    '---------------------------------------
                    If KindElem = 0 Then
                        Call SurfaceSet(ie, ij, nqq)
                    End If
                    For j = 1 To n1
                        i = i + 1 : mp(i) = nqq(j)
                        For n = 1 To Ndim
                            RFix(i, n) = JdirectS([is], n)
                            Rbcod(i, n) = VdirectS([is], n)
                        Next n
                    Next j
                Next [is]
            End If
            '----------------------------------------------------同一境界番号の統合
            nt = nqz - 1
            ' Merging duplicates: for each fixed direction of a later entry, it wins if the
            ' earlier entry left that direction free or has a smaller prescribed value, and the
            ' later entry is then cleared; node 5 fixed in x at 0.0 and again at 0.2 keeps 0.2.
            For j = 1 To nt
                ni = j + 1
                For n = ni To nqz
                    If mp(j) = mp(n) Then
                        For ig = 1 To Ndim
                            If RFix(n, ig) > 0 Then
                                nd = 0 : If RFix(j, ig) = 0 Then nd = 1 Else If Rbcod(n, ig) > Rbcod(j, ig) Then nd = 1
                                If nd > 0 Then RFix(j, ig) = 1 : Rbcod(j, ig) = Rbcod(n, ig)
                            End If
                        Next ig
                        mp(n) = 0
                    End If
                Next n
            Next j
            ' Nbound counts the surviving entries; the selection loop below copies them out in
            ' ascending node number, clearing each one as it is taken.
            Nbound = 0
            For i = 1 To nqz
                If mp(i) > 0 Then Nbound = Nbound + 1
            Next i
            ReDim Nrest(Nbound), Jdirect(Nbound, Ndim), Vdirect(Nbound, Ndim)
            '---------------------------------------
            For j = 1 To Nbound
                nd = 0
                For n = 1 To nqz
                    If mp(n) > 0 Then
                        If nd = 0 Then
                            i = n : nd = 1
                        ElseIf mp(n) < mp(i) Then
                            i = n
                        End If
                    End If
                Next n
                '-------------------------------------Iは第１拘束境界点を示す
                Nrest(j) = mp(i)
                For n = 1 To Ndim
                    Jdirect(j, n) = RFix(i, n) : Vdirect(j, n) = Rbcod(i, n)
                Next n
                mp(i) = 0
            Next j
        End If
        '-------------------------------------------------------拘束境界条件をKBfixに展開
        ReDim mp(Nbound) : NBvar = 0
        For j = 1 To Nbound
            mp(j) = 1
            For n = 1 To Ndim
                '拘束点の固定方向のコードをカウント
                If Jdirect(j, n) <> 0 Then NBvar = NBvar + 1
            Next n
        Next j
        ReDim KBfix(NBvar), VBfix(NBvar)
        ' A second selection sort, this time by code number Kcomp, so KBfix ends up ascending in
        ' global component index.
        nk = 0
        For j = 1 To Nbound
            nd = 0                                           '残っている拘束境界点のうち節点コードのもっとも
            For n = 1 To Nbound                              '小さいコードのものを取り出し拘束変位の数値を
                If mp(n) > 0 Then                            'KBfix(i),VBfix(i)に設定する。
                    If nd = 0 Then
                        i = n : nm = Kcomp(Nrest(n)) : nd = 1
                    ElseIf Kcomp(Nrest(n)) < nm Then
                        i = n : nm = Kcomp(Nrest(n))
                    End If
                End If
            Next n
            nm = Ndim * (nm - 1)
            For n = 1 To Ndim
                If Jdirect(i, n) <> 0 Then
                    nk = nk + 1 : KBfix(nk) = nm + n : VBfix(nk) = Vdirect(i, n)    '固定番号をKBfixに格納
                End If
            Next n
            mp(i) = 0
        Next j
        '-------------------------------------------------------係数マトリックスEEf,{f}を設定
        ReDim Lcomp(Nall)
        ' Components fixed at exactly zero get Lcomp 0 and drop out of the equations; nonzero
        ' prescribed ones stay and are imposed later by RestCond. With Nall = 6 and components 2
        ' and 5 fixed at 0, Lcomp becomes 1, 0, 2, 3, 0, 4 and Neff = 4.
        For j = 1 To Nall : Lcomp(j) = 1 : Next j
        nc = 0 : For j = 1 To NBvar : If VBfix(j) = 0.0 Then nc = nc + 1 : Lcomp(KBfix(j)) = 0
        Next j : Neff = Nall - nc                  '拘束境界点での強制変位が０の場合拘束点を除く
        ReDim Tf(Neff), Fload(Nall)
        n = 0
        For j = 1 To Nall
            If Lcomp(j) > 0 Then
                n = n + 1 : Lcomp(j) = n
            End If
        Next j
        '------------------------------------積分点位置、重み係数の割り当て
        PosGaus(3) = 0.7745967 : PosGaus(1) = -PosGaus(3)
        ' Three-point Gauss-Legendre rule, points ±√0.6 and 0 with weights 5/9 and 8/9, used along
        ' every direction by all the integration loops.
        PosGaus(2) = 0.0
        WeightG(1) = 0.5555556 : WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889
        ' Order matters: FLoadSet assigns while the others add, and each needs Lcomp, Tf and Fload
        ' already sized above.
        If Nforce > 0 Then Call FLoadSet()
        If NforceA > 0 Then Call FALoadSet()
        If Nsurf > 0 Then Call HLoadSet()
        If KindGrav > 0 Or KindRevF > 0 Then Call GLoadSet()
    End Sub
    ''' <summary>
    ''' Lays out skyline storage: for each code with at least one equation it finds the lowest code
    ''' sharing an element or spring with it, takes that code's first equation as the top row, and
    ''' gives each of this code's equations a column height from there down to its diagonal. The
    ''' running total of heights gives Idiag, and the final total NumEff sizes Tk.
    ''' </summary>
    Private Sub InitialSet2(ByVal mb As Integer)
        Dim ncode, i, ie, j, k, mh, ms As Integer, itf As Integer, mf, n As Integer
        Dim ir, iradd, mi, mj, mk, nd, nmd, nq, nSP As Integer
        Dim mp() As Integer
        '-------------------------------------------------------スカイライン情報を設定
        ReDim mp(Npoint), Idiag(Neff)
        If KindElem = 0 Then ms = 20
        '-------------------------------------------------------スカイライン情報を設定
        itf = 0
        For k = 1 To Npoint
            nd = 0
            mf = Ndim * (k - 1)
            For i = 1 To Ndim
                If Lcomp(mf + i) > 0 Then nd = 1 : Exit For
            Next i
            If nd > 0 Then
                ' Only codes up to k are marked, since only entries at or above the diagonal are
                ' stored.
                For n = 1 To k
                    mp(n) = 0
                Next n
                ' KRcomp(k) is compared with the node numbers in NNelem, so i is the node that
                ' carries code k.
                i = KRcomp(k)
                For ie = 1 To Nelem
                    nd = 0
                    For j = 1 To ms
                        If NNelem(ie, j) = i Then nd = 1 : Exit For
                    Next j
                    If nd > 0 Then
                        For n = 1 To ms
                            nmd = Kcomp(NNelem(ie, n))
                            If nmd <= k Then mp(nmd) = 1
                        Next n
                    End If
                Next ie
                '----------------------------------------------バネ要素
                If Nspring > 0 Then
                    ' Springs couple their two nodes, so the partner's code is marked too; a
                    ' spring to ground, with second node 0, adds no coupling.
                    For nSP = 1 To Nspring
                        mi = KPspring(nSP, 1) : mj = KPspring(nSP, 2)
                        If mi = i Then
                            If mj > 0 Then nmd = Kcomp(mj) : If nmd <= k Then mp(nmd) = 1
                        ElseIf mj = i Then
                            nmd = Kcomp(mi) : If nmd <= k Then mp(nmd) = 1
                        End If
                    Next nSP
                End If
                '--------------------------------------------------------------------------------------
                ir = 0
                For j = 1 To k
                    If mp(j) > 0 Then ir = j : Exit For
                Next j
                ' iradd is the first equation found from code ir onward; codes whose components
                ' are all fixed at zero are passed over.
                iradd = 0
                For j = ir To k
                    mh = Ndim * (j - 1)
                    For i = 1 To Ndim
                        If Lcomp(mh + i) > 0 Then iradd = Lcomp(mh + i) : Exit For
                    Next i
                    If iradd > 0 Then Exit For
                Next j
                mh = Ndim * (k - 1)
                For i = 1 To Ndim
                    mf = Lcomp(mh + i)
                    If mf > 0 Then
                        ' Example: with iradd = 4 and this code's equations 7, 8 and 9, the
                        ' heights are 4, 5 and 6, and each Idiag adds its height to the running
                        ' total.
                        mk = mf - iradd + 1 : itf = itf + mk : Idiag(mf) = itf
                    End If
                Next i
            End If
        Next k                                       '設定の最後
        NumEff = itf
        ' If Tk cannot be allocated, the program ends after a message.
        Try
            ReDim Tk(NumEff)
        Catch
            MsgBox("ＦＥＭ行列のメモリーを確保できません！", MsgBoxStyle.OkOnly, "メモリー不足")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Computes the thermal load by running ElemMatrix at stage -1 for every element, which adds
    ''' each element's thermal forces to Fload and Tf; it must follow InitialSet1 and come before
    ''' solving, and ndef starts at 0 so D is built for the first element.
    ''' </summary>
    Private Sub InitStrain(ByVal mh As Integer)
        Dim za, zb As String
        Dim ie, ndef, kp As Integer
        Dim Gp As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim NewFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        '--------------------------------------------------------初期応力の荷重計算
        zb = "" : za = "初期応力の荷重計算  "
        TimCal(1, zb) : za = za & zb
        Gp.Clear(Drawing.Color.White)
        Gp.DrawString(za, NewFont, myBrush, 1, 1)
        ndef = 0
        Application.DoEvents()
        kp = 0
        For ie = 1 To Nelem
            ElemMatrix(ie, -1, ndef, mh)
            ' Messages are pumped once every 100 elements so the window stays responsive during
            ' the loop.
            If kp < 99 Then kp = kp + 1 Else Application.DoEvents() : kp = 0
        Next ie
        Gp.Dispose()
    End Sub

    ''' <summary>
    ''' Shows an estimated remaining time of elapsed × rmesh / crate, adding a day to a negative
    ''' elapsed value from a wrap past midnight; Load's call with 0.8 and 0.2 after 40 s of elapsed
    ''' time estimates 10 s.
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        Dim a As String
        Dim tt As String = ""
        Dim Gp As System.Drawing.Graphics = PictureBox1.CreateGraphics
        Dim timebuf As Single, ras As Single
        '----------------------------------------------------------------------------経過時間表示
        If b1 < 0.0 Then b1 = b1 + 86400.0
        timebuf = b1 * rmesh / crate
        Call TimConv(tt, timebuf)
        a = "残り " & tt
        Gp.Clear(Drawing.Color.White)
        Gp.DrawString(a, New System.Drawing.Font("ＭＳ ゴシック", 9), Drawing.Brushes.Black, 1, 1)
        Gp.Dispose()
    End Sub
    ''' <summary>
    ''' Opens SwK on Fy and writes the heading with Title and Fm; it must run before any other
    ''' routine writes to SwK, and Load closes SwK at the end or when InitialSet1 has closed the
    ''' form.
    ''' </summary>
    Private Sub ResFile1U()
        SwK = New IO.StreamWriter(Fy)
        SwK.WriteLine("＜＜異方性3D熱応力解析の計算結果＞＞")
        SwK.WriteLine(Title)
        Dim a As String
        a = "［入力データファイル］," & Fm
        SwK.WriteLine(a)
        SwK.WriteLine("-----------------------------------------------")
    End Sub

    ''' <summary>
    ''' Records the equation count Neff, the half band width mb and the skyline entry count NumEff.
    ''' </summary>
    Private Sub ResFile2(ByVal mb As Integer)
        Dim i As Integer
        Dim b1 As String
        '-----------------------------
        b1 = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        SwK.WriteLine("＊＊＊ 計算結果（スカイライン法） ＊＊＊")
        SwK.WriteLine(b1)
        'NumEff  Neff,mb,NumEff
        b1 = "   " & Str(Neff) & ",   " & Str(mb) & ",   " & Str(NumEff)
        SwK.WriteLine(b1)
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    ''' <summary>
    ''' Prints each node's displacement in node-number order, reading Tf through Kcomp and Lcomp so
    ''' that components fixed at zero print as 0 via Tf(0); it also keeps the signed value of the
    ''' largest absolute displacement per direction and its node in DispMax and KDispMax.
    ''' </summary>
    Private Sub ResFile3()
        Dim ip As Integer, ij, nx As Integer, mf As Integer
        Dim tr() As Single
        Dim b1 As String
        ReDim tr(3)
        SwK.WriteLine("＊＊ 変位の出力 ＊＊")
        SwK.WriteLine("＜節点番号、δX、δY、δZ＞")
        '-----------------------------
        For nx = 1 To Npoint
            mf = Ndim * (Kcomp(nx) - 1)
            For ij = 1 To 3
                tr(ij) = Tf(Lcomp(mf + ij))
                ' DispMax starts at zero and the test is strict, so a direction whose
                ' displacements are all zero leaves KDispMax at 0.
                If Math.Abs(tr(ij)) > Math.Abs(DispMax(ij)) _
                    Then DispMax(ij) = tr(ij) : KDispMax(ij) = nx '最大値
            Next ij
            b1 = Str(nx) & ",  " & Str(tr(1)) & ",  " & Str(tr(2))
            b1 = b1 & ",  " & Str(tr(3))
            SwK.WriteLine(b1)
        Next nx
    End Sub
    ''' <summary>
    ''' Writes the peak-value table to the file and builds the same text in CalcRes, which Load
    ''' shows in its final message box when not in batch mode.
    ''' </summary>
    Private Sub ResFile4()
        Dim a1, b1, c1 As String
        Dim ik As Integer
        b1 = "-------------------------------------------------------"
        c1 = "注）σmax、σminは正負込みの最大、最小。その他は絶対値の最大。"
        SwK.WriteLine(b1)
        SwK.WriteLine("＜最大値データ＞")
        SwK.WriteLine(c1)
        CalcRes = "＜最大値データ＞" & Cr & c1
        b1 = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(b1)
        CalcRes = CalcRes & Cr & b1
        '-------------
        For ik = 1 To 3
            Select Case ik
                Case 1 : b1 = "δX"
                Case 2 : b1 = "δY"
                Case 3 : b1 = "δZ"
            End Select
            b1 = b1 & ",  "
            ' Space pads the label to 10 characters and the line to 30 before the node number;
            ' "δX,  " is 5 characters and so gets 5 spaces.
            a1 = b1 & Space(10 - Len(b1)) & Str(DispMax(ik)) & ",  "
            a1 = a1 & Space(30 - Len(a1)) & Str(KDispMax(ik))
            SwK.WriteLine(a1)
            CalcRes = CalcRes & Cr & a1
        Next ik
        '-------------
        For ik = 1 To 10
            Select Case ik
                Case 1 : b1 = "σx"
                Case 2 : b1 = "σy"
                Case 3 : b1 = "σz"
                Case 4 : b1 = "τxy"
                Case 5 : b1 = "τyz"
                Case 6 : b1 = "τzx"
                Case 7 : b1 = "σmax"
                Case 8 : b1 = "σmin"
                Case 9 : b1 = "τmax"
                Case 10 : b1 = "σmises"
            End Select
            b1 = b1 & ",  "
            a1 = b1 & Space(10 - Len(b1)) & Str(StMax(ik)) & ",  "
            a1 = a1 & Space(30 - Len(a1)) & Str(KStMax(ik))
            SwK.WriteLine(a1)
            CalcRes = CalcRes & Cr & a1
        Next ik
        '-------------
    End Sub

    ''' <summary>
    ''' Imposes the prescribed value ub on equation k in the stored matrix: each stored entry of row
    ''' and column k is multiplied by ub and moved to the right side of its own equation, then
    ''' zeroed, and the diagonal becomes 1 with Tf(k) = ub. It must run after all stiffness and
    ''' loads are assembled and before Solver1.
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        Dim i, j, ncode, mh, mt As Integer
        '--------------------------------------------------------------------------拘束境界条件の付加
        If k > 1 Then
            ' Column k: its entries above the diagonal run from Idiag(k-1)+1 to Idiag(k)-1, and
            ' entry j belongs to row k - Idiag(k) + j.
            i = Idiag(k - 1) + 1 : j = Idiag(k) - 1
            For j = i To j
                If ub <> 0.0 Then ncode = k - Idiag(k) + j : Tf(ncode) = Tf(ncode) - Tk(j) * ub
                Tk(j) = 0.0
            Next j
        End If
        If k < Neff Then
            ' Row k in later columns: column k+j-1 reaches row k only if its height covers it,
            ' which the test against the previous diagonal checks; mh limits the search to the
            ' half band width mb, trimmed at Neff.
            mh = mb : If k + mb - 1 > Neff Then mh = Neff - k + 1
            For j = 2 To mh
                i = Idiag(k + j - 1) - j + 1
                If i > Idiag(k + j - 2) Then
                    If ub <> 0.0 Then ncode = k + j - 1 : Tf(ncode) = Tf(ncode) - Tk(i) * ub
                    Tk(i) = 0.0
                End If
            Next j
        End If
        ' Overwriting Tf(k) discards any load on this equation, so the solved value comes out as
        ' ub.
        Tk(Idiag(k)) = 1.0 : Tf(k) = ub
    End Sub

    ''' <summary>
    ''' Factors the skyline matrix in place as U transposed·D·U, column by column from 2 to Neff,
    ''' leaving D in the diagonal positions and U elsewhere. Each off-diagonal becomes its entry
    ''' minus the sum of u·d·u over shared rows, divided by its row's pivot; the diagonal just has
    ''' its sum subtracted. It also updates the status text and progress bar about once every tenth
    ''' of the columns.
    ''' </summary>
    Private Sub Solver1()
        Dim ir, ir1, nd, j, i, jp, mi, nf, k As Integer, ic, ip, ip1, iv, ij As Integer
        Dim nm, ic2 As Integer, ncp As Integer, ndisp, rmark, rupd, rpos As Single
        Dim trf As Double, cray As Single
        Dim Gp As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim NewFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        '-----------------------------------------------------------------------
        Dim dtx As System.DateTime, btm0 As Single, btm1 As Single
        Dim za, tt As String
        tt = "" : za = "ｿﾙﾊﾞｰ1 計算中   "
        TimCal(1, tt) : za = za & tt
        Gp.Clear(Drawing.Color.White)
        Gp.DrawString(za, NewFont, myBrush, 1, 1)
        '-----------------------------
        cray = 0.8 : rmark = Neff / 10 - 0.001
        rupd = rmark : nm = 0
        ' btm0 is the elapsed time at the start of factoring; later estimates use only the time
        ' spent since then.
        dtx = Now : btm0 = TimeLap(Timst, dtx)
        Application.DoEvents()
        ir = 0
        For k = 2 To Neff
            ' nd = Idiag(k) - k is column k's offset, so row r of column k sits at nd + r, and ip
            ' is the top row of column k.
            nd = Idiag(k) - k : ip = Idiag(k - 1) - nd + 1
            For j = ip To k
                trf = 0.0 : mi = Idiag(j) - j
                nf = 1 : If j > 1 Then nf = Idiag(j - 1) - mi + 1
                ' The sum starts at whichever of the two column tops is further down, since above
                ' it one of the factors is zero.
                ir1 = ip : If nf > ip Then ir1 = nf
                ij = nd + j : jp = j - 1
                For ic = ir1 To jp
                    If ir1 <= jp Then i = nd + ic : ic2 = Idiag(ic) : ip1 = mi + ic : trf = trf + Tk(i) * Tk(ic2) * Tk(ip1)
                Next ic
                If j = k Then iv = nd + k : Tk(iv) = Tk(iv) - trf Else ncp = Idiag(j) : Tk(ij) = (Tk(ij) - trf) / Tk(ncp)
            Next j
            ' cray falls by 0.06 per update from 0.8 and the bar shows 100·(1 - cray) with Fw1 = 0
            ' and Fw2 = 100, so 26 after the first update; from the second to the ninth update the
            ' remaining time is also estimated with ReqTime.
            rupd = rupd - 1 : If rupd <= 0 Then
                za = "ｿﾙﾊﾞｰ1  k=" & Str(ic) & "  " : TimCal(1, tt) : za = za & tt
                Gp.Clear(Drawing.Color.White) : Gp.DrawString(za, NewFont, myBrush, 1, 1)
                cray = cray - 0.06
                ndisp = 1 - cray : nf = Fw1 : rpos = cray * Fw1 + ndisp * Fw2
                ProgressBar1.Value = 100 * rpos / Fw2
                If nm > 0 And nm < 9 Then
                    dtx = Now : btm1 = TimeLap(Timst, dtx)
                    btm1 = btm1 - btm0
                    ReqTime(ndisp - 0.23, cray, btm1)                 '残り時間
                End If
                nm = nm + 1 : rupd = rmark
            End If
            ' Messages are pumped once every 1000 columns.
            If ir < 999 Then ir = ir + 1 Else Application.DoEvents() : ir = 0
        Next k
        Gp.Dispose()
    End Sub
    ''' <summary>
    ''' Solves with the factors from Solver1: forward substitution with U transposed, division by
    ''' each pivot, then back substitution with U, all in place in Tf. A pivot at or below zero
    ''' stops the program with a message, so the assembled matrix has to come out positive definite.
    ''' </summary>
    Private Sub Solver2(ByVal mh As Integer)
        Dim i, ic, [is], ir, ic1, ld, nd, k As Integer, mf As Integer
        Dim trf As Double
        Dim Gp As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim NewFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim tx As System.DateTime
        Dim za, tt As String
        tt = "" : za = "ｿﾙﾊﾞｰ2 計算中   "
        TimCal(1, tt) : za = za & tt
        Gp.Clear(Drawing.Color.White)
        Gp.DrawString(za, NewFont, myBrush, 1, 1)
        Application.DoEvents()
        For k = 2 To Neff
            ' ir is the top row of column k; the sum uses the already updated Tf values of those
            ' rows.
            trf = 0.0 : mf = Idiag(k) - k : ir = Idiag(k - 1) - mf + 1 : ic = k - 1
            If ir <> k Then
                For i = ir To ic
                    ic1 = mf + i : trf = trf + Tk(ic1) * Tf(i)
                Next i
            End If
            Tf(k) = Tf(k) - trf
        Next k
        For k = 1 To Neff
            [is] = Idiag(k)
            If Tk([is]) <= 0.0 Then
                za = "ｿﾙﾊﾞｰ2でﾋﾟﾎﾞｯﾄが0以下になりました！" : MsgBox(za, MsgBoxStyle.OkOnly, "計算エラー")
                End
            End If
            Tf(k) = Tf(k) / Tk([is])
        Next k
        For k = Neff - 1 To 1 Step -1
            ' mh, the half band width, bounds which later columns can hold row k, and the test
            ' keeps only the columns whose top reaches row k.
            ir = k + 1 : ld = ir + mh - 1 : If ld > Neff Then ld = Neff
            trf = 0.0
            For ic = ir To ld
                If Idiag(ic - 1) - Idiag(ic) + ic + 1 <= k Then
                    nd = Idiag(ic) - ic + k : trf = trf + Tk(nd) * Tf(ic)
                End If
            Next ic
            Tf(k) = Tf(k) - trf
        Next k
        Gp.Dispose()
    End Sub
    ''' <summary>
    ''' Adds spring elements straight into the assembled skyline matrix and load vector. A spring
    ''' whose second node is 0 acts on its first node alone: Cspring(i, j) is subtracted from each
    ''' direction's diagonal and Fspring(i, j) added to the load. A two-node spring acts along the
    ''' line between its nodes, through direction cosines from CosCalc2.
    ''' </summary>
    Private Sub SpringSet()
        Dim i, n1, n2 As Integer, k, mcode As Integer, j As Integer, mi, mf, ncp, mh, mk As Integer
        Dim xw As Single
        Dim Rcbuf2(3), Rcbuf(3), Rrbuf(3), Rpmat(3), R2mat(3) As Single, Rbuf(3) As Single
        '-----------------------------------------------------------------スプリング要素処理
        For i = 1 To Nspring
            If KPspring(i, 2) = 0 Then
                '----------------------------------------------------地面バネ処理
                n2 = KPspring(i, 1)
                mcode = Ndim * (Kcomp(n2) - 1)
                '------------------------------------------------------------ Fi:指定力荷重
                For j = 1 To 3
                    mcode = mcode + 1 : If Lcomp(mcode) > 0 Then
                        n1 = Idiag(Lcomp(mcode)) : Tk(n1) = Tk(n1) - Cspring(i, j)
                        Tf(Lcomp(mcode)) = Tf(Lcomp(mcode)) + Fspring(i, j)
                    End If
                Next j                              '-------------------------------------
            Else
                n1 = KPspring(i, 1) : n2 = KPspring(i, 2)
                '------------------------------------------------------------- Ka:A方向の剛性
                Rpmat(1) = Xdata(n1)
                Rpmat(2) = Ydata(n1) : Rpmat(3) = Zdata(n1)
                R2mat(1) = Xdata(n2)
                R2mat(2) = Ydata(n2) : R2mat(3) = Zdata(n2)
                Call CosCalc2(Rpmat, R2mat, Rcbuf)
                ' Rrbuf is stiffness times the cosines and Rbuf force times them, so the coupling
                ' between directions k and mi is Cspring(i,1)·c_k·c_mi.
                For mi = 1 To 3
                    Rrbuf(mi) = Cspring(i, 1) * Rcbuf(mi) '方向余弦をかける
                    Rbuf(mi) = Fspring(i, 1) * Rcbuf(mi)
                Next mi
                mk = Ndim * (Kcomp(n1) - 1)
                mh = Ndim * (Kcomp(n2) - 1)
                ' Pass 1 handles the first node with force sign +1, pass 2 the second with -1.
                For j = 1 To 2
                    If j = 1 Then
                        mf = mk : xw = 1.0
                    Else
                        mf = mh
                        xw = -1.0
                    End If
                    For k = 1 To 3
                        mf = mf + 1 : mcode = Lcomp(mf)
                        If mcode > 0 Then
                            n1 = Idiag(mcode) : Tk(n1) = Tk(n1) - Rrbuf(k) * Rcbuf(k)
                            Tf(mcode) = Tf(mcode) + xw * Rbuf(k)
                            ' Within one node only direction pairs with k < mi are written, since
                            ' equation numbers rise with direction and only the upper triangle is
                            ' stored.
                            If k < 3 Then
                                For mi = k + 1 To 3
                                    n2 = mf - k + mi
                                    ncp = Lcomp(n2)
                                    If ncp > 0 Then n1 = Idiag(ncp) - ncp + mcode : Tk(n1) = Tk(n1) - Rrbuf(k) * Rcbuf(mi)
                                Next mi
                            End If
                            ' The block coupling the two nodes is written only from the node with
                            ' the lower code, so its rows come before its columns in the upper
                            ' triangle; InitialSet2 gave those columns the height they need.
                            If j = 1 And mk < mh Then
                                For mi = 1 To 3
                                    n2 = mh + mi
                                    ncp = Lcomp(n2)
                                    If ncp > 0 Then n1 = Idiag(ncp) - ncp + mcode : Tk(n1) = Tk(n1) + Rrbuf(k) * Rcbuf(mi)
                                Next mi
                            ElseIf j = 2 And mh < mk Then
                                For mi = 1 To 3
                                    n2 = mk + mi
                                    ncp = Lcomp(n2)
                                    If ncp > 0 Then n1 = Idiag(ncp) - ncp + mcode : Tk(n1) = Tk(n1) + Rrbuf(k) * Rcbuf(mi)
                                Next mi
                            End If
                        End If
                    Next k
                Next j
                '======================================
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Adds the upper triangle of Ek into Tk through NPrefer, skipping components without an
    ''' equation. Local order need not match equation order, so each pair is placed with the smaller
    ''' equation as row; ia = 10 and ja = 7 go to column 10, row 7, at Idiag(10) - 3.
    ''' </summary>
    Private Sub Store()
        Dim i, j, ia, ib, ja, jb As Integer
        '-------------------------------------------------------要素剛性マトリックスの作成
        For i = 1 To Nvar
            ia = NPrefer(i)
            If ia > 0 Then
                For j = i To Nvar
                    ja = NPrefer(j)
                    If ja > 0 Then
                        If ia > ja Then jb = Idiag(ia) - ia + ja Else jb = Idiag(ja) - ja + ia
                        Tk(jb) = Tk(jb) + Ek(i, j)
                    End If
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Recovers nodal stresses material by material: for each element of material ib it loads the
    ''' element displacements into Eu, runs ElemMatrix at the stress stage to fill Sgaus at the 27
    ''' points, carries them to the 20 nodes with Tr, and sums them per node. Each node touched by
    ''' the material then prints its averaged stress through StressOut, so a node shared by two
    ''' materials is printed once for each.
    ''' </summary>
    Private Sub StressCalc(ByVal mh As Integer)
        Dim za, zb As String
        Dim Gp As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim NewFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        '--------------------------------------------------------応力計算
        zb = "" : za = "応力 計算中   "
        TimCal(1, zb) : za = za & zb
        Gp.Clear(Drawing.Color.White)
        Gp.DrawString(za, NewFont, myBrush, 1, 1)
        Dim i, ie, ip, k, nn, nm, kip, ib, kp, [in] As Integer
        Dim n1 As Integer, n2 As Integer
        Dim body, ndef, mcode As Integer, n As Integer
        Dim rovrva, trf, sigx, sigy, sigz, tauxy, tauyz, tauzx As Double
        If KindElem = 0 Then
            n1 = 27 : n2 = 20    '節点内挿関数
            TrSet(Tr)
        End If
        ' body = 1 selects the stress stage of CoeffMatrix, and ndef persists across materials, so
        ' StressOut sets up its σmax and σmin tracking only once.
        body = 1 : ndef = 0 : For ib = 1 To Nmat
            ' kip is ElemMatrix's material cache and is reset here, so D is rebuilt for the new
            ' material.
            kip = 0 : If Nmat > 1 Then
                SwK.WriteLine("----------------------------------------------")
                za = "材料番号," & Str(ib) : SwK.WriteLine(za)
            End If
            For ip = 1 To Npoint : Nw(ip) = 0 : For [in] = 1 To Nstress : Tp(ip, [in]) = 0.0 : Next [in] : Next ip
            '-------------------------------------ｉ要素に対するNv個の連立方程式を解く
            Application.DoEvents()
            kp = 0 : For ie = 1 To Nelem
                If NumMat(ie) = ib Then
                    nn = 0
                    For i = 1 To n2
                        nm = NNelem(ie, i)                  '主要節点のコード番号
                        mcode = Ndim * (Kcomp(nm) - 1)
                        For n = 1 To Ndim
                            ' Components fixed at zero read Tf(0), which is zero, so Eu needs no
                            ' special case for them.
                            nn = nn + 1 : mcode = mcode + 1 : Eu(nn) = Tf(Lcomp(mcode))
                        Next n
                    Next i
                    ElemMatrix(ie, body, kip, mh)
                    '-------------------------------------------------------------------------------------- dBを設定Sgaus, dBB設定Spoint
                    For i = 1 To n2
                        For n = 1 To Nstress : Spoint(i, n) = 0.0 : Next n
                        ' Spoint(i, k) becomes the sum over the 27 points of Tr(i, n)·Sgaus(n, k).
                        For n = 1 To n1
                            rovrva = Tr(i, n)
                            For k = 1 To Nstress
                                Spoint(i, k) = Spoint(i, k) + rovrva * Sgaus(n, k)
                            Next k
                        Next n
                    Next i
                    '-------------------------------------------------------------------------------------- 応力の集計
                    For i = 1 To n2
                        nm = Kcomp(NNelem(ie, i))
                        Nw(nm) = Nw(nm) + 1 : For k = 1 To Nstress : Tp(nm, k) = Tp(nm, k) + Spoint(i, k) : Next k
                    Next i
                End If
                If kp < 99 Then kp = kp + 1 Else Application.DoEvents() : kp = 0
            Next ie
            '-------------------------------------------------------------------------------------- 応力集計
            za = "＜節点番号、σx、σy、σz、τxy、τyz、τzx、"
            za = za & "σmax、σmin、τmax、σmises＞"
            SwK.WriteLine("-----------------------------------------------")
            SwK.WriteLine("＊＊ 節点応力の出力 ＊＊") : SwK.WriteLine(za)
            Application.DoEvents() : kp = 0 : For ip = 1 To Npoint
                kip = Kcomp(ip)
                If Nw(kip) > 0 Then
                    ' Averaging example: a node where two elements give σx of 10 and 14 prints 12.
                    sigx = Tp(kip, 1) / Nw(kip) : sigy = Tp(kip, 2) / Nw(kip) : sigz = Tp(kip, 3) / Nw(kip)
                    tauxy = Tp(kip, 4) / Nw(kip) : tauyz = Tp(kip, 5) / Nw(kip) : tauzx = Tp(kip, 6) / Nw(kip)
                    '-------------------------------------------------------- 主応力
                    StressOut(ndef, ip, sigx, sigy, sigz, tauxy, tauyz, tauzx)
                End If
                If kp < 999 Then kp = kp + 1 Else Application.DoEvents() : kp = 0
            Next ip
        Next ib
    End Sub
    ''' <summary>
    ''' Prints one node's six stresses with the principal extremes, maximum shear and von Mises
    ''' stress, and updates the running peaks. The principal stresses are roots of λ³ - I1λ² + I2λ -
    ''' I3, held in the local Tk, which hides the field of the same name: Tk(2) = -I1, Tk(1) = I2,
    ''' Tk(0) = -I3.
    ''' </summary>
    Private Sub StressOut(ByRef init As Integer, ByVal ip As Integer, ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double)
        Dim a1 As String, i As Integer
        Dim a2, b, c As Double, b1, dsita, t1 As Double, Sn, Ss As Double
        Dim b2, b3, d2, t2, t, t3, t4, t5, s1, s2, s3, s4, s5 As Double
        Dim Tk(2) As Double, Tbuf(10) As Single
        Tbuf(1) = sx : Tbuf(2) = sy : Tbuf(3) = sz : Tbuf(4) = txy : Tbuf(5) = tyz : Tbuf(6) = tzx
        Tk(2) = -(sx + sy + sz)
        a2 = sx * sy + sy * sz + sz * sx : b1 = txy * txy + tyz * tyz + tzx * tzx : Tk(1) = a2 - b1
        a2 = sx * sy * sz : b2 = sx * tyz * tyz + sy * tzx * tzx + sz * txy * txy : c = 2.0 * txy * tyz * tzx
        Tk(0) = -(a2 - b2 + c)
        ' s1 and s2 are where the cubic's slope is zero, (-Tk(2) ∓ √(Tk(2)² - 3Tk(1)))/3, so the
        ' largest root lies at or right of s2 and the smallest at or left of s1; for a symmetric
        ' stress state the square-root argument is never negative.
        b = Tk(2) ^ 2 - 3.0 * Tk(1) : dsita = Math.Sqrt(b)
        s1 = (-Tk(2) - dsita) / 3.0
        s2 = (-Tk(2) + dsita) / 3.0
        ' Sn and Ss are the largest and smallest of the six components, and their spread b2 widens
        ' each search interval. With sx = 100 and the rest zero, the roots are 0, 0 and 100, s1 =
        ' 0 and s2 = 66.7, and σmax is sought over 66.7 to 166.7.
        Sn = sx : Ss = sx
        For i = 1 To 5
            Select Case i
                Case 1 : t1 = sy
                Case 2 : t1 = sz
                Case 3 : t1 = txy
                Case 4 : t1 = tyz
                Case 5 : t1 = tzx
            End Select
            If t1 > Sn Then Sn = t1 Else If t1 < Ss Then Ss = t1
        Next i
        b2 = Sn - Ss
        '------------------------------------------------------ σmax
        s3 = s2                '最大解
        s4 = s2 : s5 = s2 + b2
        Call EquaCalc(Tk, s3, s4, s5)       '三次方程式の解計算
        Tbuf(7) = s3
        '------------------------------------------------------ σmin
        s4 = s1                '最小解
        s3 = s1 - b2 : s5 = s1
        Call EquaCalc(Tk, s4, s3, s5)       '三次方程式の解計算
        Tbuf(8) = s4
        ' Tbuf(9), the maximum shear, is half the difference between the two principal extremes.
        Tbuf(9) = 0.5 * (Tbuf(7) - Tbuf(8))
        '----------------------------------------- σmises
        b2 = 0.5 * (Math.Pow(sx - sy, 2.0) + Math.Pow(sy - sz, 2.0) + Math.Pow(sz - sx, 2.0))
        b2 = b2 + 3.0 * (Math.Pow(txy, 2.0) + Math.Pow(tyz, 2.0) + Math.Pow(tzx, 2.0))
        Tbuf(10) = Math.Sqrt(b2)
        '　　　　　　　出力処理
        a1 = Str(ip)
        For i = 1 To 10 : a1 = a1 & ",  " & Str(Tbuf(i)) : Next i
        SwK.WriteLine(a1)
        '　　　　　　　節点番号・最大値＆最小値
        For i = 1 To 10
            Select Case i
                ' σmax and σmin are compared with their signs, and the first call (init = 0) sets
                ' both; init becomes 1 after case 8 and the caller keeps it through ByRef. All
                ' other quantities compare absolute values.
                Case 7 : If init = 0 Or Tbuf(7) > StMax(7) Then StMax(7) = Tbuf(7) : KStMax(7) = ip
                Case 8 : If init = 0 Or Tbuf(8) < StMax(8) Then StMax(8) = Tbuf(8) : KStMax(8) = ip : init = 1
                Case Else : If Math.Abs(Tbuf(i)) > Math.Abs(StMax(i)) Then StMax(i) = Tbuf(i) : KStMax(i) = ip
            End Select
        Next i
    End Sub
    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds, adding 1 to the leftover seconds before
    ''' rounding with CInt; 3725.4 s gives 1 h, 2 min and CInt(6.4) = 6 s. Str puts a leading space
    ''' before each positive number.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        Dim dtime, dmin, rsecmin As Single
        dtime = Int(rsec / 3600.0) : rsec = rsec - dtime * 3600.0
        dmin = Int(rsec / 60.0) : rsec = CInt(rsec + 1 - dmin * 60)
        tima = Str(dtime) & "h" & Str(dmin) & "min" & Str(rsec) & "s"
    End Sub

    ''' <summary>
    ''' Returns the seconds from date1 to date2 by time of day, adding one day when the dates
    ''' differ, so a span across one midnight comes out right; further days are not counted.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As System.DateTime, ByVal date2 As System.DateTime) As Single
        Dim pbt1, pbt2 As Single
        pbt1 = 0.0 : pbt2 = 0.0
        If date1.Date <> date2.Date Then pbt2 = 86400.0
        pbt1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second : pbt1 = pbt1 + 0.001 * date1.Millisecond
        pbt2 = pbt2 + 3600 * date2.Hour + 60 * date2.Minute : pbt2 = pbt2 + date2.Second : pbt2 = pbt2 + 0.001 * date2.Millisecond
        TimeLap = pbt2 - pbt1
    End Function

    ''' <summary>
    ''' Runs the whole analysis when the form opens, updating the labels, status box and progress
    ''' bar along the way, then writes the end line, closes the result file and either shows the
    ''' peak summary or flags completion for batch use before closing the form.
    ''' </summary>
    Private Sub AnIsoHCal5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '＜＜計算実行の呼び出し＞＞
        Dim za As String, zb As String
        Dim ie, ib2, nmax, ncheck, nsum, mb, mh, n, k As Integer
        Dim fmin As Single, cr As Single
        Dim Gp As System.Drawing.Graphics = PictureBox2.CreateGraphics
        Dim NewFont As New System.Drawing.Font("ＭＳ ゴシック", 9)
        Dim myBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
        Dim dtx As System.DateTime, timedummy As Double, tbuf As Single
        Dim dtemp As Double, btm1 As Single
        ' Me.Show makes the form and its picture boxes visible before the long calculation draws
        ' status text into them.
        Me.Show() : zb = ""
        Call TimCal(0, zb)
        '----------------------------------------------------------計算時間表示
        Label1.Text = "計算実施中！" : Label2.Text = "しばらくお待ちください。"
        Label3.Text = "" : Fw1 = 0.0 : Fw2 = 100.0
        '-------------------------------------------------------計算結果ファイルの出力
        Call ResFile1U()
        '-----------------------------
        za = "初期設定処理  "
        Call TimCal(1, zb) : za = za & zb
        Gp.Clear(Drawing.Color.White) : Gp.DrawString(za, NewFont, myBrush, 1, 1)
        Dim X(Npoint) As Single, Y(Npoint) As Single, Z(Npoint) As Single
        Call AxisValueTreat(X, Y, Z)
        ReDim Kcomp(Npoint), KRcomp(Npoint)
        ' Codes start equal to node numbers; BandWidth2 and PnumImproveNew then renumber them, and
        ' PnumImproveNew returns mb, which is passed on as the half band width.
        For ie = 1 To Npoint : Kcomp(ie) = ie : Next ie ' コード番号設定
        Call BandWidth2(nmax, Kcomp)
        Call PnumImproveNew(mb, nmax, X, Y, Z)
        '----------------------------------------------------------------
        X = Nothing : Y = Nothing : Z = Nothing
        Application.DoEvents()
        Call InitialSet1()
        ' A data error found by InitialSet1 has closed the form; the run stops there.
        If IsDisposed Then SwK.Close() : Exit Sub
        ' InitialSet2 needs Lcomp and Neff from InitialSet1 and allocates Tk, whose sizes ResFile2
        ' then records.
        Call InitialSet2(mb)
        Call ResFile2(mb)
        Call InitStrain(mb)
        ' nsum = 0 makes ElemMatrix build stiffness, and ncheck serves as its material cache
        ' across the element loop.
        nsum = 0 : ncheck = 0
        Application.DoEvents() : n = 0
        For ie = 1 To Nelem
            za = "要素" & Str(ie) & "   "
            Call TimCal(1, zb)
            za = za & zb
            Gp.Clear(Drawing.Color.White)
            Gp.DrawString(za, NewFont, myBrush, 1, 1)
            Call ElemMatrix(ie, nsum, ncheck, mb)                '要素剛性マトリックス計算
            ' Store relies on the NPrefer set by this element's ElemMatrix call, so the two calls
            ' must stay paired.
            Call Store()                '全体剛性マトリックスKDに集積
            If n < 99 Then n = n + 1 Else Application.DoEvents() : n = 0
        Next ie
        ' Springs go in after all elements and before the prescribed values, because RestCond must
        ' see the complete matrix.
        If Nspring > 0 Then Call SpringSet()          'バネ要素
        fmin = Fw1 : cr = 0.8 * Fw1 + 0.2 * Fw2 : ProgressBar1.Value = 100 * cr / Fw2
        ' Only components with an equation reach RestCond, which means nonzero prescribed values;
        ' those fixed at zero were removed from the equations by InitialSet1.
        For k = 1 To NBvar
            ib2 = Lcomp(KBfix(k))
            If ib2 > 0 Then
                dtemp = VBfix(k) : Call RestCond(ib2, mb, dtemp)
            End If
        Next k                           '拘束力の計算
        ' Solver2 uses mb to bound the back substitution.
        Call Solver1() : Call Solver2(mb)                     '連立方程式の求解
        Application.DoEvents() : fmin = Fw1 : cr = 0.2 * Fw1 + 0.8 * Fw2
        ProgressBar1.Value = 100 * cr / Fw2
        '-------------------------------------------------残り時間計算
        dtx = Now : btm1 = TimeLap(Timst, dtx) : Call ReqTime(0.8, 0.2, btm1)
        Call ResFile3()           '計算結果を出力
        Application.DoEvents() : Call StressCalc(mb)            '応力計算
        ' BForceCalc needs the solved Tf and the Fload built by InitialSet1 and InitStrain.
        Application.DoEvents() : Call BForceCalc()           '内力計算
        Application.DoEvents()
        '------------------------------------------------------YobiFileへCalcResを出力
        Call ResFile4()
        ProgressBar1.Value = 100 : Call TimCal(1, zb)
        tbuf = Int(FreeMemoryGet() / 1000)       '1MB=1000KB
        za = "END   " & zb & "   " & Str(tbuf) & "MB free" : SwK.WriteLine(za) : SwK.Close()
        Label1.Text = "計算終了！" : Label2.Text = "計算結果をファイルへ出力しました。" : Label3.Text = za
        za = "計算が終了しました。"
        Me.BringToFront()
        ' In batch mode (KindBatch not 0) no message box is shown and Kfinish = 1 is set instead.
        If KindBatch = 0 Then
            za = za & vbCrLf & CalcRes : MsgBox(za, MsgBoxStyle.OkOnly, "計算確認")
        Else
            Kfinish = 1
        End If
        Gp.Dispose()
        Me.Close()
    End Sub
End Class
