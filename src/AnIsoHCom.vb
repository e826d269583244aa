''' <summary>
''' Holds the shared state and routines of a finite element program for 20-node hexahedral elements
''' with anisotropic materials: reading a structure data file and a thermal data file into public
''' arrays, checking them, and drawing the model in 3D. AnIsoFEMFileU must run first, because it
''' sets Npoint, Nelem, Nmat and the load and constraint counts and sizes the arrays the other
''' routines index from 1. Element geometry flows from NNelem and Xdata/Ydata/Zdata through
''' ShapeFunc and JacobElem, which pass results through Shape, Ds/Dt/Du, RJmat, RinvJ and Dx/Dy/Dz
''' rather than return values. The display path sizes view arrays in Elem3DPrep, transforms points
''' with TransMat and PerspecCalc, marks shared faces (InnerCheck2S, InnerCheck2) and faces turned
''' away from the eye (EyeCheck) in KSelem, orders the remaining faces with SurfSort, and picks
''' nodes and elements inside the mouse rectangle. PnumImproveNew renumbers nodes by sorted
''' coordinates to shrink the bandwidth that BandWidth2 measures.
''' </summary>
Module AnIsoHCom
    ''' <summary>
    ''' Single-precision 2π and π. TmatrixCalD and TmatrixCalE turn degree arguments into radians by
    ''' multiplying by Pai / 180, so a 90 degree input becomes about 1.5708.
    ''' </summary>
    Public Const Dpai As Single = 6.283185F
    Public Const Pai As Single = 3.141593F

    ''' <summary>
    ''' DirOpen is the folder the .tmp option, recent-file and name files are written to and read
    ''' from. Title and Fstruct are the first two data items of the thermal file handled by
    ''' DfileInputU and DfileOutU. TmpFileOut saves Fm and Fy, and DataStoreCheck puts Fm at the
    ''' head of its warning text.
    ''' </summary>
    Public CalcRes, Cr, DirOpen, Fm, Fstruct, Fy, Title As String
    ''' <summary>
    ''' Start time, recorded by TimCal when it is called with ktim 0 or below; later calls measure
    ''' elapsed time from it.
    ''' </summary>
    Public Timst As Date

    ''' <summary>
    ''' Recent-file list. UFileAddA expects the new entry in UFileA(0) and moves it to slot 1, while
    ''' slots 1 to 6 are what UseFileAOut saves and UseFileAIn reloads.
    ''' </summary>
    Public UFileA(6) As String, ArrText As New ArrayList
    Public InitCond, InOut, Kaxis, Kcolorfill, KcomSide, KdataBackup, KcontourPoint As Integer
    Public KdataChange, KdispENum, KdispMat, KdispPNum, KdispSNum As Integer
    ''' <summary>
    ''' KE1 and KE2 bound the element range used by the display routines, and Elem3DPrep sets them
    ''' to 1 and Nelem. KE3DCut(1) picks the cut axis for PlaneCutElem (1 = X, 2 = Y, 3 = Z), and
    ''' the sign of KE3DCut(2) picks which side is hidden.
    ''' </summary>
    Public KDrawDatMod, KE1, KE2, KE3DCut(2), KfileOK, Kfinish As Integer
    ''' <summary>
    ''' KindElem 0 is the only element kind the reader accepts. Most routines here set their node
    ''' and face counts (20 nodes, 8 nodes per face, 6 faces) only inside a KindElem = 0 test, so
    ''' with any other value those counts stay 0 and their loops do nothing.
    ''' </summary>
    Public KindBatch, KindElem, KindGrav, KindPost, KindRevF, KindSolver As Integer
    Public KindTemp, KmouseDchange, KmouseElem, KmousePoint, KmouseSurf, KnewUFileA As Integer
    ''' <summary>
    ''' KsurfPoint(1 to 8) holds the global node numbers of the face last loaded by SurfaceSet.
    ''' EyeCheck, DistComp, SurfSort, PointCheck and MousePointSearch all read or reload it, so a
    ''' call that reloads it changes what the others see.
    ''' </summary>
    Public KnumDisp, KnumSb, KnumSize, KrearTreat, Kscreen, KsurfPoint(8), KStage As Integer
    Public Kvalue, Kversion, Mprop, Nall, NboundP, NboundS As Integer
    ''' <summary>
    ''' These counts are read by AnIsoFEMFileU. Every data array is sized 0 to its count and filled
    ''' by the reader from index 1.
    ''' </summary>
    Public Ndim, NDisp, NDmatrix, Nelem, Nforce, NforceA As Integer
    Public Ngaus, Nmat, Npoint, NSdraw, Nspring, Nstress, Nsurf, Nvar As Integer
    ''' <summary>
    ''' CInc and CRed are the factors KHSolver multiplies a step ratio by after a successful and a
    ''' failed trial. DispRatio scales displacements in AxisSet, and Cfix is the pixel aspect ratio
    ''' set by DrawScale.
    ''' </summary>
    Public AccGrav, Cfix, CInc, CRed, DispRatio, DistFactor As Single
    ''' <summary>
    ''' EpsL widens each element's bounding box in ElemCheck. Eyeh and Rlenmodel place the eye at
    ''' (0, -Rlenmodel, Eyeh) in the coordinates used by EyeCheck and DistComp. AxisMin and AxisMax,
    ''' indexed 1 to 3 for X, Y, Z, are filled by AxisCheck.
    ''' </summary>
    Public EpsL, EyeAngle, Eyeh, HFactor, RevPS, AxisMin(3), AxisMax(3), Rlenmax, Rlenmodel As Single
    ''' <summary>
    ''' VdispMin and VdispMax receive the range of values read by CfileStressU. Xlower and Yupper,
    ''' with XaxisMin, YaxisMin and XYscale, define the model-to-pixel mapping used by XYCalc and by
    ''' its inverses MouseCalc and MouseCalcS.
    ''' </summary>
    Public TempStd, VdispMax, VdispMin, XaxisMax, XaxisMin, Xlower, XRotate As Single
    Public Xupper, XYscale, YaxisMax, YaxisMin, Ylower, YRotate, Yupper, ZRotate As Single
    ''' <summary>
    ''' Dratio and EpsX are KHSolver's per-coordinate step ratios and smallest steps, indexed 1 to 3
    ''' for s, t and u. GravMulti holds the three gravity multipliers read after the gravity
    ''' heading.
    ''' </summary>
    Public CenterPos(3), Dratio(3), EpsX(3), GravMulti(3), PosGaus(3) As Single
    ''' <summary>
    ''' These are per-node arrays of the 20-node element at the current point. ShapeFunc fills Ds,
    ''' Dt and Du with the derivatives of Shape with respect to s, t and u, and JacobElem turns them
    ''' into Dx, Dy and Dz, the derivatives with respect to global x, y and z.
    ''' </summary>
    Public Ds(20), Dt(20), Du(20), Dx(20), Dy(20), Dz(20) As Double
    ''' <summary>
    ''' RJmat is the 3 by 3 Jacobian, with rows s, t, u and columns x, y, z. RinvJ holds its
    ''' adjugate, not yet divided by the determinant.
    ''' </summary>
    Public RinvJ(3, 3), RJmat(3, 3) As Double
    ''' <summary>
    ''' Shape(1 to 20) holds the shape function values from ShapeFunc. TempE and TempIE are per-node
    ''' values of the current element, which JacobElem interpolates into TempG and TempIG at point
    ''' numg, for up to 27 points.
    ''' </summary>
    Public Shape(20), TempE(20), TempIE(20), TempG(27), TempIG(27) As Double

    ''' <summary>
    ''' Material properties are indexed (material, 1 to 3). EJoung and Gshear come from the same
    ''' file line and Rnyu from the next one, as AnIsoFEMFileU reads them; Alpha is filled by
    ''' DfileInputU.
    ''' </summary>
    Public Rnyu(,) As Single, EJoung(,) As Single, Gshear(,) As Single
    Public Alpha(,) As Single
    Public SpecWeight(), Xdata(), Ydata(), Zdata() As Single
    ''' <summary>
    ''' These are the coordinates of loads given by position rather than by node; their vectors are
    ''' in ForceA.
    ''' </summary>
    Public XFA(), YFA(), ZFA() As Single
    Public Force(,) As Single, ForceA(,) As Single
    ''' <summary>
    ''' For each spring, Cspring and Fspring take the two numbers given for each direction.
    ''' DataCheck requires at least one Cspring value to be nonzero.
    ''' </summary>
    Public Fspring(,) As Single, Cspring(,) As Single
    ''' <summary>
    ''' Node constraints: NrestP is the node, JdirectP the per-direction flag and VdirectP the value
    ''' given with it.
    ''' </summary>
    Public NrestP() As Integer, JdirectP(,) As Integer
    Public VdirectP(,) As Single
    ''' <summary>
    ''' Surface constraints: KBsurf(i, 1) is the element and KBsurf(i, 2) the face, 1 to 6.
    ''' </summary>
    Public KBsurf(,) As Integer, JdirectS(,) As Integer
    Public VdirectS(,) As Single
    ''' <summary>
    ''' KPforce holds the loaded node of each node load. KPsurf(i, 1) and KPsurf(i, 2) are the
    ''' element and face of each surface load, with its normal value in Pnorm.
    ''' </summary>
    Public KPforce() As Integer, KPsurf(,) As Integer
    Public Pnorm() As Single
    ''' <summary>
    ''' KPspring(i, 1) is the spring's node and KPspring(i, 2) a second node, or 0 or less when
    ''' there is none. BandWidth2 links the two nodes only when the second is positive.
    ''' </summary>
    Public KPspring(,) As Integer
    ''' <summary>
    ''' Kcomp(node) is the new number given by PnumImproveNew, and KRcomp(new number) is the node,
    ''' so KRcomp is the inverse of Kcomp. Neither array is sized here.
    ''' </summary>
    Public Kcomp() As Integer, KRcomp() As Integer
    ''' <summary>
    ''' NNelem(element, 1 to 20) lists the element's nodes in the order ShapeFunc expects.
    ''' KSelem(element, face) is 1 for a face shared with another element, -1 for a face EyeCheck
    ''' found turned away from the eye, and 0 for a face to draw.
    ''' </summary>
    Public NNelem(,) As Integer, KSelem(,) As Integer
    ''' <summary>
    ''' KinnerLine(12 × (element - 1) + local edge), with edges numbered as in KSideLine, is 1 for
    ''' an edge of a shared face. KAppPoint(node) is 1 for a node that PointSearch found inside the
    ''' mouse rectangle.
    ''' </summary>
    Public NumMat() As Integer, KinnerLine(), KAppPoint() As Integer
    Public Tfd(,) As Single, Tdisp(,) As Single
    Public TempInit() As Single, Temp() As Single
    ''' <summary>
    ''' VE3DCut(1) is the cut position, and VE3DCut(2) is the offset PlaneCutElem adds to or
    ''' subtracts from it.
    ''' </summary>
    Public VE3DCut(2) As Single, WeightG(3) As Single
    ''' <summary>
    ''' Xscreen and Yscreen are per-node perspective coordinates from PerspecCalc. XE, YE and ZE
    ''' hold the coordinates of the element ElemCheck last loaded; CalFunc and JacobElem read them.
    ''' </summary>
    Public Xscreen() As Single, Yscreen() As Single, XE(20) As Single, YE(20) As Single, ZE(20) As Single
    ''' <summary>
    ''' View coordinates from CoordiChange: Xview runs across, Yview up and Zview in depth, which
    ''' PerspecCalc divides by.
    ''' </summary>
    Public Xview() As Single, Yview() As Single, Zview() As Single
    ''' <summary>
    ''' Model coordinates after the view transform. DistComp measures eye distances from them, and
    ''' CoordiChange copies them into view coordinates.
    ''' </summary>
    Public Ymodel() As Single, Zmodel() As Single
    ''' <summary>
    ''' Deformed node positions built by AxisSet; they are not sized here.
    ''' </summary>
    Public Xnew(), Ynew(), Znew() As Single
    ''' <summary>
    ''' Global coordinates at up to 27 points, written by JacobElem when istage is not 0.
    ''' </summary>
    Public XG(27), YG(27), ZG(27) As Double
    ''' <summary>
    ''' Xdraw and Ydraw hold, from index 1, the pixel vertices of the polygon PaintExe fills.
    ''' </summary>
    Public Xdraw(8) As Single, Ydraw(8) As Single, Xmodel() As Single
    ''' <summary>
    ''' KdrawElem(element) is 1 when the element is displayed and 0 when it is hidden. ElemSearch,
    ''' PlaneCutElem and the routines that take an element range all test it.
    ''' </summary>
    Public KdrawElem() As Integer, KdrawElemOld() As Integer
    ''' <summary>
    ''' This 4 by 4 transform is used by ModelTrans as p' = TransMat × p, with the translation in
    ''' column 4. TmatrixCalD, TmatrixCalE and TmatMulti build such matrices.
    ''' </summary>
    Public TransMat(4, 4) As Single
    ''' <summary>
    ''' The faces to draw, as (element, face) pairs in painting order after SurfSort; NSdraw is
    ''' their count.
    ''' </summary>
    Public KEorder(), KSorder() As Integer
    Public NPrefer() As Integer
    ''' <summary>
    ''' Xmouse and Ymouse hold the two corners of the mouse rectangle, first in pixels and, after
    ''' MouseCalc, in model coordinates. Xvar holds KHSolver's current s, t, u.
    ''' </summary>
    Public Xmouse(2) As Single, Ymouse(2) As Single, Xvar(3) As Single

    ''' <summary>
    ''' Reads the structure data file line by line, splitting each line at commas, into the public
    ''' counts and arrays, and returns the title through titleb. A wrong header returns before
    ''' anything is read. An element kind other than 0 returns after only KindElem and titleb are
    ''' set. The ReDim statements below size every array that later routines index, so this must run
    ''' before them.
    ''' </summary>
    Public Sub AnIsoFEMFileU(ByVal fxx As String, ByRef titleb As String)

        Dim fs As New System.IO.StreamReader(fxx)
        Dim astr() As String
        Dim num As Integer

        ' The first line must read "プログラム名" followed by "AnIsoFEM" in its first two fields. The
        ' caller gets no status back, so a rejected file only shows a message box.
        astr = fs.ReadLine.Split(",")
        If astr(0) <> "プログラム名" Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
            fs.Close()
            Exit Sub
        End If

        If astr(1) <> "AnIsoFEM" Then
            MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            fs.Close()
            Exit Sub
        End If

        ' The second line holds the element kind in column 1. The third line becomes the title as
        ' a whole, commas included.
        astr = fs.ReadLine.Split(",")
        KindElem = CInt(astr(1))

        titleb = fs.ReadLine

        ' num becomes the node count per element, 20. It sizes NNelem and decides whether each
        ' element's continuation line is read.
        If KindElem = 0 Then
            num = 20
        Else
            MsgBox("六面体要素以外は使用できません！", MsgBoxStyle.OkOnly, "データエラー")
            fs.Close()
            Exit Sub
        End If

        ' 総括データ
        astr = fs.ReadLine.Split(",")
        ' The summary block has one "label,value" line per count, in a fixed order, so the order
        ' of these reads must match the file exactly.
        Npoint = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Nelem = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Nmat = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        NboundP = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        NboundS = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Nforce = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        NforceA = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Nsurf = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Nspring = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        KindGrav = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        KindRevF = CInt(astr(1))
        ' The rotation-speed and gravity-acceleration lines exist only when KindRevF is positive.
        ' With 0, the next line read is already the Gauss-point count.
        If KindRevF > 0 Then
            astr = fs.ReadLine.Split(",")
            RevPS = CSng(astr(1))
            astr = fs.ReadLine.Split(",")
            AccGrav = CSng(astr(1))
        End If
        astr = fs.ReadLine.Split(",")
        Ngaus = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Ndim = CInt(astr(1))
        astr = fs.ReadLine.Split(",")
        Mprop = CInt(astr(1))

        ' ReDim discards the previous contents. Each array runs 0 to its count and is filled from
        ' 1, so a count of 0 still leaves one unused slot, and the matching block below is
        ' skipped.
        ReDim NNelem(Nelem, num), NumMat(Nelem)
        ReDim Xdata(Npoint), Ydata(Npoint), Zdata(Npoint)
        ReDim SpecWeight(Nmat), EJoung(Nmat, 3)
        ReDim Gshear(Nmat, 3), Rnyu(Nmat, 3)
        ReDim NrestP(NboundP), JdirectP(NboundP, Ndim)
        ReDim VdirectP(NboundP, Ndim), KBsurf(NboundS, 2), JdirectS(NboundS, Ndim)
        ReDim VdirectS(NboundS, Ndim), KPforce(Nforce), Force(Nforce, Ndim)
        ReDim ForceA(NforceA, Ndim), XFA(NforceA), YFA(NforceA), ZFA(NforceA)
        ReDim KPsurf(Nsurf, 2), Pnorm(Nsurf)
        ReDim KPspring(Nspring, 2), Cspring(Nspring, 3), Fspring(Nspring, 3)

        '要素定義(要素の種類)
        fs.ReadLine()
        '要素定義(要素形式,材料番号,成分番号)
        fs.ReadLine()
        ' Each element takes two lines. On the first, column 1 holds the material and columns 2 to
        ' 11 hold nodes 1 to 10; the continuation line holds nodes 11 to 20 in columns 0 to 9.
        For i As Integer = 1 To Nelem
            astr = fs.ReadLine.Split(",")
            NumMat(i) = CInt(astr(1))
            For j As Integer = 1 To 10
                NNelem(i, j) = CInt(astr(j + 1))
            Next
            ' For kind 0, num is 20, so the continuation line is always read.
            If num > 10 Then
                astr = fs.ReadLine.Split(",")
                For j As Integer = 11 To num
                    NNelem(i, j) = CInt(astr(j - 11))
                Next
            End If
        Next

        '節点の定義
        fs.ReadLine()
        '節点の定義,X,Y,Z
        fs.ReadLine()
        ' Column 0 of a node line is not used. The i-th line becomes node i, so nodes must be
        ' listed in order 1 to Npoint.
        For i As Integer = 1 To Npoint
            astr = fs.ReadLine.Split(",")
            Xdata(i) = CSng(astr(1))
            Ydata(i) = CSng(astr(2))
            Zdata(i) = CSng(astr(3))
        Next

        '材料定義
        fs.ReadLine()
        '材料定義
        fs.ReadLine()
        ' Each material uses six lines: its number, the specific weight, a heading, Ex Ey Ez Gxy
        ' Gyz Gzx on one line, a heading, and the three Poisson ratios. The heading and number
        ' lines are skipped without checks.
        For i As Integer = 1 To Nmat
            '材料番号
            fs.ReadLine()
            '単位体積重量
            astr = fs.ReadLine.Split(",")
            '単位体積重量がシステムの荷重単位で入力します（注意）
            SpecWeight(i) = CSng(astr(1))
            'タイトルないよ
            fs.ReadLine()
            'X軸方向縦弾性率,Y軸方向縦弾性率,Z軸方向縦弾性率
            astr = fs.ReadLine.Split(",")
            For j As Integer = 1 To 3
                EJoung(i, j) = CSng(astr(j - 1))
            Next
            'XY平面内せん断弾性率,YZ平面内せん断弾性率,ZX平面内せん断弾性率
            For j As Integer = 1 To 3
                ' The shear moduli are columns 3 to 5 of the same line that holds the three
                ' Young's moduli.
                Gshear(i, j) = CSng(astr(j + 2))
            Next
            'タイトルないよ
            fs.ReadLine()
            'XY平面内ポアソン比,YZ平面内ポアソン比,ZX平面内ポアソン比
            astr = fs.ReadLine.Split(",")
            For j As Integer = 1 To 3
                Rnyu(i, j) = CSng(astr(j - 1))
            Next
        Next

        '節点拘束条件(節点番号,X方向,Y方向,Z方向)
        If NboundP > 0 Then
            fs.ReadLine()
            fs.ReadLine()
            ' Column 1 is the node. Direction j has its flag in column 2j and its value in column
            ' 2j + 1, so with Ndim = 3 the pairs are columns 2-3, 4-5 and 6-7.
            For i As Integer = 1 To NboundP
                astr = fs.ReadLine.Split(",")
                'Note:節点と拘束条件がペア
                NrestP(i) = CInt(astr(1))
                For j As Integer = 1 To Ndim
                    num = 2 * j
                    JdirectP(i, j) = CInt(astr(num))
                    VdirectP(i, j) = CSng(astr(num + 1))
                Next
            Next
        End If

        '表面拘束条件(要素番号,面番号,X方向,Y方向,Z方向)
        If NboundS > 0 Then
            fs.ReadLine()
            fs.ReadLine()
            ' Columns 1 and 2 are the element and face. Direction j's flag and value are in
            ' columns 2j + 1 and 2j + 2, which is 3-4, 5-6 and 7-8 for Ndim = 3.
            For i As Integer = 1 To NboundS
                astr = fs.ReadLine.Split(",")
                'Note:要素番号と面番号と拘束条件がペア
                KBsurf(i, 1) = CInt(astr(1))
                KBsurf(i, 2) = CInt(astr(2))
                For j As Integer = 1 To Ndim
                    num = 2 * j
                    JdirectS(i, j) = CInt(astr(num + 1))
                    VdirectS(i, j) = CSng(astr(num + 2))
                Next
            Next
        End If

        '節点荷重(節点番号,X方向,Y方向,Z方向)
        If Nforce > 0 Then
            fs.ReadLine()
            fs.ReadLine()
            ' Column 1 is the node, and columns 2 to Ndim + 1 are the load components.
            For i As Integer = 1 To Nforce
                astr = fs.ReadLine.Split(",")
                'Note:節点と荷重ベクトルがペア
                KPforce(i) = CInt(astr(1))
                For j As Integer = 1 To Ndim
                    Force(i, j) = CSng(astr(j + 1))
                Next
            Next
        End If

        '座標位置荷重
        If NforceA > 0 Then
            ' This block has a single heading line, unlike the others, which have two. Columns 1
            ' to 3 are the position and columns 4 onward the load vector.
            fs.ReadLine()
            For i As Integer = 1 To NforceA
                astr = fs.ReadLine.Split(",")
                ''座標（X,Y,Z）
                XFA(i) = CSng(astr(1))
                YFA(i) = CSng(astr(2))
                ZFA(i) = CSng(astr(3))
                ''荷重ベクトル
                For j As Integer = 1 To Ndim
                    ForceA(i, j) = CSng(astr(j + 3))
                Next
            Next
        End If

        '分布荷重(要素番号,面番号,荷重(Normal))
        If Nsurf > 0 Then
            fs.ReadLine()
            fs.ReadLine()
            ' Columns 1, 2 and 3 are the element, the face and the normal load value.
            For i As Integer = 1 To Nsurf
                astr = fs.ReadLine.Split(",")
                'Note:要素と面と法線荷重がペア
                KPsurf(i, 1) = CInt(astr(1))
                KPsurf(i, 2) = CInt(astr(2))
                Pnorm(i) = CSng(astr(3))
            Next
        End If

        '節点バネ支持(節点番号,X方向,Y方向,Z方向)
        If Nspring > 0 Then
            fs.ReadLine()
            fs.ReadLine()
            ' Columns 1 and 2 are the two nodes. Direction j puts Cspring in column 2j + 1 and
            ' Fspring in column 2j + 2.
            For i As Integer = 1 To Nspring
                astr = fs.ReadLine.Split(",")
                For j As Integer = 1 To 2
                    KPspring(i, j) = CInt(astr(j))
                Next
                For j As Integer = 1 To Ndim
                    num = 2 * j
                    Cspring(i, j) = CSng(astr(num + 1))
                    Fspring(i, j) = CSng(astr(num + 2))
                Next
            Next
        End If

        '自重
        If KindGrav > 0 Then
            ' After two heading lines, one line gives the X, Y and Z gravity multipliers in
            ' columns 0 to 2. When KindGrav is 0, GravMulti keeps its earlier values.
            fs.ReadLine()
            fs.ReadLine()
            astr = fs.ReadLine.Split(",")
            For j As Integer = 1 To 3
                GravMulti(j) = CSng(astr(j - 1))
            Next
        End If

        fs.Close()

    End Sub

    ''' <summary>
    ''' Turns ratio (largest displacement / model size) into a display magnification. The largest
    ''' displacement is then drawn at about 5% of the model size, kept to two significant digits and
    ''' never below 1. Example: ratio 0.0002 gives 0.05/0.0002 = 250, kept as 25 × 10 = 250; ratio
    ''' 0.1 gives 0.5, so 1 is used, as it is for a ratio of 0 (no displacement at all).
    ''' </summary>
    Public Sub AdjustRatio(ByRef ratio As Single)
        Dim d1, d2 As Single
        Dim ix As Integer

        ' A zero ratio gives an infinite quotient in floating point rather than an error, and the
        ' test below then maps it to 1.
        d1 = 0.05 / ratio
        If d1 < 1.0 Or ratio = 0 Then
            ratio = 1
            Exit Sub
        End If
        ' From 1 up to 10, one decimal is kept: 3.47 becomes 34.7, truncated to 34, giving 3.4.
        If d1 < 10.0 Then
            d2 = d1 * 10
            ratio = Int(d2) / 10.0
            Exit Sub
        End If
        ' Otherwise d1 is divided by 10 until it is below 10, with the divisions counted in ix,
        ' and then truncated to two significant digits. 47 gives ix 1 and a result of 47; 1234
        ' gives ix 3 and 12 × 100 = 1200.
        d2 = d1
        ix = 0
        Do
            d2 = d2 / 10
            ix = ix + 1
        Loop While d2 >= 10
        d2 = Int(d2 * 10)
        If ix < 2 Then
            ratio = d2
        Else
            ratio = d2 * 10 ^ (ix - 1)
        End If

    End Sub

    ''' <summary>
    ''' Computes the bounding box of every node of the displayed elements k1 to k2 into axmin and
    ''' axmax (entries 1 to 3 for the three coordinate arrays given) and returns the largest of the
    ''' three extents in rlenmax. Nodes shared by several elements are simply visited again. When no
    ''' element in the range is displayed, axmin and axmax are left as passed in, and rlenmax is
    ''' taken from them.
    ''' </summary>
    Public Sub AxisCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single, ByRef axmax() As Single, ByRef axmin() As Single, ByRef xdb() As Single, ByRef ydb() As Single, ByRef zdb() As Single)
        Dim ix, k, m, nb, np As Integer
        Dim xd As Single

        If KindElem = 0 Then
            np = 20
        End If

        ix = 0
        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                For k = 1 To np
                    m = NNelem(nb, k)
                    If ix = 0 Then
                        ix = 1
                        axmin(1) = xdb(m)
                        axmin(2) = ydb(m)
                        axmin(3) = zdb(m)
                        For j = 1 To 3
                            axmax(j) = axmin(j)
                        Next
                    Else
                        For j = 1 To 3
                            Select Case j
                                Case 1
                                    xd = xdb(m)
                                Case 2
                                    xd = ydb(m)
                                Case 3
                                    xd = zdb(m)
                            End Select
                            ' Both bounds start at the first node, so a value below the minimum
                            ' cannot also be above the maximum; the else test is therefore enough.
                            If xd < axmin(j) Then
                                axmin(j) = xd
                            Else
                                If xd > axmax(j) Then
                                    axmax(j) = xd
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' This is the largest extent over X, Y and Z: a box of 100 by 20 by 5 gives 100.
        rlenmax = axmax(1) - axmin(1)
        For j = 2 To 3
            xd = axmax(j) - axmin(j)
            If xd > rlenmax Then
                rlenmax = xd
            End If
        Next

    End Sub

    ''' <summary>
    ''' Two-dimensional version of AxisCheck. It takes the bounds of xdb and ydb over the nodes of
    ''' the displayed elements k1 to k2 into xmin, xmax, ymin and ymax, which stay unchanged when no
    ''' element in the range is displayed.
    ''' </summary>
    Public Sub AxisCheckS(ByVal k1 As Integer, ByRef k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single, ByRef xdb() As Single, ByRef ydb() As Single)
        Dim k, m, nb, np, ix As Integer

        If KindElem = 0 Then
            np = 20
        End If

        ix = 0
        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                For k = 1 To np
                    m = NNelem(nb, k)
                    If ix = 0 Then
                        ix = 1
                        xmin = xdb(m)
                        xmax = xmin
                        ymin = ydb(m)
                        ymax = ymin
                    Else
                        If xdb(m) < xmin Then
                            xmin = xdb(m)
                        Else
                            If xdb(m) > xmax Then
                                xmax = xdb(m)
                            End If
                        End If
                        If ydb(m) < ymin Then
                            ymin = ydb(m)
                        Else
                            If ydb(m) > ymax Then
                                ymax = ydb(m)
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds deformed positions Xnew, Ynew, Znew = original + DispRatio × displacement, where
    ''' tdb(node, 1 to 3) is the displacement. With DispRatio 250, a displacement of 0.001 moves a
    ''' node by 0.25. Xnew, Ynew and Znew must already be sized to at least Npoint.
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
    ''' Marks every element displayed, measures the model's largest extent, and copies the node
    ''' coordinates into xbuf, ybuf and zbuf, rounded to a step tied to that extent. The buffers
    ''' must be sized by the caller to at least Npoint, and the AxisCheck call overwrites AxisMin
    ''' and AxisMax.
    ''' </summary>
    Public Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
        Dim volr, xr As Single
        Dim ikind, m, nb, num, ix As Integer

        ReDim KdrawElem(Nelem)

        For nb = 1 To Nelem
            KdrawElem(nb) = 1
        Next
        AxisCheck(1, Nelem, volr, AxisMax, AxisMin, Xdata, Ydata, Zdata)

        'NOTE:値の大きさの確認
        xr = volr * 2.0E-05
        ' The rounding decade comes from the extent × 2e-5, stepped the same way as in RoundPrep.
        ' An extent of 1000 gives 0.02, which needs two multiplications by 10 to reach a nonzero
        ' CInt, so ikind is 1, ix is 2 and coordinates are rounded to 0.01. An extent of 1e6 gives
        ' 20, so ikind is 0 and ix is 1, rounding to tens.
        ix = 0
        m = CInt(Int(xr))
        If m > 0 Then
            ikind = 0
            Do
                If CInt(xr) < 10 Then
                    Exit Do
                End If
                ix = ix + 1
                xr = xr * 0.1
            Loop
        Else
            ikind = 1
            Do
                If CInt(xr) > 0 Then
                    Exit Do
                End If
                ix = ix + 1
                xr = xr * 10
            Loop
        End If

        '各軸の各判定データ点
        For nb = 1 To Npoint
            xbuf(nb) = Xdata(nb)
            ybuf(nb) = Ydata(nb)
            zbuf(nb) = Zdata(nb)
        Next

        'Note:節点の座標を近似的に丸めた数字に変更する処理
        For num = 1 To Npoint
            ' Coordinates that are exactly 0 keep the copied 0. The others go through RoundTreat,
            ' which rounds to a multiple of 10^ix when ikind is 0 and of 10^-ix when ikind is 1.
            If Xdata(num) <> 0 Then
                RoundTreat(ikind, ix, xbuf(num))
            End If
            If Ydata(num) <> 0 Then
                RoundTreat(ikind, ix, ybuf(num))
            End If
            If Zdata(num) <> 0 Then
                RoundTreat(ikind, ix, zbuf(num))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Measures the bandwidth the numbering kcbuf(node) would give. It takes the largest difference
    ''' of new numbers between any two nodes of one element, or between the two nodes of a spring
    ''' whose second node is positive, and turns it into an equation count of Ndim × (difference +
    ''' 1). For example, a largest difference of 40 with Ndim 3 gives mb = 123. mb is reset to 0
    ''' first, so earlier values do not carry over.
    ''' </summary>
    Public Sub BandWidth2(ByRef mb As Integer, ByVal kcbuf() As Integer)
        Dim m, k, nb, nc, ic, nn, kst, mt, nd As Integer

        nd = 0
        If KindElem = 0 Then
            nd = 20
        End If

        mb = 0

        For k = 1 To Nelem
            ' Every unordered pair of the 20 nodes is compared once, which is 190 pairs per
            ' element.
            For m = 1 To (nd - 1)
                nb = NNelem(k, m)
                For n = (m + 1) To nd
                    nc = NNelem(k, n)
                    ic = kcbuf(nb)
                    nn = kcbuf(nc)
                    kst = Math.Abs(ic - nn)
                    If mb < kst Then
                        mb = kst
                    End If
                Next
            Next
        Next

        If Nspring > 0 Then
            For i = 1 To Nspring
                nb = KPspring(i, 1)
                nc = KPspring(i, 2)
                If nc > 0 Then
                    ic = kcbuf(nb)
                    nn = kcbuf(nc)
                    kst = Math.Abs(ic - nn)
                    If mb < kst Then
                        mb = kst
                    End If
                End If
            Next
        End If

        mt = Ndim * (mb + 1)
        mb = mt

    End Sub

    ''' <summary>
    ''' Objective for KHSolver. It maps local point (s, t, u) to global coordinates through the
    ''' shape functions and the element nodes in XE, YE, ZE, and returns in sf the squared distance
    ''' to (xc, yc, zc). ShapeFunc is called with kind 0, so only Shape is updated and Ds, Dt, Du
    ''' keep their values. XE, YE and ZE must already be loaded, as ElemCheck does before it calls
    ''' KHSolver.
    ''' </summary>
    Public Sub CalFunc(ByRef sf As Single, ByVal s As Single, ByVal t As Single, ByVal u As Single, ByVal xc As Single, ByVal yc As Single, ByVal zc As Single)
        Dim k, np As Integer
        Dim xd, yd, zd, xf, yf, zf As Single

        If KindElem = 0 Then
            np = 20
            ShapeFunc(0, s, t, u)
        End If

        xf = 0.0!
        yf = 0.0!
        zf = 0.0!
        For k = 1 To np
            xf = xf + Shape(k) * XE(k)
            yf = yf + Shape(k) * YE(k)
            zf = zf + Shape(k) * ZE(k)
        Next

        xd = xf - xc
        yd = yf - yc
        zd = zf - zc
        sf = xd * xd + yd * yd + zd * zd

    End Sub
    ''' <summary>
    ''' 変位分布ファイルを読み込む
    ''' </summary>
    Public Sub CfileDispU(ByVal fxx As String, ByRef tfbuf(,) As Single)
        Dim s As String
        Dim i, m As Integer

        Dim fs As New System.IO.StreamReader(fxx)

        Do
            s = fs.ReadLine()
            ' A file without the marker, such as a wrong or truncated one, cannot be read.
            If s Is Nothing Then fs.Close() : Throw New System.IO.EndOfStreamException(fxx)
        Loop While s <> "＊＊ 変位の出力 ＊＊"

        ' The line after the marker is a heading and is skipped.
        s = fs.ReadLine()

        ' The next Npoint lines are taken as nodes 1 to Npoint, in order. Columns 1 to 3 give the
        ' X, Y and Z displacements, and column 0 is not used. tfbuf must be sized by the caller.
        For i = 1 To Npoint
            s = fs.ReadLine()
            Dim thisArray() As String = s.Split(",")
            For m = 1 To 3
                tfbuf(i, m) = CSng(thisArray(m))
            Next
        Next
        fs.Close()

    End Sub

    ''' <summary>
    ''' 節点応力ファイルを読み込む: puts stress column kcol (1 σx … 10 σmises) of each material's
    ''' block "＊＊ 節点応力の出力 ＊＊" into tfbuf(node, material), and sets VdispMin and VdispMax
    ''' from the values read. A block lists only the nodes of its material and ends at the next
    ''' separator line.
    ''' </summary>
    Public Sub CfileStressU(ByVal fxx As String, ByVal kcol As Integer, ByRef tfbuf(,) As Single)
        Dim s As String
        Dim i, m As Integer
        Dim tb As Single

        Dim fs As New System.IO.StreamReader(fxx)

        ' i counts values over all materials, so VdispMin and VdispMax span every block, not only
        ' the last one.
        i = 0
        For m = 1 To Nmat
            ' Each material searches on from where the previous block ended, so blocks are matched
            ' to materials 1 to Nmat in file order.
            Do
                s = fs.ReadLine()
                If s Is Nothing Then fs.Close() : Throw New System.IO.EndOfStreamException(fxx)
            Loop While s <> "＊＊ 節点応力の出力 ＊＊"
            ' Skips the heading that follows the marker.
            s = fs.ReadLine()
            Do
                Dim thisArray() As String = fs.ReadLine().Split(",")
                ' Node numbers are short, so a first field longer than 10 characters is taken as
                ' the end of the block.
                If Len(thisArray(0)) > 10 Then Exit Do
                tb = CSng(thisArray(kcol))
                ' Column 0 is the node number, so rows may come in any order. Nodes absent from
                ' this material's block keep whatever tfbuf(node, m) already held.
                tfbuf(CInt(thisArray(0)), m) = tb
                i = i + 1
                ' The first value seeds both bounds; after that, each value can move only one of
                ' them.
                If i = 1 Then
                    VdispMin = tb : VdispMax = tb
                ElseIf tb < VdispMin Then
                    VdispMin = tb
                ElseIf tb > VdispMax Then
                    VdispMax = tb
                End If
            Loop
        Next
        fs.Close()

    End Sub

    ''' <summary>
    ''' Copies model coordinates into view coordinates, exchanging Y and Z and pushing the depth
    ''' back by rlenb. A model point (1, 2, 3) with rlenb 10 becomes view point (1, 3, 12).
    ''' PerspecCalc then divides by this Zview.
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
    ''' Returns in acos the direction cosines of the vector from aval1 to aval2. From (0, 0, 0) to
    ''' (3, 4, 0) the length is 5 and the result is 0.6, 0.8, 0. Coincident points make the length 0
    ''' and the results NaN.
    ''' </summary>
    Public Sub CosCalc2(ByVal aval1() As Single, ByVal aval2() As Single, ByRef acos() As Single)
        Dim d(3) As Single
        Dim i As Integer
        Dim dval, sum As Single

        For i = 1 To 3
            d(i) = aval2(i) - aval1(i)
        Next

        sum = 0
        For i = 1 To 3
            sum = sum + d(i) * d(i)
        Next
        dval = Math.Sqrt(sum)
        For i = 1 To 3
            acos(i) = d(i) / dval
        Next

    End Sub

    ''' <summary>
    ''' Tests whether screen segment P1P2 (xbuf, ybuf) crosses segment Q1Q2 (xbufc, ybufc). On a
    ''' crossing, alphab and beta are the distances from P1 and from Q1 to the crossing, as
    ''' fractions of each segment's length. Otherwise alphab is -1 and beta keeps its old value.
    ''' Each segment is treated as a line n·X = n·start with normal n = (y2 - y1, -(x2 - x1)), and
    ''' eps is the tolerance for lengths and for the in-segment tests.
    ''' </summary>
    Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, ByVal eps As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal xbufc() As Single, ByVal ybufc() As Single)
        Dim dx, dy, dxc, dyc, dxy, dxyc, xa0, ya0 As Single
        Dim al, al2, be, xd, yd, r1, r2 As Single
        Dim b As Single

        alphab = -1
        al2 = eps * eps

        dx = ybuf(2) - ybuf(1)
        dy = -(xbuf(2) - xbuf(1))
        dxy = Math.Sqrt(dx * dx + dy * dy)
        dxc = ybufc(2) - ybufc(1)
        dyc = -(xbufc(2) - xbufc(1))
        dxyc = Math.Sqrt(dxc * dxc + dyc * dyc)

        ' A segment shorter than eps has no usable direction, so no crossing is reported.
        If dxy < eps Or dxyc < eps Then Exit Sub

        ' Here the first segment is horizontal and the second vertical, so the crossing is (Q1.x,
        ' P1.y). A point lies within a segment's span when (point - start) × (point - end) is
        ' below eps², so end points count and small overshoots are tolerated.
        If Math.Abs(dx) < eps And Math.Abs(dyc) < eps Then
            xa0 = xbufc(1)
            ya0 = ybuf(1)
            dy = xa0 - xbuf(1)
            dyc = ya0 - ybufc(1)
            xd = dy * (xa0 - xbuf(2))
            yd = dyc * (ya0 - ybufc(2))
            If xd < al2 And yd < al2 Then
                alphab = Math.Abs(dy) / dxy
                beta = Math.Abs(dyc) / dxyc
            End If
            Exit Sub
        End If
        ' Here the first segment is vertical and the second horizontal, so the crossing is (P1.x,
        ' Q1.y).
        If Math.Abs(dy) < eps And Math.Abs(dxc) < eps Then
            xa0 = xbuf(1)
            ya0 = ybufc(1)
            dy = ya0 - ybuf(1)
            dyc = xa0 - xbufc(1)
            xd = dy * (ya0 - ybuf(2))
            yd = dyc * (xa0 - xbufc(2))
            If xd < al2 And yd < al2 Then
                alphab = Math.Abs(dy) / dxy
                beta = Math.Abs(dyc) / dxyc
            End If
            Exit Sub
        End If

        ' The general case uses Cramer's rule on the two line equations, and a determinant b
        ' within eps² means the lines are parallel. For example, P (0,0)-(2,2) and Q (0,2)-(2,0)
        ' give b = -8 and a crossing at (1, 1), so alphab = beta = 0.5.
        r1 = dx * xbuf(1) + dy * ybuf(1)
        r2 = dxc * xbufc(1) + dyc * ybufc(1)
        b = dx * dyc - dy * dxc
        If Math.Abs(b) <= al2 Then
            Exit Sub
        End If
        xa0 = (r1 * dyc - r2 * dy) / b
        ya0 = (r2 * dx - r1 * dxc) / b
        ' dy and dyc are reused as the X and Y offsets of the crossing from P1. Both products must
        ' be below eps² for the crossing to lie on P1P2.
        dy = xa0 - xbuf(1)
        dyc = ya0 - ybuf(1)
        xd = dy * (xa0 - xbuf(2))
        yd = dyc * (ya0 - ybuf(2))
        If xd >= al2 Or yd >= al2 Then
            Exit Sub
        End If
        ' The same test is made against Q1Q2, with the offsets from Q1 kept in al and be.
        al = xa0 - xbufc(1)
        be = ya0 - ybufc(1)
        xd = al * (xa0 - xbufc(2))
        yd = be * (ya0 - ybufc(2))
        If xd >= al2 Or yd >= al2 Then
            Exit Sub
        End If
        alphab = Math.Sqrt(dy * dy + dyc * dyc) / dxy
        beta = Math.Sqrt(al * al + be * be) / dxyc

    End Sub

    ''' <summary>
    ''' Checks the loaded data and reports problems in one message box. Messages are collected in
    ''' astr(1 to 10). When the tenth is added, the box is shown with an abandon notice and the
    ''' check stops; otherwise all messages are shown at the end. num returns the number found.
    ''' InnerCheck2S runs part way through and rebuilds KSelem, which the face checks after it
    ''' depend on.
    ''' </summary>
    Public Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)
        Dim tx, kch, ch2 As String
        Dim i, j, k, m, m1, n, ni, nj, nq, np, nb, nst As Integer
        Dim diff1, diff2, diff3 As Single
        Dim astr(10) As String
        Dim ivec() As Integer

        If KindElem = 0 Then
            n = 6
            np = 20
        End If

        kch = ""
        ch2 = "になっています！"

        ' The count checks that follow can add at most six messages, fewer than the limit of 10,
        ' so they need no limit test.
        num = 0

        'データの個数
        If Npoint < np Then
            num = num + 1
            tx = "Error" & LTrim(Str(num))
            astr(num) = tx & "  節点数が不足です！"
        End If

        If Nelem < 1 Then
            num = num + 1
            tx = "Error" & LTrim(Str(num))
            astr(num) = tx & "  要素数が" & Str(Nelem) & ch2
        End If

        If Nmat < 1 Then
            num = num + 1
            tx = "Error" & LTrim(Str(num))
            astr(num) = tx & "  材料データ数が" & Str(Nmat) & ch2
        End If

        If (NboundP < 1) And (NboundS < 1) Then
            num = num + 1
            tx = "Error" & LTrim(Str(num))
            astr(num) = tx & "  節点や面が拘束されていません！"
        End If

        ' Rotation loading needs a positive rotation speed and a nonzero gravity acceleration.
        If KindRevF > 0 Then
            If RevPS <= 0! Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                astr(num) = tx & "  回転数が" & Str(RevPS) & ch2
            End If
            If AccGrav = 0! Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                astr(num) = tx & "  重力加速度が" & Str(AccGrav) & ch2
            End If
        End If

        '要素(材料と接続節点）
        For j = 1 To Nelem
            ' For each element, the material must be 1 to Nmat, each of the 20 nodes must be 1 to
            ' Npoint, and no node may appear twice; the pair test compares each position with
            ' every later one.
            m = NumMat(j)
            If m < 1 Or m > Nmat Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                tx = tx & "  要素番号" & Str(j) & "で"
                astr(num) = tx & " 材料番号が" & Str(m) & ch2
                If num = 10 Then
                    ErrorDisp(1, num, astr)
                    Exit Sub
                End If
            End If

            For k = 1 To np
                m = NNelem(j, k)
                If m < 1 Or m > Npoint Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  要素番号" & Str(j) & "の"
                    astr(num) = tx & " 節点番号" & Str(m) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If

                If k < np Then
                    For m1 = k + 1 To np
                        nq = NNelem(j, m1)
                        If m = nq Then
                            num = num + 1
                            tx = "Error" & LTrim(Str(num))
                            tx = tx & "  要素番号" & Str(j) & "で"
                            astr(num) = tx & " ２つの節点番号が" & Str(m) & ch2
                            If num = 10 Then
                                ErrorDisp(1, num, astr)
                                Exit Sub
                            End If
                        End If
                    Next
                End If
            Next
        Next

        '節点の座標
        For i = 1 To (Npoint - 1)
            ' Every pair of nodes is compared, so the cost grows with Npoint². Only exactly equal
            ' coordinates count as duplicates.
            For j = (i + 1) To Npoint
                diff1 = Xdata(i) - Xdata(j)
                diff2 = Ydata(i) - Ydata(j)
                diff3 = Zdata(i) - Zdata(j)
                If diff1 = 0 And diff2 = 0 And diff3 = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  節点番号" & Str(i) & "、" & Str(j) & "が"
                    astr(num) = tx & " 同じ座標位置" & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        Next

        '要素と中間節点のチェック
        ReDim ivec(Npoint)
        ' ivec(node) is set for every node any element uses, and a node left at 0 is reported as
        ' unused.
        For j = 1 To Nelem
            For k = 1 To 20
                ivec(NNelem(j, k)) = 1
            Next
        Next
        For i = 1 To Npoint
            If ivec(i) = 0 Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                astr(num) = tx & "  節点番号" & Str(i) & "が使われていません！"
                If num = 10 Then
                    ErrorDisp(1, num, astr)
                    Exit Sub
                End If
            End If
        Next

        '要素と中間節点の重複
        ReDim ivec(Npoint)
        ' Corner positions are 1, 3, 5, 7 and 13, 15, 17, 19; mid-side positions are 2, 4, 6, 8, 9
        ' to 12 and 14, 16, 18, 20. A node used as a corner in any element and as a mid-side node
        ' in any element is reported once for each mid-side use.
        For j = 1 To Nelem
            For k = 1 To 7 Step 2
                i = NNelem(j, k)
                If ivec(i) = 0 Then
                    ivec(i) = 1
                End If
            Next
            For k = 13 To 19 Step 2
                i = NNelem(j, k)
                If ivec(i) = 0 Then
                    ivec(i) = 1
                End If
            Next
        Next

        For j = 1 To Nelem
            For k = 2 To 8 Step 2
                i = NNelem(j, k)
                If ivec(i) > 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    astr(num) = tx & "  節点番号" & Str(i) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
            For k = 9 To 12
                i = NNelem(j, k)
                If ivec(i) > 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    astr(num) = tx & "  節点番号" & Str(i) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
            For k = 14 To 20 Step 2
                i = NNelem(j, k)
                If ivec(i) > 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    astr(num) = tx & "  節点番号" & Str(i) & "が頂点と中間節点に使われています！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        Next

        '材料特性
        For i = 1 To Nmat
            '比重量
            diff1 = SpecWeight(i)
            ' The specific weight must be positive only when gravity or rotation loading is on.
            If (KindGrav > 0 Or KindRevF > 0) And (diff1 <= 0!) Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                tx = tx & "  材料番号" & Str(i) & "で"
                astr(num) = tx & " 比重量が" & Str(diff1) & ch2
                If num = 10 Then
                    ErrorDisp(1, num, astr)
                    Exit Sub
                End If
            End If
            '縦弾性係数
            For j = 1 To 3
                ' All three Young's moduli, and in the next loop all three shear moduli, must be
                ' positive. The Poisson ratios are not checked.
                diff1 = EJoung(i, j)
                If diff1 <= 0 Then
                    If j = 1 Then
                        kch = " Ｅxが"
                    ElseIf j = 2 Then
                        kch = " Ｅyが"
                    Else
                        kch = " Ｅzが"
                    End If
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  材料番号" & Str(i) & "で"
                    astr(num) = tx & kch & Str(diff1) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
            'せん断弾性係数
            For j = 1 To 3
                diff1 = Gshear(i, j)
                If diff1 <= 0 Then
                    If j = 1 Then
                        kch = " Ｇxyが"
                    ElseIf j = 2 Then
                        kch = " Ｇyzが"
                    Else
                        kch = " Ｇzxが"
                    End If
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  材料番号" & Str(i) & "で"
                    astr(num) = tx & kch & Str(diff1) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        Next

        '節点拘束
        ReDim ivec(3)
        If NboundP > 0 Then
            For i = 1 To NboundP
                nb = NrestP(i)
                If nb < 1 Or nb > Npoint Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  節点拘束番号" & Str(i) & "の"
                    astr(num) = tx & " 節点番号" & Str(nb) & "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
                ' A node constraint must fix at least one of the three directions.
                k = 0
                For j = 1 To 3
                    If JdirectP(i, j) <> 0 Then
                        k = 1
                        ivec(j) = 1
                    End If
                Next

                If k = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  節点拘束番号" & Str(i) & "で"
                    astr(num) = tx & " 拘束がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next

        End If

        ' DoEvents before and after InnerCheck2S lets the window process messages around that
        ' routine's all-pairs face comparison. KSelem must be rebuilt before the face checks
        ' below, which reject shared faces.
        System.Windows.Forms.Application.DoEvents()
        InnerCheck2S()
        System.Windows.Forms.Application.DoEvents()

        '表面拘束
        If NboundS > 0 Then
            For i = 1 To NboundS
                nb = KBsurf(i, 1)
                If nb < 1 Or nb > Nelem Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  面拘束番号" & Str(i) & "で"
                    astr(num) = tx & " 要素番号が" & Str(nb) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
                ni = KBsurf(i, 2)
                ' Faces are numbered 1 to 6. Only a valid face number is looked up in KSelem,
                ' where 1 marks a face shared with another element.
                If ni < 1 Or ni > n Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  面拘束番号" & Str(i) & "で"
                    astr(num) = tx & " 面番号が" & Str(ni) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                Else
                    If KSelem(nb, ni) > 0 Then
                        num = num + 1
                        tx = "Error" & LTrim(Str(num))
                        tx = tx & "  面拘束番号" & Str(i) & "で"
                        astr(num) = tx & " 内部面が指定されています！"
                        If num = 10 Then
                            ErrorDisp(1, num, astr)
                            Exit Sub
                        End If
                    End If
                End If

                k = 0
                For nj = 1 To 3
                    If JdirectS(i, nj) <> 0 Then
                        k = 1
                        ivec(nj) = 1
                    End If
                Next

                If k = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  面拘束番号" & Str(i) & "で"
                    astr(num) = tx & " 拘束がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        End If

        '集中荷重
        If Nforce > 0 Then
            For i = 1 To Nforce
                nb = KPforce(i)
                If nb < 1 Or nb > Npoint Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  荷重節点の番号" & Str(i) & "で"
                    astr(num) = tx & " 節点番号が" & Str(nb) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
                ' A node load needs at least one nonzero component.
                k = 0
                For j = 1 To 3
                    If Force(i, j) <> 0! Then
                        k = 1
                        Exit For
                    End If
                Next

                If k = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  荷重節点の番号" & Str(i) & "で"
                    astr(num) = tx & " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        End If

        '座標位置荷重
        If NforceA > 0 Then
            ' Position loads are checked only for a nonzero vector; their coordinates are not
            ' tested here.
            For i = 1 To NforceA
                k = 0
                For j = 1 To Ndim
                    If ForceA(i, j) <> 0 Then
                        k = 1
                        Exit For
                    End If
                Next
                If k = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  座標位置荷重の荷重番号" & Str(i) & "で"
                    astr(num) = tx & " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        End If

        '分布荷重
        If Nsurf > 0 Then
            For i = 1 To Nsurf
                nb = KPsurf(i, 1)
                If nb < 1 Or nb > Nelem Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  表面分布荷重番号" & Str(i) & "で"
                    astr(num) = tx & " 要素番号が" & Str(nb) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
                ni = KPsurf(i, 2)
                If ni < 1 Or ni > n Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  表面分布荷重番号" & Str(i) & "で"
                    astr(num) = tx & " 面番号が" & Str(ni) & ch2
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                Else
                    If KSelem(nb, ni) > 0 Then
                        num = num + 1
                        tx = "Error" & LTrim(Str(num))
                        tx = tx & "  表面分布荷重番号" & Str(i) & "で"
                        astr(num) = tx & " 内部面が指定されています！"
                        If num = 10 Then
                            ErrorDisp(1, num, astr)
                            Exit Sub
                        End If
                    End If
                End If
                ' The surface load value only has to be nonzero; its sign is free.
                If Pnorm(i) = 0! Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  表面分布荷重番号" & Str(i) & "で"
                    astr(num) = tx & " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        End If

        'バネ拘束
        If Nspring > 0 Then
            ' The first spring node must exist. The second is optional (0 or less), but when it is
            ' positive it must exist and differ from the first.
            For i = 1 To Nspring
                For j = 1 To 2
                    nb = KPspring(i, j)
                    If j = 1 Then
                        If nb < 1 Or nb > Npoint Then
                            num = num + 1
                            tx = "Error" & LTrim(Str(num))
                            tx = tx & "  バネ支持No." & Str(i) & "で"
                            astr(num) = tx & " 節点番号が" & Str(nb) & ch2
                            If num = 10 Then
                                ErrorDisp(1, num, astr)
                                Exit Sub
                            End If
                        End If
                    Else
                        If nb > 0 Then
                            If nb < 1 Or nb > Npoint Then
                                num = num + 1
                                tx = "Error" & LTrim(Str(num))
                                tx = tx & "  バネ支持No." & Str(i) & "で"
                                astr(num) = tx & " 節点番号2が" & Str(nb) & ch2
                                If num = 10 Then
                                    ErrorDisp(1, num, astr)
                                    Exit Sub
                                End If
                            ElseIf nb = KPspring(i, 1) Then
                                num = num + 1
                                tx = "Error" & LTrim(Str(num))
                                tx = tx & "  バネ支持No." & Str(i) & "で"
                                astr(num) = tx & " 節点番号1、2共" & Str(nb) & ch2
                                If num = 10 Then
                                    ErrorDisp(1, num, astr)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

                ' At least one nonzero spring constant is required.
                nst = 0
                For j = 1 To 3
                    If Cspring(i, j) <> 0! Then
                        nst = 1
                        Exit For
                    End If
                Next
                If nst = 0 Then
                    num = num + 1
                    tx = "Error" & LTrim(Str(num))
                    tx = tx & "  バネ支持No." & Str(i) & "で"
                    astr(num) = tx & " バネ定数がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, astr)
                        Exit Sub
                    End If
                End If
            Next
        End If

        ' Gravity loading needs a nonzero multiplier in at least one direction.
        If KindGrav > 0 Then
            nst = 0
            For i = 1 To 3
                If GravMulti(i) <> 0 Then
                    nst = 1
                    Exit For
                End If
            Next
            If nst = 0 Then
                num = num + 1
                tx = "Error" & LTrim(Str(num))
                astr(num) = tx & "  自重のX,Y,Z軸方向の倍率が設定されていません！"
                If num = 10 Then
                    ErrorDisp(1, num, astr)
                    Exit Sub
                End If
            End If
        End If


        ' With no errors, a confirmation appears only when kdisp is 1; other callers read num
        ' instead.
        If num = 0 Then
            If kdisp = 1 Then
                tx = "データのエラーチェックが終了しました！"
                MsgBox(tx, MsgBoxStyle.OkOnly, "データＯＫ")
            End If
        Else
            ErrorDisp(0, num, astr)
        End If

    End Sub

    ''' <summary>
    ''' Asks whether unsaved changes may be dropped. ix returns 0 when KdataChange is 0, and
    ''' otherwise the MsgBoxResult of the Yes/No box. Answering Yes also clears KdataChange, so a
    ''' second call returns 0 without asking.
    ''' </summary>
    Public Sub DataStoreCheck(ByRef ix As Integer)
        Dim tx As String

        ix = 0
        If KdataChange > 0 Then
            tx = Fm & "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(tx, MsgBoxStyle.YesNo, "データ変更の警告")
            If ix = MsgBoxResult.Yes Then KdataChange = 0
        End If

    End Sub

    ''' <summary>
    ''' Reads the thermal data file in the order DfileOutU writes it: header, title, structure file
    ''' name and, when kind is positive, the temperature mode, expansion coefficients and
    ''' temperatures. With kind 0 only the first three items are read, so Nmat and Npoint need not
    ''' be set yet. With kind positive they must be set, since they size Alpha, TempInit and Temp. A
    ''' wrong header shows a message and returns without changing anything.
    ''' </summary>
    Public Sub DfileInputU(ByVal fxx As String, ByVal kind As Integer)

        Dim n1, n2 As Integer
        Dim fs1 As New System.IO.StreamReader(fxx)
        Dim astr() As String

        astr = fs1.ReadLine.Split(",")
        If astr(0) <> "プログラム名" Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
            fs1.Close()
            Exit Sub
        End If

        If astr(1) <> "AnIsoHeatSt" Then
            MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            fs1.Close()
            Exit Sub
        End If

        'タイトル
        Title = fs1.ReadLine

        astr = fs1.ReadLine.Split(",")
        ' Column 1 of this line is the structure file name, which goes into Fstruct.
        Fstruct = astr(1)

        If kind > 0 Then

            astr = fs1.ReadLine.Split(",")
            KindTemp = CInt(astr(1))
            ReDim Alpha(Nmat, 3)

            ' A heading line precedes the coefficients; each material line holds αx, αy and αz in
            ' columns 1 to 3.
            fs1.ReadLine()
            For n1 = 1 To Nmat
                astr = fs1.ReadLine.Split(",")
                '線膨張係数
                For n2 = 1 To 3
                    Alpha(n1, n2) = CSng(astr(n2))
                Next
            Next

            fs1.ReadLine()
            ' KindTemp 0 gives initial and applied temperatures per node, and any other value
            ' gives them per material. Each follows a heading line, in columns 1 and 2.
            If KindTemp = 0 Then
                ReDim TempInit(Npoint), Temp(Npoint)
                For n1 = 1 To Npoint
                    astr = fs1.ReadLine.Split(",")
                    TempInit(n1) = CSng(astr(1))
                    Temp(n1) = CSng(astr(2))
                Next
            Else
                ReDim TempInit(Nmat), Temp(Nmat)
                For n1 = 1 To Nmat
                    astr = fs1.ReadLine.Split(",")
                    TempInit(n1) = CSng(astr(1))
                    Temp(n1) = CSng(astr(2))
                Next
            End If
        End If

        fs1.Close()

    End Sub

    ''' <summary>
    ''' Writes the thermal data file, overwriting any file of that name, in the order DfileInputU
    ''' reads it back, then confirms with a message box. Numbers go through Str, which puts a
    ''' leading space before non-negative values, so 5 is written as " 5".
    ''' </summary>
    Public Sub DfileOutU(ByVal fxx As String)

        Dim n1 As Integer
        Dim fs As New System.IO.StreamWriter(fxx)
        Dim sbuf As String

        sbuf = "プログラム名,AnIsoHeatSt"
        fs.WriteLine(sbuf)

        'タイトル
        fs.WriteLine(Title)

        ' The structure file name goes in column 1 after the label, which is where DfileInputU
        ' takes it from.
        sbuf = "[AnIsoFEM構造ﾌｧｲﾙ]," & Fstruct
        fs.WriteLine(sbuf)

        '温度設定方式　（0:節点　1:材料)
        sbuf = "温度設定方式（0:節点、1:材料）," & Str(KindTemp)
        fs.WriteLine(sbuf)

        '		材料特性
        fs.WriteLine("＜材料番号、αx、αy、αz＞")
        For n1 = 1 To Nmat
            sbuf = Str(n1) & "," & Str(Alpha(n1, 1)) & ","
            sbuf += Str(Alpha(n1, 2)) & "," & Str(Alpha(n1, 3))
            fs.WriteLine(sbuf)
        Next

        ' The temperature rows follow KindTemp: Npoint rows per node or Nmat rows per material,
        ' matching the branch DfileInputU takes.
        If KindTemp = 0 Then
            fs.WriteLine("＜節点番号、初期温度、負荷温度＞")
            For n1 = 1 To Npoint
                sbuf = Str(n1) & ",  " & Str(TempInit(n1))
                sbuf = sbuf & ",  " & Str(Temp(n1))
                fs.WriteLine(sbuf)
            Next
        Else
            fs.WriteLine("＜材料番号、初期温度、負荷温度＞")
            For n1 = 1 To Nmat
                sbuf = Str(n1) & ",  " & Str(TempInit(n1))
                sbuf = sbuf & ",  " & Str(Temp(n1))
                fs.WriteLine(sbuf)
            Next
        End If


        fs.Close()

        sbuf = "データをファイルへ保存しました。"
        MsgBox(sbuf, MsgBoxStyle.OkOnly, "ファイル保存完了")

    End Sub

    ''' <summary>
    ''' Returns the largest absolute displacement component over the nodes of the displayed elements
    ''' k1 to k2, with displacements in tdb(node, 1 to 3). It returns 0 when no element is displayed
    ''' or all values are zero.
    ''' </summary>
    Public Function DispMax(ByVal k1 As Integer, ByRef k2 As Integer, ByRef tdb(,) As Single) As Single
        Dim ni, nb, m, np As Integer
        Dim tb, tmax As Single

        If KindElem = 0 Then
            np = 20
        End If

        tmax = 0.0!
        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                For ni = 1 To np
                    m = NNelem(nb, ni)
                    For j = 1 To 3
                        tb = Math.Abs(tdb(m, j))
                        If tb > tmax Then
                            tmax = tb
                        End If
                    Next
                Next
            End If
        Next

        DispMax = tmax

    End Function

    ''' <summary>
    ''' Sets ratio to the display magnification for displacements tfdb over the displayed elements
    ''' KE1 to KE2. AxisCheck puts the model's largest extent into dmin and overwrites AxisMin and
    ''' AxisMax; the largest displacement divided by that extent goes to AdjustRatio. For example,
    ''' an extent of 1000 and a largest displacement of 0.2 give 0.0002 and a magnification of 250.
    ''' </summary>
    Public Sub DispRateSet(ByRef ratio As Single, ByVal tfdb(,) As Single)
        Dim dmax, dmin As Single

        AxisCheck(KE1, KE2, dmin, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        dmax = DispMax(KE1, KE2, tfdb)

        ratio = dmax / dmin
        AdjustRatio(ratio)

    End Sub

    ''' <summary>
    ''' Decides which of two faces is nearer the eye: the face in KsurfPoint or the one whose eight
    ''' nodes are in kbuf. ic is 0 when the KsurfPoint face is nearer and 1 otherwise. The test uses
    ''' the first pair of corner-to-corner edges, one from each face, that cross on the screen; if
    ''' none cross, the faces' corner centroids are compared.
    ''' </summary>
    Public Sub DistComp(ByRef ic As Integer, ByVal kbuf() As Integer)
        Dim merck As Integer
        Dim ni, nj, np1, np2, nc1, nc2, mt, npmax As Integer
        Dim eps1, xcro, ycro, dbx, dbxy, distc1, distc2 As Single
        Dim distx, disty, distz, xpoint As Single
        Dim xp(2), yp(2), xpc(2), ypc(2) As Single

        If KindElem = 0 Then
            npmax = 8
            xpoint = 0.25
        End If

        ic = -1

        ' Edges join consecutive corners at positions 1, 3, 5 and 7, with 7 wrapping back to 1.
        For ni = 1 To (npmax - 1) Step 2
            np1 = KsurfPoint(ni)
            mt = ni + 2
            If mt > npmax Then
                mt = 1
            End If
            np2 = KsurfPoint(mt)
            xp(1) = Xscreen(np1)
            yp(1) = Yscreen(np1)
            xp(2) = Xscreen(np2)
            yp(2) = Yscreen(np2)

            distx = Xmodel(np1) - Xmodel(np2)
            disty = Ymodel(np1) - Ymodel(np2)
            distz = Zmodel(np1) - Zmodel(np2)

            ' eps1 is 1e-4 of the edge's length in model coordinates and is passed to CrosPoint as
            ' its tolerance.
            eps1 = 0.0001 * Math.Sqrt(distx * distx + disty * disty + distz * distz)
            For nj = 1 To (npmax - 1) Step 2
                nc1 = kbuf(nj)
                mt = nj + 2
                If mt > npmax Then
                    mt = 1
                End If
                nc2 = kbuf(mt)
                merck = 0
                ' Edges that share an end node always meet on screen, so such pairs are skipped.
                If np1 = nc1 Or np1 = nc2 Then
                    merck = 1
                ElseIf np2 = nc1 Or np2 = nc2 Then
                    merck = 1
                End If
                If merck = 0 Then
                    xpc(1) = Xscreen(nc1)
                    ypc(1) = Yscreen(nc1)
                    xpc(2) = Xscreen(nc2)
                    ypc(2) = Yscreen(nc2)

                    CrosPoint(xcro, ycro, eps1, xp, yp, xpc, ypc)
                    ' The screen fractions xcro and ycro serve as weights to place the crossing on
                    ' each edge in model coordinates. The squared distances of those two points
                    ' from the eye at (0, -Rlenmodel, Eyeh) decide the result, and a tie gives 1.
                    If xcro >= 0 Then
                        distx = (1.0! - xcro) * Xmodel(np1) + xcro * Xmodel(np2)
                        disty = (1.0! - xcro) * Ymodel(np1) + xcro * Ymodel(np2) + Rlenmodel
                        distz = (1.0! - xcro) * Zmodel(np1) + xcro * Zmodel(np2) - Eyeh
                        distc2 = distx * distx + disty * disty + distz * distz

                        distx = (1.0! - ycro) * Xmodel(nc1) + ycro * Xmodel(nc2)
                        disty = (1.0! - ycro) * Ymodel(nc1) + ycro * Ymodel(nc2) + Rlenmodel
                        distz = (1.0! - ycro) * Zmodel(nc1) + ycro * Zmodel(nc2) - Eyeh
                        distc1 = distx * distx + disty * disty + distz * distz
                        If distc2 < distc1 Then
                            ic = 0
                        Else
                            ic = 1
                        End If
                        ' merck = -1 ends the outer loop at the first decisive crossing.
                        merck = -1
                        Exit For
                    End If
                End If
            Next

            If merck < 0 Then
                Exit For
            End If
        Next

        ' When no crossing decided ic, xpoint 0.25 averages the four corners of each face. The
        ' face whose centroid is closer to the eye counts as nearer, and a tie again gives 1.
        If ic >= 0 Then
            Exit Sub
        End If

        '判定不可の場合
        distc1 = 0.0
        distc2 = 0.0
        distz = 0.0
        For ni = 1 To (npmax - 1) Step 2
            nc1 = KsurfPoint(ni)
            distc1 = distc1 + Xmodel(nc1)
            distc2 = distc2 + Ymodel(nc1)
            distz = distz + Zmodel(nc1)
        Next
        distc1 = xpoint * distc1
        distc2 = xpoint * distc2 + Rlenmodel
        distz = xpoint * distz - Eyeh
        dbx = distc1 * distc1 + distc2 * distc2 + distz * distz

        distc1 = 0.0
        distc2 = 0.0
        distz = 0.0
        For ni = 1 To (npmax - 1) Step 2
            nc1 = kbuf(ni)
            distc1 = distc1 + Xmodel(nc1)
            distc2 = distc2 + Ymodel(nc1)
            distz = distz + Zmodel(nc1)
        Next
        distc1 = xpoint * distc1
        distc2 = xpoint * distc2 + Rlenmodel
        distz = xpoint * distz - Eyeh
        dbxy = distc1 * distc1 + distc2 * distc2 + distz * distz
        If dbx < dbxy Then
            ic = 0
        Else
            ic = 1
        End If

    End Sub

    ''' <summary>
    ''' Draws the mouse rectangle in dark grey from the corners in Xmouse and Ymouse, ordered so
    ''' that width and height are not negative. The values are used as pixel positions, so this
    ''' belongs before MouseCalc replaces them with model coordinates.
    ''' </summary>
    Public Sub DrawFocusRect(ByRef gr As System.Drawing.Graphics)

        Dim mxy1, mxy2 As System.Drawing.Point
        Dim mrect As System.Drawing.Rectangle

        If Xmouse(1) <= Xmouse(2) Then
            mxy1.X = CInt(Xmouse(1))
            mxy2.X = CInt(Xmouse(2))
        Else
            mxy1.X = CInt(Xmouse(2))
            mxy2.X = CInt(Xmouse(1))
        End If
        If Ymouse(1) <= Ymouse(2) Then
            mxy1.Y = CInt(Ymouse(1))
            mxy2.Y = CInt(Ymouse(2))
        Else
            mxy1.Y = CInt(Ymouse(2))
            mxy2.Y = CInt(Ymouse(1))
        End If
        mrect.X = mxy1.X
        mrect.Y = mxy1.Y
        mrect.Width = mxy2.X - mxy1.X
        mrect.Height = mxy2.Y - mxy1.Y

        'Graphicsオブジェクトのメソッドを呼び出す
        gr.DrawRectangle(Pens.DarkGray, mrect)

    End Sub

    ''' <summary>
    ''' Draws label aa at (xb, yb) in purple over four white copies shifted one pixel left, right,
    ''' up and down, so the purple text gets a white outline.
    ''' </summary>
    Public Sub DrawNodeVar(ByRef gr As System.Drawing.Graphics, ByVal aa As String, ByVal xb As Single, ByVal yb As Single)

        Dim xvar, yvar As Single
        Dim myFont As New System.Drawing.Font("ＭＳ ゴシック", 10, FontStyle.Bold)

        xvar = xb - 1
        yvar = yb
        gr.DrawString(aa, myFont, Brushes.White, xvar, yvar)
        xvar = xb + 1
        gr.DrawString(aa, myFont, Brushes.White, xvar, yvar)

        xvar = xb
        yvar = yb - 1
        gr.DrawString(aa, myFont, Brushes.White, xvar, yvar)
        yvar = yb + 1
        gr.DrawString(aa, myFont, Brushes.White, xvar, yvar)

        gr.DrawString(aa, myFont, Brushes.Purple, xb, yb)

    End Sub

    ''' <summary>
    ''' Chooses XYscale, in pixels per model unit, so that xmin to xmax fits in xlen and ymin to
    ''' ymax fits in ylen, allowing for the pixel aspect ratio Cfix = dpiyb / dpixb. The smaller of
    ''' the two scales wins. A zero range on one axis leaves the choice to the other, and if both
    ''' are zero XYscale becomes 0. Example with equal dpi: xlen 800 over a range of 100 gives 8 and
    ''' ylen 600 over 50 gives 12, so XYscale is 8.
    ''' </summary>
    Public Sub DrawScale(ByVal dpixb As Single, ByVal dpiyb As Single, ByVal xlen As Single, ByVal ylen As Single, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
        Dim xl, yl, dx, dy As Single

        Cfix = dpiyb / dpixb

        dx = xmax - xmin
        dy = ymax - ymin
        If Cfix < 1 Then
            If dx <> 0 Then
                xl = xlen / dx
            End If
            If dy <> 0 Then
                yl = ylen / dy / Cfix
            End If
        Else
            If dx <> 0 Then
                xl = Cfix * xlen / dx
            End If
            If dy <> 0 Then
                yl = ylen / dy
            End If
        End If

        If dx = 0 Then
            XYscale = yl
        ElseIf dy = 0 Then
            XYscale = xl
        Else
            If yl < xl Then
                XYscale = yl
            Else
                XYscale = xl
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sizes the per-node display arrays to Npoint and KdrawElem to Nelem, clearing earlier
    ''' contents. It then resets the display state: all elements shown over the range 1 to Nelem,
    ''' number labels and material display off, and Rlenmax and DistFactor set to 0. It must run
    ''' after the structure file is read and before PerspecCalc or CoordiChange write into these
    ''' arrays.
    ''' </summary>
    Public Sub Elem3DPrep()

        '要素と節点の数
        ReDim KdrawElem(Nelem), Xmodel(Npoint), Ymodel(Npoint), Zmodel(Npoint), Xscreen(Npoint), Yscreen(Npoint)
        ReDim Xview(Npoint), Yview(Npoint), Zview(Npoint)

        KE1 = 1
        KE2 = Nelem
        KnumDisp = 0
        KnumSize = 8

        For nb = KE1 To KE2
            KdrawElem(nb) = 1
        Next

        '表示節点・要素番号
        KrearTreat = 1
        KdispENum = 0
        KdispPNum = 0
        KdispSNum = 0

        KdispMat = 0

        Rlenmax = 0.0
        DistFactor = 0.0

    End Sub

    ''' <summary>
    ''' Tests whether global point (xb, yb, zb) lies in element ie; ic returns 1 if it does and 0 if
    ''' not. The element's node coordinates are copied into XE, YE, ZE, and a bounding box widened
    ''' by EpsL quickly rejects far points. For the rest, KHSolver searches from (0.2, 0.2, 0.2) for
    ''' the local coordinates that map closest to the point, which is accepted when |s|, |t| and |u|
    ''' are all below epsx1(klevel): 1.001 for klevel 0 and 1.05 for klevel 1.
    ''' </summary>
    Public Sub ElemCheck(ByRef ic As Integer, ByVal ie As Integer, ByVal klevel As Integer, ByRef s As Single, ByRef t As Single, ByRef u As Single, ByVal xb As Single, ByVal yb As Single, ByVal zb As Single)
        Dim ni, nj, nk, np As Integer
        Dim r1, r2, su, sb, sh, ui, ut, uh As Single
        Dim epsx1(1), epsx2(1) As Single
        Dim ng As Integer

        epsx1(0) = 1.001
        epsx1(1) = 1.05
        epsx2(0) = -0.001
        epsx2(1) = -0.05

        If KindElem = 0 Then
            np = 20
        End If

        ic = 0

        ' sb/sh, ut/uh and ui/su track the minimum and maximum X, Y and Z of the element's 20
        ' nodes.
        For nj = 1 To np
            nk = NNelem(ie, nj)
            XE(nj) = Xdata(nk)
            YE(nj) = Ydata(nk)
            ZE(nj) = Zdata(nk)
            If nj = 1 Then
                sb = XE(1)
                sh = sb
                ut = YE(1)
                uh = ut
                ui = ZE(1)
                su = ui
            Else
                If XE(nj) < sb Then
                    sb = XE(nj)
                ElseIf XE(nj) > sh Then
                    sh = XE(nj)
                End If
                If YE(nj) < ut Then
                    ut = YE(nj)
                ElseIf YE(nj) > uh Then
                    uh = YE(nj)
                End If
                If ZE(nj) < ui Then
                    ui = ZE(nj)
                ElseIf ZE(nj) > su Then
                    su = ZE(nj)
                End If
            End If
        Next

        ni = 0
        If xb < sb - EpsL Then
            ni = 1
        ElseIf xb > sh + EpsL Then
            ni = 1
        End If
        If ni = 0 Then
            If yb < ut - EpsL Then
                ni = 1
            ElseIf yb > uh + EpsL Then
                ni = 1
            End If
        End If
        If ni = 0 Then
            If zb < ui - EpsL Then
                ni = 1
            ElseIf zb > su + EpsL Then
                ni = 1
            End If
        End If

        ' s, t and u change only when the bounding-box test passes; otherwise they keep the
        ' caller's values.
        If ni = 0 Then
            s = 0.2
            t = 0.2
            u = 0.2

            ' The decision rests on the returned s, t and u, not on how close the mapped point
            ' came.
            KHSolver(ng, 100, r1, r2, s, t, u, xb, yb, zb)
            If KindElem = 0 Then
                If s > -epsx1(klevel) And s < epsx1(klevel) Then
                    If t > -epsx1(klevel) And t < epsx1(klevel) Then
                        If u > -epsx1(klevel) And u < epsx1(klevel) Then
                            ic = 1
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds the first element, in number order, that contains point (xi, yi, zi). It makes a full
    ''' pass with the tight 1.001 tolerance and, only if none matched, a second pass with the looser
    ''' 1.05. kelem returns the element, or 0. s, t and u are left as the last ElemCheck call set
    ''' them, which for a match are the point's local coordinates in that element.
    ''' </summary>
    Public Sub ElemFA(ByRef kelem As Integer, ByRef s As Single, ByRef t As Single, ByRef u As Single, ByVal xi As Single, ByVal yi As Single, ByVal zi As Single)
        Dim ic, ke, i, istep As Integer

        kelem = 0

        For i = 1 To 2
            If i = 1 Then
                ic = 0
            Else
                ic = 1
            End If
            For ke = 1 To Nelem
                ElemCheck(istep, ke, ic, s, t, u, xi, yi, zi)
                If istep > 0 Then
                    kelem = ke
                    Exit For
                End If
            Next
            If kelem > 0 Then
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets icc to 1 when elements ie and ib share a corner node (positions 1, 3, 5, 7, 13, 15, 17,
    ''' 19). Otherwise icc is left unchanged, so the caller must set it to 0 first, as InnerCheck2
    ''' does.
    ''' </summary>
    Public Sub ElemRelation(ByRef icc As Integer, ByVal ie As Integer, ByVal ib As Integer)
        Dim nj, nh, n1, n2 As Integer

        If KindElem = 0 Then
            For nj = 1 To 7 Step 2
                n1 = NNelem(ie, nj)
                For nh = 1 To 7 Step 2
                    n2 = NNelem(ib, nh)
                    If n1 = n2 Then
                        icc = 1
                        Exit Sub
                    End If
                Next
                For nh = 13 To 19 Step 2
                    n2 = NNelem(ib, nh)
                    If n1 = n2 Then
                        icc = 1
                        Exit Sub
                    End If
                Next
            Next
            For nj = 13 To 19 Step 2
                n1 = NNelem(ie, nj)
                For nh = 1 To 7 Step 2
                    n2 = NNelem(ib, nh)
                    If n1 = n2 Then
                        icc = 1
                        Exit Sub
                    End If
                Next
                For nh = 13 To 19 Step 2
                    n2 = NNelem(ib, nh)
                    If n1 = n2 Then
                        icc = 1
                        Exit Sub
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Narrows the display to the elements whose 20 nodes all lie in the mouse rectangle, using the
    ''' positions in xsb and ysb. Only elements already displayed are tested, and one failing node
    ''' hides an element. k1 and k2 return the lowest and highest element kept. When none is kept,
    ''' both are 0 and the previous KdrawElem flags are restored from drawbuf.
    ''' </summary>
    Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer, ByRef xsb() As Single, ByRef ysb() As Single)
        Dim dxis, dn As Single
        Dim nb, ni, nj, np, nc, ne, nf As Integer
        Dim drawbuf() As Integer

        ReDim drawbuf(Nelem)

        If KindElem = 0 Then
            np = 20
        End If

        nc = 0
        For nb = 1 To Nelem
            drawbuf(nb) = KdrawElem(nb)
            If KdrawElem(nb) > 0 Then
                For ni = 1 To np
                    nj = NNelem(nb, ni)
                    dxis = xsb(nj) - Xmouse(1)
                    dn = xsb(nj) - Xmouse(2)
                    ' X must lie between Xmouse(1) and Xmouse(2), and Y between Ymouse(2) and
                    ' Ymouse(1). After MouseCalc, dragging right and downward gives that order,
                    ' because model Y grows upward.
                    If dxis >= 0 And dn <= 0 Then
                        dxis = ysb(nj) - Ymouse(2)
                        dn = ysb(nj) - Ymouse(1)
                        If dxis >= 0 And dn <= 0 Then
                            ' An element counts as kept only after its last node passes.
                            If ni = np Then
                                KdrawElem(nb) = 1
                                If nc = 0 Then
                                    nc = 1
                                    ne = nb
                                    nf = nb
                                Else
                                    If nb < ne Then
                                        ne = nb
                                    ElseIf nb > nf Then
                                        nf = nb
                                    End If
                                End If
                            End If
                        Else
                            KdrawElem(nb) = 0
                            Exit For
                        End If
                    Else
                        KdrawElem(nb) = 0
                        Exit For
                    End If
                Next
            End If
        Next

        k1 = ne
        k2 = nf
        If k1 = 0 Then
            For nb = 1 To Nelem
                KdrawElem(nb) = drawbuf(nb)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Shows messages 1 to num of abuf, one per line, in a single box. kind above 0 adds the notice
    ''' that checking was abandoned.
    ''' </summary>
    Private Sub ErrorDisp(ByVal kind As Integer, ByVal num As Integer, ByRef abuf() As String)
        Dim i As Integer
        Dim txt, ch As String

        ch = vbCrLf

        txt = ""
        For i = 1 To num
            txt = txt & abuf(i) & ch
        Next
        If kind > 0 Then
            txt = txt & "データチェックを打切りました！！"
        End If

        MsgBox(txt, MsgBoxStyle.OkOnly, "データエラー")

    End Sub

    ''' <summary>
    ''' Marks with KSelem = -1 each face of the displayed elements k1 to k2 that faces away from the
    ''' eye. Only faces still at 0 are tested, so OuterReset must clear old marks before a new view
    ''' is checked. The face centre is the mean of its mid-side nodes (positions 2, 4, 6, 8 of
    ''' SurfaceSet's list), and the normal is the cross product of the vectors from the centre to
    ''' positions 2 and 4. A dot product of 0 or less with the direction to the eye at (0,
    ''' -Rlenmodel, Eyeh) marks the face.
    ''' </summary>
    Public Sub EyeCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef xmb() As Single, ByRef ymb() As Single, ByRef zmb() As Single)
        Dim m, nb, nd, np, npk, ntp As Integer
        Dim distx, disty, distz, rr, rd, xb, yb, zb As Single
        Dim nor0(3), pnor0(3), xpos(3), ypos(3), zpos(3) As Single

        If KindElem = 0 Then
            npk = 6
            np = 8
            ntp = 4
        End If

        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                '表示を行う要素
                For m = 1 To npk
                    If KSelem(nb, m) = 0 Then
                        '面判定データ
                        '		面情報取得
                        If KindElem = 0 Then
                            ' The sign of the normal comes from the node order SurfaceSet gives
                            ' each face, so that order decides which side counts as the front.
                            SurfaceSet(nb, m, KsurfPoint)
                        End If
                        '		中心位置データ
                        xb = 0
                        yb = 0
                        zb = 0
                        For n = 2 To np Step 2
                            nd = KsurfPoint(n)
                            xb += xmb(nd)
                            yb += ymb(nd)
                            zb = zb + zmb(nd) - Eyeh
                            If n = 2 Then
                                xpos(2) = xmb(nd)
                                ypos(2) = ymb(nd)
                                zpos(2) = zmb(nd) - Eyeh
                            ElseIf n = 4 Then
                                xpos(3) = xmb(nd)
                                ypos(3) = ymb(nd)
                                zpos(3) = zmb(nd) - Eyeh
                            End If
                        Next
                        '		中心データ
                        xpos(1) = xb / ntp
                        ypos(1) = yb / ntp
                        zpos(1) = zb / ntp
                        '		目線方向単位ベクトル
                        distx = -xpos(1)
                        ' This is the unit vector from the face centre toward the eye; zpos
                        ' already has Eyeh subtracted.
                        disty = -(Rlenmodel + ypos(1))
                        distz = -zpos(1)
                        rr = Math.Sqrt(distx * distx + disty * disty + distz * distz)
                        nor0(1) = distx / rr
                        nor0(2) = disty / rr
                        nor0(3) = distz / rr
                        '		面法線単位ベクトル
                        distx = (ypos(2) - ypos(1)) * (zpos(3) - zpos(1))
                        distx = distx - (zpos(2) - zpos(1)) * (ypos(3) - ypos(1))
                        disty = (zpos(2) - zpos(1)) * (xpos(3) - xpos(1))
                        disty = disty - (xpos(2) - xpos(1)) * (zpos(3) - zpos(1))
                        distz = (xpos(2) - xpos(1)) * (ypos(3) - ypos(1))
                        distz = distz - (ypos(2) - ypos(1)) * (xpos(3) - xpos(1))
                        rr = Math.Sqrt(distx * distx + disty * disty + distz * distz)
                        pnor0(1) = distx / rr
                        pnor0(2) = disty / rr
                        pnor0(3) = distz / rr
                        rd = 0.0!
                        For i = 1 To 3
                            rd = rd + nor0(i) * pnor0(i)
                        Next
                        If rd <= 0.0! Then
                            KSelem(nb, m) = -1
                        End If
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns fxx without the extension of the file's own name, that is up to, but not including,
    ''' its last dot after the last \ or /. With no such dot, the whole string is returned.
    ''' </summary>
    Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
        Dim i As Integer

        i = InStrRev(fxx, ".")
        ' A dot before the last separator belongs to a folder name, so for "C:\a.b\c" the whole
        ' string is returned.
        If i > InStrRev(fxx, "\") And i > InStrRev(fxx, "/") Then
            fxb = Left(fxx, i - 1)
        Else
            fxb = fxx
        End If

    End Sub

    ''' <summary>
    ''' Returns free physical memory in kilobytes, read through the VB runtime.
    ''' </summary>
    Public Function FreeMemoryGet() As Single
        FreeMemoryGet = CSng(My.Computer.Info.AvailablePhysicalMemory / 1024)
    End Function

    ''' <summary>
    ''' Within the displayed elements k1 to k2, finds faces shared by two elements and marks both
    ''' faces with KSelem = 1 and their four edges in KinnerLine, which is first cleared and resized
    ''' to 12 × Nelem. Existing KSelem values are otherwise kept. ivec only stops a face from being
    ''' matched twice within one call.
    ''' </summary>
    Public Sub InnerCheck2(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim merck As Integer
        Dim n, ng, nd, ni, nj, nm, mt, ne, ke, kp, nx, np, nc, nk, ns As Integer
        Dim kpo(8) As Integer
        Dim ivec(,) As Integer

        If KindElem = 0 Then
            n = 6
            nc = 4
            np = 7
            ReDim KinnerLine(12 * Nelem)
        End If

        ReDim ivec(Nelem, n)

        For ni = k1 To (k2 - 1)

            If KdrawElem(ni) > 0 Then

                For nj = 1 To n
                    If nj = 1 Then
                        ne = 0
                    End If

                    If ivec(ni, nj) = 0 Then

                        If KindElem = 0 Then
                            SurfaceSet(ni, nj, KsurfPoint)
                        End If

                        merck = 0
                        For nk = (ni + 1) To k2
                            If KdrawElem(nk) > 0 Then
                                ' ne caches ElemRelation's corner-sharing test. It is reset for
                                ' each new element ni and after any hidden candidate. Once a
                                ' candidate sharing a corner is found, later candidates are
                                ' compared face by face without calling ElemRelation again.
                                If ne = 0 Then
                                    ElemRelation(ne, ni, nk)
                                End If
                                If ne > 0 Then
                                    For nm = 1 To n
                                        If ivec(nk, nm) = 0 Then
                                            If KindElem = 0 Then
                                                SurfaceSet(nk, nm, kpo)
                                            End If
                                            ' Two faces match when the first corner of ni's face
                                            ' appears among the corners of nk's face and the
                                            ' remaining corners follow it in reverse. Positions 3,
                                            ' 5, 7 of one face are checked against stepping back
                                            ' by two, with wrap, in the other. For example, if the
                                            ' first corner is at position 5 of kpo, then positions
                                            ' 3, 5, 7 must equal kpo positions 3, 1, 7.
                                            ke = KsurfPoint(1)
                                            mt = 0
                                            For kp = 1 To np Step 2
                                                If ke = kpo(kp) Then
                                                    nx = kp
                                                    For ng = 3 To np Step 2
                                                        nx = nx - 2
                                                        If nx < 1 Then
                                                            nx = np
                                                        End If
                                                        If KsurfPoint(ng) <> kpo(nx) Then
                                                            mt = 1
                                                            Exit For
                                                        End If
                                                    Next
                                                    If mt = 0 Then
                                                        merck = 1
                                                        KSelem(ni, nj) = 1
                                                        KSelem(nk, nm) = 1
                                                        ivec(ni, nj) = 1
                                                        ivec(nk, nm) = 1
                                                        ' Each of the face's four sides is mapped to its
                                                        ' edge number by KSideLine.
                                                        For nd = 1 To nc
                                                            ns = KSideLine(ni, nj, nd)
                                                            KinnerLine(ns) = 1
                                                            ns = KSideLine(nk, nm, nd)
                                                            KinnerLine(ns) = 1
                                                        Next
                                                    End If
                                                    ' Once the first corner has been found, no other
                                                    ' position is tried, whether the remaining corners
                                                    ' matched or not.
                                                    Exit For
                                                End If
                                            Next
                                            If merck = 1 Then
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If merck = 1 Then
                                        Exit For
                                    End If
                                End If
                            Else
                                ne = 0
                            End If
                        Next
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds KSelem for all elements. Every face starts at 0, and faces shared by two elements
    ''' become 1, so any -1 marks from EyeCheck are cleared as well. Each unmatched face is compared
    ''' with every unmatched face of every later element, so the work grows with the square of
    ''' Nelem. Unlike InnerCheck2, it compares all eight nodes of a face and sets no edge flags.
    ''' </summary>
    Private Sub InnerCheck2S()
        Dim mt, ni, nj, nm, nn, nx, np1, np2, nc1, nc2, nb1, nb2 As Integer
        Dim kpo(8) As Integer
        Dim ivec(,) As Integer

        If KindElem = 0 Then
            nc1 = 6
            nc2 = 8
        End If

        ReDim ivec(Nelem, nc1)

        ReDim KSelem(Nelem, nc1)

        For ni = 1 To Nelem

            For nj = 1 To nc1

                If ivec(ni, nj) = 0 Then

                    If KindElem = 0 Then
                        SurfaceSet(ni, nj, KsurfPoint)
                    End If

                    nb1 = 0
                    For nm = (ni + 1) To Nelem
                        For nn = 1 To nc1

                            If ivec(nm, nn) = 0 Then

                                If KindElem = 0 Then
                                    SurfaceSet(nm, nn, kpo)
                                End If

                                np1 = KsurfPoint(1)
                                nb2 = 0
                                ' The first node of ni's face is looked for at all eight positions
                                ' of the other face. From there, positions 2 to 8 must match the
                                ' other face read backward one step at a time, with wrap, so two
                                ' faces match only when they list the same nodes in opposite
                                ' directions.
                                For np2 = 1 To nc2

                                    If np1 = kpo(np2) Then
                                        nx = np2
                                        For mt = 2 To nc2
                                            nx = nx - 1
                                            If nx < 1 Then
                                                nx = nc2
                                            End If
                                            If KsurfPoint(mt) <> kpo(nx) Then
                                                nb2 = 1
                                                Exit For
                                            End If
                                        Next
                                        If nb2 = 0 Then
                                            nb1 = 1
                                            KSelem(ni, nj) = 1
                                            KSelem(nm, nn) = 1
                                            ivec(ni, nj) = 1
                                            ivec(nm, nn) = 1
                                            Exit For
                                        End If
                                    End If
                                Next

                                If nb1 = 1 Then
                                    Exit For
                                End If
                            End If
                        Next
                        If nb1 = 1 Then
                            Exit For
                        End If
                    Next
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Uses Shape, Ds, Dt and Du from ShapeFunc (called with kind above 0) and the node data in XE,
    ''' YE, ZE to build the Jacobian and the global derivatives at the current point. When istage is
    ''' not 0, it also interpolates coordinates and the two temperature sets at that point into XG,
    ''' YG, ZG, TempG and TempIG(numg). dj returns the determinant. A determinant of 0 or below
    ''' shows a message naming the element and point, and End then terminates the program.
    ''' </summary>
    Public Sub JacobElem(ByVal ie As Integer, ByVal istage As Integer, ByVal numg As Integer, ByRef dj As Double)
        Dim tip As String
        Dim i, j, ni, np As Integer
        Dim f, ft, fx As Double

        If KindElem = 0 Then
            np = 20
        End If

        For i = 1 To 3
            For j = 1 To 3
                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0
            Next
        Next

        If istage <> 0 Then
            XG(numg) = 0.0
            YG(numg) = 0.0
            ZG(numg) = 0.0
            TempG(numg) = 0.0
            TempIG(numg) = 0.0

            For ni = 1 To np
                XG(numg) = XG(numg) + XE(ni) * Shape(ni)
                YG(numg) = YG(numg) + YE(ni) * Shape(ni)
                ZG(numg) = ZG(numg) + ZE(ni) * Shape(ni)
                TempG(numg) = TempG(numg) + TempE(ni) * Shape(ni)
                TempIG(numg) = TempIG(numg) + TempIE(ni) * Shape(ni)
            Next
        End If

        ' RJmat(r, c) sums each node's derivative along local axis r times its coordinate c, so
        ' row 1 holds ∂x/∂s, ∂y/∂s and ∂z/∂s.
        For ni = 1 To np
            For nj = 1 To 3
                Select Case nj
                    Case 1
                        fx = XE(ni)
                    Case 2
                        fx = YE(ni)
                    Case 3
                        fx = ZE(ni)
                End Select
                RJmat(1, nj) = RJmat(1, nj) + Ds(ni) * fx
                RJmat(2, nj) = RJmat(2, nj) + Dt(ni) * fx
                RJmat(3, nj) = RJmat(3, nj) + Du(ni) * fx
            Next
        Next

        ' RinvJ is the adjugate, the transposed cofactors: RJmat × RinvJ is dj times the identity,
        ' so dividing by dj later gives the inverse.
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

        ' The determinant is found by expanding along the first row of RJmat against the first
        ' column of the adjugate.
        ft = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        f = ft + RJmat(1, 3) * RinvJ(3, 1)
        dj = f

        If dj <= 0.0 Then
            tip = "計算実行エラー"
            MsgBox("要素" & LTrim(Str(ie)) & "（ガウス点" & LTrim(Str(numg)) & "）でヤコビアン体積が負か０になりました。", MsgBoxStyle.OkOnly, tip)
            End
        End If

        ' Dx, Dy, Dz = inverse Jacobian × (Ds, Dt, Du). For example, an element whose node
        ' coordinates are twice its local coordinates has RJmat = 2I, dj = 8 and RinvJ = 4I, so Dx
        ' = 4·Ds / 8 = Ds / 2.
        For ni = 1 To np
            For i = 1 To 3
                f = RinvJ(i, 1) * Ds(ni) + RinvJ(i, 2) * Dt(ni)
                f = (f + RinvJ(i, 3) * Du(ni)) / dj
                Select Case i
                    Case 1
                        Dx(ni) = f
                    Case 2
                        Dy(ni) = f
                    Case 3
                        Dz(ni) = f
                End Select
            Next
        Next

    End Sub

    ''' <summary>
    ''' Builds RJmat and its adjugate RinvJ from only the eight local nodes listed in knode, such as
    ''' a face list from SurfaceCond, using the Ds, Dt, Du and XE, YE, ZE already set. No
    ''' determinant or global derivatives are computed here.
    ''' </summary>
    Public Sub JacobElem2(ByVal ie As Integer, ByVal numg As Integer, ByRef dj As Double, ByVal knode() As Integer)
        Dim i, j, n, m, np As Integer
        Dim f As Double

        If KindElem = 0 Then
            np = 8
        End If

        For i = 1 To 3
            For j = 1 To 3
                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0
            Next
        Next

        For n = 1 To np
            m = knode(n)
            For j = 1 To 3
                Select Case j
                    Case 1
                        f = XE(m)
                    Case 2
                        f = YE(m)
                    Case 3
                        f = ZE(m)
                End Select
                RJmat(1, j) = RJmat(1, j) + Ds(m) * f
                RJmat(2, j) = RJmat(2, j) + Dt(m) * f
                RJmat(3, j) = RJmat(3, j) + Du(m) * f
            Next
        Next

        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

    End Sub

    ''' <summary>
    ''' Minimises CalFunc, the squared distance between the mapped point and (xc, yc, zc), over s, t
    ''' and u by a coordinate search that uses no derivatives. Each sweep tries, for each coordinate
    ''' in turn, one step down and one step up, sized as the current value times Dratio (at least
    ''' EpsX = 1e-4), and keeps a trial that improves on the best so far. A success multiplies that
    ''' coordinate's Dratio by CInc and a failure by CRed, unless the shrunk step would fall below
    ''' EpsX. k returns the number of sweeps, s0 the starting value and sfm the best value reached.
    ''' </summary>
    Public Sub KHSolver(ByRef k As Integer, ByVal kmax As Integer, ByRef s0 As Single, ByRef sfm As Single, ByRef s As Single, ByRef t As Single, ByRef u As Single, ByVal xc As Single, ByVal yc As Single, ByVal zc As Single)
        Dim i, j, kvar, kno, nd As Integer
        Dim var0, dvar, sft, hen1, hen2 As Single
        Dim epsx1() As Single, dtest1() As Single

        nd = 3

        Xvar(1) = s
        Xvar(2) = t
        Xvar(3) = u
        For i = 1 To nd
            Dratio(i) = 0.1
            EpsX(i) = 0.0001
        Next

        ReDim epsx1(nd), dtest1(nd)
        k = 0
        CalFunc(s0, s, t, u, xc, yc, zc)
        sfm = s0

        Do
            kvar = 0
            k = k + 1

            For i = 1 To nd
                var0 = Xvar(i)
                hen2 = var0

                ' Example: at 0.2 with Dratio 0.1, the trial values are 0.18 and 0.22. At 0 the
                ' step falls back to 1e-4.
                dvar = var0 * Dratio(i)
                If Math.Abs(dvar) < EpsX(i) Then
                    dvar = EpsX(i)
                End If

                ' kvar records whether any coordinate's position or step changed since the
                ' previous sweep. A sweep with no change stops the loop, as does reaching kmax.
                If k = 1 Or hen2 <> epsx1(i) Or dvar <> dtest1(i) Then
                    kvar = 1
                End If

                epsx1(i) = hen2
                dtest1(i) = dvar
                kno = 0

                For j = 1 To 2
                    If j = 1 Then
                        Xvar(i) = var0 - dvar
                    Else
                        Xvar(i) = var0 + dvar
                    End If
                    CalFunc(sft, Xvar(1), Xvar(2), Xvar(3), xc, yc, zc)

                    ' When both trials improve, the later one is kept only if it beats the first.
                    ' sfm carries the best value across coordinates.
                    If sft < sfm Then
                        kno = 1
                        sfm = sft
                        hen2 = Xvar(i)

                    End If
                Next
                ' The coordinate stays at its best value, so the next coordinate's trials start
                ' from the improved point.
                Xvar(i) = hen2

                If kno > 0 Then
                    Dratio(i) = CInc * Dratio(i)
                Else
                    hen1 = Dratio(i)
                    Dratio(i) = CRed * hen1
                    If Math.Abs(Xvar(i) * Dratio(i)) < EpsX(i) Then
                        Dratio(i) = hen1
                    End If
                End If

            Next
        Loop While k < kmax And kvar = 1

        s = Xvar(1)
        t = Xvar(2)
        u = Xvar(3)

    End Sub

    ''' <summary>
    ''' Maps side kk (1 to 4) of face kb to the global edge number 12 × (ib - 1) + local edge, which
    ''' indexes KinnerLine. Local edges 1 to 4 run around corners 1, 3, 5, 7, edges 9 to 12 around
    ''' corners 13, 15, 17, 19, and edges 5 to 8 are the vertical edges at corners 1, 3, 5, 7. For
    ''' example, element 3, face 2, side 1 gives local edge 12 and global edge 36. For another
    ''' element kind the result is 0.
    ''' </summary>
    Public Function KSideLine(ByVal ib As Integer, ByVal kb As Integer, ByVal kk As Integer) As Integer
        Dim k, kc As Integer

        If KindElem = 0 Then
            Select Case kb
                Case 1
                    kc = kk
                Case 2
                    kc = 13 - kk
                Case 3
                    Select Case kk
                        Case 1
                            kc = 5
                        Case 2
                            kc = 9
                        Case 3
                            kc = 6
                        Case 4
                            kc = 1
                    End Select
                Case 4
                    Select Case kk
                        Case 1
                            kc = 7
                        Case 2
                            kc = 11
                        Case 3
                            kc = 8
                        Case 4
                            kc = 3
                    End Select
                Case 5
                    Select Case kk
                        Case 1
                            kc = 6
                        Case 2
                            kc = 10
                        Case 3
                            kc = 7
                        Case 4
                            kc = 2
                    End Select
                Case 6
                    Select Case kk
                        Case 1
                            kc = 8
                        Case 2
                            kc = 12
                        Case 3
                            kc = 5
                        Case 4
                            kc = 4
                    End Select
            End Select
            k = 12 * (ib - 1) + kc
        End If

        KSideLine = k

    End Function

    ''' <summary>
    ''' Breaks the ties left by the primary sort in ShellSort2. Within each run of equal primary
    ''' values in work, the run's nodes (taken from nsort) are sorted by the coordinate kbuf(2)
    ''' selects, and then each run of equal secondary values by the coordinate kbuf(3) selects; 1, 2
    ''' and 3 choose xbuf, ybuf and zbuf. nsort is rewritten in the new order. For example, a run
    ''' holding nodes 12, 4, 9 with secondary values 3, 1, 3 puts 4 first, followed by 12 and 9 in
    ''' the order of their third coordinate.
    ''' </summary>
    Public Sub MiniSort2(ByVal kbuf() As Integer, ByRef nsort() As Integer, ByVal work() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        Dim nv(10), nsort3(10), nn(10) As Integer
        Dim wt2(10), wt3(10) As Single
        Dim nk1, nk2, nn1, n3, nor, nv1, rr As Integer
        Dim i, ie, ix, iz, j, nr As Integer
        Dim work1 As Single

        i = 1
        Do
            If work(i) = work(i + 1) Then
                work1 = work(i)
                nk1 = i
                For j = i + 1 To Npoint
                    If work1 <> work(j) Then
                        Exit For
                    End If
                    nk2 = j
                Next
                nn1 = nk2 - nk1 + 1
                ' nv holds positions within the run (1 to nn1), so nsort(nk1 + nv - 1) recovers
                ' the node.
                ReDim nv(nn1), wt2(nn1)
                ie = 0
                For j = nk1 To nk2
                    ie = ie + 1
                    nv(ie) = ie
                    nr = nsort(j)
                    Select Case kbuf(2)
                        Case 1
                            wt2(ie) = xbuf(nr)
                        Case 2
                            wt2(ie) = ybuf(nr)
                        Case 3
                            wt2(ie) = zbuf(nr)
                    End Select
                Next
                Call ShellSortStd(nn1, nv, wt2)
                iz = 1
                Do
                    If wt2(iz) = wt2(iz + 1) Then
                        work1 = wt2(iz)
                        n3 = iz
                        For ix = iz + 1 To nn1
                            If work1 <> wt2(ix) Then
                                Exit For
                            End If
                            nor = ix
                        Next
                        nv1 = nor - n3 + 1
                        ReDim nsort3(nv1), wt3(nv1), nn(nv1)
                        ie = 0
                        For j = n3 To nor
                            ie = ie + 1
                            nn(ie) = nv(j)
                            nsort3(ie) = ie
                            rr = nsort(nk1 + nv(j) - 1)
                            Select Case kbuf(3)
                                Case 1
                                    wt3(ie) = xbuf(rr)
                                Case 2
                                    wt3(ie) = ybuf(rr)
                                Case 3
                                    wt3(ie) = zbuf(rr)
                            End Select
                        Next
                        Call ShellSortStd(nv1, nsort3, wt3)

                        For j = 1 To nv1
                            ie = n3 + j - 1
                            nv(ie) = nn(nsort3(j))
                        Next
                        iz = nor + 1
                    Else
                        iz = iz + 1
                    End If
                Loop While iz < nn1

                ' nv is first turned from run positions into node numbers and only then copied
                ' back, so no entry of the run is overwritten before it is read.
                For ix = 1 To nn1
                    ie = nk1 + nv(ix) - 1
                    nv(ix) = nsort(ie)
                Next
                For ix = 1 To nn1
                    ie = nk1 + ix - 1
                    nsort(ie) = nv(ix)
                Next

                ' Scanning resumes after the run. The loop condition i < Npoint keeps work(i + 1)
                ' in range.
                i = nk2 + 1
            Else
                i = i + 1
            End If
        Loop While i < Npoint

    End Sub

    ''' <summary>
    ''' Transforms points 1 to nb in place by TransMat: each new coordinate is row j of the 3 by 3
    ''' part times (x, y, z), plus TransMat(j, 4). The point is copied to v first, so later rows
    ''' still use the original coordinates.
    ''' </summary>
    Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
        Dim t, v() As Single
        Dim m, j, i As Integer

        ReDim v(3)

        For m = 1 To nb

            v(1) = xbuf(m)
            v(2) = ybuf(m)
            v(3) = zbuf(m)

            For j = 1 To 3
                t = 0.0
                For i = 1 To 3
                    t = t + TransMat(j, i) * v(i)
                Next
                t = t + TransMat(j, 4)

                Select Case j
                    Case 1
                        xbuf(m) = t
                    Case 2
                        ybuf(m) = t
                    Case 3
                        zbuf(m) = t
                End Select
            Next
        Next

    End Sub

    ''' <summary>
    ''' Converts both mouse corners from pixels to model coordinates in place, inverting XYCalc with
    ''' the same Cfix branches. The pixel Y axis points down, hence Yupper - y. For example, with
    ''' Cfix 1, XYscale 8, Xlower 50 and XaxisMin 0, pixel x 130 becomes (130 - 50) / 8 = 10.
    ''' </summary>
    Public Sub MouseCalc()

        Dim xx, yy, nxp, nyp As Single
        Dim nd As Integer

        For nd = 1 To 2
            xx = Xmouse(nd)
            yy = Ymouse(nd)
            If Cfix < 1 Then
                nxp = (xx - Xlower) / XYscale + XaxisMin
                nyp = (Yupper - yy) / XYscale / Cfix + YaxisMin
            Else
                nxp = Cfix * (xx - Xlower) / XYscale + XaxisMin
                nyp = (Yupper - yy) / XYscale + YaxisMin
            End If
            Xmouse(nd) = nxp
            Ymouse(nd) = nyp
        Next

    End Sub

    ''' <summary>
    ''' Single-point form of MouseCalc: converts pixel (xa, ya) to model point (xb, yb).
    ''' </summary>
    Public Sub MouseCalcS(ByVal xa As Single, ByRef xb As Single, ByVal ya As Single, ByRef yb As Single)

        If Cfix < 1 Then
            xb = (xa - Xlower) / XYscale + XaxisMin
            yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
        Else
            xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
            yb = (Yupper - ya) / XYscale + YaxisMin
        End If

    End Sub

    ''' <summary>
    ''' Returns in kp the node nearest (xb, yb), measured with xmb and ymb, among the eight nodes of
    ''' each face in the drawing list. Faces are scanned from the last drawn to the first, and krec
    ''' skips nodes already tested, so on a tie the node met first, on a later-drawn face, wins. kp
    ''' stays 0 when NSdraw is 0.
    ''' </summary>
    Public Sub MousePointSearch(ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single, ByRef xmb() As Single, ByRef ymb() As Single)
        Dim dxis, dyaxis, dist, distc, xn, yn As Single
        Dim i, ni, m, np, ne, nc As Integer
        Dim krec() As Integer

        ReDim krec(Npoint)
        If KindElem = 0 Then
            np = 8
        End If

        kp = 0
        For ni = NSdraw To 1 Step -1
            ne = KEorder(ni)
            nc = KSorder(ni)
            If KindElem = 0 Then
                SurfaceSet(ne, nc, KsurfPoint)
            End If
            For i = 1 To np
                m = KsurfPoint(i)
                If krec(m) = 0 Then
                    krec(m) = 1
                    xn = xmb(m)
                    yn = ymb(m)
                    dxis = xn - xb
                    dyaxis = yn - yb
                    dist = dxis * dxis + dyaxis * dyaxis
                    If kp = 0 Or dist < distc Then
                        kp = m
                        distc = dist
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads three option values from AnIsoHMenu.tmp in DirOpen, in the order OptFileOut writes
    ''' them. Any error, such as a missing file, is ignored and leaves the remaining values
    ''' unchanged. The first line goes through CInt and fails on text, while the other two go
    ''' through Val, which turns text into 0.
    ''' </summary>
    Public Sub OptFileIn()

        Dim fxx As String

        fxx = DirOpen & "\AnIsoHMenu.tmp"
        Try
            Dim fs As New System.IO.StreamReader(fxx)
            KdataBackup = CInt(fs.ReadLine())
            Kscreen = CInt(Val(fs.ReadLine()))
            KcomSide = CInt(Val(fs.ReadLine()))
            fs.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Writes the three option values, one per line, overwriting AnIsoHMenu.tmp.
    ''' </summary>
    Public Sub OptFileOut()

        Dim fxx As String
        Dim fs As System.IO.StreamWriter

        fxx = DirOpen & "\AnIsoHMenu.tmp"
        fs = New System.IO.StreamWriter(fxx)

        fs.WriteLine(KdataBackup)
        fs.WriteLine(Kscreen)
        fs.WriteLine(KcomSide)

        fs.Close()

    End Sub

    ''' <summary>
    ''' Turns EyeCheck's -1 marks in elements k1 to k2 back to 0 while keeping the shared-face marks
    ''' of 1, so EyeCheck can test those faces again for a new view.
    ''' </summary>
    Public Sub OuterReset(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim nb, ns, np As Integer

        If KindElem = 0 Then
            np = 6
        End If

        For nb = k1 To k2
            For ns = 1 To np
                If KSelem(nb, ns) < 0 Then
                    KSelem(nb, ns) = 0
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Fills the polygon Xdraw, Ydraw(1 to ncount) with colorx and, when kind is positive, outlines
    ''' it in black. Adding 0.001 before CInt moves exact halves off CInt's round-to-even, so 2.5
    ''' becomes 3 rather than 2.
    ''' </summary>
    Public Sub PaintExe(ByRef gr As System.Drawing.Graphics, ByVal ncount As Integer, ByVal colorx As System.Drawing.Color, ByVal kind As Integer)
        '格納配列
        Dim opx(ncount - 1) As Point
        'Brushオブジェクトの作成
        Dim sb As New SolidBrush(colorx)
        For i As Integer = 1 To ncount
            opx(i - 1).X = CInt(Xdraw(i) + 0.001)
            opx(i - 1).Y = CInt(Ydraw(i) + 0.001)
        Next
        '四角形を描く
        gr.FillPolygon(sb, opx)
        If kind > 0 Then
            gr.DrawPolygon(Pens.Black, opx)
        End If

    End Sub

    ''' <summary>
    ''' Projects the nodes of the displayed elements k1 to k2 onto the screen. Each coordinate is
    ''' scaled by rlenscreen / depth, with Y taken relative to the eye height Eyeh. For example,
    ''' rlenscreen 500, depth 1000 and x 20 give a screen x of 10. pbuf makes each node shared by
    ''' several elements be projected once, and nodes of hidden elements keep their old screen
    ''' values.
    ''' </summary>
    Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal rlenscreen As Single, ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, ByRef xsbuf() As Single, ByRef ysbuf() As Single)
        Dim scale As Single
        Dim ni, nk, np As Integer
        Dim pbuf() As Integer

        If KindElem = 0 Then
            np = 20
        End If

        ReDim pbuf(Npoint)

        For ni = k1 To k2
            If KdrawElem(ni) > 0 Then
                For nj = 1 To np
                    nk = NNelem(ni, nj)
                    If pbuf(nk) = 0 Then
                        scale = rlenscreen / zvbuf(nk)
                        xsbuf(nk) = scale * xvbuf(nk)
                        ysbuf(nk) = scale * (yvbuf(nk) - Eyeh)
                        pbuf(nk) = 1
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Hides every displayed element that has any node beyond the cut plane at cc on axis
    ''' KE3DCut(1). With KE3DCut(2) positive, cc = VE3DCut(1) - VE3DCut(2) and elements with any
    ''' coordinate below cc are hidden. Otherwise cc = VE3DCut(1) + VE3DCut(2) and elements with any
    ''' coordinate above cc are hidden. For example, KE3DCut = (3, 1) and VE3DCut = (10, 0.5) hide
    ''' every element with a node at Z below 9.5. Elements are only hidden here, never shown again.
    ''' </summary>
    Public Sub PlaneCutElem()

        Dim cc, xb As Single
        Dim m, np, nb, ni, nj, nn As Integer

        If KindElem = 0 Then
            np = 20
        End If

        If KE3DCut(2) > 0 Then
            cc = VE3DCut(1) - VE3DCut(2)
        Else
            cc = VE3DCut(1) + VE3DCut(2)
        End If

        For nb = 1 To Nelem
            If KdrawElem(nb) > 0 Then
                nn = 0
                For ni = 1 To np
                    nj = nb
                    m = NNelem(nb, ni)
                    Select Case KE3DCut(1)
                        Case 1
                            xb = Xdata(m)
                        Case 2
                            xb = Ydata(m)
                        Case 3
                            xb = Zdata(m)
                    End Select
                    If KE3DCut(2) > 0 Then
                        If xb < cc Then
                            nn = 1
                        End If
                    Else
                        If xb > cc Then
                            nn = 1
                        End If
                    End If
                    If nn > 0 Then
                        KdrawElem(nj) = 0
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Looks for a node numbering with a smaller bandwidth by sorting nodes by their coordinates.
    ''' Each of the three axes is tried as the primary key, with the other two following, larger
    ''' extent first. The ordering with the smallest BandWidth2 result replaces Kcomp only if it
    ''' beats mbx; otherwise mb is set to mbx and Kcomp is kept. KRcomp is then rebuilt as the
    ''' inverse of Kcomp, and every element is left marked displayed. Kcomp and KRcomp must already
    ''' be sized.
    ''' </summary>
    Public Sub PnumImproveNew(ByRef mb As Integer, ByVal mbx As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        Dim diffx As Single
        Dim irs(3), ibuf1(3), kcbuf(), mbb As Integer
        Dim axisGap(3) As Single
        Dim ix, i, nj, nb, imp, imm As Integer
        Dim okcon As Boolean

        ReDim kcbuf(Npoint)

        For nb = 1 To Nelem
            KdrawElem(nb) = 1
        Next
        ' The extents of xbuf, ybuf and zbuf decide the secondary and tertiary keys. AxisMin and
        ' AxisMax are overwritten.
        AxisCheck(1, Nelem, diffx, AxisMax, AxisMin, xbuf, ybuf, zbuf)

        mbb = 0

        'Step1
        For i = 1 To 3
            ' Example for a model of 100 by 10 by 1: the trials use the axis orders (1, 2, 3), (2,
            ' 1, 3) and (3, 1, 2).
            irs(1) = i
            Select Case i
                Case 1
                    imp = 2
                    imm = 3
                Case 2
                    imp = 3
                    imm = 1
                Case 3
                    imp = 1
                    imm = 2
            End Select
            axisGap(imp) = AxisMax(imp) - AxisMin(imp)
            axisGap(imm) = AxisMax(imm) - AxisMin(imm)
            If axisGap(imp) > axisGap(imm) Then
                irs(2) = imp
                irs(3) = imm
            Else
                irs(2) = imm
                irs(3) = imp
            End If
            Call ShellSort2(irs, kcbuf, xbuf, ybuf, zbuf)
            Call BandWidth2(mb, kcbuf)

            '判断に必要なデータ
            okcon = False
            ' The first trial is always kept, and later ones only when strictly smaller, so a tie
            ' keeps the earlier order.
            If i = 1 Or mb < mbb Then
                okcon = True
            End If
            If okcon = True Then
                For ix = 1 To 3
                    ibuf1(ix) = irs(ix)
                Next
                mbb = mb
            End If
        Next

        If mbb < mbx Then
            For ix = 1 To 3
                irs(ix) = ibuf1(ix)
            Next
            ' kcbuf still holds the last trial's numbering, so the best order must be sorted again
            ' before it is copied.
            Call ShellSort2(irs, kcbuf, xbuf, ybuf, zbuf) '重要！！！
            Call BandWidth2(mb, kcbuf)

            For i = 1 To Npoint
                Kcomp(i) = kcbuf(i)
            Next
        Else
            mb = mbx
        End If

        'Step8
        For i = 1 To Npoint
            ' Kcomp must be a one-to-one numbering of 1 to Npoint for KRcomp to be its inverse.
            nj = Kcomp(i)
            KRcomp(nj) = i
        Next

    End Sub

    ''' <summary>
    ''' Decides whether node numb is visible on screen. Faces are walked in drawing order. Once a
    ''' face containing the node has been seen, each later face without the node is tested for
    ''' covering the node's screen position. kind returns 1 when such a face exists and none of the
    ''' later faces covers the node, and 0 otherwise, including when the node is on no face.
    ''' </summary>
    Public Sub PointCheck(ByRef kind As Integer, ByVal numb As Integer)
        Dim nsr, np, ncen, nb, nd, ne, nf, ni, nchec, npmax As Integer
        Dim x01, x0, x1, x2, y0, y1, y2, val, eps1 As Single

        If KindElem = 0 Then
            npmax = 8
        End If

        nchec = 0
        For nsr = 1 To NSdraw
            ni = KEorder(nsr)
            nd = KSorder(nsr)
            If KindElem = 0 Then
                SurfaceSet(ni, nd, KsurfPoint)
            End If
            ncen = 0
            For np = 1 To npmax
                If numb = KsurfPoint(np) Then
                    ncen = 1
                    Exit For
                End If
            Next
            If ncen = 1 Then
                If nchec = 0 Then
                    nchec = 1
                End If
            Else
                If nchec = 1 Then
                    x0 = Xscreen(KsurfPoint(1))
                    y0 = Yscreen(KsurfPoint(1))
                    x1 = Xscreen(KsurfPoint(3))
                    y1 = Yscreen(KsurfPoint(3))
                    x2 = Xscreen(KsurfPoint(5))
                    y2 = Yscreen(KsurfPoint(5))
                    ' x01 is twice the signed screen area of the triangle through corners 1, 3 and
                    ' 5, and 1% of it is the margin eps1.
                    x01 = x0 * y1 - y0 * x1 + x1 * y2 - y1 * x2 + x2 * y0 - y2 * x0
                    eps1 = 0.01 * x01
                    x2 = Xscreen(numb)
                    y2 = Yscreen(numb)
                    np = npmax - 1
                    For nb = 1 To np Step 2
                        If nb > 2 Then
                            ne = KsurfPoint(nb)
                            If nb < npmax - 2 Then
                                nf = KsurfPoint(nb + 2)
                            Else
                                nf = KsurfPoint(1)
                            End If
                            x0 = Xscreen(ne)
                            y0 = Yscreen(ne)
                            x1 = Xscreen(nf)
                            y1 = Yscreen(nf)
                        End If
                        ' val is twice the signed area of the triangle formed by one edge and the
                        ' node, with edges running around corners 1, 3, 5, 7; the first pass
                        ' reuses corners 1 and 3 still held in x0, y0, x1, y1. Any val below eps1
                        ' puts the node outside this face, so only a node inside every edge counts
                        ' as covered.
                        val = x0 * y1 - y0 * x1 + x1 * y2 - y1 * x2 + x2 * y0 - y2 * x0
                        If val < eps1 Then
                            ncen = -1
                            Exit For
                        End If
                    Next
                    ' The node is covered by a later face, so it is hidden and the search stops.
                    If ncen = 0 Then
                        nchec = -1
                    End If
                End If
            End If
            If nchec < 0 Then
                Exit For
            End If
        Next

        If nchec > 0 Then
            kind = 1
        Else
            kind = 0
        End If

    End Sub

    ''' <summary>
    ''' Marks in KAppPoint the nodes of faces in the drawing list whose screen position lies in the
    ''' mouse rectangle, with the same corner order as ElemSearch, and returns their count in nd.
    ''' KAppPoint is cleared first and must already be sized, and KinnerLine is also resized and
    ''' cleared here. Xmouse and Ymouse must be in the same units as Xscreen and Yscreen.
    ''' </summary>
    Public Sub PointSearch(ByRef nd As Integer)
        Dim dxis, dn As Single
        Dim i, j, ni, np, nj, npmax As Integer

        If KindElem = 0 Then
            npmax = 8
            ReDim KinnerLine(12 * Nelem)
        End If

        For i = 1 To Npoint
            KAppPoint(i) = 0
        Next

        nd = 0
        For nk = 1 To NSdraw
            ni = KEorder(nk)
            j = KSorder(nk)
            If KindElem = 0 Then
                SurfaceSet(ni, j, KsurfPoint)
            End If
            For np = 1 To npmax
                nj = KsurfPoint(np)
                If KAppPoint(nj) = 0 Then
                    dxis = Xscreen(nj) - Xmouse(1)
                    dn = Xscreen(nj) - Xmouse(2)
                    If dxis >= 0 And dn <= 0 Then
                        dxis = Yscreen(nj) - Ymouse(2)
                        dn = Yscreen(nj) - Ymouse(1)
                        If dxis >= 0 And dn <= 0 Then
                            KAppPoint(nj) = 1
                            nd = nd + 1
                        End If
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Turns a mouse drag into a rotation angle: theta = tem × 3 × drag length / 50, so a 50-pixel
    ''' drag gives ±3. Each kind 1 to 4 accepts drags into one pair of opposite quadrants and sets
    ''' the sign tem from which of the two the drag went into. Any other direction, or a kind
    ''' outside 1 to 4, leaves tem and theta at 0. For example, kind 1 with a drag of (30, 40) gives
    ''' tem -1 and theta -3.
    ''' </summary>
    Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)
        Dim tem As Integer
        Dim rx, ry As Integer
        Dim dtot As Single

        rx = CInt(Xmouse(2) - Xmouse(1))
        ry = CInt(Ymouse(2) - Ymouse(1))
        Select Case kind
            Case 1
                If rx > 0 Then
                    If ry >= 0 Then
                        tem = -1
                    Else
                        kind = 0
                    End If
                Else
                    If ry >= 0 Then
                        kind = 0
                    Else
                        tem = 1
                    End If
                End If
            Case 2
                If rx > 0 Then
                    If ry >= 0 Then
                        kind = 0
                    Else
                        tem = -1
                    End If
                Else
                    If ry >= 0 Then
                        tem = 1
                    Else
                        kind = 0
                    End If
                End If
            Case 3
                If rx > 0 Then
                    If ry >= 0 Then
                        tem = 1
                    Else
                        kind = 0
                    End If
                Else
                    If ry >= 0 Then
                        kind = 0
                    Else
                        tem = -1
                    End If
                End If
            Case 4
                If rx > 0 Then
                    If ry >= 0 Then
                        kind = 0
                    Else
                        tem = 1
                    End If
                Else
                    If ry >= 0 Then
                        tem = -1
                    Else
                        kind = 0
                    End If
                End If
        End Select
        dtot = Math.Sqrt(rx * rx + ry * ry)
        theta = tem * 3.0 * dtot / 50.0 '近似

    End Sub

    ''' <summary>
    ''' Finds the decade used by RoundTreat. Values of 1 or more get kind 0, with nb divisions by
    ''' 10; smaller values get kind 1, with nb multiplications by 10. Because CInt rounds, 0.006
    ''' stops at 0.6 with nb = 2, while 0.003 goes on to 3 with nb = 3. For 0 (a group whose values
    ''' are all 0, which any step keeps) nb is 0 and kind is left as it is.
    ''' </summary>
    Public Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)
        Dim xd As Single

        xd = zb
        nb = 0
        If zb = 0 Then Exit Sub
        If CInt(Int(xd)) > 0 Then
            kind = 0
            Do
                If CInt(xd) < 10 Then
                    Exit Do
                End If
                nb = nb + 1
                xd = xd * 0.1
            Loop
        Else
            kind = 1
            Do
                If CInt(xd) > 0 Then
                    Exit Do
                End If
                nb = nb + 1
                xd = xd * 10
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Rounds zb to a multiple of 10^nb when kind is 0, and of 10^-nb otherwise, using CInt, which
    ''' rounds halves to even. For example, kind 1 with nb 2 turns 3.14159 into 3.14 and 0.125 into
    ''' 0.12, and kind 0 with nb 1 turns 1234 into 1230. A scaled value outside the Integer range
    ''' raises an overflow.
    ''' </summary>
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)
        Dim ix As Integer

        If kind = 0 Then
            ix = CInt(CSng(zb * 10.0 ^ (-nb)))
            zb = ix * 10.0 ^ (nb)
        Else
            ix = CInt(CSng(zb * 10 ^ nb))
            zb = ix * 10 ^ (-nb)
        End If
    End Sub

    ''' <summary>
    ''' Evaluates the 20 shape functions of the hexahedron at local point (s, t, u), each nominally
    ''' -1 to 1, into Shape; with kind above 0 it also puts their derivatives into Ds, Dt and Du.
    ''' The formulas place nodes 1 to 8 around the u = +1 face, starting at (s, t) = (-1, -1) with
    ''' corners at odd positions, nodes 9 to 12 at u = 0 beside corners 1, 3, 5, 7, and nodes 13 to
    ''' 20 around the u = -1 face in the same order. For example, Shape(1) at (-1, -1, 1) is 2·2·2·1
    ''' / 8 = 1.
    ''' </summary>
    Public Sub ShapeFunc(ByVal kind As Integer, ByVal s As Double, ByVal t As Double, ByVal u As Double)
        Dim sp, sm, s2, tp, tm, t2, up, um, u2 As Double

        ' sp and sm are 1 ± s and s2 is 1 - s², and likewise for t and u.
        sp = 1.0 + s
        sm = 1.0 - s
        s2 = 1.0 - s * s
        tp = 1.0 + t
        tm = 1.0 - t
        t2 = 1.0 - t * t
        up = 1.0 + u
        um = 1.0 - u
        u2 = 1.0 - u * u

        Shape(1) = sm * tm * up * (-s - t + u - 2.0) / 8.0
        Shape(2) = s2 * tm * up / 4.0
        Shape(3) = sp * tm * up * (s - t + u - 2.0) / 8.0
        Shape(4) = sp * t2 * up / 4.0
        Shape(5) = sp * tp * up * (s + t + u - 2.0) / 8.0
        Shape(6) = s2 * tp * up / 4.0
        Shape(7) = sm * tp * up * (-s + t + u - 2.0) / 8.0
        Shape(8) = sm * t2 * up / 4.0
        Shape(9) = sm * tm * u2 / 4.0
        Shape(10) = sp * tm * u2 / 4.0
        Shape(11) = sp * tp * u2 / 4.0
        Shape(12) = sm * tp * u2 / 4.0
        Shape(13) = sm * tm * um * (-s - t - u - 2.0) / 8.0
        Shape(14) = s2 * tm * um / 4.0
        Shape(15) = sp * tm * um * (s - t - u - 2.0) / 8.0
        Shape(16) = sp * t2 * um / 4.0
        Shape(17) = sp * tp * um * (s + t - u - 2.0) / 8.0
        Shape(18) = s2 * tp * um / 4.0
        Shape(19) = sm * tp * um * (-s + t - u - 2.0) / 8.0
        Shape(20) = sm * t2 * um / 4.0

        If kind > 0 Then
            Ds(1) = tm * up * (s + t - u + 1.0 + s) / 8.0
            Ds(2) = -tm * up * s / 2.0
            Ds(3) = tm * up * (s - t + u - 1.0 + s) / 8.0
            Ds(4) = t2 * up / 4.0
            Ds(5) = tp * up * (s + t + u - 1.0 + s) / 8.0
            Ds(6) = -tp * up * s / 2.0
            Ds(7) = tp * up * (s - t - u + 1.0 + s) / 8.0
            Ds(8) = -t2 * up / 4.0
            Ds(9) = -tm * u2 / 4.0
            Ds(10) = tm * u2 / 4.0
            Ds(11) = tp * u2 / 4.0
            Ds(12) = -tp * u2 / 4.0
            Ds(13) = tm * um * (s + t + u + 1.0 + s) / 8.0
            Ds(14) = -tm * um * s / 2.0
            Ds(15) = tm * um * (s - t - u - 1.0 + s) / 8.0
            Ds(16) = t2 * um / 4.0
            Ds(17) = tp * um * (s + t - u - 1.0 + s) / 8.0
            Ds(18) = -tp * um * s / 2.0
            Ds(19) = tp * um * (s - t + u + 1.0 + s) / 8.0
            Ds(20) = -t2 * um / 4.0

            Dt(1) = sm * up * (s + t - u + 1.0 + t) / 8.0
            Dt(2) = -s2 * up / 4.0
            Dt(3) = sp * up * (-s + t - u + 1.0 + t) / 8.0
            Dt(4) = -sp * up * t / 2.0
            Dt(5) = sp * up * (s + t + u - 1.0 + t) / 8.0
            Dt(6) = s2 * up / 4.0
            Dt(7) = sm * up * (-s + t + u - 1.0 + t) / 8.0
            Dt(8) = -sm * up * t / 2.0
            Dt(9) = -sm * u2 / 4.0
            Dt(10) = -sp * u2 / 4.0
            Dt(11) = sp * u2 / 4.0
            Dt(12) = sm * u2 / 4.0
            Dt(13) = sm * um * (s + t + u + 1.0 + t) / 8.0
            Dt(14) = -s2 * um / 4.0
            Dt(15) = sp * um * (-s + t + u + 1.0 + t) / 8.0
            Dt(16) = -sp * um * t / 2.0
            Dt(17) = sp * um * (s + t - u - 1.0 + t) / 8.0
            Dt(18) = s2 * um / 4.0
            Dt(19) = sm * um * (-s + t - u - 1.0 + t) / 8.0
            Dt(20) = -sm * um * t / 2.0

            Du(1) = sm * tm * (-s - t + u - 1.0 + u) / 8.0
            Du(2) = s2 * tm / 4.0
            Du(3) = sp * tm * (s - t + u - 1.0 + u) / 8.0
            Du(4) = sp * t2 / 4.0
            Du(5) = sp * tp * (s + t + u - 1.0 + u) / 8.0
            Du(6) = s2 * tp / 4.0
            Du(7) = sm * tp * (-s + t + u - 1.0 + u) / 8.0
            Du(8) = sm * t2 / 4.0
            Du(9) = -sm * tm * u / 2.0
            Du(10) = -sp * tm * u / 2.0
            Du(11) = -sp * tp * u / 2.0
            Du(12) = -sm * tp * u / 2.0
            Du(13) = sm * tm * (s + t + u + 1.0 + u) / 8.0
            Du(14) = -s2 * tm / 4.0
            Du(15) = sp * tm * (-s + t + u + 1.0 + u) / 8.0
            Du(16) = -sp * t2 / 4.0
            Du(17) = sp * tp * (-s - t + u + 1.0 + u) / 8.0
            Du(18) = -s2 * tp / 4.0
            Du(19) = sm * tp * (s - t + u + 1.0 + u) / 8.0
            Du(20) = -sm * t2 / 4.0
        End If

    End Sub

    ''' <summary>
    ''' Npoint,Xdata(),Ydata(),Zdata()が必要なメソッド
    ''' </summary>
    Public Sub ShellSort2(ByVal kbuf() As Integer, ByRef kcbuf() As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        Dim i, nn As Integer
        Dim nsort(Npoint) As Integer
        Dim work(Npoint) As Single

        nn = kbuf(1)

        Select Case nn
            Case 1
                For i = 1 To Npoint
                    nsort(i) = i
                    work(i) = Xdata(i)
                Next
            Case 2
                For i = 1 To Npoint
                    nsort(i) = i
                    work(i) = Ydata(i)
                Next
            Case 3
                For i = 1 To Npoint
                    nsort(i) = i
                    work(i) = Zdata(i)
                Next
        End Select
        ShellSortStd(Npoint, nsort, work)

        MiniSort2(kbuf, nsort, work, xbuf, ybuf, zbuf)

        For i = 1 To Npoint
            kcbuf(nsort(i)) = i
        Next

    End Sub

    ''' <summary>
    ''' Sorts work(1 to nx) into ascending order in place with a Shell sort, using gaps nx \ 2, nx \
    ''' 4 and so on down to 1, and moves nsort along so nsort still names each value's owner. Equal
    ''' values may change relative order, because the inner test moves entries that are equal as
    ''' well as greater. With nx of 1 or less, nothing moves.
    ''' </summary>
    Public Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
        Dim j, k, i, nsave As Integer
        Dim work1 As Single

        k = nx
        Do While k > 1
            k = k \ 2
            For i = k + 1 To nx
                work1 = work(i)
                nsave = nsort(i)
                j = i - k
                Do
                    If work(j) >= work1 Then
                        work(j + k) = work(j)
                        nsort(j + k) = nsort(j)
                        j = j - k
                        If j <= 0 Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                work(j + k) = work1
                nsort(j + k) = nsave
            Next
        Loop

    End Sub

    ''' <summary>
    ''' For face kb, returns in kind the local axis the face lies across (1 = u, 2 = t, 3 = s), sets
    ''' that coordinate of gpos to the face's value of +1 or -1, and lists the face's eight local
    ''' node positions in kbuf, in the same order SurfaceSet uses. The other two entries of gpos are
    ''' left untouched, and a kb outside 1 to 6 changes nothing.
    ''' </summary>
    Public Sub SurfaceCond(ByVal kb As Integer, ByRef kind As Integer, ByRef kbuf() As Integer, ByRef gpos() As Double)
        Dim ii As Integer

        Select Case kb
            Case 1
                kind = 1
                gpos(3) = 1.0
                For ii = 1 To 8
                    kbuf(ii) = ii
                Next
            Case 2
                kind = 1
                gpos(3) = -1.0
                kbuf(1) = 13
                kbuf(2) = 20
                kbuf(3) = 19
                kbuf(4) = 18
                kbuf(5) = 17
                kbuf(6) = 16
                kbuf(7) = 15
                kbuf(8) = 14
            Case 3
                kind = 2
                gpos(2) = -1.0
                kbuf(1) = 1
                kbuf(2) = 9
                kbuf(3) = 13
                kbuf(4) = 14
                kbuf(5) = 15
                kbuf(6) = 10
                kbuf(7) = 3
                kbuf(8) = 2
            Case 4
                kind = 2
                gpos(2) = 1
                kbuf(1) = 5
                kbuf(2) = 11
                kbuf(3) = 17
                kbuf(4) = 18
                kbuf(5) = 19
                kbuf(6) = 12
                kbuf(7) = 7
                kbuf(8) = 6
            Case 5
                kind = 3
                gpos(1) = 1.0
                kbuf(1) = 3
                kbuf(2) = 10
                kbuf(3) = 15
                kbuf(4) = 16
                kbuf(5) = 17
                kbuf(6) = 11
                kbuf(7) = 5
                kbuf(8) = 4
            Case 6
                kind = 3
                gpos(1) = -1.0
                kbuf(1) = 7
                kbuf(2) = 12
                kbuf(3) = 19
                kbuf(4) = 20
                kbuf(5) = 13
                kbuf(6) = 9
                kbuf(7) = 1
                kbuf(8) = 8
        End Select

    End Sub

    ''' <summary>
    ''' Copies into kbuf(1 to 8) the global nodes of face kb of element ib. Faces 1 and 2 are u = +1
    ''' and u = -1, faces 3 and 4 are t = -1 and t = +1, and faces 5 and 6 are s = +1 and s = -1.
    ''' Entries run around the face, with corners at odd positions and each mid-side node between
    ''' its two corners. EyeCheck's normals and the face matching in InnerCheck2 and InnerCheck2S
    ''' depend on this order.
    ''' </summary>
    Public Sub SurfaceSet(ByVal ib As Integer, ByVal kb As Integer, ByRef kbuf() As Integer)

        Select Case kb
            Case 1
                kbuf(1) = NNelem(ib, 1)
                kbuf(2) = NNelem(ib, 2)
                kbuf(3) = NNelem(ib, 3)
                kbuf(4) = NNelem(ib, 4)
                kbuf(5) = NNelem(ib, 5)
                kbuf(6) = NNelem(ib, 6)
                kbuf(7) = NNelem(ib, 7)
                kbuf(8) = NNelem(ib, 8)
            Case 2
                kbuf(1) = NNelem(ib, 13)
                kbuf(2) = NNelem(ib, 20)
                kbuf(3) = NNelem(ib, 19)
                kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 17)
                kbuf(6) = NNelem(ib, 16)
                kbuf(7) = NNelem(ib, 15)
                kbuf(8) = NNelem(ib, 14)
            Case 3
                kbuf(1) = NNelem(ib, 1)
                kbuf(2) = NNelem(ib, 9)
                kbuf(3) = NNelem(ib, 13)
                kbuf(4) = NNelem(ib, 14)
                kbuf(5) = NNelem(ib, 15)
                kbuf(6) = NNelem(ib, 10)
                kbuf(7) = NNelem(ib, 3)
                kbuf(8) = NNelem(ib, 2)
            Case 4
                kbuf(1) = NNelem(ib, 5)
                kbuf(2) = NNelem(ib, 11)
                kbuf(3) = NNelem(ib, 17)
                kbuf(4) = NNelem(ib, 18)
                kbuf(5) = NNelem(ib, 19)
                kbuf(6) = NNelem(ib, 12)
                kbuf(7) = NNelem(ib, 7)
                kbuf(8) = NNelem(ib, 6)
            Case 5
                kbuf(1) = NNelem(ib, 3)
                kbuf(2) = NNelem(ib, 10)
                kbuf(3) = NNelem(ib, 15)
                kbuf(4) = NNelem(ib, 16)
                kbuf(5) = NNelem(ib, 17)
                kbuf(6) = NNelem(ib, 11)
                kbuf(7) = NNelem(ib, 5)
                kbuf(8) = NNelem(ib, 4)
            Case 6
                kbuf(1) = NNelem(ib, 7)
                kbuf(2) = NNelem(ib, 12)
                kbuf(3) = NNelem(ib, 19)
                kbuf(4) = NNelem(ib, 20)
                kbuf(5) = NNelem(ib, 13)
                kbuf(6) = NNelem(ib, 9)
                kbuf(7) = NNelem(ib, 1)
                kbuf(8) = NNelem(ib, 8)
        End Select

    End Sub

    ''' <summary>
    ''' Writes into planevec(1 to 3) the unit normal of the plane through points 1, 2 and 3 of the
    ''' buffers, the normalised cross product (P2 - P1) × (P3 - P1). planevec is passed ByVal, but
    ''' an array is a reference, so the caller sees the values. Three points on one line give a zero
    ''' length and NaN results.
    ''' </summary>
    Public Sub SurfaceVector(ByVal planevec() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        Dim xx, yy, zz, dvec As Single

        xx = (ybuf(2) - ybuf(1)) * (zbuf(3) - zbuf(1))
        xx = xx - (zbuf(2) - zbuf(1)) * (ybuf(3) - ybuf(1))
        yy = (zbuf(2) - zbuf(1)) * (xbuf(3) - xbuf(1))
        yy = yy - (xbuf(2) - xbuf(1)) * (zbuf(3) - zbuf(1))
        zz = (xbuf(2) - xbuf(1)) * (ybuf(3) - ybuf(1))
        zz = zz - (ybuf(2) - ybuf(1)) * (xbuf(3) - xbuf(1))
        dvec = Math.Sqrt(xx * xx + yy * yy + zz * zz)
        planevec(1) = xx / dvec
        planevec(2) = yy / dvec
        planevec(3) = zz / dvec

    End Sub

    ''' <summary>
    ''' Builds the painting order of the faces to draw. Each face of a displayed element in k1 to k2
    ''' whose KSelem is 0, meaning neither shared nor turned away, goes into KEorder and KSorder,
    ''' with NSdraw counting them. The list is then reordered by pairwise DistComp tests so that
    ''' nearer faces move later and are painted over farther ones. The number of DistComp calls
    ''' grows with the square of NSdraw.
    ''' </summary>
    Public Sub SurfSort(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim kp1, kp2 As Integer
        Dim ic, ni, nc, np, ic1, ic2 As Integer
        Dim inode(8) As Integer

        If KindElem = 0 Then
            nc = 6
            np = 8
        End If

        NSdraw = 0
        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                For ni = 1 To nc
                    If KSelem(nb, ni) = 0 Then
                        NSdraw = NSdraw + 1
                    End If
                Next
            End If
        Next

        ReDim KEorder(NSdraw), KSorder(NSdraw)
        ic = 0
        For nb = k1 To k2
            If KdrawElem(nb) > 0 Then
                For ni = 1 To nc
                    If KSelem(nb, ni) = 0 Then
                        ic = ic + 1
                        KEorder(ic) = nb
                        KSorder(ic) = ni
                    End If
                Next
            End If
        Next

        For j = 1 To NSdraw - 1
            kp1 = KEorder(j)
            kp2 = KSorder(j)
            If KindElem = 0 Then
                SurfaceSet(kp1, kp2, KsurfPoint)
            End If
            For k = j + 1 To NSdraw
                ic1 = KEorder(k)
                ic2 = KSorder(k)
                If KindElem = 0 Then
                    SurfaceSet(ic1, ic2, inode)
                End If
                DistComp(ic, inode)
                ' ic 0 means the face at j is the nearer, so it swaps with the one at k.
                ' KsurfPoint is reloaded with the new face at j, so later comparisons in this pass
                ' use it.
                If ic = 0 Then
                    KEorder(j) = ic1
                    KSorder(j) = ic2
                    KEorder(k) = kp1
                    KSorder(k) = kp2
                    kp1 = ic1
                    kp2 = ic2
                    For i = 1 To np
                        KsurfPoint(i) = inode(i)
                    Next
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads Fm and Fy from AnIsoHeatSt.tmp in DirOpen. A missing or unreadable file is ignored,
    ''' leaving them as they were.
    ''' </summary>
    Public Sub TmpFileIn()

        Dim fxx As String

        fxx = DirOpen & "\AnIsoHeatSt.tmp"
        Try
            Dim fs As New System.IO.StreamReader(fxx)
            Fm = fs.ReadLine()
            Fy = fs.ReadLine()
            fs.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Writes Fm and Fy, one per line, overwriting AnIsoHeatSt.tmp in DirOpen.
    ''' </summary>
    Public Sub TmpFileOut()

        Dim fxx As String
        Dim fs As System.IO.StreamWriter

        fxx = DirOpen & "\AnIsoHeatSt.tmp"
        fs = New System.IO.StreamWriter(fxx)

        fs.WriteLine(Fm)
        fs.WriteLine(Fy)

        fs.Close()

    End Sub

    ''' <summary>
    ''' With ktim 0 or below, records the current time in Timst. With ktim positive, returns in timn
    ''' the whole seconds since Timst split into hours, minutes and seconds. For example, 3725
    ''' seconds gives " 1h 2min 5s", each number carrying the leading space Str adds.
    ''' </summary>
    Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)
        Dim jobsecond, hour, minute As Single
        Dim dateend As Date

        dateend = Now
        If ktim > 0 Then
            jobsecond = DateDiff(DateInterval.Second, Timst, dateend)
            hour = Int(jobsecond / 3600)
            jobsecond = jobsecond - hour * 3600
            minute = Int(jobsecond / 60)
            jobsecond = Int(jobsecond - minute * 60)
            timn = Str(hour) & "h" & Str(minute) & "min" & Str(jobsecond) & "s"
        Else
            Timst = dateend
        End If

    End Sub

    ''' <summary>
    ''' Replaces tr2buf by tr2buf × tr1buf. tr2buf is copied first, so the product reads its
    ''' original values while overwriting it. With ModelTrans's p' = M × p, the result applies
    ''' tr1buf's transform before the old tr2buf's.
    ''' </summary>
    Public Sub TmatMulti(ByRef tr1buf(,) As Single, ByRef tr2buf(,) As Single)
        Dim tbuf(4, 4) As Single
        Dim i, j, k As Integer
        Dim aa As Single

        For i = 1 To 4
            For j = 1 To 4
                tbuf(i, j) = tr2buf(i, j)
            Next
        Next

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + tbuf(i, k) * tr1buf(k, j)
                Next
                tr2buf(i, j) = aa
            Next
        Next

    End Sub

    ''' <summary>
    ''' Builds trbuf = Rx × Ry × Rz from angles in degrees, each a right-handed rotation about one
    ''' axis, with no translation. Applied by ModelTrans as p' = trbuf × p, the Z rotation acts
    ''' first, then Y, then X.
    ''' </summary>
    Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim i, j, k As Integer
        Dim aa, cr, sr, xx, yy, zz As Single
        Dim aaa(4, 4), bbb(4, 4), ccc(4, 4), ddd(4, 4) As Single

        aa = Pai / 180.0
        xx = xr * aa
        yy = yr * aa
        zz = zr * aa

        ' aaa starts as the identity, so the first product just copies bbb into trbuf.
        For i = 1 To 4
            aaa(i, i) = 1.0
        Next i

        cr = Math.Cos(xx)
        sr = Math.Sin(xx)
        bbb(1, 1) = 1.0
        bbb(2, 2) = cr
        bbb(2, 3) = -sr
        bbb(3, 2) = sr
        bbb(3, 3) = cr
        bbb(4, 4) = 1.0

        cr = Math.Cos(yy)
        sr = Math.Sin(yy)
        ccc(1, 1) = cr
        ccc(1, 3) = sr
        ccc(2, 2) = 1.0
        ccc(3, 1) = -sr
        ccc(3, 3) = cr
        ccc(4, 4) = 1.0

        cr = Math.Cos(zz)
        sr = Math.Sin(zz)
        ddd(1, 1) = cr
        ddd(1, 2) = -sr
        ddd(2, 1) = sr
        ddd(2, 2) = cr
        ddd(3, 3) = 1.0
        ddd(4, 4) = 1.0

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + aaa(i, k) * bbb(k, j)
                Next
                trbuf(i, j) = aa
            Next
        Next

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + trbuf(i, k) * ccc(k, j)
                Next
                aaa(i, j) = aa
            Next
        Next

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + aaa(i, k) * ddd(k, j)
                Next
                trbuf(i, j) = aa
            Next
        Next

    End Sub

    ''' <summary>
    ''' Uses the same construction as TmatrixCalD with the sign of every sine reversed, so each axis
    ''' rotation turns by the opposite angle. The three rotations are still multiplied in the order
    ''' X, Y, Z.
    ''' </summary>
    Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, ByRef trbuf(,) As Single)
        Dim i, j, k As Integer
        Dim aa, cr, sr, xx, yy, zz As Single
        Dim aaa(4, 4), bbb(4, 4), ccc(4, 4), ddd(4, 4) As Single

        aa = Pai / 180.0
        xx = xr * aa
        yy = yr * aa
        zz = zr * aa

        For i = 1 To 4
            aaa(i, i) = 1.0
        Next i

        cr = Math.Cos(xx)
        sr = Math.Sin(xx)
        bbb(1, 1) = 1.0
        bbb(2, 2) = cr
        bbb(2, 3) = sr
        bbb(3, 2) = -sr
        bbb(3, 3) = cr
        bbb(4, 4) = 1.0

        cr = Math.Cos(yy)
        sr = Math.Sin(yy)
        ccc(1, 1) = cr
        ccc(1, 3) = -sr
        ccc(2, 2) = 1.0
        ccc(3, 1) = sr
        ccc(3, 3) = cr
        ccc(4, 4) = 1.0

        cr = Math.Cos(zz)
        sr = Math.Sin(zz)
        ddd(1, 1) = cr
        ddd(1, 2) = sr
        ddd(2, 1) = -sr
        ddd(2, 2) = cr
        ddd(3, 3) = 1.0
        ddd(4, 4) = 1.0

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + aaa(i, k) * bbb(k, j)
                Next
                trbuf(i, j) = aa
            Next
        Next

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + trbuf(i, k) * ccc(k, j)
                Next
                aaa(i, j) = aa
            Next
        Next

        For i = 1 To 4
            For j = 1 To 4
                aa = 0.0
                For k = 1 To 4
                    aa = aa + aaa(i, k) * ddd(k, j)
                Next
                trbuf(i, j) = aa
            Next
        Next

    End Sub

    ''' <summary>
    ''' Fills fixed coefficients into tr, which needs at least 20 rows and 27 columns. The first
    ''' pass writes rows 1, 3, 5, 7, 13, 15, 17 and 19, the corner positions; the second writes rows
    ''' 2, 4, 6, 8, 9 to 12, 14, 16, 18 and 20, the mid-side positions. In each pass, j only picks
    ''' which constant group is written, one value to many entries. Entries that no case writes keep
    ''' whatever tr held.
    ''' </summary>
    Public Sub TrSet(ByRef tr(,) As Single)
        Dim cc As Single
        Dim i, j As Integer

        For i = 1 To 2
            For j = 1 To 27
                If i = 1 Then
                    'Fig.16
                    Select Case j
                        Case 1
                            cc = -0.1255884
                            tr(1, 1) = cc
                            tr(1, 9) = cc
                            tr(1, 21) = cc
                            tr(1 + 2, 1 + 2) = cc
                            tr(1 + 2, 1 + 18) = cc
                            tr(1 + 2, 1 + 26) = cc
                            tr(1 + 4, 1 + 8) = cc
                            tr(1 + 4, 1 + 20) = cc
                            tr(1 + 4, 1 + 24) = cc
                            tr(1 + 6, 1 + 2) = cc
                            tr(1 + 6, 1 + 6) = cc
                            tr(1 + 6, 1 + 26) = cc
                            tr(1 + 12, 1 + 2) = cc
                            tr(1 + 12, 1 + 6) = cc
                            tr(1 + 12, 1 + 18) = cc
                            tr(1 + 14, 1 + 0) = cc
                            tr(1 + 14, 1 + 20) = cc
                            tr(1 + 14, 1 + 24) = cc
                            tr(1 + 16, 1 + 6) = cc
                            tr(1 + 16, 1 + 18) = cc
                            tr(1 + 16, 1 + 26) = cc
                            tr(1 + 18, 1 + 0) = cc
                            tr(1 + 18, 1 + 8) = cc
                            tr(1 + 18, 1 + 24) = cc
                        Case 2
                            cc = -0.3124648
                            tr(1, 1 + 1) = cc
                            tr(1, 1 + 5) = cc
                            tr(1, 1 + 11) = cc
                            tr(1 + 2, 1 + 11) = cc
                            tr(1 + 2, 1 + 19) = cc
                            tr(1 + 2, 1 + 23) = cc
                            tr(1 + 4, 1 + 17) = cc
                            tr(1 + 4, 1 + 23) = cc
                            tr(1 + 4, 1 + 25) = cc
                            tr(1 + 6, 1 + 5) = cc
                            tr(1 + 6, 1 + 7) = cc
                            tr(1 + 6, 1 + 17) = cc
                            tr(1 + 12, 1 + 1) = cc
                            tr(1 + 12, 1 + 3) = cc
                            tr(1 + 12, 1 + 9) = cc
                            tr(1 + 14, 1 + 9) = cc
                            tr(1 + 14, 1 + 19) = cc
                            tr(1 + 14, 1 + 21) = cc
                            tr(1 + 16, 1 + 15) = cc
                            tr(1 + 16, 1 + 21) = cc
                            tr(1 + 16, 1 + 25) = cc
                            tr(1 + 18, 1 + 3) = cc
                            tr(1 + 18, 1 + 7) = cc
                            tr(1 + 18, 1 + 15) = cc
                        Case 3
                            cc = 2.374992
                            tr(1, 1 + 2) = cc
                            tr(1 + 2, 1 + 20) = cc
                            tr(1 + 4, 1 + 26) = cc
                            tr(1 + 6, 1 + 8) = cc
                            tr(1 + 12, 1 + 0) = cc
                            tr(1 + 14, 1 + 18) = cc
                            tr(1 + 16, 1 + 24) = cc
                            tr(1 + 18, 1 + 6) = cc
                        Case 4
                            cc = 0.3148157
                            tr(1, 1 + 3) = cc
                            tr(1, 1 + 7) = cc
                            tr(1, 1 + 9) = cc
                            tr(1, 1 + 17) = cc
                            tr(1, 1 + 19) = cc
                            tr(1, 1 + 23) = cc
                            tr(1 + 2, 1 + 1) = cc
                            tr(1 + 2, 1 + 5) = cc
                            tr(1 + 2, 1 + 9) = cc
                            tr(1 + 2, 1 + 17) = cc
                            tr(1 + 2, 1 + 21) = cc
                            tr(1 + 2, 1 + 25) = cc
                            tr(1 + 4, 1 + 5) = cc
                            tr(1 + 4, 1 + 7) = cc
                            tr(1 + 4, 1 + 11) = cc
                            tr(1 + 4, 1 + 15) = cc
                            tr(1 + 4, 1 + 19) = cc
                            tr(1 + 4, 1 + 21) = cc
                            tr(1 + 6, 1 + 1) = cc
                            tr(1 + 6, 1 + 3) = cc
                            tr(1 + 6, 1 + 11) = cc
                            tr(1 + 6, 1 + 15) = cc
                            tr(1 + 6, 1 + 23) = cc
                            tr(1 + 6, 1 + 25) = cc
                            tr(1 + 12, 1 + 5) = cc
                            tr(1 + 12, 1 + 7) = cc
                            tr(1 + 12, 1 + 11) = cc
                            tr(1 + 12, 1 + 15) = cc
                            tr(1 + 12, 1 + 19) = cc
                            tr(1 + 12, 1 + 21) = cc
                            tr(1 + 14, 1 + 1) = cc
                            tr(1 + 14, 1 + 3) = cc
                            tr(1 + 14, 1 + 11) = cc
                            tr(1 + 14, 1 + 15) = cc
                            tr(1 + 14, 1 + 23) = cc
                            tr(1 + 14, 1 + 25) = cc
                            tr(1 + 16, 1 + 3) = cc
                            tr(1 + 16, 1 + 7) = cc
                            tr(1 + 16, 1 + 9) = cc
                            tr(1 + 16, 1 + 17) = cc
                            tr(1 + 16, 1 + 19) = cc
                            tr(1 + 16, 1 + 23) = cc
                            tr(1 + 18, 1 + 1) = cc
                            tr(1 + 18, 1 + 5) = cc
                            tr(1 + 18, 1 + 9) = cc
                            tr(1 + 18, 1 + 17) = cc
                            tr(1 + 18, 1 + 21) = cc
                            tr(1 + 18, 1 + 25) = cc
                        Case 5
                            cc = -0.4882397
                            tr(1, 1 + 4) = cc
                            tr(1, 1 + 10) = cc
                            tr(1, 1 + 14) = cc
                            tr(1 + 2, 1 + 10) = cc
                            tr(1 + 2, 1 + 14) = cc
                            tr(1 + 2, 1 + 22) = cc
                            tr(1 + 4, 1 + 14) = cc
                            tr(1 + 4, 1 + 16) = cc
                            tr(1 + 4, 1 + 22) = cc
                            tr(1 + 6, 1 + 4) = cc
                            tr(1 + 6, 1 + 14) = cc
                            tr(1 + 6, 1 + 16) = cc
                            tr(1 + 12, 1 + 4) = cc
                            tr(1 + 12, 1 + 10) = cc
                            tr(1 + 12, 1 + 12) = cc
                            tr(1 + 14, 1 + 10) = cc
                            tr(1 + 14, 1 + 12) = cc
                            tr(1 + 14, 1 + 22) = cc
                            tr(1 + 16, 1 + 12) = cc
                            tr(1 + 16, 1 + 16) = cc
                            tr(1 + 16, 1 + 22) = cc
                            tr(1 + 18, 1 + 4) = cc
                            tr(1 + 18, 1 + 12) = cc
                            tr(1 + 18, 1 + 16) = cc
                        Case 7
                            cc = -0.1614496
                            tr(1, 1 + 6) = cc
                            tr(1, 1 + 18) = cc
                            tr(1, 1 + 26) = cc
                            tr(1 + 2, 1 + 0) = cc
                            tr(1 + 2, 1 + 8) = cc
                            tr(1 + 2, 1 + 24) = cc
                            tr(1 + 4, 1 + 2) = cc
                            tr(1 + 4, 1 + 6) = cc
                            tr(1 + 4, 1 + 18) = cc
                            tr(1 + 6, 1 + 0) = cc
                            tr(1 + 6, 1 + 20) = cc
                            tr(1 + 6, 1 + 24) = cc
                            tr(1 + 12, 1 + 8) = cc
                            tr(1 + 12, 1 + 20) = cc
                            tr(1 + 12, 1 + 24) = cc
                            tr(1 + 14, 1 + 2) = cc
                            tr(1 + 14, 1 + 6) = cc
                            tr(1 + 14, 1 + 26) = cc
                            tr(1 + 16, 1 + 0) = cc
                            tr(1 + 16, 1 + 8) = cc
                            tr(1 + 16, 1 + 20) = cc
                            tr(1 + 18, 1 + 2) = cc
                            tr(1 + 18, 1 + 18) = cc
                            tr(1 + 18, 1 + 26) = cc
                        Case 13
                            cc = 0.2289803
                            tr(1, 1 + 12) = cc
                            tr(1, 1 + 16) = cc
                            tr(1, 1 + 22) = cc
                            tr(1 + 2, 1 + 4) = cc
                            tr(1 + 2, 1 + 12) = cc
                            tr(1 + 2, 1 + 16) = cc
                            tr(1 + 4, 1 + 4) = cc
                            tr(1 + 4, 1 + 10) = cc
                            tr(1 + 4, 1 + 12) = cc
                            tr(1 + 6, 1 + 10) = cc
                            tr(1 + 6, 1 + 12) = cc
                            tr(1 + 6, 1 + 22) = cc
                            tr(1 + 12, 1 + 14) = cc
                            tr(1 + 12, 1 + 16) = cc
                            tr(1 + 12, 1 + 22) = cc
                            tr(1 + 14, 1 + 4) = cc
                            tr(1 + 14, 1 + 14) = cc
                            tr(1 + 14, 1 + 16) = cc
                            tr(1 + 16, 1 + 4) = cc
                            tr(1 + 16, 1 + 10) = cc
                            tr(1 + 16, 1 + 14) = cc
                            tr(1 + 18, 1 + 10) = cc
                            tr(1 + 18, 1 + 14) = cc
                            tr(1 + 18, 1 + 22) = cc
                        Case 14
                            cc = -0.2962959
                            tr(1, 1 + 13) = cc
                            tr(1 + 2, 1 + 13) = cc
                            tr(1 + 4, 1 + 13) = cc
                            tr(1 + 6, 1 + 13) = cc
                            tr(1 + 12, 1 + 13) = cc
                            tr(1 + 14, 1 + 13) = cc
                            tr(1 + 16, 1 + 13) = cc
                            tr(1 + 18, 1 + 13) = cc
                        Case 16
                            cc = -0.16902
                            tr(1, 1 + 15) = cc
                            tr(1, 1 + 21) = cc
                            tr(1, 1 + 25) = cc
                            tr(1 + 2, 1 + 3) = cc
                            tr(1 + 2, 1 + 7) = cc
                            tr(1 + 2, 1 + 15) = cc
                            tr(1 + 4, 1 + 1) = cc
                            tr(1 + 4, 1 + 3) = cc
                            tr(1 + 4, 1 + 9) = cc
                            tr(1 + 6, 1 + 9) = cc
                            tr(1 + 6, 1 + 19) = cc
                            tr(1 + 6, 1 + 21) = cc
                            tr(1 + 12, 1 + 17) = cc
                            tr(1 + 12, 1 + 23) = cc
                            tr(1 + 12, 1 + 25) = cc
                            tr(1 + 14, 1 + 5) = cc
                            tr(1 + 14, 1 + 7) = cc
                            tr(1 + 14, 1 + 17) = cc
                            tr(1 + 16, 1 + 1) = cc
                            tr(1 + 16, 1 + 5) = cc
                            tr(1 + 16, 1 + 11) = cc
                            tr(1 + 18, 1 + 11) = cc
                            tr(1 + 18, 1 + 19) = cc
                            tr(1 + 18, 1 + 23) = cc
                        Case 25
                            cc = 0.1157502
                            tr(1, 1 + 24) = cc
                            tr(1 + 2, 1 + 6) = cc
                            tr(1 + 4, 1 + 0) = cc
                            tr(1 + 6, 1 + 18) = cc
                            tr(1 + 12, 1 + 26) = cc
                            tr(1 + 14, 1 + 8) = cc
                            tr(1 + 16, 1 + 2) = cc
                            tr(1 + 18, 1 + 20) = cc
                    End Select
                Else
                    'Fig.17
                    Select Case j
                        Case 1
                            cc = 0.1111112
                            tr(2, 1) = cc
                            tr(2, 9) = cc
                            tr(2, 19) = cc
                            tr(2, 27) = cc
                            tr(4, 3) = cc
                            tr(4, 9) = cc
                            tr(4, 19) = cc
                            tr(4, 25) = cc
                            tr(6, 3) = cc
                            tr(6, 21) = cc
                            tr(6, 7) = cc
                            tr(6, 25) = cc
                            tr(8, 1) = cc
                            tr(8, 7) = cc
                            tr(8, 21) = cc
                            tr(8, 27) = cc
                            tr(9, 7) = cc
                            tr(9, 9) = cc
                            tr(9, 19) = cc
                            tr(9, 21) = cc
                            tr(10, 1) = cc
                            tr(10, 3) = cc
                            tr(10, 25) = cc
                            tr(10, 27) = cc
                            tr(11, 7) = cc
                            tr(11, 9) = cc
                            tr(11, 19) = cc
                            tr(11, 21) = cc
                            tr(12, 1) = cc
                            tr(12, 3) = cc
                            tr(12, 25) = cc
                            tr(12, 27) = cc
                            tr(14, 3) = cc
                            tr(14, 21) = cc
                            tr(14, 7) = cc
                            tr(14, 25) = cc
                            tr(16, 1) = cc
                            tr(16, 7) = cc
                            tr(16, 21) = cc
                            tr(16, 27) = cc
                            tr(18, 1) = cc
                            tr(18, 19) = cc
                            tr(18, 9) = cc
                            tr(18, 27) = cc
                            tr(20, 3) = cc
                            tr(20, 9) = cc
                            tr(20, 19) = cc
                            tr(20, 25) = cc
                        Case 2
                            cc = -0.2707217
                            tr(2, 2) = cc
                            tr(2, 20) = cc
                            tr(2, 6) = cc
                            tr(2, 24) = cc
                            tr(4, 12) = cc
                            tr(4, 18) = cc
                            tr(4, 20) = cc
                            tr(4, 26) = cc
                            tr(6, 6) = cc
                            tr(6, 24) = cc
                            tr(6, 8) = cc
                            tr(6, 26) = cc
                            tr(8, 2) = cc
                            tr(8, 8) = cc
                            tr(8, 12) = cc
                            tr(8, 18) = cc
                            tr(9, 4) = cc
                            tr(9, 6) = cc
                            tr(9, 10) = cc
                            tr(9, 12) = cc
                            tr(10, 10) = cc
                            tr(10, 12) = cc
                            tr(10, 22) = cc
                            tr(10, 24) = cc
                            tr(11, 16) = cc
                            tr(11, 18) = cc
                            tr(11, 22) = cc
                            tr(11, 24) = cc
                            tr(12, 4) = cc
                            tr(12, 6) = cc
                            tr(12, 16) = cc
                            tr(12, 18) = cc
                            tr(14, 2) = cc
                            tr(14, 20) = cc
                            tr(14, 4) = cc
                            tr(14, 22) = cc
                            tr(16, 10) = cc
                            tr(16, 16) = cc
                            tr(16, 20) = cc
                            tr(16, 26) = cc
                            tr(18, 4) = cc
                            tr(18, 22) = cc
                            tr(18, 8) = cc
                            tr(18, 26) = cc
                            tr(20, 2) = cc
                            tr(20, 8) = cc
                            tr(20, 10) = cc
                            tr(20, 16) = cc
                        Case 3
                            cc = 0.3262776
                            tr(2, 3) = cc
                            tr(2, 21) = cc
                            tr(4, 21) = cc
                            tr(4, 27) = cc
                            tr(6, 9) = cc
                            tr(6, 27) = cc
                            tr(8, 3) = cc
                            tr(8, 9) = cc
                            tr(9, 1) = cc
                            tr(9, 3) = cc
                            tr(10, 19) = cc
                            tr(10, 21) = cc
                            tr(11, 25) = cc
                            tr(11, 27) = cc
                            tr(12, 7) = cc
                            tr(12, 9) = cc
                            tr(14, 1) = cc
                            tr(14, 19) = cc
                            tr(16, 19) = cc
                            tr(16, 25) = cc
                            tr(18, 7) = cc
                            tr(18, 25) = cc
                            tr(20, 1) = cc
                            tr(20, 7) = cc
                        Case 4
                            cc = 0.1596107
                            tr(2, 4) = cc
                            tr(2, 22) = cc
                            tr(2, 8) = cc
                            tr(2, 26) = cc
                            tr(4, 2) = cc
                            tr(4, 8) = cc
                            tr(4, 10) = cc
                            tr(4, 16) = cc
                            tr(6, 2) = cc
                            tr(6, 20) = cc
                            tr(6, 4) = cc
                            tr(6, 22) = cc
                            tr(8, 10) = cc
                            tr(8, 16) = cc
                            tr(8, 20) = cc
                            tr(8, 26) = cc
                            tr(9, 16) = cc
                            tr(9, 18) = cc
                            tr(9, 22) = cc
                            tr(9, 24) = cc
                            tr(10, 4) = cc
                            tr(10, 6) = cc
                            tr(10, 16) = cc
                            tr(10, 18) = cc
                            tr(11, 4) = cc
                            tr(11, 6) = cc
                            tr(11, 10) = cc
                            tr(11, 12) = cc
                            tr(12, 10) = cc
                            tr(12, 12) = cc
                            tr(12, 22) = cc
                            tr(12, 24) = cc
                            tr(14, 6) = cc
                            tr(14, 24) = cc
                            tr(14, 8) = cc
                            tr(14, 26) = cc
                            tr(16, 2) = cc
                            tr(16, 8) = cc
                            tr(16, 12) = cc
                            tr(16, 18) = cc
                            tr(18, 2) = cc
                            tr(18, 20) = cc
                            tr(18, 6) = cc
                            tr(18, 24) = cc
                            tr(20, 12) = cc
                            tr(20, 18) = cc
                            tr(20, 20) = cc
                            tr(20, 26) = cc
                        Case 5
                            cc = -0.2222226
                            tr(2, 5) = cc
                            tr(2, 23) = cc
                            tr(4, 11) = cc
                            tr(4, 17) = cc
                            tr(6, 5) = cc
                            tr(6, 23) = cc
                            tr(8, 11) = cc
                            tr(8, 17) = cc
                            tr(9, 13) = cc
                            tr(9, 15) = cc
                            tr(10, 13) = cc
                            tr(10, 15) = cc
                            tr(11, 13) = cc
                            tr(11, 15) = cc
                            tr(12, 13) = cc
                            tr(12, 15) = cc
                            tr(14, 5) = cc
                            tr(14, 23) = cc
                            tr(16, 11) = cc
                            tr(16, 17) = cc
                            tr(18, 5) = cc
                            tr(18, 23) = cc
                            tr(20, 11) = cc
                            tr(20, 17) = cc
                        Case 7
                            cc = -0.1040551
                            tr(2, 7) = cc
                            tr(2, 25) = cc
                            tr(4, 1) = cc
                            tr(4, 7) = cc
                            tr(6, 1) = cc
                            tr(6, 19) = cc
                            tr(8, 19) = cc
                            tr(8, 25) = cc
                            tr(9, 25) = cc
                            tr(9, 27) = cc
                            tr(10, 7) = cc
                            tr(10, 9) = cc
                            tr(11, 1) = cc
                            tr(11, 3) = cc
                            tr(12, 19) = cc
                            tr(12, 21) = cc
                            tr(14, 9) = cc
                            tr(14, 27) = cc
                            tr(16, 3) = cc
                            tr(16, 9) = cc
                            tr(18, 3) = cc
                            tr(18, 21) = cc
                            tr(20, 21) = cc
                            tr(20, 27) = cc
                        Case 10
                            cc = -0.194445
                            tr(2, 10) = cc
                            tr(2, 18) = cc
                            tr(4, 6) = cc
                            tr(4, 22) = cc
                            tr(6, 12) = cc
                            tr(6, 16) = cc
                            tr(8, 4) = cc
                            tr(8, 24) = cc
                            tr(9, 8) = cc
                            tr(9, 20) = cc
                            tr(10, 2) = cc
                            tr(10, 26) = cc
                            tr(11, 8) = cc
                            tr(11, 20) = cc
                            tr(12, 2) = cc
                            tr(12, 26) = cc
                            tr(14, 12) = cc
                            tr(14, 16) = cc
                            tr(16, 4) = cc
                            tr(16, 24) = cc
                            tr(18, 10) = cc
                            tr(18, 18) = cc
                            tr(20, 6) = cc
                            tr(20, 22) = cc
                        Case 11
                            cc = 0.05555563
                            tr(2, 11) = cc
                            tr(2, 15) = cc
                            tr(4, 15) = cc
                            tr(4, 23) = cc
                            tr(6, 15) = cc
                            tr(6, 17) = cc
                            tr(8, 5) = cc
                            tr(8, 15) = cc
                            tr(9, 5) = cc
                            tr(9, 11) = cc
                            tr(10, 11) = cc
                            tr(10, 23) = cc
                            tr(11, 17) = cc
                            tr(11, 23) = cc
                            tr(12, 5) = cc
                            tr(12, 17) = cc
                            tr(14, 11) = cc
                            tr(14, 13) = cc
                            tr(16, 13) = cc
                            tr(16, 23) = cc
                            tr(18, 13) = cc
                            tr(18, 17) = cc
                            tr(20, 5) = cc
                            tr(20, 13) = cc
                        Case 12
                            cc = 1.284386
                            tr(2, 12) = cc
                            tr(4, 24) = cc
                            tr(6, 18) = cc
                            tr(8, 6) = cc
                            tr(9, 2) = cc
                            tr(10, 20) = cc
                            tr(11, 26) = cc
                            tr(12, 8) = cc
                            tr(14, 10) = cc
                            tr(16, 22) = cc
                            tr(18, 16) = cc
                            tr(20, 4) = cc
                        Case 13
                            cc = 0.05555541
                            tr(2, 13) = cc
                            tr(2, 17) = cc
                            tr(4, 5) = cc
                            tr(4, 13) = cc
                            tr(6, 11) = cc
                            tr(6, 13) = cc
                            tr(8, 13) = cc
                            tr(8, 23) = cc
                            tr(9, 17) = cc
                            tr(9, 23) = cc
                            tr(10, 5) = cc
                            tr(10, 17) = cc
                            tr(11, 5) = cc
                            tr(11, 11) = cc
                            tr(12, 11) = cc
                            tr(12, 23) = cc
                            tr(14, 15) = cc
                            tr(14, 17) = cc
                            tr(16, 5) = cc
                            tr(16, 15) = cc
                            tr(18, 11) = cc
                            tr(18, 15) = cc
                            tr(20, 15) = cc
                            tr(20, 23) = cc
                        Case 14
                            cc = -0.111111
                            tr(2, 14) = cc
                            tr(4, 14) = cc
                            tr(6, 14) = cc
                            tr(8, 14) = cc
                            tr(9, 14) = cc
                            tr(10, 14) = cc
                            tr(11, 14) = cc
                            tr(12, 14) = cc
                            tr(14, 14) = cc
                            tr(16, 14) = cc
                            tr(18, 14) = cc
                            tr(20, 14) = cc
                        Case 16
                            cc = -0.006608076
                            tr(2, 16) = cc
                            tr(4, 4) = cc
                            tr(6, 10) = cc
                            tr(8, 22) = cc
                            tr(9, 26) = cc
                            tr(10, 8) = cc
                            tr(11, 2) = cc
                            tr(12, 20) = cc
                            tr(14, 18) = cc
                            tr(16, 6) = cc
                            tr(18, 12) = cc
                            tr(20, 24) = cc
                    End Select
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Puts the entry in UFileA(0) at the head of the recent-file list in slots 1 to 6, then saves
    ''' the list. If the entry already sits in one of slots 2 to 6, only the entries above it shift
    ''' down one, so that copy is replaced; otherwise all entries shift and slot 6's entry drops
    ''' off. For example, with slot 3 equal to the new entry, slots 1 and 2 move to 2 and 3 and the
    ''' new entry lands in 1.
    ''' </summary>
    Public Sub UFileAddA()
        Dim m, n As Integer

        m = 0
        For n = 2 To 6
            If UFileA(n) = UFileA(0) Then
                For i = n - 1 To 0 Step -1
                    UFileA(i + 1) = UFileA(i)
                Next
                m = 1
                Exit For
            End If
        Next
        If m = 0 Then
            For n = 5 To 0 Step -1
                UFileA(n + 1) = UFileA(n)
            Next
        End If

        Call UseFileAOut()

    End Sub

    ''' <summary>
    ''' Loads the saved list into UFileA from slot 1, one line per slot, until the end of the file.
    ''' Any error, including a missing file, is ignored and keeps what was read so far.
    ''' </summary>
    Public Sub UseFileAIn()

        Dim m1 As Integer
        Dim fxx As String

        fxx = DirOpen & "\AnIsoHUFileA.tmp"
        Try
            Dim fs As New System.IO.StreamReader(fxx)
            m1 = 0
            While fs.Peek() <> -1
                m1 = m1 + 1
                UFileA(m1) = fs.ReadLine()
            End While

            fs.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Saves slots 1 to 6, stopping at the first empty one. In VB, an entry that is Nothing also
    ''' compares equal to "".
    ''' </summary>
    Public Sub UseFileAOut()

        Dim m1 As Integer

        Dim fxx As String
        Dim fs As System.IO.StreamWriter

        fxx = DirOpen & "\AnIsoHUFileA.tmp"
        fs = New System.IO.StreamWriter(fxx)

        For m1 = 1 To 6
            If UFileA(m1) = "" Then
                Exit For
            End If
            fs.WriteLine(UFileA(m1))
        Next

        fs.Close()

    End Sub

    ''' <summary>
    ''' Converts model point (xb, yb) to pixels in place; MouseCalc and MouseCalcS invert this
    ''' mapping. The Y axis is flipped by subtracting from Yupper.
    ''' </summary>
    Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)
        Dim dx, dy As Single

        dx = xb - XaxisMin
        dy = yb - YaxisMin

        If Cfix < 1 Then
            xb = dx * XYscale + Xlower
            yb = Yupper - dy * XYscale * Cfix
        Else
            xb = dx * XYscale / Cfix + Xlower
            yb = Yupper - dy * XYscale
        End If

    End Sub
End Module
