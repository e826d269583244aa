''' <summary>
''' Runs a three-dimensional anisotropic thermal stress analysis on 20-node hexahedral elements when
''' the form loads. It builds restraints and load vectors, assembles a symmetric banded stiffness
''' matrix and solves it by Gaussian elimination, then writes displacements, nodal stresses,
''' reactions and maxima to a result file. The Load handler calls every step in a fixed order, and
''' the steps share class-level arrays rather than passing data: ElemMatrix sets D, NPrefer and the
''' element geometry, CoeffMatrix accumulates into Ek, Fload, Tf or Sgaus, Store and StoreD scatter
''' Ek into Tk, and the solvers overwrite Tf with the displacements. When MemorySet finds too little
''' memory for the whole band, MatrixCalcD solves the system in row blocks of NxF equations.
''' Numbering goes through Kcomp (node to ordered position) and Lcomp (node component to equation
''' number, 0 for a component fixed at zero).
''' </summary>
Public Class AnIsoHCal4
    ''' <summary>
    ''' Result file writer. ResFile1U opens it and the result, stress and reaction routines write to
    ''' it. The Load handler closes it at the end of a run, or earlier when an error has already
    ''' closed the form.
    ''' </summary>
    Dim SwK As System.IO.StreamWriter

    Dim Nbound As Integer  '境界条件（変位固定）の拘束点数
    Dim NBvar As Integer   '境界条件（変位固定）の変位数
    Dim Neff As Integer    '未知変数の数
    Dim NxF As Integer     '行列分割の分割数

    ''' <summary>
    ''' Progress is a blend of these two values. With Fw1 = 0 and Fw2 = 100 set in the Load handler,
    ''' a share f gives f·Fw1 + (1 − f)·Fw2, so a share of 0.8 shows 20 percent.
    ''' </summary>
    Dim Fw1 As Single   '現在の計算の全体進捗時間
    Dim Fw2 As Single   '前回までの全体進捗時間

    ''' <summary>
    ''' Jdirect(j, d) is nonzero when direction d of restrained node Nrest(j) is constrained.
    ''' BForceCalc uses it to blank reactions in free directions.
    ''' </summary>
    Dim Jdirect(,) As Integer    '境界条件（変位固定）の拘束自由度
    ''' <summary>
    ''' Each entry is a global component index Ndim·(Kcomp(node) − 1) + direction, in ascending
    ''' Kcomp order. VBfix holds the prescribed value at the same position.
    ''' </summary>
    Dim KBfix() As Integer  '変位固定と置き換え後の変数項目比較表
    ''' <summary>
    ''' KDispMax(d) is the node where ResFile3 found the largest displacement magnitude in direction
    ''' d. DispMax keeps that displacement with its sign.
    ''' </summary>
    Dim KDispMax(3) As Integer     '自由度別動的変数の節点番号
    ''' <summary>
    ''' KStMax(k) is the node of the extreme value kept in StMax(k) by StressOut. Entries 7 and 8
    ''' are signed maximum and minimum, and the rest are largest magnitudes.
    ''' </summary>
    Dim KStMax(10) As Integer       '応力種別の最大・最小値節点番号
    ''' <summary>
    ''' Maps Ndim·(Kcomp(n) − 1) + d to an equation number from 1 to Neff. The value 0 marks a
    ''' component fixed at zero that was removed from the system.
    ''' </summary>
    Dim Lcomp() As Integer  '節点変数と動的変数の対応リスト
    ''' <summary>
    ''' Restrained node numbers after InitialSet1 has merged duplicates, in ascending order.
    ''' </summary>
    Dim Nrest() As Integer  '境界条件変数（境界条件の接点数）
    ''' <summary>
    ''' Indexed by Kcomp position: how many element contributions StressCalc has summed into Tp for
    ''' that node, used as the divisor of the average.
    ''' </summary>
    Dim Nw() As Integer     '１節点当たりの応力計算回数

    ''' <summary>
    ''' Strain–displacement matrix (Nstress × Nvar) at the current Gauss point, rebuilt by BMatrix.
    ''' Rows run x, y, z normal strain, then xy, yz, zx shear.
    ''' </summary>
    Dim B(,) As Double
    ''' <summary>
    ''' Material matrix (6 × 6) for the material number held in the caller's kb variable. ElemMatrix
    ''' or ElemMatrix2 rebuilds it only when that number changes.
    ''' </summary>
    Dim D(,) As Double
    ''' <summary>
    ''' D·B at the current Gauss point, shared by the stiffness and the stress paths of CoeffMatrix.
    ''' </summary>
    Dim Db(,) As Double
    ''' <summary>
    ''' Signed displacement of largest magnitude per direction. It starts at zero, so any nonzero
    ''' displacement replaces it.
    ''' </summary>
    Dim DispMax(3) As Single
    ''' <summary>
    ''' Element matrix, re-dimensioned to Nvar × Nvar in InitialSet1. Only the upper triangle
    ''' (column ≥ row) is ever accumulated. BForceCalc mirrors it before using the whole matrix.
    ''' </summary>
    Dim Ek(20, 20) As Double
    ''' <summary>
    ''' Element displacement vector, three components per node in element node order. StressCalc
    ''' fills it and CoeffMatrix reads it in stress mode.
    ''' </summary>
    Dim Eu() As Double
    ''' <summary>
    ''' Stresses at the 27 Gauss points, numbered in the same x-outer, z-inner order as the
    ''' integration loops and the columns of Tr.
    ''' </summary>
    Dim Sgaus(,) As Double
    ''' <summary>
    ''' Stresses extrapolated to the 20 element nodes for the element currently being processed.
    ''' </summary>
    Dim Spoint(,) As Double
    Dim StMax(10) As Single
    ''' <summary>
    ''' Right-hand side indexed by equation number. The solvers overwrite it in place with
    ''' displacements. Components removed from the system have Lcomp 0 and read slot 0, while the
    ''' equations use slots 1 to Neff.
    ''' </summary>
    Dim Tf() As Double
    ''' <summary>
    ''' Every applied load (nodal, coordinate, surface, body and the thermal load of InitStrain) at
    ''' every node component, restrained ones included, indexed as Lcomp is. BForceCalc takes it off
    ''' K·u to give the reactions.
    ''' </summary>
    Dim Fload() As Double
    ''' <summary>
    ''' Copy of the full right-hand side, thermal loads included. It is restored into Tf at the
    ''' start of every MatrixCalcD pass because each elimination pass destroys Tf.
    ''' </summary>
    Dim Tfbuf() As Double
    ''' <summary>
    ''' Band storage of the symmetric matrix: Tk(i, j) holds K(i, i + j − 1), so column 1 is the
    ''' diagonal and K(9, 12) sits at Tk(9, 4). In split mode rows are local to the block (global
    ''' row − Ibase).
    ''' </summary>
    Dim Tk(,) As Double
    ''' <summary>
    ''' Per Kcomp position, the sums of extrapolated nodal stresses for the material being output.
    ''' </summary>
    Dim Tp(,) As Double
    ''' <summary>
    ''' Filled by TrSet: the weight of each of the 27 Gauss point values in each of the 20 node
    ''' values.
    ''' </summary>
    Dim Tr(20, 27) As Single
    ''' <summary>
    ''' Scratch copy of the pivot row divided by its pivot during forward elimination. It is sized
    ''' to the half-bandwidth Lband.
    ''' </summary>
    Dim Ua() As Double
    Dim VBfix() As Double
    ''' <summary>
    ''' In split mode, the row of each prescribed equation saved just before it is replaced by an
    ''' identity row. It supplies the coupling terms of later rows, which band storage does not
    ''' keep.
    ''' </summary>
    Dim VBmat(,) As Double
    ''' <summary>
    ''' Prescribed value per restrained node and direction, after duplicate restraint entries have
    ''' been merged.
    ''' </summary>
    Dim Vdirect(,) As Double
    ''' <summary>
    ''' For each restrained node, sums K_e u_e over every element containing it, scanning all
    ''' elements per node (Nbound × Nelem), less the applied load Fload. K is the D cache and starts
    ''' at 0.
    ''' </summary>
    Private Sub BForceCalc()
        '--------------------------------------
        '拘束境界節点の反力計算（結果は未保存）
        '--------------------------------------
        Dim I, J, K, IE, IP, JP As Integer
        Dim KP, KS, Ndm, Klocal, Kv As Integer
        Dim Fa(Ndim) As Single
        Dim Fb As Single, Fc(Nvar) As Single
        Dim Td(Nvar) As Single
        Dim Stra As String

        Stra = "＜節点番号、Ｆx、Ｆy、Ｆz＞"
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊ 拘束境界の節点反力 ＊＊")
        SwK.WriteLine(Stra)

        ' A quadratic hexahedron (KindElem 0) has 20 nodes.
        If (KindElem = 0) Then Ndm = 20

        K = 0
        For J = 1 To Nbound

            For I = 1 To Ndim
                Fa(I) = 0
            Next
            IP = Nrest(J)

            ' Finds the local position JP of node IP in element IE. JP stays 0 when the element
            ' does not contain the node, and the element is then skipped.
            For IE = 1 To Nelem
                JP = 0
                For I = 1 To Ndm
                    If (NNelem(IE, I) = IP) Then
                        JP = I
                        Exit For
                    End If
                Next
                If (JP > 0) Then
                    Kv = 0
                    ' Gathers the element displacement vector in element node order from the
                    ' solved Tf. Restrained components with Lcomp 0 read slot 0.
                    For I = 1 To Ndm
                        KP = NNelem(IE, I)
                        KS = Ndim * (Kcomp(KP) - 1)
                        For Klocal = 1 To Ndim
                            Kv = Kv + 1
                            Td(Kv) = Tf(Lcomp(KS + Klocal))
                        Next
                    Next

                    ' ElemMatrix2 fills only the upper triangle of Ek, so the lower triangle is
                    ' mirrored before the full product Ek·Td is taken.
                    Call ElemMatrix2(IE, K, Td)
                    For I = 2 To Nvar
                        For KP = 1 To I - 1
                            Ek(I, KP) = Ek(KP, I)
                        Next
                    Next

                    ' Fc is the whole element force vector, but only the three rows belonging to
                    ' node IP are used below.
                    For I = 1 To Nvar
                        Fb = 0.0#
                        For KP = 1 To Nvar
                            Fb = Fb + Ek(I, KP) * Td(KP)
                        Next
                        Fc(I) = Fb
                    Next

                    ' Rows Ndim·(JP − 1) + 1 to + 3 carry the node's forces; for example, JP = 4
                    ' gives rows 10, 11 and 12.
                    KP = Ndim * (JP - 1)
                    For I = 1 To Ndim
                        KP = KP + 1
                        Fa(I) = Fa(I) + Fc(KP)
                    Next
                End If
            Next

            Stra = Str$(IP)
            For I = 1 To Ndim
                ' Fload is indexed by Kcomp position, the same way as Lcomp. Directions that are
                ' not constrained are reported as zero.
                Fa(I) = Fa(I) - Fload(Ndim * (Kcomp(IP) - 1) + I)
                If (Jdirect(J, I) = 0) Then Fa(I) = 0.0#
                Stra = Stra & ",  " & Str$(Fa(I))
            Next
            SwK.WriteLine(Stra)
        Next

    End Sub
    Private Sub BMatrix()
        '-----------------------
        '要素節点のＢマトリックス
        '-----------------------
        Dim I, J, K, Ndm As Integer

        If (KindElem = 0) Then Ndm = 20

        ' All of B is cleared because only nine entries per node are set below, and the rest must
        ' stay zero from one Gauss point to the next.
        For I = 1 To Nstress
            For J = 1 To Nvar
                B(I, J) = 0.0#
            Next
        Next
        ' Columns K + 1 to K + 3 belong to the x, y and z displacement of node I. The pattern
        ' gives εx, εy, εz and the engineering shears γxy, γyz, γzx, matching the shear diagonal
        ' of D.
        For I = 1 To Ndm
            K = Ndim * (I - 1)

            B(1, K + 1) = Dx(I)
            B(2, K + 2) = Dy(I)
            B(3, K + 3) = Dz(I)
            B(4, K + 1) = Dy(I)
            B(4, K + 2) = Dx(I)
            B(5, K + 2) = Dz(I)
            B(5, K + 3) = Dy(I)
            B(6, K + 1) = Dz(I)
            B(6, K + 3) = Dx(I)
        Next
    End Sub
    ''' <summary>
    ''' Integrates element IE over 3×3×3 Gauss points in a mode chosen by istage. Negative adds
    ''' thermal equivalent nodal forces into Fload and Tf. Zero accumulates B^T D B into the upper
    ''' triangle of Ek. Positive writes the stresses from Eu, less the thermal stress, into Sgaus.
    ''' ElemMatrix must have set D, NPrefer and the element coordinates first.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal IE As Integer, ByVal istage As Integer)
        '--------------------------
        '各ガウス点での係数マトリックス
        '--------------------------
        Dim i, j, k, l, p, ip, i1, j1, k1 As Integer
        Dim Jm, mm As Integer
        Dim dV, Hxyz, Sbf, sx, sy, sz As Double
        Dim Td() As Double = New Double(3) {}
        Dim Tt() As Double = New Double(3) {}

        Jm = NumMat(IE)
        ip = 0

        ' The Gauss point number ip runs 1 to 27 with x outermost and z innermost. Sgaus, TempG
        ' and Tr rely on this same order.
        For i1 = 1 To Ngaus   'ｘ方向の積分
            sx = PosGaus(i1)
            For j1 = 1 To Ngaus   'ｙ方向の積分
                sy = PosGaus(j1)
                For k1 = 1 To Ngaus   'ｚ方向の積分
                    ip = ip + 1
                    sz = PosGaus(k1)

                    Call ShapeFunc(1, sx, sy, sz)

                    Call JacobElem(IE, istage, ip, dV)

                    ' Volume weight of the point: dV from JacobElem times three one-dimensional
                    ' weights. At the centre point this is dV·0.8889³ ≈ 0.702·dV.
                    Hxyz = dV * WeightG(i1) * WeightG(j1) * WeightG(k1)
                    Call BMatrix()

                    If (istage < 0) Then
                        '------------------
                        '初期応力の計算の場合
                        '------------------
                        If (KindTemp = 0) Then      '絶対温度
                            ' With KindTemp 0 the temperature change is taken at this Gauss point.
                            ' Otherwise Temp and TempInit are read by material number Jm, so one
                            ' change holds for the whole element.
                            Sbf = TempG(ip) - TempIG(ip)
                        Else     '標準下限温度
                            Sbf = Temp(Jm) - TempInit(Jm)
                        End If

                        ' Thermal strain has only normal parts (α·ΔT per direction). Tt is the
                        ' upper-left 3×3 block of D times that strain, weighted by Hxyz.
                        For j = 1 To 3
                            Td(j) = Alpha(Jm, j) * Sbf
                        Next
                        For i = 1 To 3
                            Tt(i) = 0.0#
                            For j = 1 To 3
                                Tt(i) = Tt(i) + D(i, j) * Td(j)
                            Next
                            Tt(i) = Tt(i) * Hxyz
                        Next
                        ' D has no normal-to-shear coupling, so the thermal stress has no shear
                        ' part and B^T reduces to Dx, Dy, Dz times the three normal stresses. The
                        ' force goes into Fload by node component and into Tf by equation number,
                        ' skipping components with NPrefer 0.
                        For i = 1 To 20
                            j = 3 * (Kcomp(NNelem(IE, i)) - 1)
                            Fload(j + 1) = Fload(j + 1) + Dx(i) * Tt(1)
                            Fload(j + 2) = Fload(j + 2) + Dy(i) * Tt(2)
                            Fload(j + 3) = Fload(j + 3) + Dz(i) * Tt(3)
                            j = 3 * (i - 1)

                            p = NPrefer(j + 1)
                            If (p > 0) Then Tf(p) = Tf(p) + Dx(i) * Tt(1)

                            p = NPrefer(j + 2)
                            If (p > 0) Then Tf(p) = Tf(p) + Dy(i) * Tt(2)

                            p = NPrefer(j + 3)
                            If (p > 0) Then Tf(p) = Tf(p) + Dz(i) * Tt(3)
                        Next
                    Else
                        '-------------------------------------------------
                        '系数マトリクスの計算(istage=0)
                        'または、線形力の計算(istage>0)の場合
                        '-------------------------------------------------
                        For l = 1 To Nstress
                            For i = 1 To Nvar
                                Db(l, i) = 0.0#
                                For j = 1 To Nstress
                                    Sbf = D(l, j) * B(j, i)
                                    Db(l, i) = Db(l, i) + Sbf
                                Next
                            Next

                            If (istage > 0) Then
                                Sgaus(ip, l) = 0.0#
                                mm = 0
                                For j = 1 To 20
                                    For k = 1 To Ndim
                                        mm = mm + 1
                                        Sbf = Db(l, mm) * Eu(mm)
                                        Sgaus(ip, l) = Sgaus(ip, l) + Sbf
                                    Next
                                Next
                            End If
                        Next

                        ' Only column ≥ row is summed, since Store and StoreD read just the upper
                        ' triangle. ElemMatrix zeroes that triangle before the first point.
                        If (istage = 0) Then
                            For i = 1 To Nvar
                                For j = i To Nvar
                                    For l = 1 To Nstress
                                        Sbf = B(l, i) * Db(l, j) * Hxyz
                                        Ek(i, j) = Ek(i, j) + Sbf
                                    Next
                                Next
                            Next
                        Else
                            '-------------------------------------------------
                            '線形荷重の計算の場合
                            '-------------------------------------------------
                            If (KindTemp = 0) Then      '絶対温度
                                Sbf = TempG(ip) - TempIG(ip)
                            Else     '標準下限温度
                                Sbf = Temp(Jm) - TempInit(Jm)
                            End If

                            For j = 1 To 3
                                Td(j) = Alpha(Jm, j) * Sbf
                            Next
                            For i = 1 To 3
                                Tt(i) = 0.0#
                                For j = 1 To 3
                                    Tt(i) = Tt(i) + D(i, j) * Td(j)
                                Next
                            Next
                            For i = 1 To 3
                                Sgaus(ip, i) = Sgaus(ip, i) - Tt(i)
                            Next
                        End If
                    End If
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Stiffness-only version of the istage = 0 path of CoeffMatrix: adds weighted B^T D B into the
    ''' upper triangle of Ek with no thermal or stress work. ElemMatrix2 uses it for the reaction
    ''' pass. Here j is the Double volume weight, not a counter.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal IE As Integer)
        '----------------------------
        '各ガウス点での係数マトリックス
        '----------------------------
        Dim i, jp, jp1, Sp As Integer
        Dim i1, j1, k1 As Integer
        Dim j, dV As Double
        Dim sx, sy, sz As Double

        Sp = 0
        For i1 = 1 To Ngaus
            sx = PosGaus(i1)
            For j1 = 1 To Ngaus
                sy = PosGaus(j1)
                For k1 = 1 To Ngaus
                    Sp = Sp + 1
                    sz = PosGaus(k1)

                    Call ShapeFunc(1, sx, sy, sz)

                    Call JacobElem(IE, 0, Sp, dV)

                    j = dV * WeightG(i1) * WeightG(j1) * WeightG(k1)
                    Call BMatrix()

                    For jp = 1 To Nstress
                        For i = 1 To Nvar
                            Db(jp, i) = 0.0#
                            For jp1 = 1 To Nstress
                                Db(jp, i) = Db(jp, i) + D(jp, jp1) * B(jp1, i)
                            Next
                        Next
                    Next
                    For i = 1 To Nvar
                        For jp = i To Nvar
                            For jp1 = 1 To Nstress
                                Ek(i, jp) = Ek(i, jp) + B(jp1, i) * Db(jp1, jp) * j
                            Next
                        Next
                    Next
                Next

            Next
        Next

    End Sub
    ''' <summary>
    ''' Prepares element IE and then integrates it through CoeffMatrix. kb is a material cache held
    ''' by the caller: D is rebuilt only when NumMat(IE) differs from it, and kb is then updated.
    ''' Callers therefore start it at 0 and keep the same variable across elements. kset tells
    ''' split-mode assembly whether the element was integrated.
    ''' </summary>
    Private Sub ElemMatrix(ByVal IE As Integer, ByVal istage As Integer, ByRef kb As Integer, _
                           ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, _
                           ByVal i2 As Integer, ByRef kset As Integer)
        '------------------------------------
        '要素行列の計算
        '------------------------------------
        Dim i, j, iany, kk As Integer
        Dim Nmat, NM, J1 As Integer
        Dim r1 As Double
        Dim rf, rn, rm As Double

        If (KindElem = 0) Then NM = 20

        Nmat = NumMat(IE)
        '----------------------
        '材料が異なる場合
        '----------------------
        If (Nmat <> kb) Then

            For i = 1 To Nstress
                For j = 1 To Nstress
                    D(i, j) = 0.0#
                Next
            Next
            kb = Nmat
            r1 = 1.0# - 2.0# * Rnyu(Nmat, 1) * Rnyu(Nmat, 2) * Rnyu(Nmat, 3)
            rf = (EJoung(Nmat, 2) / EJoung(Nmat, 1)) * Rnyu(Nmat, 1) ^ 2
            rn = (EJoung(Nmat, 3) / EJoung(Nmat, 2)) * Rnyu(Nmat, 2) ^ 2
            rm = (EJoung(Nmat, 1) / EJoung(Nmat, 3)) * Rnyu(Nmat, 3) ^ 2
            r1 = r1 - rf - rn - rm
            rf = EJoung(Nmat, 1) * EJoung(Nmat, 2) * EJoung(Nmat, 3)
            r1 = r1 / rf
            rn = 1.0# / EJoung(Nmat, 3) - Rnyu(Nmat, 2) ^ 2 / EJoung(Nmat, 2)
            D(1, 1) = rn / EJoung(Nmat, 2) / r1  'r11/E2/r1
            rn = 1.0! / EJoung(Nmat, 1) - Rnyu(Nmat, 3) ^ 2 / EJoung(Nmat, 3)
            D(2, 2) = rn / EJoung(Nmat, 3) / r1    'r22./r1
            rn = 1.0! / EJoung(Nmat, 2) - Rnyu(Nmat, 1) ^ 2 / EJoung(Nmat, 1)
            D(3, 3) = rn / EJoung(Nmat, 1) / r1    'r33./r1
            rf = Rnyu(Nmat, 2) * Rnyu(Nmat, 3) / EJoung(Nmat, 2)
            rn = Rnyu(Nmat, 1) / EJoung(Nmat, 1)
            rm = (rf + rn) / EJoung(Nmat, 3) / r1   'r12./r1
            D(1, 2) = rm
            D(2, 1) = rm
            rf = Rnyu(Nmat, 1) * Rnyu(Nmat, 2) / EJoung(Nmat, 1)
            rn = Rnyu(Nmat, 3) / EJoung(Nmat, 3)
            rm = (rf + rn) / EJoung(Nmat, 2) / r1   'r13./r1
            D(1, 3) = rm
            D(3, 1) = rm
            rf = Rnyu(Nmat, 3) * Rnyu(Nmat, 1) / EJoung(Nmat, 3)
            rn = Rnyu(Nmat, 2) / EJoung(Nmat, 2)
            rm = (rf + rn) / EJoung(Nmat, 1) / r1   'r23./r1
            D(2, 3) = rm
            D(3, 2) = rm
            D(4, 4) = Gshear(Nmat, 1)
            D(5, 5) = Gshear(Nmat, 2)
            D(6, 6) = Gshear(Nmat, 3)
        End If

        ' Clears only the upper triangle, which is all that CoeffMatrix accumulates and Store
        ' reads.
        For i = 1 To Nvar
            For j = i To Nvar
                Ek(i, j) = 0.0#
            Next
        Next
        iany = 0

        ' Copies node coordinates (and, with KindTemp 0, nodal temperatures) into the element
        ' arrays. NPrefer gets the equation number of each element degree of freedom in element
        ' order, 0 for removed components. Element node 3 fills NPrefer(7) to NPrefer(9).
        For j = 1 To NM
            i = NNelem(IE, j)
            XE(j) = Xdata(i)
            YE(j) = Ydata(i)
            ZE(j) = Zdata(i)

            If (KindTemp = 0) Then
                TempE(j) = Temp(i)        '絶対温度
                TempIE(j) = TempInit(i)   '標準下限温度
            End If

            kk = Ndim * (Kcomp(i) - 1)
            For J1 = 1 To Ndim
                iany = iany + 1
                kk = kk + 1
                NPrefer(iany) = Lcomp(kk)
            Next
        Next

        ' Only when assembling in split mode: the element is integrated if any of its equation
        ' numbers lies in rows nbase + i1 to nbase + i2 of the current block. Otherwise kset
        ' becomes 0 and the routine returns before integration, with Ek already cleared. Other
        ' stages leave kset as passed.
        If (istage = 0 And NDmatrix > 1) Then
            kset = 1
            rn = 0
            rf = nbase + i1  'ベース指標
            rm = nbase + i2
            For i = 1 To Nvar
                iany = NPrefer(i)
                If ((rf <= iany) And (iany <= rm)) Then
                    rn = 1
                    Exit For
                End If
            Next
            If (rn = 0) Then
                kset = 0
                Exit Sub
            End If
        End If

        If (KindElem = 0) Then
            Call CoeffMatrix(IE, istage)
        End If

    End Sub
    ''' <summary>
    ''' Prepares an element for the reaction pass. It uses the same material cache and Ek clearing
    ''' as ElemMatrix but only copies coordinates, then calls CoeffMatrix2.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal IE As Integer, ByRef kb As Integer, ByVal zbuf() As Single)
        '----------------------------------------
        '要素行列の計算
        '----------------------------------------
        Dim nmat, i1, j1, NM As Integer
        Dim r1 As Double
        Dim rf, rn, rm As Double

        If (KindElem = 0) Then NM = 20

        nmat = NumMat(IE)

        ' Uses the same closed form for D as ElemMatrix. The two copies must change together, or
        ' the reactions would be computed with a different material matrix than the solution.
        If (nmat <> kb) Then       '材料が異なる場合
            For i1 = 1 To Nstress
                For j1 = 1 To Nstress
                    D(i1, j1) = 0.0#
                Next
            Next
            kb = nmat
            r1 = 1.0# - 2.0# * Rnyu(nmat, 1) * Rnyu(nmat, 2) * Rnyu(nmat, 3)
            rf = (EJoung(nmat, 2) / EJoung(nmat, 1)) * Rnyu(nmat, 1) ^ 2
            rn = (EJoung(nmat, 3) / EJoung(nmat, 2)) * Rnyu(nmat, 2) ^ 2
            rm = (EJoung(nmat, 1) / EJoung(nmat, 3)) * Rnyu(nmat, 3) ^ 2
            r1 = r1 - rf - rn - rm
            rf = EJoung(nmat, 1) * EJoung(nmat, 2) * EJoung(nmat, 3)
            r1 = r1 / rf
            rn = 1.0# / EJoung(nmat, 3) - Rnyu(nmat, 2) ^ 2 / EJoung(nmat, 2)
            D(1, 1) = rn / EJoung(nmat, 2) / r1  'r11/E2/r1
            rn = 1.0! / EJoung(nmat, 1) - Rnyu(nmat, 3) ^ 2 / EJoung(nmat, 3)
            D(2, 2) = rn / EJoung(nmat, 3) / r1    'r22./r1
            rn = 1.0! / EJoung(nmat, 2) - Rnyu(nmat, 1) ^ 2 / EJoung(nmat, 1)
            D(3, 3) = rn / EJoung(nmat, 1) / r1    'r33./r1
            rf = Rnyu(nmat, 2) * Rnyu(nmat, 3) / EJoung(nmat, 2)
            rn = Rnyu(nmat, 1) / EJoung(nmat, 1)
            rm = (rf + rn) / EJoung(nmat, 3) / r1   'r12./r1
            D(1, 2) = rm
            D(2, 1) = rm
            rf = Rnyu(nmat, 1) * Rnyu(nmat, 2) / EJoung(nmat, 1)
            rn = Rnyu(nmat, 3) / EJoung(nmat, 3)
            rm = (rf + rn) / EJoung(nmat, 2) / r1   'r13./r1
            D(1, 3) = rm
            D(3, 1) = rm
            rf = Rnyu(nmat, 3) * Rnyu(nmat, 1) / EJoung(nmat, 3)
            rn = Rnyu(nmat, 2) / EJoung(nmat, 2)
            rm = (rf + rn) / EJoung(nmat, 1) / r1   'r23./r1
            D(2, 3) = rm
            D(3, 2) = rm
            D(4, 4) = Gshear(nmat, 1)
            D(5, 5) = Gshear(nmat, 2)
            D(6, 6) = Gshear(nmat, 3)
        End If
        For i1 = 1 To Nvar
            For j1 = i1 To Nvar
                Ek(i1, j1) = 0.0#
            Next
        Next
        For j1 = 1 To NM
            i1 = NNelem(IE, j1)
            XE(j1) = Xdata(i1)
            YE(j1) = Ydata(i1)
            ZE(j1) = Zdata(i1)
        Next
        If (KindElem = 0) Then
            Call CoeffMatrix2(IE)
        End If

    End Sub
    ''' <summary>
    ''' Finds a root of the monic cubic by regula falsi and returns it through xanswer. Each step
    ''' takes the zero of the secant through both ends and replaces the end whose value has the same
    ''' sign as the new value. It stops below the tolerance or after 100 steps. Equal end values
    ''' return xleft at once.
    ''' </summary>
    Private Sub EquaCalc(ByVal cbuf() As Double, ByRef xanswer As Double, _
                         ByVal xleft As Double, ByVal xright As Double)
        '---------------------------
        '三次方程式（x^3+cbuf(2)*x^2+cbuf(1)*x+cbuf(0)=0)（線形探索法 regula-falsi)
        '要素固有値の計算（頂点）
        '---------------------------
        Dim j, kk As Integer
        Dim Ye, Epsilon, Yleft, Yright, deltx As Double

        Ye = EquaValue(cbuf, xanswer)
        ' The tolerance is relative to the polynomial value at the starting guess; for example, a
        ' start value of 50 stops the search once |f| < 5e-5.
        Epsilon = Math.Abs(Ye) * 0.000001  '収束判定値
        kk = 100          '繰り返し上限数

        j = 0
        Do
            Yleft = EquaValue(cbuf, xleft)
            Yright = EquaValue(cbuf, xright)
            deltx = Yright - Yleft
            If (deltx = 0.0#) Then
                xanswer = xleft
                Exit Sub
            End If
            ' Secant zero; for example, xleft = 0 with f = −2 and xright = 1 with f = 2 gives (0·2
            ' − 1·(−2))/4 = 0.5.
            xanswer = (xleft * Yright - xright * Yleft) / deltx
            Ye = EquaValue(cbuf, xanswer)
            If (Ye * Yright > 0.0#) Then
                xright = xanswer
            Else
                xleft = xanswer
            End If
            j = j + 1
        Loop Until ((Math.Abs(Ye) < Epsilon) Or (j = kk))

    End Sub
    ''' <summary>
    ''' Value of x³ + cbuf(2)x² + cbuf(1)x + cbuf(0). StressOut passes the stress invariants, so its
    ''' roots are the principal stresses.
    ''' </summary>
    Private Function EquaValue(ByVal cbuf() As Double, ByVal xb As Double) As Double
        '---------------------------
        '三次方程式（x^3+cbuf(2)*x^2+cbuf(1)*x+cbuf(0)=0)
        '要素固有値の計算
        '---------------------------
        EquaValue = (xb ^ 3) + cbuf(2) * xb * xb + cbuf(1) * xb + cbuf(0)
    End Function
    ''' <summary>
    ''' Spreads each coordinate-located point load over the nodes of the element that contains it.
    ''' ElemFA is asked for the element at (Xa, Ya, Za), and each node's share is Shape(j) after
    ''' that call times the load. The loads are added into Fload for every component and into Tf for
    ''' components that are still unknowns.
    ''' </summary>
    Private Sub FALoadSet()
        '-------------------------
        '座標指定の集中負荷の設定
        '-------------------------
        Dim I, Jelem, j, l, K, K1 As Integer
        Dim Ndm, IP As Integer
        Dim Xa, Ya, Za As Single
        Dim T1, T2, T3 As Single

        ' Rlenmax from AxisCheck sets EpsL at 1e-5 of that length. EpsL, CInc and CRed are set
        ' before any element search.
        Call AxisCheck(1, Nelem, Rlenmax, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        EpsL = Rlenmax * 0.00001

        If (KindElem = 0) Then Ndm = 20

        CInc = 3.0#
        CRed = 0.2

        For I = 1 To NforceA
            Xa = XFA(I)
            Ya = YFA(I)
            Za = ZFA(I)

            Call ElemFA(Jelem, T1, T2, T3, Xa, Ya, Za)
            ' A point outside every element closes the form and skips the remaining loads.
            If (Jelem = 0) Then
                MsgBox("座標位置荷重の座標が構造外にあります！", , "データエラー")
                Me.Close()
                Exit Sub
            End If

            For j = 1 To Ndm
                IP = NNelem(Jelem, j)
                K = Ndim * (Kcomp(IP) - 1)
                For l = 1 To Ndim
                    K1 = K + l
                    ' Added rather than assigned, so this must run after FLoadSet, which assigns.
                    Fload(K1) = Fload(K1) + Shape(j) * ForceA(I, l)
                    If (Lcomp(K1) > 0) Then
                        Tf(Lcomp(K1)) = Tf(Lcomp(K1)) + Shape(j) * ForceA(I, l)
                    End If
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Writes nodal point loads straight into Fload and Tf by assignment. It must therefore run
    ''' before the routines that add loads. If two entries name the same node, the later one
    ''' replaces the earlier. Restrained components get their load only in Fload.
    ''' </summary>
    Private Sub FLoadSet()
        '-------------------
        '節点集中負荷の設定
        '-------------------
        Dim I, J, K As Integer
        Dim IP As Integer

        For I = 1 To Nforce
            IP = KPforce(I)
            K = Ndim * (Kcomp(IP) - 1)
            For J = 1 To Ndim
                K = K + 1
                Fload(K) = Force(I, J)
                If (Lcomp(K) > 0) Then
                    Tf(Lcomp(K)) = Force(I, J)
                End If
            Next
        Next

    End Sub
    Private Sub GLoadSet()
        '-----------------
        '重力荷重の設定
        '-----------------
        Dim I, J, K, KS As Integer
        Dim Li, Lj, Lk, Ptr3 As Integer
        Dim Ndm, NumMaterial As Integer
        Dim Nrev, Nrev2, N0x, N0y As Integer
        Dim Vweight, Vvol, Detj, Vwt, Vf, V0s, Vcent, Cff, Rvx, Rvy As Double
        Dim Rweight, Rad, Ptr1, Ptr2 As Double
        Dim Shapex(20) As Double

        If (KindElem = 0) Then Ndm = 20

        ' Vwt is the square of Dpai·RevPS and is saved here, because Vf is reused as a per-point
        ' weight below. Nrev = 1 is passed to JacobElem only for rotating bodies.
        If (KindRevF > 0) Then            '回転体の場合
            Nrev = 1
            Vf = Dpai * RevPS
            Vwt = Vf * Vf
        End If
        NumMaterial = 0
        ' SpecWeight is looked up again only when the material number changes between consecutive
        ' elements.
        For I = 1 To Nelem
            K = NumMat(I)
            If (K <> NumMaterial) Then
                Rweight = SpecWeight(K)
                NumMaterial = K
            End If
            For Li = 1 To Ndm
                Shapex(Li) = 0.0#
                J = NNelem(I, Li)
                XE(Li) = Xdata(J)
                YE(Li) = Ydata(J)
                ZE(Li) = Zdata(J)
            Next

            V0s = 0.0#
            Vcent = 0.0#
            If (KindElem = 0) Then         '線形要素
                Ptr3 = 0
                For Lk = 1 To Ngaus
                    Ptr2 = PosGaus(Lk)
                    For Lj = 1 To Ngaus
                        Ptr1 = PosGaus(Lj)
                        For Li = 1 To Ngaus
                            Ptr3 = Ptr3 + 1
                            Rad = PosGaus(Li)
                            ' Lk is outermost, so Ptr3 counts points in the same order as
                            ' CoeffMatrix's ip.
                            Call ShapeFunc(1, Ptr2, Ptr1, Rad)
                            Call JacobElem(I, Nrev, Ptr3, Detj)
                            Vweight = Detj * WeightG(Lk) * WeightG(Lj) * WeightG(Li)
                            Vf = Rweight * Vweight
                            ' V0s sums the element weight. Shapex(J) sums weight × N_J² per node,
                            ' and Vcent sums those terms over all nodes.
                            If (KindGrav > 0) Then      '重力荷重の計算
                                V0s = V0s + Vf
                                For J = 1 To 20
                                    Cff = Vf * Shape(J) * Shape(J)
                                    Vcent = Vcent + Cff
                                    Shapex(J) = Shapex(J) + Cff
                                Next
                            End If
                            '回転体の場合
                            If (KindRevF > 0) Then
                                ' Mass is weight divided by AccGrav. The centrifugal force
                                ' m·N_J·ω²·r acts in the two axes perpendicular to the rotation
                                ' axis chosen by KindRevF: 1 uses y and z, 2 uses z and x, 3 uses
                                ' x and y.
                                Vvol = Vf / AccGrav   '回転体の場合
                                Select Case KindRevF
                                    Case 1
                                        N0x = 2
                                        N0y = 3
                                        Rvx = YG(Ptr3)
                                        Rvy = ZG(Ptr3)
                                    Case 2
                                        N0x = 3
                                        N0y = 1
                                        Rvx = ZG(Ptr3)
                                        Rvy = XG(Ptr3)
                                    Case 3
                                        N0x = 1
                                        N0y = 2
                                        Rvx = XG(Ptr3)
                                        Rvy = YG(Ptr3)
                                End Select
                                For J = 1 To 20
                                    Cff = Vvol * Shape(J)
                                    K = NNelem(I, J)
                                    KS = Ndim * (Kcomp(K) - 1)
                                    Nrev2 = KS + N0x
                                    Fload(Nrev2) = Fload(Nrev2) + Cff * Vwt * Rvx
                                    If (Lcomp(Nrev2) > 0) Then
                                        Tf(Lcomp(Nrev2)) = Tf(Lcomp(Nrev2)) + Cff * Vwt * Rvx
                                    End If
                                    Nrev2 = KS + N0y
                                    Fload(Nrev2) = Fload(Nrev2) + Cff * Vwt * Rvy
                                    If (Lcomp(Nrev2) > 0) Then
                                        Tf(Lcomp(Nrev2)) = Tf(Lcomp(Nrev2)) + Cff * Vwt * Rvy
                                    End If
                                Next
                            End If
                        Next
                    Next
                Next
            End If

            ' Scales the N² shares so that the nodes together carry the element weight. Node J
            ' gets V0s·Shapex(J)/ΣShapex, times GravMulti per direction; for example, weight 12
            ' with share 0.5 of a total 3 gives 2. The Vcent ≠ 0 test avoids dividing by zero.
            If (KindGrav > 0 And Vcent <> 0.0#) Then
                Vcent = V0s / Vcent
                For J = 1 To Ndm
                    Cff = Shapex(J) * Vcent
                    K = NNelem(I, J)
                    KS = Ndim * (Kcomp(K) - 1)
                    For Lj = 1 To 3
                        KS = KS + 1
                        Vf = Cff * GravMulti(Lj)
                        Fload(KS) = Fload(KS) + Vf
                        If (Lcomp(KS) > 0) Then
                            Tf(Lcomp(KS)) = Tf(Lcomp(KS)) + Vf
                        End If
                    Next
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies surface pressures over element faces. For each loaded face it finds the face nodes
    ''' and a normal, then integrates over 3×3 Gauss points of the face. Each of the eight face
    ''' nodes receives pressure × shape value × surface weight along the normal, in Fload and in Tf
    ''' where the component is an unknown.
    ''' </summary>
    Private Sub HLoadSet()
        '-----------------------------
        '分布荷重の設定
        '-----------------------------
        Dim I, J, K, L, K1 As Integer
        Dim Ii1, Ii2, Ni, J1, Kd1, Kd2 As Integer
        Dim Ip, Js, J0x, Jcoor, Ndm, Ndm2, Nm2 As Integer
        Dim Detj, Rvxy, Rvz As Double
        Dim Jop(8) As Integer
        Dim Xa(3), Ya(3), Za(3), Rnorm(3) As Single
        Dim Xc, Yc, Zc As Double
        Dim Ptr4(3) As Double

        If (KindElem = 0) Then
            Ndm = 8
            Ndm2 = 20
            Nm2 = 4
        End If
        For I = 1 To Nsurf
            J = KPsurf(I, 1)
            K1 = KPsurf(I, 2)
            If (KindElem = 0) Then
                ' SurfaceCond returns the face code J1, the eight local face node numbers in Jop,
                ' and a local coordinate array Ptr4 whose two in-plane entries are overwritten
                ' below.
                Call SurfaceCond(K1, J1, Jop, Ptr4)
            End If
            For K = 1 To Ndm2
                L = NNelem(J, K)
                XE(K) = Xdata(L)
                YE(K) = Ydata(L)
                ZE(K) = Zdata(L)
            Next
            Xc = 0.0#
            Yc = 0.0#
            Zc = 0.0#
            ' The even face nodes Jop(2), (4), (6) and (8) are averaged into Xa(1). With Jop(2)
            ' and Jop(4) as the other two points, SurfaceVector gives the normal Rnorm.
            For K = 2 To Ndm Step 2
                K1 = Jop(K)
                L = NNelem(J, K1)
                Xc = Xc + Xdata(L)
                Yc = Yc + Ydata(L)
                Zc = Zc + Zdata(L)
                If (K = 2) Then
                    Xa(2) = Xdata(L)
                    Ya(2) = Ydata(L)
                    Za(2) = Zdata(L)
                ElseIf (K = 4) Then
                    Xa(3) = Xdata(L)
                    Ya(3) = Ydata(L)
                    Za(3) = Zdata(L)
                End If
            Next
            Xa(1) = Xc / Nm2
            Ya(1) = Yc / Nm2
            Za(1) = Zc / Nm2
            Call SurfaceVector(Rnorm, Xa, Ya, Za)
            If (KindElem = 0) Then
                ' J1 chooses which local coordinate stays fixed (Ni) and which two run over the
                ' Gauss points. J1 = 1 varies the first two coordinates and keeps the third.
                Select Case J1
                    Case 1
                        Ii1 = 1
                        Ii2 = 2
                        Ni = 3
                    Case 2
                        Ii1 = 1
                        Ii2 = 3
                        Ni = 2
                    Case 3
                        Ii1 = 2
                        Ii2 = 3
                        Ni = 1
                End Select
                Js = 0
                For J0x = 1 To Ngaus
                    Ptr4(Ii1) = PosGaus(J0x)
                    For K = 1 To Ngaus
                        Ptr4(Ii2) = PosGaus(K)
                        Js = Js + 1
                        Call ShapeFunc(1, Ptr4(1), Ptr4(2), Ptr4(3))
                        Call JacobElem2(J, Js, Detj, Jop)
                        Rvxy = 0.0#
                        For Ip = 1 To 3
                            Rvz = RinvJ(Ip, Ni)
                            Rvxy = Rvxy + Rvz * Rvz
                        Next
                        ' Surface weight at this point: length of column Ni of RinvJ times the two
                        ' Gauss weights.
                        Rvxy = Math.Sqrt(Rvxy) * WeightG(J0x) * WeightG(K)
                        For Ip = 1 To 8
                            Kd1 = Jop(Ip)
                            L = Kcomp(NNelem(J, Kd1))
                            ' The force is subtracted along Rnorm, so a positive Pnorm pushes
                            ' against the normal from SurfaceVector.
                            Rvz = Pnorm(I) * Shape(Kd1) * Rvxy
                            Kd2 = Ndim * (L - 1)
                            For Jcoor = 1 To 3
                                Kd2 = Kd2 + 1
                                Fload(Kd2) = Fload(Kd2) - Rvz * Rnorm(Jcoor)
                                If (Lcomp(Kd2) > 0) Then
                                    Tf(Lcomp(Kd2)) = Tf(Lcomp(Kd2)) - Rvz * Rnorm(Jcoor)
                                End If
                            Next
                        Next
                    Next
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Sizes the work arrays, builds the merged and sorted restraint list, numbers the equations
    ''' through Lcomp, sets the Gauss rule, and assembles every load except the thermal one. Neff,
    ''' NBvar, KBfix and VBfix come from here, and MemorySet and the solvers rely on them.
    ''' </summary>
    Private Sub InitialSet1()
        '--------------------
        '   初期設定        -
        '--------------------
        '#### 境界条件の設定 ####
        Dim I, J, K, L, M, Ni, J1, L1, K1 As Integer
        Dim Jp, Lp As Integer
        Dim NbxS As Integer
        Dim Nlist() As Integer
        Dim Jop() As Integer
        Dim Ndm2 As Integer
        Dim Nindex(,) As Integer
        Dim Vindex(,) As Single

        If (KindElem = 0) Then
            ' 60 unknowns per element (20 nodes × 3), and a restrained face has 8 nodes.
            Nvar = 60
            Ndm2 = 8
        End If
        Nstress = 6

        Nall = Ndim * Npoint
        ReDim NPrefer(Nvar)
        ReDim Ek(Nvar, Nvar)
        ReDim B(Nstress, Nvar)
        ReDim D(Nstress, Nstress)
        ReDim Db(Nstress, Nvar)
        ReDim Nw(Npoint)
        ReDim Eu(Nvar)
        ReDim Sgaus(27, Nstress)
        ReDim Spoint(20, Nstress)
        ReDim Tp(Npoint, Nstress)

        ' Counts point restraints plus eight entries per restrained face, before duplicates are
        ' merged.
        NbxS = NboundP      '点拘束の拘束数
        If (NboundS > 0) Then NbxS = NbxS + Ndm2 * NboundS   '総拘束点数
        If (NbxS > 0) Then
            ReDim Nlist(NbxS), Nindex(NbxS, Ndim), Vindex(NbxS, Ndim)
            I = 0
            If (NboundP > 0) Then
                For J = 1 To NboundP
                    I = I + 1
                    Nlist(I) = NrestP(J)
                    For Lp = 1 To Ndim
                        Nindex(I, Lp) = JdirectP(J, Lp)
                        Vindex(I, Lp) = VdirectP(J, Lp)
                    Next
                Next
            End If
            ' SurfaceSet puts the face's node numbers in Jop. Each face node gets the face's
            ' directions and values.
            If (NboundS > 0) Then
                ReDim Jop(8)
                For J = 1 To NboundS
                    K = KBsurf(J, 1)
                    K1 = KBsurf(J, 2)
                    If (KindElem = 0) Then
                        Call SurfaceSet(K, K1, Jop)
                    End If
                    For Jp = 1 To Ndm2
                        I = I + 1
                        Nlist(I) = Jop(Jp)
                        For Lp = 1 To Ndim
                            Nindex(I, Lp) = JdirectS(J, Lp)
                            Vindex(I, Lp) = VdirectS(J, Lp)
                        Next
                    Next
                Next
            End If
            ' Entries for the same node merge into the first one. A direction restrained in the
            ' later copy is taken over if the first copy left it free or holds a smaller value,
            ' and the later copy is marked 0. A node fixed at x = 0 by a point and at x = 0.2 by a
            ' face ends with 0.2.
            For I = 1 To NbxS - 1
                For J = I + 1 To NbxS
                    If (Nlist(I) = Nlist(J)) Then
                        For J1 = 1 To Ndim
                            If (Nindex(J, J1) > 0) Then
                                L1 = 0
                                If (Nindex(I, J1) = 0) Then
                                    L1 = 1
                                Else
                                    If (Vindex(J, J1) > Vindex(I, J1)) Then L1 = 1
                                End If
                                If (L1 > 0) Then
                                    Nindex(I, J1) = 1
                                    Vindex(I, J1) = Vindex(J, J1)
                                End If
                            End If
                        Next
                        Nlist(J) = 0
                    End If
                Next
            Next
            ' Nbound counts the surviving entries. Each pass then moves the smallest remaining
            ' node number into Nrest, giving ascending order.
            Nbound = 0
            For I = 1 To NbxS
                If (Nlist(I) > 0) Then Nbound = Nbound + 1
            Next
            ReDim Nrest(Nbound)
            ReDim Jdirect(Nbound, Ndim), Vdirect(Nbound, Ndim)
            For I = 1 To Nbound
                K = 0
                For J = 1 To NbxS
                    If (Nlist(J) > 0) Then
                        If (K = 0) Then
                            L = J
                            K = 1
                        Else
                            If (Nlist(J) < Nlist(L)) Then
                                L = J
                            End If
                        End If
                    End If
                Next
                Nrest(I) = Nlist(L)
                For Lp = 1 To Ndim
                    Jdirect(I, Lp) = Nindex(L, Lp)
                    Vdirect(I, Lp) = Vindex(L, Lp)
                Next
                Nlist(L) = 0
            Next
        End If                  'NbxS>0
        '#### 変数の設定 ####
        ReDim Nlist(Nbound)
        ' NBvar counts the constrained components. KBfix and VBfix are then filled node by node in
        ' ascending Kcomp order, with x, y, z order within a node.
        NBvar = 0
        For Lp = 1 To Nbound
            Nlist(Lp) = 1
            For I = 1 To Ndim
                If (Jdirect(Lp, I) <> 0) Then NBvar = NBvar + 1
            Next
        Next
        ReDim KBfix(NBvar), VBfix(NBvar)
        M = 0
        For I = 1 To Nbound
            K = 0
            For J = 1 To Nbound
                If (Nlist(J) > 0) Then
                    If (K = 0) Then
                        L = J
                        Ni = Kcomp(Nrest(J))
                        K = 1
                    Else
                        If (Kcomp(Nrest(J)) < Ni) Then
                            L = J
                            Ni = Kcomp(Nrest(J))
                        End If
                    End If
                End If
            Next
            Ni = Ndim * (Ni - 1)
            For Lp = 1 To Ndim
                If (Jdirect(L, Lp) <> 0) Then
                    M = M + 1
                    KBfix(M) = Ni + Lp
                    VBfix(M) = Vdirect(L, Lp)
                End If
            Next
            Nlist(L) = 0
        Next
        ' Every component starts at 1, those prescribed at exactly 0 become 0, and a running count
        ' then numbers the rest. Six components with 2 and 5 fixed at zero give 1, 0, 2, 3, 0, 4
        ' and Neff = 4. Nonzero prescribed values keep their equation and are imposed later.
        ReDim Lcomp(Nall)
        For I = 1 To Nall
            Lcomp(I) = 1
        Next
        K = 0
        For I = 1 To NBvar
            If (VBfix(I) = 0.0#) Then       '境界条件は固定
                K = K + 1
                Lcomp(KBfix(I)) = 0
            End If
        Next
        Neff = Nall - K
        ReDim Tf(Neff), Fload(Nall)

        K = 0
        For I = 1 To Nall
            If (Lcomp(I) > 0) Then
                K = K + 1
                Lcomp(I) = K
            End If
        Next

        '##### ガウス積分点の設定 ####
        PosGaus(3) = 0.7745967
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0.0#
        WeightG(1) = 0.5555556
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889
        '#### 集中荷重の設定 ####
        If (Nforce > 0) Then
            ' Runs first because it assigns rather than adds.
            Call FLoadSet()
        End If
        '#### 座標指定集中荷重の設定 ####
        If (NforceA > 0) Then
            Call FALoadSet()
        End If
        '#### 分布荷重の設定 ####
        If (Nsurf > 0) Then
            Call HLoadSet()
        End If
        '#### 重力荷重＋回転荷重の設定 ####
        If (KindGrav > 0 Or KindRevF > 0) Then
            Call GLoadSet()
        End If

    End Sub
    ''' <summary>
    ''' Adds the thermal equivalent nodal forces by running every element through ElemMatrix with
    ''' istage −1. J carries the material cache from element to element, so D is rebuilt only when
    ''' the material changes. The screen is refreshed once per 100 elements.
    ''' </summary>
    Private Sub InitStrain(ByVal mh As Integer)
        '-----------------------
        ' 初期応力による外力の計算
        '-----------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Stra As String
        Dim Strb As String
        Dim I, J, K, IT As Integer

        Sdraw = PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        Strb = ""
        Stra = "初期応力の荷重計算  "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
        J = 0
        System.Windows.Forms.Application.DoEvents()
        IT = 0
        For I = 1 To Nelem
            K = 0
            Call ElemMatrix(I, -1, J, mh, 0, 0, 0, K)
            ' IT counts to 99, so DoEvents runs on every hundredth element and the count restarts.
            If (IT < 99) Then
                IT = IT + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                IT = 0
            End If
        Next
        Sdraw.Dispose()
    End Sub
    ''' <summary>
    ''' Solves the system in NDmatrix row blocks of NxF equations when the whole band does not fit
    ''' in memory. Each outer pass reassembles and forward-eliminates a truncated system block by
    ''' block, then back-substitutes only its last block, whose unknowns are then final. Later
    ''' passes treat those unknowns as known. Tk holds one block plus mh − 1 overlap rows at a time.
    ''' </summary>
    Private Sub MatrixCalcD(ByVal istage As Integer, ByVal mh As Integer)
        '----------------------
        '要素数の多いＦＥＭの計算
        '----------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Stra As String
        Dim Strb As String
        Dim Kinfo, k, k1, kc, kp, kl1, kl2, knn, kgbn As Integer
        Dim Ibase, I, J, J1, IE, Ncalen As Integer
        Dim kdb, Neff2, k2 As Integer
        Dim NDmax, k3 As Integer
        Dim rstep, rsum As Single
        Dim rTf As Double

        Sdraw = PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        System.Windows.Forms.Application.DoEvents()
        Strb = ""
        rstep = 0.0
        ' Total number of block eliminations over all passes: NDmatrix + (NDmatrix − 1) + … + 1,
        ' so 3 blocks give 6. It is used only for the progress bar.
        rsum = NDmatrix * (NDmatrix + 1) / 2
        ' The first pass solves all Neff equations, and later ones only the first NxF·NDmax. Only
        ' that many Tf entries are restored from Tfbuf, so the tail solved in earlier passes stays
        ' in Tf.
        For NDmax = NDmatrix To 1 Step -1
            If (NDmax = NDmatrix) Then
                k2 = Neff
            Else
                k2 = NxF * NDmax
            End If
            For I = 1 To k2
                Tf(I) = Tfbuf(I)
            Next
            For k3 = 1 To NDmax
                Ibase = NxF * (k3 - 1)
                '初期設定
                If (k3 = 1) Then
                    kgbn = 1
                Else
                    kgbn = mh
                End If
                If (k3 < NDmax) Then
                    kdb = NxF + mh - 1
                Else
                    kdb = k2 - Ibase
                End If
                If (k3 > 1) Then
                    For I = 1 To mh - 1
                        J = NxF + I
                        For J1 = 1 To mh
                            Tk(I, J1) = Tk(J, J1)
                        Next
                    Next
                End If
                For I = kgbn To kdb
                    For J1 = 1 To mh
                        Tk(I, J1) = 0.0#
                    Next
                Next
                ' Neff2 rows are eliminated now. In a block that is not last, the overlap rows are
                ' finished in the next block.
                If (k3 < NDmax) Then
                    Neff2 = NxF
                Else
                    Neff2 = kdb
                End If
                ' kp to kl1 are the global rows assembled in this window. kl2 is the furthest
                ' column their band reaches, clipped at k2.
                kp = Ibase + kgbn
                kl1 = Ibase + kdb
                kl2 = kl1 + mh - 1
                If (kl2 > k2) Then kl2 = k2
                '#### マトリクスの計算 ####
                System.Windows.Forms.Application.DoEvents()
                Ncalen = 0
                knn = 0
                ' Every element is visited again for each block; ElemMatrix skips integration when
                ' none of its equations lies in the window. knn serves as the material cache and
                ' restarts at 0 for each block.
                For IE = 1 To Nelem
                    Stra = "要素" & Str$(IE) & "   "
                    Call TimCal(1, Strb)
                    Stra = Stra & Strb
                    Sdraw.Clear(Color.White)
                    Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
                    Call ElemMatrix(IE, istage, knn, mh, Ibase, kgbn, kdb, Kinfo)
                    If (Kinfo > 0) Then
                        Call StoreD(mh, Ibase, kgbn, kdb)
                    End If
                    If (Ncalen < 99) Then
                        Ncalen = Ncalen + 1
                    Else
                        System.Windows.Forms.Application.DoEvents()
                        Ncalen = 0
                    End If
                Next
                If (Nspring > 0) Then
                    Call SpringSetD(mh, Ibase, kgbn, kdb)
                End If
                ' Equations prescribed at nonzero values inside the window are imposed;
                ' zero-valued ones have k = 0 and never match. Rows above k move their column-k
                ' term to the right side and zero it. Row k is saved to VBmat and made an identity
                ' row. Rows below use the saved row, since K(J, k) = K(k, J).
                For I = 1 To NBvar
                    k = Lcomp(KBfix(I))
                    If ((kp <= k) And (k <= kl1)) Then
                        rTf = VBfix(I)
                        For J = Ibase + 1 To kl2
                            knn = J - Ibase
                            If (J < k) Then
                                J1 = k - J + 1
                                If (J1 <= mh) Then
                                    Tf(J) = Tf(J) - Tk(knn, J1) * rTf
                                    Tk(knn, J1) = 0.0#
                                End If
                            ElseIf (J = k) Then
                                For J1 = 1 To mh
                                    VBmat(I, J1) = Tk(knn, J1)
                                    If (J1 = 1) Then
                                        Tk(knn, J1) = 1.0#
                                    Else
                                        Tk(knn, J1) = 0.0#
                                    End If
                                Next
                                Tf(J) = rTf
                            Else
                                J1 = J - k + 1
                                If (J1 <= mh) Then
                                    Tf(J) = Tf(J) - VBmat(I, J1) * rTf
                                End If
                            End If
                        Next
                    End If
                Next

                ' In the last block of a shortened pass, rows within mh − 1 of the end still
                ' couple to unknowns beyond k2, which earlier passes have already solved. Those
                ' terms move to the right side and are zeroed, so Solver2D does not count them
                ' twice.
                If (NDmax < NDmatrix And k3 = NDmax) Then
                    For J = Neff2 - mh + 2 To Neff2
                        For J1 = Neff2 - J + 2 To mh
                            knn = Ibase + J
                            k = knn + J1 - 1
                            Tf(knn) = Tf(knn) - Tk(J, J1) * Tf(k)
                            Tk(J, J1) = 0.0#
                        Next
                    Next
                End If
                '#### ソルバー処理（前進消去）  ####
                k1 = Ibase + 1
                kc = Ibase + Neff2
                If (k3 < NDmax) Then
                    kl2 = Neff2 + mh - 1
                Else
                    kl2 = Neff2
                End If
                ' Forward elimination of global rows k1 to kc inside the current Tk window.
                Call Solver1D(mh, k1, kc, kl2)
                System.Windows.Forms.Application.DoEvents()
                rstep = rstep + 1
                ' Block eliminations fill the first 80 percent of the bar.
                ProgressBar1.Value = 80 * rstep / rsum
            Next
            '#### ソルバー処理（後退代入）  ####
            Ibase = NxF * (NDmax - 1)
            k1 = Ibase + 1
            kc = k2
            Call Solver2D(mh, k1, kc)
            System.Windows.Forms.Application.DoEvents()
        Next
        Sdraw.Dispose()
    End Sub
    ''' <summary>
    ''' Chooses between one band matrix and a split solve, and allocates Tk and the split-mode
    ''' buffers. The whole-band estimate is 8 bytes per Double × Neff × mb, plus 5 percent. If even
    ''' a minimal window of (mb + 10) × (mb + 100) Doubles does not fit, the program ends. Otherwise
    ''' the block count comes from how many rows fit next to the overlap.
    ''' </summary>
    Private Sub MemorySet(ByVal mb As Integer)
        '-------------------------------
        '計算メモリーが溢れる場合の処理
        '-------------------------------
        Dim rt, rk, rm As Single
        Dim Mflag, Nclimit As Integer

        rt = 1000.0! * FreeMemoryGet()   '残り空きメモリー
        rm = 8.0# * Neff * mb * (1 + 0.05)              '必要メモリーに0.05の余裕を見る
        If (rm < rt) Then
            NDmatrix = 1  '行列分割なし
        Else
            rm = 8.0# * (mb + 10) * (mb + 100)
            If (rm > rt) Then
                '配列変数のメモリーが足りない場合 ＝＞ 処理中止
                rk = rm / 100000000.0
                rm = (Int(rk) + 1) / 10  'ＧＢ単位
                MsgBox("バンド幅が大き過ぎるため、配列変数のメモリーが足りません！" & Chr(13) & Chr(10) _
                    & "バンドマトリックス法で必要な空きメモリー容量は約" _
                    & Str(rm) & "ＧＢです。", , "メモリー不足")
                End
            End If
            '行列分割を行う 
            rk = rt / 8.0! / (mb + 10) - mb
            NDmatrix = CInt(Neff / rk + 1)
        End If
        If (NDmatrix = 1) Then  '行列分割なし
            ReDim Tk(Neff, mb)
        Else                              '行列分割あり
            ReDim Tfbuf(Neff), VBmat(NBvar, mb)
            Nclimit = 0         'エラーフラグ
            ' NxF is Neff/NDmatrix rounded up. The last block must still hold at least mb rows;
            ' Neff = 1000 with 3 blocks gives NxF = 334 and a last block of 332.
            NxF = Int(Neff / NDmatrix)
            If (Neff Mod NDmatrix > 0) Then NxF = NxF + 1
            If ((Neff - NxF * (NDmatrix - 1)) < mb) Then
                Nclimit = 1
            End If
            If (Nclimit = 0) Then
                Try
                    ' Window of NxF rows plus mb − 1 overlap rows. A failed allocation is caught,
                    ' reported, and closes the form.
                    ReDim Tk(NxF + mb - 1, mb)
                Catch
                    MsgBox("ＦＥＭ行列の分割メモリーがオーバーしました！" & Chr(13) & Chr(10) &
                           "自動分割の分割数" & LTrim(Str$(NDmatrix)) & "では不足です。", , "メモリーエラー")
                    Me.Close()
                End Try
            Else
                Mflag = Int(Neff / (mb + 1))
                MsgBox("ＦＥＭ行列分割数が大きすぎます！" & Chr(13) & Chr(10) _
                     & "自動分割の分割数" & LTrim(Str$(NDmatrix)) & "を" & Str$(Mflag) & "以下にできません。", , "計算条件エラー")
                Me.Close()
            End If
        End If

    End Sub
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        '-------------------------
        '   計算必要時間の表示    -
        '--------------------------
        Dim Sdraw As Graphics
        Dim Dtim As String
        Dim Stra As String
        Dim rtim As Single

        Sdraw = Me.PictureBox1.CreateGraphics
        Dtim = ""
        If (b1 < 0) Then b1 = b1 + 86400.0     '午前０時超えのため
        rtim = b1 * rmesh / crate
        Call TimConv(Dtim, rtim)
        Stra = "残り " & Dtim
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, New System.Drawing.Font("ＭＳ ゴシック", 9), Brushes.Black, 1, 1)
        Sdraw.Dispose()
    End Sub
    Private Sub ResFile1U()
        '--------------------------------
        '　結果ファイル書き込み（初期設定）
        '-------------------------------
        Dim Cstring As String

        SwK = New System.IO.StreamWriter(Fy)
        SwK.WriteLine("＜＜異方性3D熱応力解析の計算結果＞＞")
        SwK.WriteLine(Title)
        Cstring = "［入力データファイル］," & Fm
        SwK.WriteLine(Cstring)
        SwK.WriteLine("-----------------------------------------------")

    End Sub
    Private Sub ResFile2(ByVal mb As Integer)
        '--------------------------------
        '　結果ファイル書き込み2（追記）
        '-------------------------------
        Dim Stra As String
        Dim Ma, Mp As Integer

        If (NDmatrix > 1) Then
            Stra = "ＦＥＭ行列分割数," & Str$(NDmatrix)
            SwK.WriteLine(Stra)
        End If
        SwK.WriteLine("-----------------------------------------------")
        SwK.WriteLine("＊＊＊ 計算結果（バンドマトリックス法） ＊＊＊")
        Stra = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        SwK.WriteLine(Stra)
        If (NDmatrix = 1) Then
            Ma = Neff
        Else
            Ma = NxF + mb - 1
        End If
        ' Mp counts the elements of Tk as allocated, including the zero-index row and column,
        ' since ReDim bounds are upper bounds.
        Mp = (Ma + 1) * (mb + 1)
        Stra = "   " & Str$(Neff) & ",   " & Str$(mb) & ",   " & Str$(Mp)
        SwK.WriteLine(Stra)
        SwK.WriteLine("-----------------------------------------------")
    End Sub
    Private Sub ResFile3()
        '-------------------------
        '　結果ファイル書き込み3
        '-------------------------
        Dim Stra As String
        Dim I, J, k As Integer
        Dim r(3) As Single

        SwK.WriteLine("＊＊ 変位の出力 ＊＊")
        SwK.WriteLine("＜節点番号、δX、δY、δZ＞")
        ' Output is in original node order, with each node's components found through its Kcomp
        ' position. Magnitudes are compared, but the signed value is kept in DispMax.
        For I = 1 To Npoint
            J = Ndim * (Kcomp(I) - 1)
            For k = 1 To 3
                r(k) = Tf(Lcomp(J + k))
                If (Math.Abs(r(k)) > Math.Abs(DispMax(k))) Then
                    DispMax(k) = r(k)
                    KDispMax(k) = I
                End If
            Next
            Stra = Str$(I) & ",  " & Str$(r(1)) & ",  " & Str$(r(2))
            Stra = Stra & ",  " & Str$(r(3))
            SwK.WriteLine(Stra)
        Next
    End Sub
    Private Sub ResFile4()
        '-------------------------
        '　結果ファイル書き込み4
        '-------------------------
        Dim Stra, Strb As String
        Dim k As Integer

        Strb = "-------------------------------------------------------"
        Stra = "注）σmax、σminは正負込みの最大、最小。その他は絶対値の最大。"
        SwK.WriteLine(Strb)
        SwK.WriteLine("＜最大値データ＞")
        SwK.WriteLine(Stra)
        ' Only the heading and the stress rows are added to CalcRes, the summary shown in the
        ' final message box. The displacement maxima go only to the file.
        CalcRes = "＜最大値データ＞" & Cr & Stra
        Stra = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(Stra)
        CalcRes = CalcRes & Cr & Stra
        For k = 1 To 3
            Select Case k
                Case 1
                    Stra = "δX"
                Case 2
                    Stra = "δY"
                Case 3
                    Stra = "δZ"
            End Select
            Stra = Stra & ",  "
            ' Pads each label to column 10 and the value to column 30 so that the columns line up
            ' in the file.
            Stra = Stra & Space(10 - Len(Stra)) & Str$(DispMax(k)) & ",  "
            Stra = Stra & Space(30 - Len(Stra)) & Str$(KDispMax(k))
            SwK.WriteLine(Stra)
        Next
        For k = 1 To 10
            Select Case k
                Case 1
                    Stra = "σx"
                Case 2
                    Stra = "σy"
                Case 3
                    Stra = "σz"
                Case 4
                    Stra = "τxy"
                Case 5
                    Stra = "τyz"
                Case 6
                    Stra = "τzx"
                Case 7
                    Stra = "σmax"
                Case 8
                    Stra = "σmin"
                Case 9
                    Stra = "τmax"
                Case 10
                    Stra = "σmises"
            End Select
            Stra = Stra & ",  "
            Stra = Stra & Space(10 - Len(Stra)) & Str$(StMax(k)) & ",  "
            Stra = Stra & Space(30 - Len(Stra)) & Str$(KStMax(k))
            SwK.WriteLine(Stra)
            CalcRes = CalcRes & Cr & Stra
        Next

    End Sub
    ''' <summary>
    ''' Imposes a prescribed value ub on equation k in the full band matrix. Column k in rows above
    ''' (band entries Tk(I, k − I + 1)) and row k to the right are moved to the right side and
    ''' zeroed. Each right-side update reads an entry before it is zeroed. Row k becomes 1 on the
    ''' diagonal with ub on the right, so it must run after all assembly.
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        '-----------------------
        '強制変位の条件設定
        '-----------------------
        Dim I, I1, NK1, J As Integer

        If (k > 1) Then
            ' Only rows within the half-bandwidth above k can hold column k; for k = 3 and mb = 5,
            ' I1 is clamped from −1 to 1.
            I1 = k - mb + 1
            If (I1 < 1) Then I1 = 1
            For I = I1 To k - 1
                J = k - I + 1
                If (ub <> 0.0#) Then
                    Tf(I) = Tf(I) - Tk(I, J) * ub
                End If
                Tk(I, J) = 0.0#
            Next
        End If
        If (k < Neff) Then
            NK1 = mb
            If (k + mb - 1 > Neff) Then NK1 = Neff - k + 1
            For J = 2 To NK1
                If (ub <> 0.0#) Then
                    I = k + J - 1
                    Tf(I) = Tf(I) - Tk(k, J) * ub
                End If
                Tk(k, J) = 0.0#
            Next
        End If
        Tk(k, 1) = 1.0#
        Tf(k) = ub
    End Sub
    ''' <summary>
    ''' Forward elimination on the full band matrix without pivoting. For pivot row K, row K1 = K +
    ''' JP − 1 loses Tk(K, JP) times the normalized pivot row, stored at column k1p − JP + 1. For K
    ''' = 5 and JP = 3, Ua(4), which is global column 8, updates Tk(7, 2). Row Neff is not processed
    ''' here, so the caller divides it.
    ''' </summary>
    Private Sub Solver1(ByVal mb As Integer)
        '-------------------------------
        '   連立1次方程式の解法(ガウス法) -
        '前進消去項：上三角行列化      　　-
        '--------------------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim I, K, K1, k1p, JP, KP As Integer
        Dim Fw, Fw3, Fw4, pw, Pws, Pst, Iten As Single
        Dim Ic, Dtim As Integer
        Dim Tkp As Double
        Dim Time1, Time2 As DateTime

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        Strb = ""
        Fw = 0.8
        ' The status line updates every tenth of the rows. Each update lowers Fw by 0.06, so the
        ' bar moves from 20 by steps of 6 and reaches 80 after ten updates.
        Fw3 = (Neff / 10.0) - 0.001
        Iten = Fw3
        Dtim = 0
        Time1 = Now
        Pst = TimeLap(Timst, Time1)
        System.Windows.Forms.Application.DoEvents()
        Ic = 0
        For K = 1 To Neff - 1
            KP = mb
            If (K + mb - 1 > Neff) Then KP = Neff - K + 1
            Tkp = Tk(K, 1)
            For k1p = 2 To KP
                Ua(k1p) = Tk(K, k1p) / Tkp
            Next
            Tf(K) = Tf(K) / Tkp
            For JP = 2 To KP
                Tkp = Tk(K, JP)
                If (Tkp <> 0.0#) Then
                    K1 = JP + K - 1
                    For k1p = JP To KP
                        If (Ua(k1p) <> 0.0#) Then
                            I = k1p - JP + 1
                            Tk(K1, I) = Tk(K1, I) - (Tkp * Ua(k1p))
                        End If
                    Next
                    Tf(K1) = Tf(K1) - (Tkp * Tf(K))
                End If
            Next
            Iten = Iten - 1
            If (Iten <= 0) Then
                Stra = "ｿﾙﾊﾞｰ1  k=" & Str$(K) & "  "
                Call TimCal(1, Strb)
                Stra = Stra & Strb
                Sdraw.Clear(Color.White)
                Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)

                Fw = Fw - 0.06
                Fw4 = 1.0! - Fw
                pw = Fw * Fw1 + Fw4 * Fw2
                ProgressBar1.Value = 100 * pw / Fw2
                ' From the second to the ninth update, ReqTime estimates the remaining time from
                ' the elapsed time and the share already done.
                If ((Dtim > 0) And (Dtim < 9)) Then
                    Time2 = Now
                    Pws = TimeLap(Timst, Time2)
                    Pws = Pws - Pst
                    Call ReqTime(Fw4 - 0.23, Fw, Pws)
                End If
                Dtim = Dtim + 1

                Iten = Fw3
            End If

            If (Ic < 999) Then
                Ic = Ic + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                Ic = 0
            End If
        Next
        Sdraw.Dispose()
    End Sub
    ''' <summary>
    ''' Forward elimination of the current split-mode window with the same row update as Solver1.
    ''' Local row K is global row K + k1 − 1 in Tf. Every row of the window is divided by its pivot
    ''' here, so no separate step for the last row is needed.
    ''' </summary>
    Private Sub Solver1D(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer, ByVal nn As Integer)
        '-------------------------------------
        '   連立1次方程式の解法(ガウス法) -
        '      前進消去項：　　　         -
        '------------------------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim K, k1p, JP, Ic, kinfo, kb, kx As Integer
        Dim Fw3, Iten As Single
        Dim Tkp As Double

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        Strb = ""

        Stra = "ｿﾙﾊﾞｰ1D 計算中   "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
        Fw3 = (k2 - k1 + 1) / 10.0 - 0.001
        Iten = Fw3
        System.Windows.Forms.Application.DoEvents()
        Ic = 0
        For K = 1 To k2 - k1 + 1
            kx = mh
            If (K + mh - 1 > Neff) Then kx = Neff - K + 1
            Tkp = Tk(K, 1)
            For k1p = 2 To kx
                Ua(k1p) = Tk(K, k1p) / Tkp
            Next
            Tf(K + k1 - 1) = Tf(K + k1 - 1) / Tkp
            For JP = 2 To kx
                Tkp = Tk(K, JP)
                If (Tkp <> 0.0#) Then
                    kb = JP + K - 1
                    For k1p = JP To kx
                        If (Ua(k1p) <> 0.0#) Then
                            kinfo = k1p - JP + 1
                            Tk(kb, kinfo) = Tk(kb, kinfo) - (Tkp * Ua(k1p))
                        End If
                    Next
                    Tf(kb + k1 - 1) = Tf(kb + k1 - 1) - (Tkp * Tf(K + k1 - 1))
                End If
            Next
            Iten = Iten - 1
            If (Iten <= 0) Then
                Stra = "ｿﾙﾊﾞｰ1D  k=" & Str$(K) & "  "
                Call TimCal(1, Strb)
                Stra = Stra & Strb
                Sdraw.Clear(Color.White)
                Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
                Iten = Fw3
            End If
            If (Ic < 999) Then
                Ic = Ic + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                Ic = 0
            End If
        Next
        Sdraw.Dispose()
    End Sub
    ''' <summary>
    ''' Back substitution from row Neff − 1 upward; the caller has already finished row Neff. Tf
    ''' already holds each right side divided by its pivot, but the Tk rows were not normalized, so
    ''' the sum of known terms is divided by Tk(I, 1).
    ''' </summary>
    Private Sub Solver2(ByVal mb As Integer)
        '-------------------------------
        '   連立1次方程式の解法(ガウス法) -
        '　　後退代入項　　            　　   -
        '--------------------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim I, J, JP, Jz As Integer
        Dim Pjz As Double

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        Strb = ""
        Stra = "ｿﾙﾊﾞｰ2 計算中   "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
        For I = Neff - 1 To 1 Step -1
            Pjz = 0.0#
            JP = mb
            If (I + mb - 1 > Neff) Then JP = Neff - I + 1
            For J = 2 To JP
                Jz = J + I - 1
                Pjz = Pjz + Tk(I, J) * Tf(Jz)
            Next
            Tf(I) = Tf(I) - Pjz / Tk(I, 1)
        Next
        Sdraw.Dispose()
    End Sub
    Private Sub Solver2D(ByVal mh As Integer, ByVal k1 As Integer, ByVal k2 As Integer)
        '-------------------------------
        '   連立1次方程式の解法(ガウス法) -
        '　　後退代入項　　            　　   -
        '--------------------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim I, J, JP, kz, Jz As Integer
        Dim Pjz As Double

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        Strb = ""
        Stra = "ｿﾙﾊﾞｰ2D 計算中   "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)

        For I = k2 To k1 Step -1
            kz = I - k1 + 1
            Pjz = 0.0#
            JP = mh
            If (I + mh - 1 > Neff) Then JP = Neff - I + 1
            For J = 2 To JP
                Jz = J + I - 1
                Pjz = Pjz + Tk(kz, J) * Tf(Jz)
            Next
            Tf(I) = Tf(I) - Pjz / Tk(kz, 1)
        Next
        Sdraw.Dispose()

    End Sub
    ''' <summary>
    ''' Adds springs to the full band matrix. A one-node spring subtracts Cspring from the diagonal
    ''' and adds Fspring to the right side. A two-node spring works along the direction VM from
    ''' CosCalc2: it subtracts c·VMi·VMj within each node's block and adds the coupling terms only
    ''' from the lower-numbered node's rows, so each band entry is written once. The end forces are
    ''' equal and opposite.
    ''' </summary>
    Private Sub SpringSet()
        '-------------------------
        '   インピーダンス処理    -
        '-------------------------
        Dim I, J, K, k1, J1, J2, J0, Jx, tn, nm1, n1J, m2, n2 As Integer
        Dim Rw As Single
        Dim U(3), V(3), VM(3), Fv(3), Vf(3) As Single

        For I = 1 To Nspring
            If (KPspring(I, 2) = 0) Then   '節点に作用する場合
                K = Ndim * (Kcomp(KPspring(I, 1)) - 1)
                For k1 = 1 To 3
                    K = K + 1
                    tn = Lcomp(K)
                    If (tn > 0) Then
                        Tk(tn, 1) = Tk(tn, 1) - Cspring(I, k1)
                        Tf(tn) = Tf(tn) + Fspring(I, k1)
                    End If
                Next
            Else       '節点間に作用する場合
                nm1 = KPspring(I, 1)
                n1J = KPspring(I, 2)
                U(1) = Xdata(nm1)
                U(2) = Ydata(nm1)
                U(3) = Zdata(nm1)
                V(1) = Xdata(n1J)
                V(2) = Ydata(n1J)
                V(3) = Zdata(n1J)
                Call CosCalc2(U, V, VM)
                For J = 1 To 3
                    Fv(J) = Cspring(I, 1) * VM(J)
                    Vf(J) = Fspring(I, 1) * VM(J)
                Next
                m2 = Ndim * (Kcomp(nm1) - 1)
                n2 = Ndim * (Kcomp(n1J) - 1)
                For J = 1 To 2
                    If (J = 1) Then
                        K = m2
                        Rw = 1.0#
                    Else
                        K = n2
                        Rw = -1.0#
                    End If
                    For J1 = 1 To 3
                        K = K + 1
                        tn = Lcomp(K)
                        If (tn > 0) Then
                            Tk(tn, 1) = Tk(tn, 1) - Fv(J1) * VM(J1)
                            Tf(tn) = Tf(tn) + Rw * Vf(J1)

                            ' Only j > i is written within a node's block, because band storage
                            ' keeps the upper triangle only.
                            If (J1 < 3) Then
                                For J2 = J1 + 1 To 3
                                    Jx = K + J2 - J1
                                    J0 = Lcomp(Jx)
                                    If (J0 > 0) Then
                                        Tk(tn, J0 - tn + 1) = Tk(tn, J0 - tn + 1) - (Fv(J1) * VM(J2))
                                    End If
                                Next
                            End If
                            If (J = 1 And m2 < n2) Then
                                For J2 = 1 To 3
                                    J0 = n2 + J2
                                    J0 = Lcomp(J0)
                                    If (J0 > 0) Then
                                        Tk(tn, J0 - tn + 1) = Tk(tn, J0 - tn + 1) + (Fv(J1) * VM(J2))
                                    End If
                                Next
                            ElseIf (J = 2 And n2 < m2) Then
                                For J2 = 1 To 3
                                    J0 = m2 + J2
                                    J0 = Lcomp(J0)
                                    If (J0 > 0) Then
                                        Tk(tn, J0 - tn + 1) = Tk(tn, J0 - tn + 1) + (Fv(J1) * VM(J2))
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
    ''' Split-mode spring handling for one-node springs only: the change is applied where the
    ''' equation lies inside the current window, at local row tn − nbase. A spring between two nodes
    ''' ends the program with a message.
    ''' </summary>
    Private Sub SpringSetD(ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, ByVal i2 As Integer)
        '---------------------------
        '   インピーダンス処理    -
        '（行列分割）
        '---------------------------
        Dim I, k, k1, tn, kl As Integer
        Dim rb As Integer

        rb = nbase + i1  'ベース指標
        kl = nbase + i2
        For I = 1 To Nspring
            If (KPspring(I, 2) = 0) Then   '節点に作用する場合
                k = Ndim * (Kcomp(KPspring(I, 1)) - 1)
                For k1 = 1 To 3
                    k = k + 1
                    tn = Lcomp(k)
                    If ((rb <= tn) And (tn <= kl)) Then
                        Tk(tn - nbase, 1) = Tk(tn - nbase, 1) - Cspring(I, k1)
                        Tf(tn) = Tf(tn) + Fspring(I, k1)
                    End If
                Next
            Else       '節点間に作用する場合
                MsgBox("バンドマトリックス法の分割計算は、節点間バネに対応していません！", , "計算中止")
                End
            End If
        Next

    End Sub
    ''' <summary>
    ''' Scatters the upper triangle of Ek into band storage. Each pair of equation numbers goes to
    ''' the row of the smaller one at column |k − kp| + 1, so k = 12 and kp = 9 go to Tk(9, 4).
    ''' Removed components are skipped. Every element difference must fit within the half-bandwidth.
    ''' </summary>
    Private Sub Store()
        '---------------------
        '要素行列の全体行列への格納
        '--------------------
        Dim I, J, k, kp, C_1 As Integer

        For I = 1 To Nvar
            k = NPrefer(I)
            If (k > 0) Then
                For J = I To Nvar
                    kp = NPrefer(J)
                    If (kp > 0) Then
                        If (k > kp) Then
                            C_1 = k - kp + 1
                            Tk(kp, C_1) = Tk(kp, C_1) + Ek(I, J)
                        Else
                            C_1 = kp - k + 1
                            Tk(k, C_1) = Tk(k, C_1) + Ek(I, J)
                        End If
                    End If
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Split-mode version of Store: an entry is kept only when the smaller of its two equation
    ''' numbers lies in the current window, and it is written at that row minus nbase.
    ''' </summary>
    Private Sub StoreD(ByVal mh As Integer, ByVal nbase As Integer, ByVal i1 As Integer, ByVal i2 As Integer)
        '---------------------
        '要素行列の全体行列への格納
        '（行列分割の場合）
        '--------------------
        Dim I, J, k, kp, kl, tn, C_1 As Integer
        Dim rbase As Integer

        rbase = nbase + i1  'ベース指標
        kp = nbase + i2
        For I = 1 To Nvar
            k = NPrefer(I)
            If (k > 0) Then
                For J = I To Nvar
                    tn = NPrefer(J)
                    If (tn > 0) Then
                        If (k > tn) Then     '下半部の場合
                            If ((rbase <= tn) And (tn <= kp)) Then 'base条件追加
                                C_1 = tn - nbase  '列インデックス
                                kl = k - tn + 1   '行インデックス
                                Tk(C_1, kl) = Tk(C_1, kl) + Ek(I, J)
                            End If
                        Else                         '上半部の場合
                            If ((rbase <= k) And (k <= kp)) Then  'base条件追加
                                C_1 = k - nbase   '列インデックス
                                kl = tn - k + 1  '行インデックス
                                Tk(C_1, kl) = Tk(C_1, kl) + Ek(I, J)
                            End If
                        End If
                    End If
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Writes nodal stresses one material at a time. Each element of the material gets its Gauss
    ''' point stresses in stress mode; Tr extrapolates them to the 20 nodes, they are summed per
    ''' node, and the average is written through StressOut. A node shared by two materials appears
    ''' in both tables with each material's own average.
    ''' </summary>
    Private Sub StressCalc(ByVal mh As Integer)
        '---------------------
        '   応力計算
        '---------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim I, J, K, Ibase, IT, KC As Integer
        Dim NsG, Nm, nshape, MC, NC, IP, init As Integer
        Dim sigx, sigy, sigz, txy, tyz, tzx As Double
        Dim Vc As Double

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)

        Strb = ""
        Stra = "応力 計算中   "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)

        If (KindElem = 0) Then
            NsG = 27
            nshape = 20
            Call TrSet(Tr)
        End If

        Ibase = 1
        init = 0
        For Nm = 1 To Nmat
            ' The material cache restarts for each material, so D is rebuilt for the first
            ' element.
            K = 0
            If (Nmat > 1) Then
                SwK.WriteLine("----------------------------------------------")
                Stra = "材料番号," & Str$(Nm)
                SwK.WriteLine(Stra)
            End If
            For J = 1 To Npoint
                Nw(J) = 0
                For NC = 1 To Nstress
                    Tp(J, NC) = 0.0#
                Next
            Next
            System.Windows.Forms.Application.DoEvents()
            IT = 0
            For IP = 1 To Nelem

                If (NumMat(IP) = Nm) Then              '材料番号の対象
                    KC = 0
                    For I = 1 To nshape
                        J = NNelem(IP, I)
                        MC = Ndim * (Kcomp(J) - 1)
                        '*****　要素片集の節点変位データの取り出し　******
                        For NC = 1 To Ndim
                            KC = KC + 1
                            MC = MC + 1
                            ' Restrained components with Lcomp 0 read slot 0 of Tf.
                            Eu(KC) = Tf(Lcomp(MC))
                        Next
                    Next
                    '&&&&&  要素の応力マトリクスの設定 &&&&&
                    KC = 0
                    ' Ibase = 1 selects the stress mode of CoeffMatrix, which fills Sgaus from Eu.
                    Call ElemMatrix(IP, Ibase, K, mh, 0, 0, 0, KC)
                    For I = 1 To nshape
                        For NC = 1 To Nstress
                            Spoint(I, NC) = 0.0#
                        Next
                        For MC = 1 To NsG
                            Vc = Tr(I, MC)
                            For NC = 1 To Nstress
                                Spoint(I, NC) = Spoint(I, NC) + Vc * Sgaus(MC, NC)
                            Next
                        Next
                    Next
                    For I = 1 To nshape
                        J = Kcomp(NNelem(IP, I))
                        Nw(J) = Nw(J) + 1
                        For NC = 1 To Nstress
                            Tp(J, NC) = Tp(J, NC) + Spoint(I, NC)
                        Next
                    Next
                End If
                If (IT < 99) Then
                    IT = IT + 1
                Else
                    System.Windows.Forms.Application.DoEvents()
                    IT = 0
                End If
            Next
            '## 応力出力 ##
            Stra = "＜節点番号、σx、σy、σz、τxy、τyz、τzx、"
            Stra = Stra & "σmax、σmin、τmax、σmises＞"
            SwK.WriteLine("-----------------------------------------------")
            SwK.WriteLine("＊＊ 節点応力の出力 ＊＊")
            SwK.WriteLine(Stra)
            System.Windows.Forms.Application.DoEvents()
            IT = 0
            For J = 1 To Npoint
                K = Kcomp(J)
                ' Nodes with no element of this material are skipped. init is kept across
                ' materials, so the maxima cover the whole model.
                If (Nw(K) > 0) Then
                    sigx = Tp(K, 1) / Nw(K)
                    sigy = Tp(K, 2) / Nw(K)
                    sigz = Tp(K, 3) / Nw(K)
                    txy = Tp(K, 4) / Nw(K)
                    tyz = Tp(K, 5) / Nw(K)
                    tzx = Tp(K, 6) / Nw(K)
                    Call StressOut(init, J, sigx, sigy, sigz, txy, tyz, tzx)
                End If
                If (IT < 999) Then
                    IT = IT + 1
                Else
                    System.Windows.Forms.Application.DoEvents()
                    IT = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Computes the principal stresses, maximum shear and von Mises stress for one node, writes the
    ''' line, and updates the running maxima. The principal stresses are the outer roots of the
    ''' characteristic cubic, each found by regula falsi from a bracket next to the cubic's turning
    ''' points. The middle root is not computed.
    ''' </summary>
    Private Sub StressOut(ByRef init As Integer, ByVal ip As Integer, ByVal sx As Double, ByVal sy As Double, _
                          ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double)
        '---------------------------
        '   応力の外部出力
        '---------------------------
        Dim Str5 As String
        Dim I As Integer
        Dim Pa(2) As Double
        Dim Si(10) As Single
        Dim Tc, Td, Te As Double
        Dim Tr As Double
        Dim Ra, Rb As Double
        Dim Rd(2) As Double

        '### Si(10):主応力、最大・最小主応力、
        '###          最大剪断応力、Mises応力
        Si(1) = sx
        Si(2) = sy
        Si(3) = sz
        Si(4) = txy
        Si(5) = tyz
        Si(6) = tzx
        '#### 三次方程式の解法 ####
        Pa(2) = -(sx + sy + sz)
        Tc = sx * sy + sy * sz + sz * sx
        Td = txy * txy + tyz * tyz + tzx * tzx
        Pa(1) = Tc - Td
        Tc = sx * sy * sz
        Td = sx * tyz * tyz + sy * tzx * tzx + sz * txy * txy
        Te = 2.0# * txy * tyz * tzx
        Pa(0) = -(Tc - Td + Te)
        '三次方程式の解法（定式化）
        Tc = Pa(2) ^ 2 - 3.0# * Pa(1)
        Td = Math.Sqrt(Tc)
        '### 主応力
        Ra = (-Pa(2) - Td) / 3.0#
        Rb = (-Pa(2) + Td) / 3.0#
        '### 最大・最小主応力＝固有値の最大値・最小値
        Tc = sx
        Tr = sx
        For I = 1 To 5
            Select Case I
                Case 1
                    Td = sy
                Case 2
                    Td = sz
                Case 3
                    Td = txy
                Case 4
                    Td = tyz
                Case 5
                    Td = tzx
            End Select
            If (Td > Tc) Then
                Tc = Td
            ElseIf (Td < Tr) Then
                Tr = Td
            End If
        Next
        Tc = Tc - Tr
        Rd(2) = Rb
        Rd(0) = Rb
        Rd(1) = Rb + Tc
        Call EquaCalc(Pa, Rd(2), Rd(0), Rd(1))
        Si(7) = Rd(2)     'σmax
        Rd(2) = Ra
        Rd(0) = Ra - Tc
        Rd(1) = Ra
        Call EquaCalc(Pa, Rd(2), Rd(0), Rd(1))
        Si(8) = Rd(2)     'σmin
        Si(9) = 0.5 * (Si(7) - Si(8))  'τmax

        ' Von Mises stress: √(½Σ(normal differences²) + 3Στ²). A uniaxial 100 gives √(0.5·20000) =
        ' 100.
        Tc = (sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2
        Tc = 0.5 * Tc + 3.0# * (txy ^ 2 + tyz ^ 2 + tzx ^ 2)
        Si(10) = Math.Sqrt(Tc)
        '#### 応力出力 ####
        Str5 = Str$(ip)
        For I = 1 To 10
            Str5 = Str5 & ",  " & Str$(Si(I))
        Next
        SwK.WriteLine(Str5)
        '### 主応力の最大・最小値所の検出
        For I = 1 To 10
            Select Case I
                Case 7
                    ' init is shared with StressCalc by reference. It is 0 for the first node
                    ' written, so that node sets σmax and σmin whatever their values. The other
                    ' items compare magnitudes against StMax, which starts at zero.
                    If (init = 0 Or Si(7) > StMax(7)) Then
                        StMax(7) = Si(7)
                        KStMax(7) = ip
                    End If
                Case 8
                    If (init = 0 Or Si(8) < StMax(8)) Then
                        StMax(8) = Si(8)
                        KStMax(8) = ip
                        init = 1
                    End If
                Case Else
                    If (Math.Abs(Si(I)) > Math.Abs(StMax(I))) Then
                        StMax(I) = Si(I)
                        KStMax(I) = ip
                    End If
            End Select
        Next
    End Sub
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        '--------------------------
        '   時間の分・秒への変換　　-
        '--------------------------
        Dim a1, a2 As Single
        ' The final second is rounded up by one: 3725 s gives 1 h, then 2 min with 125 s left,
        ' then CInt(125 + 1 − 120) = 6, so the text reads 1h 2min 6s.
        a1 = Int(rsec / 3600.0!)
        rsec = rsec - a1 * 3600.0!
        a2 = Int(rsec / 60.0!)
        rsec = CInt(rsec + 1 - a2 * 60.0!)
        tima = Str$(a1) & "h" & Str$(a2) & "min" & Str$(rsec) & "s"
    End Sub
    Private Function TimeLap(ByVal date1 As DateTime, _
    ByVal date2 As DateTime) As Single
        '--------------------------
        '   経過時間の算出（秒）   -
        '--------------------------
        Dim Rf2, Rf1 As Single
        ' Seconds since midnight are subtracted, with one day added when the dates differ.
        ' 23:59:50 to 00:00:10 the next day gives 86410 − 86390 = 20. Only one day change is
        ' allowed for.
        If (date1.Date <> date2.Date) Then Rf1 = 24 * 3600
        Rf2 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        Rf2 = Rf2 + 1.0E-03 * date1.Millisecond

        Rf1 = Rf1 + 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        Rf1 = Rf1 + 1.0E-03 * date2.Millisecond

        Return Rf1 - Rf2             '前回からの経過時間

    End Function
    Private Sub AnIsoHCal4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-------------------------
        '   異方性3D熱応力解析計算   -
        '（バンドマトリックス法）  -
        '-------------------------
        Dim Sdraw As Graphics
        Dim Sfont As Font
        Dim Sr As Brush
        Dim Strb, Stra As String
        Dim Xw(), Yw(), Zw() As Single
        Dim Istage, Iret, Ibase As Integer
        Dim I, J, IP, Jp, IT, k As Integer
        Dim Lband As Integer
        Dim Pbmem, Pw As Single
        Dim Time2 As DateTime
        Dim rTf As Double

        Sdraw = Me.PictureBox2.CreateGraphics
        Sfont = New System.Drawing.Font("ＭＳ ゴシック", 9)
        Sr = New SolidBrush(Color.Black)
        ' The form is shown at once so its labels and progress are visible while the whole
        ' computation runs inside Load.
        Me.Show()
        Strb = ""
        Istage = 0
        Call TimCal(Istage, Strb)
        Me.Label1.Text = "計算実施中！"
        Me.Label2.Text = "しばらくお待ちください。"
        Me.Label3.Text = ""
        '#### 計算進捗時間用 ####
        Fw1 = 0.0
        Fw2 = 100.0
        '#### 結果ファイル書き込み設定 ####
        Call ResFile1U()
        '#### 初期設定 ####
        Stra = "初期設定処理  "
        Call TimCal(1, Strb)
        Stra = Stra & Strb
        Sdraw.Clear(Color.White)
        Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
        ' Kcomp starts as the identity and is then passed to BandWidth2 and PnumImproveNew. The
        ' Lband they return is passed everywhere after as the half-bandwidth mb or mh.
        ReDim Xw(Npoint), Yw(Npoint), Zw(Npoint)
        Call AxisValueTreat(Xw, Yw, Zw)    '座標配列処理
        ReDim Kcomp(Npoint), KRcomp(Npoint)
        For I = 1 To Npoint
            Kcomp(I) = I
        Next
        Call BandWidth2(Ibase, Kcomp)
        Call PnumImproveNew(Lband, Ibase, Xw, Yw, Zw)
        Xw = Nothing
        Yw = Nothing
        Zw = Nothing
        System.Windows.Forms.Application.DoEvents()
        ' InitialSet1 must come before MemorySet, which needs Neff and NBvar.
        Call InitialSet1()
        ReDim Ua(Lband)
        Call MemorySet(Lband)        'メモリー不足の処理
        ' A data or memory error found above has closed the form; the run stops there.
        If IsDisposed Then SwK.Close() : Exit Sub

        Call ResFile2(Lband)         'ＦＥＭ書き込み
        '#### 初期応力による外力の計算 ####
        Call InitStrain(Lband)

        If (NDmatrix > 1) Then
            Me.Label2.Text = "分割計算を実施しています。"
            For I = 1 To Neff
                Tfbuf(I) = Tf(I)
            Next
        End If
        ' Ibase 0 is passed as istage and selects stiffness assembly. Jp carries the material
        ' cache across elements.
        Ibase = 0   '要素剛性マトリックスの計算時の保存指標
        Jp = 0    '保存指標
        If (NDmatrix < 2) Then
            '#### 各要素マトリックスの計算 ####
            System.Windows.Forms.Application.DoEvents()
            IT = 0
            For IP = 1 To Nelem
                Stra = "要素" & Str$(IP) & "   "
                Call TimCal(1, Strb)
                Stra = Stra & Strb
                Sdraw.Clear(Color.White)
                Sdraw.DrawString(Stra, Sfont, Sr, 1, 1)
                J = 0
                Call ElemMatrix(IP, Ibase, Jp, Lband, 0, 0, 0, J)
                Call Store()
                If (IT < 99) Then
                    IT = IT + 1
                Else
                    System.Windows.Forms.Application.DoEvents()
                    IT = 0
                End If
            Next
            '#### バネ要素の剛性マトリックスの計算 ####
            If (Nspring > 0) Then
                Call SpringSet()
            End If
            '#### 固定変位式の設定 ####
            Pw = 0.8 * Fw1 + 0.2 * Fw2
            ProgressBar1.Value = 100 * Pw / Fw2

            ' Only equations prescribed at nonzero values still have an equation number, since
            ' zero-valued ones were removed.
            For I = 1 To NBvar
                k = Lcomp(KBfix(I))       '強制変位の節点変数指標
                If (k > 0) Then
                    rTf = VBfix(I)  '強制変位量
                    Call RestCond(k, Lband, rTf)
                End If
            Next
            '#### 境界条件の設定（消去後）####
            Call Solver1(Lband)         '前進消去処理 
            ' Solver1 stops at row Neff − 1, so the last unknown is finished here before Solver2.
            Tf(Neff) = Tf(Neff) / Tk(Neff, 1)
            System.Windows.Forms.Application.DoEvents()
            Call Solver2(Lband)         '後退代入処理
        Else
            Call MatrixCalcD(Ibase, Lband)
        End If
        '#### 固定変位式の設定 ####
        System.Windows.Forms.Application.DoEvents()
        Pw = 0.2 * Fw1 + 0.8 * Fw2
        ProgressBar1.Value = 100 * Pw / Fw2
        '#### 計算必要時間の表示 ####
        Time2 = Now     '現在時間の記録
        Pbmem = TimeLap(Timst, Time2)   '総所要時間
        ' The estimate of the remaining time is total elapsed × 0.2/0.8, a quarter of the time
        ' spent so far.
        Call ReqTime(0.8, 0.2, Pbmem)
        '##### 変位の出力 ####
        Call ResFile3()
        System.Windows.Forms.Application.DoEvents()
        Call StressCalc(Lband)

        System.Windows.Forms.Application.DoEvents()
        Call BForceCalc()
        System.Windows.Forms.Application.DoEvents()

        Call ResFile4()
        ProgressBar1.Value = 100
        Iret = 1
        Call TimCal(Iret, Strb)
        Dim Mfree As Single = Int(FreeMemoryGet() / 1000)
        Stra = "END   " & Strb & "   " & Str$(Mfree) & "MB" & " free"
        SwK.WriteLine(Stra)
        SwK.Close()
        Me.Label1.Text = "計算終了！"
        Me.Label2.Text = "計算結果をファイルへ出力しました。"
        Me.Label3.Text = Stra
        Stra = "計算が終了しました。"
        Me.BringToFront()
        ' In batch mode no message box is shown, and Kfinish is set to 1 instead.
        If (KindBatch = 0) Then
            Stra = Stra & Chr(13) & Chr(10) & CalcRes
            MsgBox(Stra, , "計算確認")
        Else
            Kfinish = 1
        End If
        Sdraw.Dispose()
        Me.Close()

    End Sub
End Class
