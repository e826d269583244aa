' Draws a finite-element model in perspective in PictureBox1, colouring visible faces by material
' or as filled contour bands of temperature or stress. Button, mouse, key and activation handlers
' set shared flags such as InitFlag, KparamChange, KindRot, ZRotate and Nstore, then call
' InitDrawExe or ReDrawExe. Both render through DrawExecute into the PicImage bitmap. DrawExecute
' reads the controls back, reloads values into Tu or Tfd, refits the projection when asked, calls
' IsoDraw and SurfaceDrawCS, and records the state for stepping back. IsoDraw cuts each face into
' triangles, which ElemDraw splits along the Zstd levels. Pan and wheel zoom only stretch PicImage
' through Xmove, Ymove and DrawRatio.
Partial Public Class HSt3Draw
    ''' <summary>
    ''' Vertices 1..3 of the triangle being contoured, in pixel coordinates after XYCalc. IsoDraw
    ''' fills them from Xdumy before each ElemDraw call, and every shape helper reads its corners
    ''' from here.
    ''' </summary>
    Dim Xbuf(3) As Single 'セグメントの表示スクリーン座標
    Dim Ybuf(3) As Single
    ''' <summary>
    ''' TriAngleSet fills these from Xscreen, Yscreen and Tu of the three Knum nodes, so Zdumy is
    ''' the contoured value at each vertex, not a depth.
    ''' </summary>
    Dim Xdumy(3) As Single
    Dim Ydumy(3) As Single
    Dim Zdumy(3) As Single
    ''' <summary>
    ''' Points where the current level crosses the triangle's edges, up to three, in pixels. Ksnum
    ''' holds the edge of each point; edge k runs from vertex k to the next, and edge 3 runs from 3
    ''' back to 1. Edges are scanned 1 to 3, so the slots start in ascending edge order, and
    ''' SideChange restores that order after reshuffles.
    ''' </summary>
    Dim Xside(3) As Single
    Dim Yside(3) As Single
    ''' <summary>
    ''' Crossings of the previous level, copied after each level in ElemDraw so the band between two
    ''' consecutive levels can be filled. Two slots are enough because ic is cut to at most 2 before
    ''' the copy.
    ''' </summary>
    Dim Xsideb(2) As Single
    Dim Ysideb(2) As Single
    Dim Ksnum(3) As Integer
    Dim Ksnumb(2) As Integer
    ''' <summary>
    ''' Level values and their ColorSet indices (0–511), both indexed 0..NDisp. IsoDraw sets them,
    ''' and DivSet, ElemDraw and LastTreat read them.
    ''' </summary>
    Dim Zstd() As Single
    Dim Knum(3) As Integer
    Dim Kstd() As Integer
    ''' <summary>
    ''' Values being contoured, indexed by node number, or by material number in the per-material
    ''' temperature mode. Slot 0 receives the face-centre value computed in IsoDraw.
    ''' </summary>
    Dim Tu() As Single

    ''' <summary>
    ''' Every full render draws into this image. Panning and wheel zoom only redraw a scaled copy of
    ''' it, and it is recreated whenever the picture box changes size.
    ''' </summary>
    Dim PicImage As Bitmap  'コピー元の画像

    ''' <summary>
    ''' 0 makes DrawExecute recentre the model and apply ZRotate to it; 2 keeps the current
    ''' orientation. Any nonzero value also makes TextInputAll compare the edited fields with their
    ''' previous values.
    ''' </summary>
    Dim InitFlag As Integer '描画初期化用フラグ
    ''' <summary>
    ''' Set to -1 during Button6 so that the draw restoring an entry does not push a new one.
    ''' </summary>
    Dim Kbackward As Integer   'Backward表示用フラグ
    Dim KdispBound As Integer  '境界条件の表示カテゴリー
    Dim KdispBoundb As Integer  '以前の境界条件の表示カテゴリー
    Dim KdispElem As Integer    'メッシュ中表示要素の指定
    Dim KeyCtrl As Integer   'Ctrlキーの押され
    Dim KeyShift As Integer   'Shiftキーの押され
    ''' <summary>
    ''' Nonzero after a rotation or a screen change. DrawExecute then calls OuterReset instead of
    ''' rebuilding KSelem, skips the history push, and resets the flag to 0 afterwards.
    ''' </summary>
    Dim KindRot As Integer   '回転の状態
    ''' <summary>
    ''' 1 after a left press or a box zoom, 2 while a dashed frame is on screen. The value saved
    ''' with each history entry lets Button6 choose a full recentre.
    ''' </summary>
    Dim KmouseDrag As Integer  'マウスドラッグフラグ
    ''' <summary>
    ''' 1 recomputes the eye height from HFactor and the whole projection. 2, set after a rotation,
    ''' keeps the current Eyeh. 0 lets DrawExecute reuse the previous projection and face order.
    ''' </summary>
    Dim KparamChange As Integer   'パラメター変更フラグ
    ''' <summary>
    ''' Index of the newest history entry in the Store arrays, 0..8. Callers increment it before a
    ''' draw that records state, and DrawExecute drops the oldest entry when it reaches 9.
    ''' </summary>
    Dim Nstore As Integer   'Backward用出力個数

    ''' <summary>
    ''' Each Store array has slots 0..8, one per history entry, all indexed by Nstore.
    ''' </summary>
    Dim KdispBStore(8) As Integer  '境界条件の表示カテゴリー記憶用
    Dim KdispEStore(8) As Integer  '番号表示要素数の記憶用配列
    Dim KdispPStore(8) As Integer  '番号表示節点数の記憶用配列
    Dim KdispSStore(8) As Integer  '番号表示面数の記憶用配列

    Dim KdrawStore(,) As Integer  '要素表示選択フラグの記憶用配列
    Dim KE1Store(8) As Integer   '処理要素範囲（最小）記憶用
    Dim KE2Store(8) As Integer  '処理要素範囲（最大）記憶用
    Dim KElemStore(8) As Integer  '表示要素の指定の記憶用配列
    Dim KMatStore(8) As Integer  '材料指定の記憶用配列
    Dim KMDragStore(8) As Integer  'マウスドラッグフラグ
    Dim KmouseEStore(8) As Integer  'マウス選択要素番号の記憶用配列
    Dim KmouseSStore(8) As Integer  'マウス選択面番号の記憶用配列
    Dim KsizeStore(8) As Integer  '番号表示の文字サイズの記憶用配列

    Dim DistFStore(8) As Single  '視点とモデルの距離倍率の記憶用配列
    Dim HFactStore(8) As Single  '視点の高さ倍率の記憶用配列
    ''' <summary>
    ''' Scale at which PicImage is shown. Wheel zoom multiplies it, and every full render resets it
    ''' to 1.
    ''' </summary>
    Dim DrawRatio As Single 'モデル図の倍率
    Dim Xm0 As Single   'マウスドラッグ開始点のＸ座標
    Dim Ym0 As Single   'マウスドラッグ開始点のＹ座標
    Dim Xm1 As Single   'マウスドラッグ終了点のＸ座標
    Dim Ym1 As Single   'マウスドラッグ終了点のＹ座標
    ''' <summary>
    ''' Last accepted left-button position, used to ignore MouseMove events that report the same
    ''' point again.
    ''' </summary>
    Dim Xmb As Single
    Dim Ymb As Single
    ''' <summary>
    ''' Pan offset of PicImage within the picture box. Right clicks and box selections subtract it
    ''' and divide by DrawRatio to get image coordinates.
    ''' </summary>
    Dim Xmove As Single   'マウスドラッグにより移動した距離のＸ座標
    Dim Ymove As Single   'マウスドラッグにより移動した距離のＹ座標

    Dim XYfocus As Rectangle
    ''' <summary>
    ''' Stress mode, set by HSt3Pos1: faces are coloured from Tfd(node, material of the face's
    ''' element), KdispBound is the stress column chosen in GroupBox4 (0 なし, 1 σx … 10 σmises),
    ''' and the temperature-only controls are hidden.
    ''' </summary>
    Friend KindStress As Integer
    ''' <summary>
    ''' Index 0..10 matches KdispBound, so a column number selects its radio button directly. Built
    ''' only in stress mode.
    ''' </summary>
    Dim StressRadio() As RadioButton

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Printing goes through PrintDocument1_PrintPage, which copies the current picture box image.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.PrintDocument1.Print()
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '閉じるボタンクリック処理
        Me.Close()
    End Sub

    ''' <summary>
    ''' Selects every element, then recentres with the initial ZRotate of 30 and records a new
    ''' history entry.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '全要素描画
        KE1 = 1 : KE2 = Nelem
        Dim ie As Integer
        For ie = 1 To Nelem : KdrawElem(ie) = 1 : Next
        Nstore = Nstore + 1
        InitFlag = 0 : KmouseDrag = 0 : KindRot = 0 : KparamChange = 1 : ZRotate = 30
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws with the current orientation (InitFlag 2, ZRotate 0), picks up any edited fields,
    ''' and records a history entry.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '再描画
        InitFlag = 2 : ZRotate = 0
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Restores the default viewing factors and marks a projection change only if a factor really
    ''' changed. It draws nothing itself: TextDispAll writes the values into the text boxes, and the
    ''' next DrawExecute reads them back from there.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        '標準に設定
        Dim dFactd As Single = DistFactor : DistFactor = 3.0F
        If dFactd <> DistFactor Then KparamChange = 1
        Dim hFactd As Single = HFactor : HFactor = 2.0F
        If hFactd <> HFactor Then KparamChange = 1
        KnumSize = 8
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        Call TextDispAll()
    End Sub

    ''' <summary>
    ''' Steps back one history entry; nothing happens at entry 0. The drag flag is taken from the
    ''' entry being left, before Nstore is decremented. Only draw flags within the restored KE1..KE2
    ''' range are copied back. Leaving an entry made by a box zoom recentres the model with ZRotate
    ''' 30; otherwise the current orientation is kept.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        '前の描画
        If Nstore > 0 Then
            Kbackward = -1
            Dim kmdragd As Integer = KMDragStore(Nstore)
            Nstore = Nstore - 1
            KE1 = KE1Store(Nstore)
            KE2 = KE2Store(Nstore)
            KdispENum = KdispEStore(Nstore)
            KdispPNum = KdispPStore(Nstore)
            KdispSNum = KdispSStore(Nstore)
            KdispElem = KElemStore(Nstore)
            KdispMat = KMatStore(Nstore)
            KmouseElem = KmouseEStore(Nstore)
            KmouseSurf = KmouseSStore(Nstore)
            KnumSize = KsizeStore(Nstore)
            DistFactor = DistFStore(Nstore)
            HFactor = HFactStore(Nstore)
            KdispBound = KdispBStore(Nstore)
            ' The restored choice is reloaded into Tu.
            KmouseDchange = 1
            ' ParamDisp must run before InitDrawExe. Otherwise ParamInp would overwrite the
            ' restored values with whatever the controls still show.
            Call ParamDisp()
            Dim ie As Integer
            For ie = KE1 To KE2
                KdrawElem(ie) = KdrawStore(Nstore, ie)
            Next
            KmouseDrag = 0 : KindRot = 0
            If kmdragd > 0 Then
                InitFlag = 0 : ZRotate = 30
            Else
                InitFlag = 2 : ZRotate = 0
            End If
            KparamChange = 1
            Call InitDrawExe()
            ' Cleared again so that later draws record history.
            Kbackward = 0
        End If
    End Sub

    ''' <summary>
    ''' Toggles between a window filling the working area and a fixed 816×670 window. It recreates
    ''' PicImage at the new box size and redraws with KindRot 1, so this draw is not added to the
    ''' history.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        '標準・全画面の切換
        If Kscreen = 0 Then Kscreen = 1 Else Kscreen = 0
        Call OptFileOut()
        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            Me.PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 182)
        Else
            Me.SetDesktopBounds(0, 0, 816, 670)
            Me.PictureBox1.Size = New Size(600, 450)
        End If
        InitFlag = 2 : KmouseDrag = 0 : KindRot = 1 : KparamChange = 1 : ZRotate = 0
        ' DrawAreaSet must run before drawing, because DrawExecute derives the drawing width and
        ' height from Xupper and Yupper.
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        'ホーム
        ZRotate = 30 : InitFlag = 0 : KmouseDrag = 0 : KindRot = 1 : KparamChange = 1
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Opens the plane-cut form without waiting. When this form is activated again with KE3DCut(1)
    ''' nonzero, the Activated handler recentres and redraws.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim hstDraw3Cut As New E3DPlaneCut
        hstDraw3Cut.Show()
    End Sub

    ''' <summary>
    ''' Example: points (0,0) and (1,0) with test point (0,1) give -1. MouseElemSearch treats a
    ''' negative result on any face edge as the point lying outside that face.
    ''' </summary>
    Private Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, _
        ByVal xb As Single, ByVal yb As Single)
        '３頂点による三角形の符号付き面積（２倍）
        area = -x1 * y2 + y1 * x2 - x2 * yb + y2 * xb - xb * y1 + yb * x1
    End Sub
    ''' <summary>
    ''' Maps an index 0..511 to a colour in four bands of 128: dark to light blue, blue to green,
    ''' green to yellow, yellow to red. Examples: 0 gives (0,0,127), 128 gives (0,93,255), 256 gives
    ''' (0,255,0), 384 gives (255,255,0) and 511 gives (255,1,0). An index outside 0..511 leaves
    ''' colorx as it was.
    ''' </summary>
    Private Sub ColorSet(ByVal kdiv As Integer, ByRef colorx As Color)
        '色の設定
        Dim kx As Integer
        Select Case CInt(Int(kdiv / 128))
            Case Is = 0
                colorx = Color.FromArgb(0, CInt(0.75 * kdiv), 127 + kdiv)
            Case Is = 1
                kx = kdiv - 128
                colorx = Color.FromArgb(0, CInt(93 + 1.25 * kx), 255 - 2 * kx)
            Case Is = 2
                kx = kdiv - 256
                colorx = Color.FromArgb(2 * kx, 255, 0)
            Case Is = 3
                kx = kdiv - 384
                colorx = Color.FromArgb(255, 255 - 2 * kx, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Used when a level yields three crossings because it passes through a vertex, so two edges
    ''' report the same point. The duplicated pair is moved to slots 1 and 2 and the remaining
    ''' crossing to slot 3. Example: if slots 1 and 3 coincide, the order becomes 1, 3, 2.
    ''' </summary>
    Private Sub CP3Prep()
        '３頂点に重複がある場合の処理
        Dim ist, ik, ie, ih As Integer
        Dim knstd(3), knst(3) As Integer
        Dim xds(3), yds(3) As Single
        ie = 0
        For ist = 1 To 2
            For ik = ist + 1 To 3
                If Xside(ist) = Xside(ik) And Yside(ist) = Yside(ik) Then
                    knstd(1) = ist : knstd(2) = ik : ie = 1
                    Exit For
                End If
            Next ik
            If ie > 0 Then Exit For
        Next ist
        For ist = 1 To 3
            If ist <> knstd(1) And ist <> knstd(2) Then knstd(3) = ist : Exit For
        Next ist
        For ist = 1 To 3
            knst(ist) = Ksnum(ist) : xds(ist) = Xside(ist) : yds(ist) = Yside(ist)
        Next ist
        For ist = 1 To 3
            ik = knstd(ist)
            Ksnum(ist) = knst(ik) : Xside(ist) = xds(ik) : Yside(ist) = yds(ik)
        Next ist
    End Sub

    ''' <summary>
    ''' Runs after CP3Prep. CrossNode gives vertex i3, shared by the two edges of the duplicated
    ''' point, and i4 is the first other vertex below level idiv. The piece between i3, the distinct
    ''' crossing and i4 is filled when kind and Kcolorfill are both positive; otherwise a segment is
    ''' drawn. The slot on edge i3–i4 is then dropped, so two crossings remain, sorted by edge,
    ''' ready to become the previous level.
    ''' </summary>
    Private Sub CP3Treat(ByRef gr As Graphics, ByVal idiv As Integer, ByVal colorx As Color, ByVal kind As Integer)
        '重複がある時の等値線描画
        Dim mypen As New Pen(colorx)
        Dim i1, i2, i3, i4, i5, ik, iksh As Integer
        i1 = Ksnum(1) : i2 = Ksnum(2)
        Call CrossNode(i1, i2, i3)
        For ik = 1 To 3
            If ik <> i3 AndAlso Zdumy(ik) < Zstd(idiv) Then i4 = ik : Exit For
        Next ik
        If kind > 0 And Kcolorfill > 0 Then
            Xdraw(1) = Xbuf(i3) : Xdraw(2) = Xside(3) : Xdraw(3) = Xbuf(i4)
            Ydraw(1) = Ybuf(i3) : Ydraw(2) = Yside(3) : Ydraw(3) = Ybuf(i4)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            gr.DrawLine(mypen, Xbuf(i3), Ybuf(i3), Xside(3), Yside(3))
        End If
        Call SideNumber(i3, i4, i5)
        If Ksnum(1) = i5 Then iksh = 1 Else iksh = 2
        Select Case iksh
            Case Is = 1
                For ik = 1 To 2
                    Ksnum(ik) = Ksnum(ik + 1) : Xside(ik) = Xside(ik + 1) : Yside(ik) = Yside(ik + 1)
                Next ik
            Case Is = 2
                Ksnum(2) = Ksnum(3) : Xside(2) = Xside(3) : Yside(2) = Yside(3)
        End Select
        If Ksnum(1) > Ksnum(2) Then Call SideChange(1, 2)
    End Sub

    ''' <summary>
    ''' Returns the vertex shared by edges ks1 and ks2, found through the third edge: if that edge
    ''' is k, the result is the vertex opposite it. Example: edges 1 (1–2) and 2 (2–3) leave edge 3,
    ''' giving vertex 2.
    ''' </summary>
    Private Sub CrossNode(ByVal ks1 As Integer, ByVal ks2 As Integer, ByRef kc As Integer)
        Dim ik, ist As Integer
        For ik = 1 To 3
            If ik <> ks1 And ik <> ks2 Then ist = ik : Exit For
        Next ik
        Select Case ist
            Case Is = 1
                kc = 3
            Case Is = 2
                kc = 1
            Case Is = 3
                kc = 2
        End Select
    End Sub

    ''' <summary>
    ''' Finds the levels that a triangle's value range spans. kstart is the highest level at or
    ''' below zmin, or 0 if zmin is below all levels; kend is the highest level at or below zmax.
    ''' kstart is -1 when the range lies wholly outside. Example: levels 0,10,…,100 with zmin 23 and
    ''' zmax 57 give kstart 2 and kend 5.
    ''' </summary>
    Private Sub DivSet(ByRef kstart As Integer, ByRef kend As Integer, ByVal ndiv As Integer, ByVal zmax As Single, ByVal zmin As Single)
        Dim i1, i2 As Integer
        If zmax < Zstd(0) Then kstart = -1 : Exit Sub
        If zmin > Zstd(ndiv) Then kstart = -1 : Exit Sub
        If zmin < Zstd(0) Then
            kstart = 0
        Else
            i1 = 0
            For i2 = 1 To ndiv
                If zmin < Zstd(i2) Then
                    kstart = i2 - 1 : i1 = 1 : Exit For
                End If
            Next i2
            If i1 = 0 Then kstart = ndiv
        End If
        If zmax >= Zstd(ndiv) Then
            kend = ndiv : Exit Sub
        Else
            For i2 = ndiv - 1 To 0 Step -1
                If zmax >= Zstd(i2) Then kend = i2 : Exit For
            Next i2
        End If
    End Sub

    ''' <summary>
    ''' Leaves 40-pixel margins on three sides and 160 pixels on the right, where IsoDraw puts the
    ''' colour scale at Xupper + 45.
    ''' </summary>
    Private Sub DrawAreaSet()
        '描画指定範囲の設定
        Xlower = 40 : Xupper = PictureBox1.Width - 160
        Ylower = 40 : Yupper = PictureBox1.Height - 40
    End Sub

    ''' <summary>
    ''' Renders one full frame into gr. Order matters: parameters are read from the controls first,
    ''' values are loaded before the scale is set, and projection and face order are rebuilt before
    ''' any drawing. Contour bands come before SurfaceDrawCS, which fills faces only when no value
    ''' is shown. State is recorded last, so it matches what was drawn.
    ''' </summary>
    Private Sub DrawExecute(ByRef gr As Graphics)
        '実際の描画ルーチン
        Dim syorimoji As String
        Dim myfont As New Font("ＭＳ ゴシック", 10)
        Dim mybrush As Brush = New SolidBrush(Color.Black)
        Dim DpiX As Single, DpiY As Single
        Dim DrawWidth As Single, DrawHeight As Single  '描画範囲
        Dim Rlen As Single
        Dim i1, i2 As Integer, nmatd As Integer
        Dim i3 As Integer
        Dim ie As Integer, ia As Integer
        Dim Vmin As Single, Vmax As Single

        DpiX = gr.DpiX : DpiY = gr.DpiY
        DrawWidth = Xupper - Xlower : DrawHeight = Yupper - Ylower
        'パラメータ入力
        Call ParamInp()
        ' ParamInp, just above, also saved the previous display choice in KdispBoundb, which the
        ' temperature reload test below compares against.
        If KindStress > 0 Then
            ' Tfd holds the stress column Kvalue; another choice reloads it from the result file.
            If KdispBound > 0 And KdispBound <> Kvalue Then
                Try
                    Call CfileStressU(Fy, KdispBound, Tfd)
                Catch ex As Exception
                    ' A result file that ends early is reported, and the structure drawn alone.
                    MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                    KdispBound = 0
                End Try
                Kvalue = KdispBound
            End If
            KmouseDchange = 0
        ElseIf KmouseDchange > 0 Or (KdispBound > 0 And KdispBound <> KdispBoundb) Then
            ' Temperature mode reloads Tu only when flagged or when the choice changed. Choice 1
            ' copies the initial values and choice 2 the current ones, by node when KindTemp is 0
            ' and by material otherwise. SpecSet then spans both arrays, so the scale stays the
            ' same when switching between them.
            If KindTemp = 0 Then
                nmatd = Npoint
            Else
                nmatd = Nmat
            End If
            Select Case KdispBound
                Case Is = 1
                    For i3 = 1 To nmatd : Tu(i3) = TempInit(i3) : Next i3
                Case Is = 2
                    For i3 = 1 To nmatd : Tu(i3) = Temp(i3) : Next i3
            End Select
            Call SpecSet()
            KmouseDchange = 0
        End If
        If KnumSize < 1 Then KnumSize = 8
        ' Bold size for element numbers, 20 % larger: size 8 gives CInt(10.1) = 10.
        KnumSb = CInt(KnumSize * 1.2 + 0.5)
        If KmouseElem > 0 Then
            KnumDisp = 1
        Else
            If KdispENum > 0 Or KdispPNum > 0 Or KdispSNum > 0 Then
                KnumDisp = 1
            Else
                KnumDisp = 0
            End If
        End If
        ' A positive KdispMat keeps only that material, and a negative one hides material
        ' -KdispMat. This block only clears draw flags, so filters add up until Button3 sets all
        ' flags again.
        If Nmat > 1 And KdispMat <> 0 Then
            If KdispMat > 0 Then
                For ie = 1 To Nelem
                    If NumMat(ie) <> KdispMat Then KdrawElem(ie) = 0
                Next ie
            Else
                Dim mat As Integer = 0 - KdispMat
                For ie = 1 To Nelem
                    If NumMat(ie) = mat Then KdrawElem(ie) = 0
                Next ie
            End If
        End If
        ' A nonzero KdispElem narrows the range to that one element. TextInputAll has already
        ' reset values above Nelem to 0.
        If KdispElem > 0 Then
            For ie = 1 To Nelem : KdrawElem(ie) = 0 : Next ie
            KE1 = KdispElem : KE2 = KE1
            KdrawElem(KE1) = 1
        End If
        ' The bounding box of KE1..KE2 is measured, and Rlenmax keeps its first nonzero size, so a
        ' box zoom does not move the eye. Without a drag, the model is shifted so the box centre
        ' sits at the origin, the eye height is reset, and ZRotate is passed as TmatrixCalD's
        ' third angle before ModelTrans.
        If InitFlag = 0 Then
            Call AxisCheck(KE1, KE2, Rlen, AxisMax, AxisMin, Xdata, Ydata, Zdata)
            If Rlenmax = 0 Then Rlenmax = Rlen
            If KmouseDrag = 0 Then
                For ia = 1 To 3
                    CenterPos(ia) = 0.5 * (AxisMin(ia) + AxisMax(ia))
                Next ia
                For ie = 1 To Npoint
                    Xmodel(ie) = Xdata(ie) - CenterPos(1)
                    Ymodel(ie) = Ydata(ie) - CenterPos(2)
                    Zmodel(ie) = Zdata(ie) - CenterPos(3)
                Next ie
                Eyeh = Rlenmax * HFactor
                Call TmatrixCalD(0, 0, ZRotate, TransMat)
                Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
            End If
        End If
        'パラメータの計算
        If KparamChange > 0 Then
            ' Rebuilds projection, scaling and face order. AxisCheckS and DrawScale receive only
            ' KE1..KE2, so the selected range is fitted to the drawing area; this is how a box
            ' zoom enlarges.
            If KparamChange = 1 Then Eyeh = Rlenmax * HFactor
            Rlenmodel = Rlenmax * DistFactor
            Call CoordiChange(Rlenmodel)
            Dim Ecos As Single = 0.8 * Rlenmax
            Call PerspecCalc(KE1, KE2, Ecos, Xview, Yview, Zview, Xscreen, Yscreen)
            '描画範囲に合わせた座標系の調整
            Call AxisCheckS(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax, Xscreen, Yscreen)
            Call DrawScale(DpiX, DpiY, DrawWidth, DrawHeight, XaxisMin, XaxisMax, YaxisMin, YaxisMax)
            ' For a fresh view, KSelem is reallocated with six slots per element and filled by
            ' InnerCheck2. After a rotation, OuterReset is called instead.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                Call InnerCheck2(KE1, KE2)
            Else
                Call OuterReset(KE1, KE2)
            End If
            ' Runs before any drawing; the drawing and picking loops walk KEorder and KSorder up
            ' to NSdraw.
            Call EyeCheck(KE1, KE2, Xmodel, Ymodel, Zmodel)
            Call SurfSort(KE1, KE2)
        End If
        ' Caption with the model's coordinate range on each axis.
        syorimoji = "X座標 " & Str(AxisMin(1)) & "～" & Str(AxisMax(1))
        syorimoji = syorimoji & "    Y座標 " & Str(AxisMin(2)) & "～" & Str(AxisMax(2))
        syorimoji = syorimoji & "    Z座標 " & Str(AxisMin(3)) & "～" & Str(AxisMax(3))
        gr.DrawString(syorimoji, myfont, mybrush, 10, 10)
        '等温線の表示
        If KdispBound > 0 Then Call IsoDraw(gr, KE1, KE2, NDisp, VdispMin, VdispMax)
        '面の描画
        Call SurfaceDrawCS(gr, KE1, KE2, 1)
        ' History push, skipped after a rotation and during Button6. When Nstore reaches 9,
        ' entries 1..8 move down to 0..7, dropping the oldest, and the new state goes into slot 8.
        ' Draw flags are saved for KE1..KE2 only.
        If KindRot = 0 And Kbackward = 0 Then
            If Nstore > 8 Then
                Nstore = 8
                For i1 = 1 To Nstore
                    i2 = i1 - 1
                    For i3 = 1 To Nelem
                        KdrawStore(i2, i3) = KdrawStore(i1, i3)
                    Next i3
                    KE1Store(i2) = KE1Store(i1)
                    KE2Store(i2) = KE2Store(i1)
                    KdispEStore(i2) = KdispEStore(i1)
                    KdispPStore(i2) = KdispPStore(i1)
                    KdispSStore(i2) = KdispSStore(i1)
                    KElemStore(i2) = KElemStore(i1)
                    KMatStore(i2) = KMatStore(i1)
                    KMDragStore(i2) = KMDragStore(i1)
                    KmouseEStore(i2) = KmouseEStore(i1)
                    KmouseSStore(i2) = KmouseSStore(i1)
                    KsizeStore(i2) = KsizeStore(i1)
                    DistFStore(i2) = DistFStore(i1)
                    HFactStore(i2) = HFactStore(i1)
                    KdispBStore(i2) = KdispBStore(i1)
                Next i1
            End If
            For i3 = KE1 To KE2 : KdrawStore(Nstore, i3) = KdrawElem(i3) : Next i3
            KE1Store(Nstore) = KE1 : KE2Store(Nstore) = KE2
            KdispEStore(Nstore) = KdispENum : KdispPStore(Nstore) = KdispPNum
            KdispSStore(Nstore) = KdispSNum : KElemStore(Nstore) = KdispElem
            KMatStore(Nstore) = KdispMat : KMDragStore(Nstore) = KmouseDrag
            KmouseEStore(Nstore) = KmouseElem : KmouseSStore(Nstore) = KmouseSurf
            KsizeStore(Nstore) = KnumSize : DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor : KdispBStore(Nstore) = KdispBound
        End If
        ' Both flags are one-shot, so the caller of the next draw must set them again.
        KparamChange = 0
        KindRot = 0
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Draws a dashed frame between the two Xmouse/Ymouse corners, in screen coordinates, with
    ''' ControlPaint.DrawReversibleFrame. That call inverts pixels, so drawing the same frame a
    ''' second time erases it; MouseMove relies on this to move the frame.
    ''' </summary>
    Private Sub DrawFocusRect2()
        'マウスドラッグに伴うフォーカス長方形描画処理
        Dim rect As Rectangle
        Dim pt1 As Point
        Dim pt2 As Point
        If Xmouse(1) <= Xmouse(2) Then
            pt1.X = Xmouse(1) : pt2.X = Xmouse(2)
        Else
            pt1.X = Xmouse(2) : pt2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            pt1.Y = Ymouse(1) : pt2.Y = Ymouse(2)
        Else
            pt1.Y = Ymouse(2) : pt2.Y = Ymouse(1)
        End If
        pt1 = PictureBox1.PointToScreen(pt1) : pt2 = PictureBox1.PointToScreen(pt2)
        rect.X = pt1.X : rect.Y = pt1.Y : rect.Width = pt2.X - pt1.X : rect.Height = pt2.Y - pt1.Y
        ControlPaint.DrawReversibleFrame(rect, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    ''' <summary>
    ''' Fills one triangle as contour bands for levels kstart..kend, or outlines it when Kcolorfill
    ''' is 0. The band just below level k takes colour Kstd(k). The first crossing is filled against
    ''' the vertices below it. Each later one is filled against the previous crossings in Xsideb, as
    ''' a triangle, quadrilateral or pentagon. After the last level, LastTreat fills the part above
    ''' it.
    ''' </summary>
    Private Sub ElemDraw(ByRef gr As Graphics, ByVal kstart As Integer, ByVal kend As Integer, ByVal ndiv As Integer, ByVal zmax As Single, ByVal zmin As Single)
        '要素の描画、要素集合
        ' Xbuf,Ybuf ----スクリーン座標
        ' Xdumy,Ydumy,Zdumy ----頂点の表示座標系とZ座標
        Dim ikst, ikend, ivon As Integer
        Dim ksmin, ksmax, icpoint As Integer
        Dim ib As Integer, icc As Integer
        Dim i, ie, is1, is2, iff, iffd As Integer    '分割数用カウンタ
        Dim zmin1, zmin2 As Integer
        Dim z5, CX, CY As Single
        Dim i7 As Integer
        Dim id1, id2, ic, iside, ik, iksb, iksh As Integer
        Dim kc, kx As Integer
        Dim zmaxd, zmind As Single
        Dim colorx As Color

        ' zmin1 and zmin2 mark values below the lowest level or above the highest. Then the first
        ' crossing is only drawn as a line, and nothing is filled above the last one.
        If zmin < Zstd(0) Then zmin1 = 1 Else zmin1 = 0
        If zmax > Zstd(ndiv) Then zmin2 = 1 Else zmin2 = 0
        ic = 1
        For ie = 1 To 2
            For i = ie + 1 To 3
                If Zdumy(ie) <> Zdumy(i) Then ic = 0 : Exit For
            Next i
            If ic = 0 Then Exit For
        Next ie

        ' A triangle of one constant value takes the colour of kstart when the value lies exactly
        ' on that level, or in line mode; otherwise it takes the next level up. In line mode the
        ' outline is drawn only when the value lies exactly on a level.
        If ic > 0 Then
            If Zdumy(1) = Zstd(kstart) Then id1 = 1 Else id1 = 0
            If Kcolorfill = 0 Or id1 > 0 Then
                ik = kstart
            Else
                If kstart = ndiv Then ik = ndiv Else ik = kstart + 1
            End If
            If Kcolorfill > 0 Or id1 > 0 Then
                Call ColorSet(Kstd(ik), colorx) : Call TriAngleE(gr, colorx)
                Exit Sub
            End If
            Exit Sub
        End If

        iksb = 0
        For iff = kstart To kend
            Call ColorSet(Kstd(iff), colorx) : Dim mypen As New Pen(colorx)
            ic = 0
            For is1 = 1 To 3
                If is1 < 3 Then is2 = is1 + 1 Else is2 = 1
                If Zdumy(is1) <> Zdumy(is2) Then
                    ksmin = iff : ksmax = iff
                    CX = Zstd(ksmin)
                    ' Example: vertex values 20 and 50 at level 30 give z5 = -10 and CY = 20.
                    ' Their product is negative, so the edge is crossed, and z4 = 10/30 places the
                    ' point one third of the way from vertex is1. A product of 0 also counts, so a
                    ' level through a vertex is reported by both edges that meet there.
                    z5 = Zdumy(is1) - CX : CY = Zdumy(is2) - CX
                    If z5 * CY <= 0 Then
                        ic = ic + 1 : Ksnum(ic) = is1
                        Dim z3, z4 As Single
                        z3 = Math.Abs(Zdumy(is1) - Zdumy(is2))
                        z4 = Math.Abs(z5 / z3)
                        ' Fractions within 0.0001 of an end are snapped onto it, so crossings at a
                        ' shared vertex compare exactly equal in the duplicate tests below.
                        If z4 < 0.0001 Then
                            z4 = 0
                        ElseIf Math.Abs(z4 - 1) < 0.0001 Then
                            z4 = 1
                        End If
                        Dim bb As Single = 1 - z4
                        Xside(ic) = bb * Xbuf(is1) + z4 * Xbuf(is2)
                        Yside(ic) = bb * Ybuf(is1) + z4 * Ybuf(is2)
                    End If
                End If
            Next is1
            'データのアレンジ、Znum,Xside,Yside内容について
            If ic > 0 Then
                Select Case ic
                    Case Is = 2
                        ' Two identical points mean the level only touches one vertex.
                        If Xside(1) = Xside(2) And Yside(1) = Yside(2) Then ic = 1
                    Case Is = 3
                        Call CP3Prep()
                End Select

                ' For the first crossing level, the region below it is filled. If the two crossed
                ' edges meet at a vertex kc above the level, the quadrilateral of the other two
                ' vertices lies below; otherwise only the corner triangle at kc does. When the
                ' triangle dips below the lowest level, only the line is drawn.
                If iksb = 0 Then
                    Select Case ic
                        Case Is = 1
                            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(1), Yside(1))
                            If Kcolorfill > 0 Then
                                Call ZvalueCheck(id1)
                                If id1 > 0 Then Call TriAngleE(gr, colorx)
                            End If
                        Case Is = 2
                            If zmin1 > 0 Then
                                gr.DrawLine(mypen, Xside(1), Yside(1), Xside(2), Yside(2))
                            Else
                                id1 = Ksnum(1) : id2 = Ksnum(2)
                                Call CrossNode(id1, id2, kc)
                                If Zdumy(kc) > Zstd(iff) Then
                                    Call QuadRangle2(gr, id1, id2, kc, colorx)
                                Else
                                    Call TriAngle(gr, kc, colorx)
                                End If
                            End If
                        Case Is = 3
                            If zmin1 > 0 Then iksh = 0 Else iksh = 1
                            Call CP3Treat(gr, iff, colorx, iksh) : ic = 2
                    End Select
                Else
                    ' For later levels, icc is the previous crossing count. With icc 1 and ic 2,
                    ' the band is the corner triangle if the previously touched vertex sits
                    ' between the current edges, else a quadrilateral; icc 2 with ic 1 mirrors
                    ' this. Two crossings on the same edges as before form a quadrilateral. On
                    ' different edges they form a pentagon that includes the vertex between them.
                    Select Case icc
                        Case Is = 1
                            Select Case ic
                                Case Is = 1
                                    gr.DrawLine(mypen, Xside(1), Yside(1), Xside(1), Yside(1))
                                    If Kcolorfill > 0 Then Call TriAngleE(gr, colorx)
                                Case Is = 2
                                    For ik = 1 To 3
                                        If Xsideb(1) = Xbuf(ik) And Ysideb(1) = Ybuf(ik) Then icpoint = ik : Exit For
                                    Next ik
                                    id1 = Ksnum(1) : id2 = Ksnum(2)
                                    Call CrossNode(id1, id2, kc)
                                    If icpoint = kc Then
                                        Call TriAngle(gr, kc, colorx)
                                    Else
                                        Call QuadRangle2(gr, id1, id2, kc, colorx)
                                    End If
                                Case Is = 3
                                    Call CP3Treat(gr, iff, colorx, Kcolorfill)
                                    ic = 2
                            End Select
                        Case Is = 2
                            Select Case ic
                                Case Is = 1
                                    For ik = 1 To 3
                                        If Xside(1) = Xbuf(ik) And Yside(1) = Ybuf(ik) Then kc = ik : Exit For
                                    Next ik
                                    id1 = Ksnumb(1) : id2 = Ksnumb(2)
                                    Call CrossNode(id1, id2, icpoint)
                                    If kc = icpoint Then
                                        Call TriAngle2(gr, kc, colorx)
                                    Else
                                        Call QuadRangle3(gr, id1, id2, icpoint, colorx)
                                    End If
                                Case Is = 2
                                    If Ksnum(1) = Ksnumb(1) And Ksnum(2) = Ksnumb(2) Then
                                        Call QuadRangle(gr, colorx)
                                    Else
                                        Call Pentagon(gr, colorx)
                                    End If
                                Case Is = 3
                                    Call QuadRangle4(gr, colorx) : ic = 2
                            End Select
                    End Select
                End If
                ' On the last level, the part above it is filled with the next level's colour,
                ' capped at ndiv. Otherwise the crossings are kept as the previous level for the
                ' next pass.
                If iff = kend And Kcolorfill > 0 Then
                    If ic > 0 And zmin2 = 0 Then
                        If iff < ndiv Then iffd = iff + 1 Else iffd = ndiv
                        Call ColorSet(Kstd(iffd), colorx) : Call LastTreat(gr, ic, iff, colorx)
                    End If
                Else
                    iksb = 1
                    For i7 = 1 To ic
                        Ksnumb(i7) = Ksnum(i7) : Xsideb(i7) = Xside(i7) : Ysideb(i7) = Yside(i7)
                    Next i7
                    icc = ic
                End If
            ElseIf kstart = kend And Kcolorfill > 0 Then
                ' No crossing at this level while the triangle spans a single level means it lies
                ' within one band, so it is filled whole with the next level's colour.
                If kstart < ndiv Then ivon = kstart + 1 Else ivon = ndiv
                Call ColorSet(Kstd(ivon), colorx)
                Xdraw(1) = Xbuf(1) : Xdraw(2) = Xbuf(2) : Xdraw(3) = Xbuf(3)
                Ydraw(1) = Ybuf(1) : Ydraw(2) = Ybuf(2) : Ydraw(3) = Ybuf(3)
                Call PaintExe(gr, 3, colorx, 0)
            End If
        Next iff
    End Sub

    ''' <summary>
    ''' Full render at 1:1. It attaches PicImage to the picture box, clears and draws it, resets
    ''' zoom and pan, and sets InitFlag to 2 so later draws keep the orientation.
    ''' </summary>
    Private Sub InitDrawExe()
        'モデル図の描画初期化
        Dim gr As Graphics
        Dim buf As Single, Rlen As Single

        PictureBox1.Image = PicImage
        gr = Graphics.FromImage(PictureBox1.Image) : gr.Clear(Color.White)
        Call DrawExecute(gr)
        DrawRatio = 1 : InitFlag = 2 : Xmove = 0 : Ymove = 0
        gr.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Draws the colour scale at the right margin and sets Zstd and Kstd for ndiv levels from z1 to
    ''' z2. It then contours every visible face, in the same order SurfaceDrawCS walks them.
    ''' </summary>
    Private Sub IsoDraw(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal ndiv As Integer, ByVal z1 As Single, ByVal z2 As Single)
        '等温線の表示
        Dim syorimoji As String
        Dim myfont As New Font("ＭＳ ゴシック", 9)
        Dim ib As Integer, ic As Integer, ie As Integer, ik As Integer, id As Integer
        Dim is1 As Integer, icc As Integer
        Dim i2d As Integer, iff As Integer, ie1 As Integer, ie2 As Integer
        Dim kc1 As Integer, kc2 As Integer, kc3 As Integer
        Dim ksmin As Integer, ksmax As Integer, ic2b As Integer
        Dim Del As Single, Vd As Single
        Dim dx As Single, dy As Single, dz As Single
        Dim xb As Single, yb As Single, x1 As Single, y1 As Single
        Dim xd As Single, yd As Single
        Dim yb3 As Single, yb4 As Single
        Dim dy2 As Single, syabs As Single, syeps As Single, vv As Single
        Dim Ssum As Single, VD1 As Single, S1 As Single, xus As Single, xub As Single
        Dim ibase As Single, dbb As Single, bb As Single
        Dim xdu(3) As Single, ydu(3) As Single
        Dim VD2 As Single
        Dim colorm As Color

        If KindElem = 0 Then ie1 = 8 : ie2 = 4

        Del = z2 - z1 : Dim zdiv As Single = Del / ndiv

        'スケール（肌色スペクトル）の表示
        dx = Xupper + 45 : dy = dx + 40 : dz = dy + 5 : yb3 = Ylower : xus = 20
        ' Each level takes 20 pixels of the scale bar, or 1 pixel when there are more than 20
        ' levels. The bar is drawn upward from Ylower + xus·ndiv.
        If ndiv > 20 Then xus = 1
        yb4 = 4
        yb = yb3 + xus * ndiv
        ' The top level is set to z2 exactly rather than computed. Example with ndiv 10: Kstd runs
        ' 0, 51, 102, 153, 204, 256, …, 511, because CInt rounds 255.5 to even.
        For i2d = 0 To ndiv
            If i2d < ndiv Then
                xd = z1 + (Del * i2d / ndiv)
            Else
                xd = z2
            End If
            Zstd(i2d) = xd : Kstd(i2d) = CInt(511 * i2d / ndiv)
            Call ColorSet(Kstd(i2d), colorm) : Dim mypen As New Pen(colorm)
            If i2d = 0 Then
                gr.DrawLine(mypen, dx, yb, dy, yb)
            Else
                yb = yb - xus
                If Kcolorfill > 0 Then
                    Xdraw(1) = dx : Xdraw(2) = dy : Xdraw(3) = dy : Xdraw(4) = dx
                    Ydraw(1) = yb : Ydraw(2) = yb : Ydraw(3) = yb3 : Ydraw(4) = yb3
                    Call PaintExe(gr, 4, colorm, 0)
                Else
                    gr.DrawLine(mypen, dx, yb, dy, yb)
                End If
            End If
            ' With more than 20 levels, only levels 0, 64, 128, 192 and 256 are labelled.
            If ndiv < 21 Or (i2d = 0 Or i2d = 64 Or i2d = 128 Or i2d = 192 Or i2d = 256) Then
                '数値の書き込み
                syorimoji = Str(xd)
                dbb = yb - yb4
                gr.DrawString(syorimoji, myfont, Brushes.Black, dz, dbb)
            End If
            yb3 = yb
        Next i2d
        If KindStress > 0 Then gr.DrawString(StressRadio(KdispBound).Text, myfont, Brushes.Black, dx, yb3 - 20)

        '等温線図の表示
        For iff = 1 To NSdraw
            ' Faces are taken in drawing order. In stress mode, each face's node values are first
            ' copied from Tfd for the element's material.
            ic = KEorder(iff) : ic2b = KSorder(iff)
            If KindElem = 0 Then SurfaceSet(ic, ic2b, KsurfPoint)
            x1 = 0 : y1 = 0 : VD1 = 0
            If KindStress > 0 Then
                For ib = 1 To ie1 : Tu(KsurfPoint(ib)) = Tfd(KsurfPoint(ib), NumMat(ic)) : Next ib
            End If
            ' On the per-node path, bb weights corner nodes (odd positions) by -0.25 and mid-side
            ' nodes by 0.5. These are the eight-node serendipity shape functions at the face
            ' centre, and they sum to 1. The centre point and its value go into slot 0 of Xscreen,
            ' Yscreen and Tu.
            If KindTemp = 0 Or KindStress > 0 Then
                For ib = 1 To ie1
                    is1 = ib Mod 2
                    If is1 > 0 Then
                        If KindElem = 0 Then bb = -0.25
                    Else
                        If KindElem = 0 Then bb = 0.5
                    End If
                    ik = KsurfPoint(ib) : xd = Xscreen(ik) : yd = Yscreen(ik)
                    x1 = x1 + bb * xd : y1 = y1 + bb * yd : VD1 = VD1 + bb * Tu(ik)
                    If Kcolorfill = 0 Then
                        Call XYCalc(xd, yd) : Xdraw(ib) = xd : Ydraw(ib) = yd
                    End If
                    If ib = 1 Then
                        S1 = Tu(ik) : VD2 = S1
                    Else
                        If Tu(ik) < S1 Then
                            S1 = Tu(ik)
                        ElseIf Tu(ik) > VD2 Then
                            VD2 = Tu(ik)
                        End If
                    End If
                Next ib
                Xscreen(0) = x1 : Yscreen(0) = y1
                ' The centre value is clamped to the range of the eight nodes. Example: corners 10
                ' and mid-sides 40 give -10 + 80 = 70, which is clamped to 40.
                If VD1 < S1 Then VD1 = S1 Else If VD1 > VD2 Then VD1 = VD2
                Tu(0) = VD1
                ' In line mode, the face is first painted white so that lines of faces behind it
                ' are hidden.
                If Kcolorfill = 0 Then Call PaintExe(gr, ie1, Color.White, 0)
                ' The face becomes a fan of eight triangles: node ib, the next node and the
                ' centre. DivSet skips any triangle whose value range lies outside all levels.
                For ib = 1 To ie1
                    Knum(1) = KsurfPoint(ib)
                    If ib < ie1 Then Knum(2) = KsurfPoint(ib + 1) Else Knum(2) = KsurfPoint(1)
                    Knum(3) = KsurfPoint(0)
                    Call TriAngleSet() : Call LimitValue(VD2, S1) : Call DivSet(ksmin, ksmax, ndiv, VD2, S1)
                    If ksmin >= 0 Then
                        For id = 1 To 3
                            xd = Xdumy(id) : yd = Ydumy(id) : Call XYCalc(xd, yd) : Xbuf(id) = xd : Ybuf(id) = yd
                        Next id
                        Call ElemDraw(gr, ksmin, ksmax, ndiv, VD2, S1)
                    End If
                Next ib
                ' Each of the four sides runs through three nodes, positions 2ib-1 to 2ib+1,
                ' wrapping from 8 back to 1 (side 4 is 7, 8, 1). Sides flagged in KinnerLine are
                ' skipped unless KcomSide is nonzero.
                For ib = 1 To ie2
                    ik = KSideLine(ic, ic2b, ib) : icc = 1
                    If KcomSide = 0 Then If KinnerLine(ik) <> 0 Then icc = 0
                    If icc > 0 Then
                        kc3 = 2 * ib - 1
                        id = KsurfPoint(kc3) : x1 = Xscreen(id) : y1 = Yscreen(id) : Call XYCalc(x1, y1)
                        For icc = 1 To 2
                            kc3 = kc3 + 1
                            If kc3 > ie1 Then kc3 = 1
                            id = KsurfPoint(kc3) : xd = Xscreen(id) : yd = Yscreen(id) : Call XYCalc(xd, yd)
                            gr.DrawLine(Pens.Black, x1, y1, xd, yd)
                            If icc = 1 Then x1 = xd : y1 = yd
                        Next icc
                    End If
                Next ib
            Else
                ' On the per-material path, the face is filled with one colour and outlined
                ' through all eight nodes.
                VD2 = Tu(NumMat(ic))
                ' A per-material value maps to the nearest level. Example: scale 0–100 with ndiv
                ' 10 and value 37 gives CInt(3.7) = 4, colour index 204. A uniform field (Del 0)
                ' takes the top level, as the per-node path gives it.
                If Del = 0 Then i2d = ndiv Else i2d = CInt(ndiv * (VD2 - z1) / Del)
                Kstd(i2d) = CInt(511 * i2d / ndiv) : Call ColorSet(Kstd(i2d), colorm) : Dim mypen As New Pen(colorm)
                For ib = 1 To ie1
                    ik = KsurfPoint(ib) : xd = Xscreen(ik) : yd = Yscreen(ik) : Call XYCalc(xd, yd)
                    Xdraw(ib) = xd : Ydraw(ib) = yd
                Next ib
                Call PaintExe(gr, ie1, colorm, 0)
                For ib = 1 To ie1
                    x1 = Xdraw(ib) : y1 = Ydraw(ib)
                    If ib = ie1 Then xd = Xdraw(1) : yd = Ydraw(1) Else xd = Xdraw(ib + 1) : yd = Ydraw(ib + 1)
                    gr.DrawLine(Pens.Black, x1, y1, xd, yd)
                Next ib
            End If
        Next iff
    End Sub

    ''' <summary>
    ''' Fills the part of the triangle above level idiv. With one crossing point, it fills the
    ''' triangle from that point to the two vertices above. With a segment and one vertex above, it
    ''' fills a triangle. With two vertices above, it fills a quadrilateral whose last corner must
    ''' lie on edge Ksnum(1); NodeCheck swaps the vertices when needed so the outline does not cross
    ''' itself.
    ''' </summary>
    Private Sub LastTreat(ByRef gr As Graphics, ByVal ic As Integer, ByVal idiv As Integer, ByVal colorx As Color)
        Dim kj2 As Integer
        Dim icpoint As Integer
        Dim kcu, kcb, kc1, kc2, kc3, kc4 As Integer

        kj2 = 0
        For icpoint = 1 To 3
            If Zdumy(icpoint) > Zstd(idiv) Then
                kj2 = kj2 + 1
                If kj2 = 1 Then kc1 = icpoint Else kc2 = icpoint
            End If
        Next icpoint
        If ic = 1 Then
            If kj2 > 0 Then
                Xdraw(1) = Xside(1) : Xdraw(2) = Xbuf(kc1) : Xdraw(3) = Xbuf(kc2)
                Ydraw(1) = Yside(1) : Ydraw(2) = Ybuf(kc1) : Ydraw(3) = Ybuf(kc2)
                Call PaintExe(gr, 3, colorx, 0)
            End If
            Exit Sub
        End If
        Select Case kj2
            Case Is = 1
                Xdraw(1) = Xside(1) : Xdraw(2) = Xside(2) : Xdraw(3) = Xbuf(kc1)
                Ydraw(1) = Yside(1) : Ydraw(2) = Yside(2) : Ydraw(3) = Ybuf(kc1)
                Call PaintExe(gr, 3, colorx, 0)
            Case Is = 2
                kc3 = Ksnum(1) : Call NodeCheck(kc3, kc1, kcu) : If kcu = 0 Then kcb = kc1 : kc1 = kc2 : kc2 = kcb
                Xdraw(1) = Xside(1) : Xdraw(2) = Xside(2) : Xdraw(3) = Xbuf(kc2) : Xdraw(4) = Xbuf(kc1)
                Ydraw(1) = Yside(1) : Ydraw(2) = Yside(2) : Ydraw(3) = Ybuf(kc2) : Ydraw(4) = Ybuf(kc1)
                Call PaintExe(gr, 4, colorx, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the smallest and largest of the three vertex values in Zdumy.
    ''' </summary>
    Private Sub LimitValue(ByRef zmax As Single, ByRef zmin As Single)
        Dim ib As Integer
        For ib = 1 To 3
            If ib = 1 Then zmin = Zdumy(1) : zmax = Zdumy(1) Else If Zdumy(ib) < zmin Then zmin = Zdumy(ib) Else If Zdumy(ib) > zmax Then zmax = Zdumy(ib)
        Next ib
    End Sub

    ''' <summary>
    ''' Sets kh to 1 when vertex kb is an end of edge ksb, else 0; edge 3 joins vertices 3 and 1.
    ''' </summary>
    Private Sub NodeCheck(ByVal ksb As Integer, ByVal kb As Integer, ByRef kh As Integer)
        Dim kth As Integer

        kh = 0
        kth = ksb
        Select Case kth
            Case Is = 1
                If kb = 1 Or kb = 2 Then kh = 1
            Case Is = 2
                If kb = 2 Or kb = 3 Then kh = 1
            Case Is = 3
                If kb = 3 Or kb = 1 Then kh = 1
        End Select
    End Sub

    ''' <summary>
    ''' Faces are tried from the last drawn, which is on top, back to the first. A face matches when
    ''' every edge, starting from node 8 to node 1, gives a non-negative AreaCalc with the point.
    ''' The first match wins; with none, ke and ks stay 0.
    ''' </summary>
    Private Sub MouseElemSearch(ByRef ke As Integer, ByRef ks As Integer, ByVal xb As Integer, ByVal yb As Integer)
        Dim i1 As Integer, ik As Integer, is1 As Integer, i2 As Integer, it As Integer, ic As Integer
        Dim jnum As Integer
        Dim area As Single, areatt As Single
        Dim xa As Single, xd As Single, ya As Single, yd As Single

        If KindElem = 0 Then jnum = 8
        ke = 0 : ks = 0

        For ik = NSdraw To 1 Step -1
            i1 = KEorder(ik)
            i2 = KSorder(ik)
            If KindElem = 0 Then SurfaceSet(i1, i2, KsurfPoint)
            is1 = 0
            it = KsurfPoint(jnum)
            xd = Xscreen(it) : yd = Yscreen(it) : Call XYCalc(xd, yd)
            For ic = 1 To jnum
                xa = xd : ya = yd
                it = KsurfPoint(ic)
                xd = Xscreen(it) : yd = Yscreen(it) : Call XYCalc(xd, yd)
                Call AreaCalc(area, xa, ya, xd, yd, xb, yb)
                If area < 0 Then is1 = -1 : Exit For
            Next ic
            If is1 = 0 Then
                ke = i1 : ks = i2 : Exit Sub
            End If
        Next ik
    End Sub

    ''' <summary>
    ''' Returns the end of edge ksb that is not kc. Example: edge 3 and vertex 3 give 1.
    ''' </summary>
    Private Sub OtherNode(ByVal ksb As Integer, ByVal kc As Integer, ByRef kx As Integer)
        Dim kth As Integer
        kth = ksb
        Select Case kth
            Case Is = 1
                If kc = 1 Then kx = 2 Else kx = 1
            Case Is = 2
                If kc = 2 Then kx = 3 Else kx = 2
            Case Is = 3
                If kc = 3 Then kx = 1 Else kx = 3
        End Select
    End Sub

    ''' <summary>
    ''' Pushes the current globals into the text boxes, check boxes and radio buttons. DrawExecute
    ''' later reads them back, so a value changed in code takes effect only after this.
    ''' </summary>
    Private Sub ParamDisp()
        '入力パラメータのメニューへの表示
        Call TextDispAll()
        If KdispENum = 0 Then CheckBox1.Checked = False Else CheckBox1.Checked = True
        If KdispPNum = 0 Then CheckBox2.Checked = False Else CheckBox2.Checked = True
        If KdispSNum = 0 Then CheckBox3.Checked = False Else CheckBox3.Checked = True
        If KindStress > 0 Then
            StressRadio(KdispBound).Checked = True
            Exit Sub
        End If
        Select Case KdispBound
            Case Is = 0
                RadioButton1.Checked = True
            Case Is = 1
                RadioButton2.Checked = True
            Case Is = 2
                RadioButton3.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Reads the controls into the globals; the previous display choice is kept in KdispBoundb for
    ''' change detection.
    ''' </summary>
    Private Sub ParamInp()
        'パラメータの読み込み
        Call TextInputAll()
        If CheckBox1.Checked = True Then KdispENum = 1 Else KdispENum = 0
        If CheckBox2.Checked = True Then KdispPNum = 1 Else KdispPNum = 0
        If CheckBox3.Checked = True Then KdispSNum = 1 Else KdispSNum = 0
        KdispBoundb = KdispBound
        If KindStress > 0 Then
            ' Scans columns 10 down to 1. If none is checked, the loop runs out with KdispBound at
            ' 0, the first button in StressRadio.
            For KdispBound = 10 To 1 Step -1
                If StressRadio(KdispBound).Checked = True Then Exit For
            Next
        ElseIf RadioButton1.Checked = True Then
            KdispBound = 0
        ElseIf RadioButton2.Checked = True Then
            KdispBound = 1
        Else
            KdispBound = 2
        End If
    End Sub

    ''' <summary>
    ''' i3 and i5 are the current and previous crossings that lie on a shared edge; i4 and i6 are
    ''' the others. CrossNode gives the corner between the current edges, and OtherNode gives i10,
    ''' the far end of edge i8 from that corner. The band includes i10, giving five corners in
    ''' outline order.
    ''' </summary>
    Private Sub Pentagon(ByRef gr As Graphics, ByVal colorx As Color)
        '５点図形の描画
        Dim mypen As New Pen(colorx)
        Dim i1, i2, i3, i4, i5, i6, i7, i8, i9, i10, i11 As Integer
        For i1 = 1 To 2
            For i2 = 1 To 2
                If Ksnum(i1) = Ksnumb(i2) Then
                    i3 = i1
                    If i3 = 1 Then i4 = 2 Else i4 = 1
                    i5 = i2
                    If i5 = 1 Then i6 = 2 Else i6 = 1
                End If
            Next i2
        Next i1
        i7 = Ksnum(i3) : i8 = Ksnum(i4) : Call CrossNode(i7, i8, i9) : Call OtherNode(i8, i9, i10)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(i3) : Xdraw(2) = Xside(i4) : Xdraw(3) = Xbuf(i10) : Xdraw(4) = Xsideb(i6) : Xdraw(5) = Xsideb(i5)
            Ydraw(1) = Yside(i3) : Ydraw(2) = Yside(i4) : Ydraw(3) = Ybuf(i10) : Ydraw(4) = Ysideb(i6) : Ydraw(5) = Ysideb(i5)
            Call PaintExe(gr, 5, colorx, 0)
        Else
            gr.DrawLine(mypen, Xside(i3), Yside(i3), Xside(i4), Yside(i4))
        End If
    End Sub

    ''' <summary>
    ''' The previous pair is taken in reverse, so the four corners go round the outline instead of
    ''' crossing. Both pairs are in ascending edge order.
    ''' </summary>
    Private Sub QuadRangle(ByRef gr As Graphics, ByVal colorx As Color)
        '４点図形の描画、Centrol型の描画
        Dim mypen As New Pen(colorx)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1) : Xdraw(2) = Xside(2) : Xdraw(3) = Xsideb(2) : Xdraw(4) = Xsideb(1)
            Ydraw(1) = Yside(1) : Ydraw(2) = Yside(2) : Ydraw(3) = Ysideb(2) : Ydraw(4) = Ysideb(1)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub

    ''' <summary>
    ''' Fills the region between the crossing segment and the two vertices away from corner kc.
    ''' OtherNode gives the far end of each crossed edge, listed so the outline goes Xside(1),
    ''' Xside(2), the far end of edge 2, then the far end of edge 1.
    ''' </summary>
    Private Sub QuadRangle2(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As Color)
        Dim icx As Integer, icy As Integer

        If Kcolorfill > 0 Then
            Call OtherNode(ks1, kc, icx) : Call OtherNode(ks2, kc, icy)
            Xdraw(1) = Xside(1) : Xdraw(2) = Xside(2) : Xdraw(3) = Xbuf(icy) : Xdraw(4) = Xbuf(icx)
            Ydraw(1) = Yside(1) : Ydraw(2) = Yside(2) : Ydraw(3) = Ybuf(icy) : Ydraw(4) = Ybuf(icx)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim mypen As New Pen(colorx)
            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub

    ''' <summary>
    ''' Same quadrilateral, built from the previous level's segment, for a current level that only
    ''' touches corner kc.
    ''' </summary>
    Private Sub QuadRangle3(ByRef gr As Graphics, ByVal ks1 As Integer, ByVal ks2 As Integer, ByVal kc As Integer, ByVal colorx As Color)
        Dim icx As Integer, icy As Integer

        If Kcolorfill > 0 Then
            Call OtherNode(ks1, kc, icx) : Call OtherNode(ks2, kc, icy)
            Xdraw(1) = Xbuf(icx) : Xdraw(2) = Xbuf(icy) : Xdraw(3) = Xsideb(2) : Xdraw(4) = Xsideb(1)
            Ydraw(1) = Ybuf(icx) : Ydraw(2) = Ybuf(icy) : Ydraw(3) = Ysideb(2) : Ydraw(4) = Ysideb(1)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim mypen As New Pen(colorx)
            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(1), Yside(1))
        End If
    End Sub

    ''' <summary>
    ''' Handles the previous segment against a three-crossing level after CP3Prep, where slots 1 and
    ''' 2 are duplicates. The two previous points are ordered by whether the first lies on edge
    ''' Ksnum(3). One slot is then removed, so two crossings remain, sorted by edge.
    ''' </summary>
    Private Sub QuadRangle4(ByRef gr As Graphics, ByVal colorx As Color)
        Dim ik As Integer, jk As Integer, is1 As Integer, i2 As Integer
        Dim ksmin As Integer
        If Ksnumb(1) = Ksnum(3) Then is1 = 1 : i2 = 2 Else is1 = 2 : i2 = 1
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1) : Xdraw(2) = Xside(3) : Xdraw(3) = Xsideb(is1) : Xdraw(4) = Xsideb(i2)
            Ydraw(1) = Yside(1) : Ydraw(2) = Yside(3) : Ydraw(3) = Ysideb(is1) : Ydraw(4) = Ysideb(i2)
            Call PaintExe(gr, 4, colorx, 0)
        Else
            Dim mypen As New Pen(colorx)
            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(3), Yside(3))
        End If
        If i2 = Ksnum(1) Then ksmin = 1 Else ksmin = 2
        For ik = ksmin To 2
            jk = ik + 1
            Ksnum(ik) = Ksnum(jk) : Xside(ik) = Xside(jk) : Yside(ik) = Yside(jk)
        Next ik
        If Ksnum(1) > Ksnum(2) Then Call SideChange(1, 2)
    End Sub

    ''' <summary>
    ''' Re-renders PicImage with the current orientation, then shows it with the current zoom and
    ''' pan kept, unlike InitDrawExe, which resets them.
    ''' </summary>
    Private Sub ReDrawExe()
        Dim rcx As Single = DrawRatio * PicImage.Width
        Dim rcy As Single = DrawRatio * PicImage.Height

        Dim grp As Graphics = Graphics.FromImage(PictureBox1.Image)
        grp.Clear(Color.White)
        Call DrawExecute(grp) : grp.Dispose()
        Dim gr As Graphics = PictureBox1.CreateGraphics()
        Dim xg As Integer = CInt(rcx)
        Dim yg As Integer = CInt(rcy)
        gr.Clear(Color.White) : gr.DrawImage(PicImage, Xmove, Ymove, xg, yg) : gr.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Swaps two crossing slots together with their edge numbers.
    ''' </summary>
    Private Sub SideChange(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim ins As Integer, xds As Single, yds As Single
        ins = Ksnum(k1) : xds = Xside(k1) : yds = Yside(k1)
        Ksnum(k1) = Ksnum(k2) : Xside(k1) = Xside(k2) : Yside(k1) = Yside(k2)
        Ksnum(k2) = ins : Xside(k2) = xds : Yside(k2) = yds
    End Sub

    ''' <summary>
    ''' Returns the edge joining vertices kc and kk: (1,2) gives 1, (2,3) gives 2, (1,3) gives 3.
    ''' </summary>
    Private Sub SideNumber(ByVal kc As Integer, ByVal kk As Integer, ByRef kside As Integer)
        Dim kst As Integer, kkk As Integer
        If kc < kk Then kst = kc : kkk = kk Else kst = kk : kkk = kc
        If kst = 1 And kkk = 3 Then kside = 3 Else kside = kst
    End Sub

    ''' <summary>
    ''' Sets the scale range over both the initial and current arrays, entries 1..kf, by node when
    ''' KindTemp is 0 and by material otherwise. Both display choices therefore share one scale.
    ''' </summary>
    Private Sub SpecSet()
        Dim kf As Integer
        Dim ie As Integer
        If KindTemp = 0 Then kf = Npoint Else kf = Nmat
        For ie = 1 To kf
            If ie = 1 Then
                VdispMin = TempInit(1) : VdispMax = VdispMin
                If Temp(1) < VdispMin Then
                    VdispMin = Temp(1)
                Else
                    If VdispMax < Temp(1) Then VdispMax = Temp(1)
                End If
            Else
                If TempInit(ie) < VdispMin Then
                    VdispMin = TempInit(ie)
                Else
                    If VdispMax < TempInit(ie) Then VdispMax = TempInit(ie)
                End If
                If Temp(ie) < VdispMin Then
                    VdispMin = Temp(ie)
                Else
                    If VdispMax < Temp(ie) Then VdispMax = Temp(ie)
                End If
            End If
        Next ie
    End Sub

    ''' <summary>
    ''' When no value is contoured, fills visible faces in drawing order with a material colour.
    ''' Then it writes the requested node, face and element numbers. Last, the face picked by right
    ''' click gets all its labels, even when numbering is off.
    ''' </summary>
    Private Sub SurfaceDrawCS(ByRef gr As Graphics, ByVal k1 As Integer, ByVal k2 As Integer, ByVal kind As Integer)
        '面の描画
        Dim jnum As Integer, jm1 As Integer, jm2 As Integer
        Dim syorimoji As String
        Dim myfont As New Font("ＭＳ ゴシック", KnumSize)
        Dim myfontb As New Font("ＭＳ ゴシック", KnumSb, FontStyle.Bold)
        Dim ie As Integer, ns As Integer, ih As Integer, ik As Integer, ig As Integer, ic As Integer
        Dim xd As Single, yd As Single, xt As Single, yt As Single

        If KindElem = 0 Then jnum = 8 : jm1 = 20
        For ih = 1 To NSdraw
            ie = KEorder(ih) : ns = KSorder(ih)
            If KindElem = 0 Then SurfaceSet(ie, ns, KsurfPoint)
            '内部の塗りつぶし
            For ik = 1 To jnum
                jm2 = KsurfPoint(ik) : xd = Xscreen(jm2) : yd = Yscreen(jm2) : Call XYCalc(xd, yd)
                Xdraw(ik) = xd : Ydraw(ik) = yd
            Next ik
            If KdispBound = 0 Then
                ' Seven colours cycle by material, so materials 1 and 8 both get white.
                ig = (NumMat(ie) - 1) Mod 7
                Select Case ig
                    Case Is = 0
                        Call PaintExe(gr, jnum, Color.White, kind)
                    Case Is = 1
                        Call PaintExe(gr, jnum, Color.LightBlue, kind)
                    Case Is = 2
                        Call PaintExe(gr, jnum, Color.LightGreen, kind)
                    Case Is = 3
                        Call PaintExe(gr, jnum, Color.LightCyan, kind)
                    Case Is = 4
                        Call PaintExe(gr, jnum, Color.LightPink, kind)
                    Case Is = 5
                        Call PaintExe(gr, jnum, Color.LightYellow, kind)
                    Case Is = 6
                        Call PaintExe(gr, jnum, Color.LightGray, kind)
                End Select
            End If

            ' Node numbers go at each node. The face number, in parentheses, goes at the mean of
            ' the eight face points. The element number, in bold, goes at the mean of the
            ' element's twenty nodes.
            If KnumDisp > 0 Then
                xt = 0 : yt = 0
                For ik = 1 To jnum
                    xt = xt + Xdraw(ik) : yt = yt + Ydraw(ik)
                    If KdispPNum > 0 Then
                        jm2 = KsurfPoint(ik) : xd = Xdraw(ik) : yd = Ydraw(ik) : syorimoji = LTrim(Str(jm2))
                        gr.DrawString(syorimoji, myfont, Brushes.Black, xd, yd)
                    End If
                Next ik
                If KdispSNum > 0 Then
                    xd = xt / jnum : yd = yt / jnum : syorimoji = "(" & LTrim(Str(ns)) & ")"
                    gr.DrawString(syorimoji, myfont, Brushes.Black, xd, yd)
                End If
                If KdispENum > 0 Then
                    xt = 0 : yt = 0
                    For ik = 1 To jm1
                        ns = NNelem(ie, ik) : xd = Xscreen(ns) : yd = Yscreen(ns) : Call XYCalc(xd, yd)
                        xt = xt + xd : yt = yt + yd
                    Next ik
                    xd = xt / jm1 : yd = yt / jm1 : syorimoji = LTrim(Str(ie))
                    gr.DrawString(syorimoji, myfontb, Brushes.Black, xd, yd)
                End If
            End If
        Next ih

        ' The picked face is labelled only if its element is within KE1..KE2 and the face is among
        ' the visible faces.
        If k1 <= KmouseElem And KmouseElem <= k2 Then  'マウスで選択された要素面の番号表示
            ic = 0
            For ik = 1 To NSdraw
                ie = KEorder(ik) : ns = KSorder(ik)
                If ie = KmouseElem And ns = KmouseSurf Then ic = 1 : Exit For
            Next ik
            If ic > 0 Then
                If KindElem = 0 Then SurfaceSet(ie, ns, KsurfPoint)
                For ik = 1 To jnum
                    jm2 = KsurfPoint(ik) : xd = Xscreen(jm2) : yd = Yscreen(jm2) : Call XYCalc(xd, yd)
                    Xdraw(ik) = xd : Ydraw(ik) = yd
                Next ik
                xt = 0 : yt = 0
                For ik = 1 To jnum
                    xt = xt + Xdraw(ik) : yt = yt + Ydraw(ik)
                    jm2 = KsurfPoint(ik) : xd = Xdraw(ik) : yd = Ydraw(ik) : syorimoji = LTrim(Str(jm2))
                    gr.DrawString(syorimoji, myfont, Brushes.Black, xd, yd)
                Next ik
                xd = xt / jnum : yd = yt / jnum : syorimoji = "(" & LTrim(Str(ns)) & ")"
                gr.DrawString(syorimoji, myfont, Brushes.Black, xd, yd)
                xt = 0 : yt = 0
                For ik = 1 To jm1
                    ns = NNelem(ie, ik) : xd = Xscreen(ns) : yd = Yscreen(ns) : Call XYCalc(xd, yd)
                    xt = xt + xd : yt = yt + yd
                Next ik
                xd = xt / jm1 : yd = yt / jm1 : syorimoji = LTrim(Str(ie))
                gr.DrawString(syorimoji, myfontb, Brushes.Black, xd, yd)
            End If
        End If
    End Sub

    Private Sub TextDispAll()
        '視点関連のテキストボックス表示
        TextBox1.Text = LTrim(Str(DistFactor)) : TextBox2.Text = LTrim(Str(HFactor))
        TextBox3.Text = LTrim(Str(KdispElem)) : TextBox5.Text = LTrim(Str(KnumSize))
        TextBox6.Text = LTrim(Str(KdispMat))
    End Sub

    ''' <summary>
    ''' Reads the viewing fields; Val yields 0 for text that is not a number. Material or element
    ''' numbers above Nmat or Nelem are reset to 0 in both the field and the global. With InitFlag
    ''' nonzero, a change of material, element, distance or height sets KparamChange to 1, so the
    ''' projection is rebuilt.
    ''' </summary>
    Private Sub TextInputAll()
        Dim i1, kdispm, kdispe As Integer
        Dim vu0, vu1 As Single, vuarray(2) As Single

        If InitFlag > 0 Then
            kdispm = KdispMat : kdispe = KdispElem
            vuarray(1) = DistFactor : vuarray(2) = HFactor
        End If
        DistFactor = CSng(Val(TextBox1.Text))
        HFactor = CSng(Val(TextBox2.Text))
        KdispElem = CInt(Val(TextBox3.Text))
        KnumSize = CInt(Val(TextBox5.Text))
        KdispMat = CInt(Val(TextBox6.Text))
        If KdispMat > Nmat Then KdispMat = 0 : TextBox6.Text = LTrim(Str(0))
        If KdispElem > Nelem Then KdispElem = 0 : TextBox3.Text = LTrim(Str(0))
        If InitFlag > 0 Then
            If kdispm <> KdispMat Or kdispe <> KdispElem Then KparamChange = 1 : Exit Sub
            For i1 = 1 To 2
                Select Case i1
                    Case Is = 1
                        vu0 = DistFactor
                    Case Is = 2
                        vu0 = HFactor
                End Select
                If vu0 <> vuarray(i1) Then KparamChange = 1 : Exit Sub
            Next i1
        End If
    End Sub

    ''' <summary>
    ''' Corner triangle between the crossing segment and vertex kc; line mode draws only the
    ''' segment.
    ''' </summary>
    Private Sub TriAngle(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As Color)
        Dim mypen As New Pen(colorx)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xside(1) : Xdraw(2) = Xside(2) : Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Yside(1) : Ydraw(2) = Yside(2) : Ydraw(3) = Ybuf(kc)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            gr.DrawLine(mypen, Xside(1), Yside(1), Xside(2), Yside(2))
        End If
    End Sub

    ''' <summary>
    ''' Corner triangle between the previous level's segment and vertex kc.
    ''' </summary>
    Private Sub TriAngle2(ByRef gr As Graphics, ByVal kc As Integer, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xsideb(1) : Xdraw(2) = Xsideb(2) : Xdraw(3) = Xbuf(kc)
            Ydraw(1) = Ysideb(1) : Ydraw(2) = Ysideb(2) : Ydraw(3) = Ybuf(kc)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            Dim mypen As New Pen(colorx)
            gr.DrawLine(mypen, Xbuf(kc), Ybuf(kc), Xbuf(kc), Ybuf(kc))
        End If
    End Sub

    ''' <summary>
    ''' Fills the whole triangle in one colour, or draws its three edges in line mode.
    ''' </summary>
    Private Sub TriAngleE(ByRef gr As Graphics, ByVal colorx As Color)
        If Kcolorfill > 0 Then
            Xdraw(1) = Xbuf(1) : Xdraw(2) = Xbuf(2) : Xdraw(3) = Xbuf(3)
            Ydraw(1) = Ybuf(1) : Ydraw(2) = Ybuf(2) : Ydraw(3) = Ybuf(3)
            Call PaintExe(gr, 3, colorx, 0)
        Else
            Dim mypen As New Pen(colorx)
            gr.DrawLine(mypen, Xbuf(1), Ybuf(1), Xbuf(2), Ybuf(2))
            gr.DrawLine(mypen, Xbuf(2), Ybuf(2), Xbuf(3), Ybuf(3))
            gr.DrawLine(mypen, Xbuf(3), Ybuf(3), Xbuf(1), Ybuf(1))
        End If
    End Sub

    ''' <summary>
    ''' Loads the three triangle vertices for ElemDraw from node positions and values.
    ''' </summary>
    Private Sub TriAngleSet()
        Dim ib As Integer, ic As Integer

        ' Knum already holds node numbers (slot 3 is the face centre, 0).
        For ib = 1 To 3
            ic = Knum(ib)
            Xdumy(ib) = Xscreen(ic) : Ydumy(ib) = Yscreen(ic) : Zdumy(ib) = Tu(ic)
        Next ib
    End Sub

    ''' <summary>
    ''' Used when a level only touches vertex ic, the one equal to Xside(1). icc becomes 1 when the
    ''' first other vertex has a lower value, and the whole triangle is then filled.
    ''' </summary>
    Private Sub ZvalueCheck(ByRef icc As Integer)
        Dim ib As Integer, ic As Integer

        For ib = 1 To 3
            If Xbuf(ib) = Xside(1) And Ybuf(ib) = Yside(1) Then ic = ib : Exit For
        Next ib
        For ib = 1 To 2
            If ib <> ic Then
                If Zdumy(ib) < Zdumy(ic) Then icc = 1 : Exit Sub
                icc = 0 : Exit Sub
            End If
        Next ib
    End Sub
#Region "マウス処理"
    ''' <summary>
    ''' Left with Shift starts a rotation gesture, with both corners at the press point. Left alone
    ''' starts a box selection, and middle starts a pan. Presses on the box border are ignored.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        'マウスボタン押し下げ時の処理
        Select Case e.Button
            Case Is = Windows.Forms.MouseButtons.Left
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb : Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                Else
                    If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb : KmouseDrag = 1
                    End If
                End If
            Case Is = Windows.Forms.MouseButtons.Middle
                If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X : Ym0 = e.Y
                    ' A press without a drag pans by nothing on MouseUp.
                    Xm1 = Xm0 : Ym1 = Ym0
                End If
            Case Is = Windows.Forms.MouseButtons.Right
                '要素系の選択、選択されたらその信号を出力
                Dim xb As Single, yb As Single
                ' A right click is mapped back to image coordinates by undoing pan and zoom.
                ' Example: Xmove 50, DrawRatio 2 and e.X 250 give 100. A hit selects that face,
                ' records history and redraws; CheckBox6 also opens HSt3Draw2.
                xb = (e.X - Xmove) / DrawRatio
                yb = (e.Y - Ymove) / DrawRatio
                Dim ie As Integer, ix As Integer
                Call MouseElemSearch(ie, ix, CInt(xb), CInt(yb))
                If ie <> 0 Then
                    KmouseElem = ie : KmouseSurf = ix : Nstore = Nstore + 1
                    Call ReDrawExe()
                    If CheckBox6.Checked = True Then
                        Dim hstdraw2 As New HSt3Draw2
                        hstdraw2.Show()
                    End If
                End If
        End Select
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        ' Gives the picture box focus, which it needs in order to receive wheel events.
        PictureBox1.Select()
    End Sub

    ''' <summary>
    ''' Shift-drag only tracks the end point; the rotation happens on release. A plain left drag
    ''' erases the previous frame, when KmouseDrag is 2, and draws the new one. A middle drag shows
    ''' a moved copy of PicImage once the cursor is more than 5 pixels from both the press point and
    ''' the last shown point. Xmove and Ymove change only on release.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        'マウスボタン押されたまま移動している時の処理
        '左ボタンのドラッグによる矩形選択・回転処理
        Dim pdiff As Integer

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    End If
                End If
            Else
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2() : KmouseDrag = 1
                        End If
                        ' Xmouse(1), Ymouse(1) stays the press point; the corners are ordered
                        ' where the box is used.
                        Xmb = e.X : Ymb = e.Y : Xmouse(2) = Xmb : Ymouse(2) = Ymb
                        XYfocus.X = CInt(Xmouse(1)) : XYfocus.Y = CInt(Ymouse(1))
                        XYfocus.Width = CInt(Xmouse(2) - Xmouse(1)) : XYfocus.Height = CInt(Ymouse(2) - Ymouse(1))
                        Call DrawFocusRect2()
                        KmouseDrag = 2
                    End If
                End If
            End If
            '中ボタンのドラッグによる画面移動
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            pdiff = 5
            If (Math.Abs(e.X - Xm0) > pdiff Or Math.Abs(e.Y - Ym0) > pdiff) AndAlso (Math.Abs(e.X - Xm1) > pdiff Or Math.Abs(e.Y - Ym1) > pdiff) Then
                If e.X > 0 And e.Y > 0 AndAlso e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm1 = e.X : Ym1 = e.Y
                    Dim Xps As Single = Xmove + Xm1 - Xm0, Yps As Single = Ymove + Ym1 - Ym0
                    Dim gr As Graphics = PictureBox1.CreateGraphics()
                    Dim rcx As Single = DrawRatio * PicImage.Width
                    Dim rcy As Single = DrawRatio * PicImage.Height
                    Dim xg As Integer = CInt(rcx)
                    Dim yg As Integer = CInt(rcy)
                    gr.Clear(Color.White) : gr.DrawImage(PicImage, Xps, Yps, xg, yg) : gr.Dispose()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes the gesture started in MouseDown.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim ke As Integer, ks As Integer, le As Integer, ls As Integer
        Dim yd As Integer, xd As Integer, istart As Integer, jend As Integer
        Dim i, id2, kd1, i1, i2, i3 As Integer, i4 As Integer
        Dim ix As Integer
        Dim Xa, Xb, Xav, Xbv, Ya, Yb, Yav, Ybv, dot, dotmax As Single, dott As Single
        Dim cmat(4, 4) As Single, cmatd(4, 4) As Single
        Dim gr As Graphics = PictureBox1.CreateGraphics()

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                KindRot = 1 : InitFlag = 2
                xd = CInt(Xmouse(2) - Xmouse(1)) : yd = CInt(Ymouse(2) - Ymouse(1)) '平面内の回転取得
                ' A drag under 50 pixels in both directions does nothing. With both points in the
                ' top or bottom 20 %, 3·xd/50 becomes TmatrixCalD's third angle (100 pixels give
                ' 6). With both points in the left or right 20 %, 3·yd/50 becomes its first angle.
                If Math.Abs(xd) > 50 OrElse Math.Abs(yd) > 50 Then
                    Xa = 0.2 * PictureBox1.Width : Xb = 0.8 * PictureBox1.Width
                    Ya = 0.2 * PictureBox1.Height : Yb = 0.8 * PictureBox1.Height
                    If (Ymouse(1) < Ya AndAlso Ymouse(2) < Ya) OrElse (Ymouse(1) > Yb AndAlso Ymouse(2) > Yb) Then
                        '上下の領域にある時の処理
                        dott = 3 * xd / 50
                        Call TmatrixCalD(0, 0, dott, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    ElseIf (Xmouse(1) < Xa AndAlso Xmouse(2) < Xa) OrElse (Xmouse(1) > Xb AndAlso Xmouse(2) > Xb) Then
                        '左右領域にある時の処理
                        dot = 3 * yd / 50 : Call TmatrixCalD(dot, 0, 0, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                    Else
                        '上記以外
                        dott = Xmouse(1) + Xmouse(2)
                        ' Otherwise the quadrant of the midpoint picks jend for RotateCalc: upper
                        ' right 1, upper left 2, lower left 3, lower right 4. The matrix is
                        ' composed as a tilt by 90 - EyeAngle, a turn by dot, then a tilt back.
                        ' KparamChange 2 keeps Eyeh, and the end point becomes the new start
                        ' point.
                        If Ymouse(1) + Ymouse(2) < PictureBox1.Height Then
                            If dott < PictureBox1.Width Then jend = 2 Else jend = 1
                        Else
                            If dott < PictureBox1.Width Then jend = 3 Else jend = 4
                        End If
                        Call RotateCalc(jend, dot)
                        If jend > 0 Then
                            EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180 / Pai
                            Call TmatrixCalE(90 - EyeAngle, 0, 0, TransMat)
                            Call TmatrixCalD(0, 0, dot, cmat)
                            Call TmatMulti(TransMat, cmat)
                            Call TmatrixCalE(EyeAngle - 90, 0, 0, TransMat)
                            Call TmatMulti(cmat, TransMat)
                            Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                        End If
                    End If
                    KparamChange = 2 : Call InitDrawExe()
                    Xmouse(1) = Xmouse(2) : Ymouse(1) = Ymouse(2)
                End If
            ElseIf KmouseDrag > 1 Then
                ' On box release, the frame is erased and its corners are ordered and mapped to
                ' image coordinates before MouseCalc. With Ctrl outside stress mode, the current
                ' flags are saved to KdrawElemOld and HSt3Draw2 is opened. Otherwise, after
                ' confirmation, ElemSearch narrows KE1..KE2. If it finds nothing, the range and
                ' the flags saved beforehand are restored.
                istart = 0 : KindRot = 0
                Call DrawFocusRect(gr)
                Xa = Math.Min(Xmouse(1), Xmouse(2)) : Ya = Math.Min(Ymouse(1), Ymouse(2))
                Xb = Math.Max(Xmouse(1), Xmouse(2)) : Yb = Math.Max(Ymouse(1), Ymouse(2))
                Xmouse(1) = (Xa - Xmove) / DrawRatio : Ymouse(1) = (Ya - Ymove) / DrawRatio
                Xmouse(2) = (Xb - Xmove) / DrawRatio : Ymouse(2) = (Yb - Ymove) / DrawRatio
                Call MouseCalc() : i1 = KE1 : i2 = KE2
                If KeyCtrl > 0 And KindStress = 0 Then
                    For ix = i1 To i2 : KdrawElemOld(ix) = KdrawElem(ix) : Next ix
                    KDrawDatMod = 1
                    Dim hstdraw2 As New HSt3Draw2
                    hstdraw2.Show()
                    KeyCtrl = 0
                Else
                    i = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                    If i = MsgBoxResult.Yes Then
                        Dim kdball(Nelem) As Integer
                        For ix = i1 To i2 : kdball(ix) = KdrawElem(ix) : Next ix
                        Call ElemSearch(KE1, KE2, Xscreen, Yscreen)
                        If KE1 < 1 Then
                            MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                            KE1 = i1 : KE2 = i2
                            For ix = i1 To i2 : KdrawElem(ix) = kdball(ix) : Next ix
                        Else
                            istart = 1
                        End If
                    End If
                    ' A zoom records history and redraws on a new bitmap with InitFlag 0.
                    ' KmouseDrag 1 makes that draw re-measure the range without shifting the
                    ' model. Without a zoom, the picture is only repainted.
                    If istart = 0 Then
                        Call ReDrawExe()
                    Else
                        Nstore = Nstore + 1 : KmouseDrag = 1 : InitFlag = 0 : KparamChange = 1
                        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                        Call InitDrawExe()
                    End If
                    KmouseDrag = 0
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            ' Commits the pan shown during the drag.
            KindRot = 0
            Xmove = Xmove + Xm1 - Xm0 : Ymove = Ymove + Ym1 - Ym0
        End If
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Each wheel event zooms by 10 % in or out about the cursor, keeping the image point under it
    ''' in place. Example: with Xmove 0 and e.X 100, zooming in sets Xmove to 100 - 110 = -10, and
    ''' image point 100 is shown at -10 + 1.1·100 = 100. Only the stored bitmap is stretched.
    ''' </summary>
    Private Sub PictureBox1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        If (e.Delta <> 0) Then
            Dim rcx As Single, rcy As Single
            Dim xd As Integer = CInt(e.X - Xmove), yd As Integer = CInt(e.Y - Ymove)
            Dim zoomRate As Single
            Dim gr As Graphics = PictureBox1.CreateGraphics()
            If (e.Delta > 0) Then
                zoomRate = 1.1F
            Else
                zoomRate = 0.9F
            End If
            DrawRatio = zoomRate * DrawRatio
            Xmove = e.X - zoomRate * xd : Ymove = e.Y - zoomRate * yd
            rcx = DrawRatio * PicImage.Width : rcy = DrawRatio * PicImage.Height
            Dim xg As Integer = CInt(rcx), yg As Integer = CInt(rcy)
            gr.Clear(Color.White) : gr.DrawImage(PicImage, Xmove, Ymove, xg, yg) : gr.Dispose()
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Prints the title, the two viewing factors, and the picture box image scaled to 600×450 at
    ''' (20, 80).
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        '印刷する
        Dim g As Graphics = e.Graphics
        Dim Fsyori1 As Font = New Font("ＭＳ ゴシック", 12)
        Dim Fsyori2 As Font = New Font("ＭＳ ゴシック", 10)
        Dim Bsyori As Brush = New SolidBrush(Color.Black)
        Dim syorimoji As String

        g.DrawString(Title, Fsyori1, Bsyori, 20, 20)
        syorimoji = "    視点とモデルの距離倍率＝"
        syorimoji = syorimoji & Str(DistFactor)
        g.DrawString(syorimoji, Fsyori2, Bsyori, 20, 40)
        syorimoji = "    視点の高さ倍率＝"
        syorimoji = syorimoji & Str(HFactor)
        g.DrawString(syorimoji, Fsyori2, Bsyori, 20, 60)
        g.DrawImage(PictureBox1.Image, 20, 80, 600, 450)
    End Sub

    ''' <summary>
    ''' Without a pending plane cut, redraws at the current orientation only if KmouseDchange or
    ''' KDrawDatMod is set. After a plane cut, it recentres with ZRotate 30 and clears the cut flag.
    ''' Each redraw records history.
    ''' </summary>
    Private Sub HSt3Draw_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If KE3DCut(1) = 0 Then
            If KmouseDchange = 0 And KDrawDatMod = 0 Then Exit Sub
            InitFlag = 2 : ZRotate = 0
            KDrawDatMod = 0
        Else
            InitFlag = 0 : ZRotate = 30 : KparamChange = 1
            KE3DCut(1) = 0
        End If
        Nstore = Nstore + 1
        KmouseDrag = 0
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Modifier flags read by the mouse handlers. KeyUp clears both, whichever key is released.
    ''' </summary>
    Private Sub HSt3Draw_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then KeyShift = 1
        If (e.Modifiers And Keys.Control) = Keys.Control Then KeyCtrl = 1
    End Sub

    Private Sub HSt3Draw_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'ESCキー
        If e.KeyChar = Chr(27) And KmouseElem > 0 Then
            KmouseElem = 0
            Call ReDrawExe()
        End If
    End Sub

    Private Sub HSt3Draw_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        KeyShift = 0 : KeyCtrl = 0
    End Sub

    ''' <summary>
    ''' Allocates working arrays, sets ten contour levels and fill mode, sizes the window, and
    ''' configures the stress or temperature controls. It sets default factors when none are set,
    ''' starts the history at entry 0, and draws the first view recentred with ZRotate 30.
    ''' </summary>
    Private Sub HSt3Draw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReDim Xmouse(2), Ymouse(2)
        ReDim KAppPoint(Npoint)
        ReDim KdrawElemOld(Nelem)
        ReDim Tu(Npoint)
        NDisp = 10
        ' Zstd and Kstd need NDisp + 1 slots, 0..NDisp.
        ReDim Zstd(NDisp), Kstd(NDisp)
        Kcolorfill = 1
        If Kscreen = 0 Then
            Me.DesktopBounds = Screen.PrimaryScreen.WorkingArea
            Me.PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 182)
        Else
            Me.SetDesktopBounds(0, 0, 936, 670)
            Me.PictureBox1.Size = New Size(720, 450)
        End If
        If KindStress > 0 Then
            ' Stress mode: σx first; the temperature-only controls are hidden.
            StressRadio = New RadioButton() {RadioButton4, RadioButton5, RadioButton6, RadioButton7, RadioButton8, _
                RadioButton9, RadioButton10, RadioButton11, RadioButton12, RadioButton13, RadioButton14}
            GroupBox4.Visible = True : GroupBox2.Visible = False
            CheckBox6.Visible = False : Label13.Visible = False : Label15.Visible = False
            Kvalue = 0
        Else
            Call SpecSet()
        End If
        Label1.Text = Title
        If DistFactor = 0 Then DistFactor = 3.0F : HFactor = 2.0F
        KdispBound = KindStress : KdispBoundb = 0 : KdispElem = 0
        Call ParamDisp()
        ' Rows 0..8 match the other Store arrays.
        ReDim KdrawStore(8, Nelem)
        Nstore = 0
        KmouseDchange = 1
        KmouseElem = 0
        KmouseDrag = 0
        InitFlag = 0 : KparamChange = 1 : KindRot = 0 : ZRotate = 30
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Acts only after the first draw. The window is kept at least 936×670 and the bitmap is
    ''' recreated at the new box size. DrawAreaSet runs before DrawExecute so the new margins are
    ''' used, and zoom and pan reset to 1:1.
    ''' </summary>
    Private Sub HSt3Draw_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If InitFlag > 0 Then
            If Me.Width < 936 Then Me.Width = 936
            If Me.Height < 670 Then Me.Height = 670
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 182)
            InitFlag = 2 : KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            Dim gr As Graphics = Graphics.FromImage(PictureBox1.Image)
            Call DrawAreaSet()
            gr.Clear(Color.White) : Call DrawExecute(gr) : DrawRatio = 1 : Xmove = 0 : Ymove = 0 : gr.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Opens the MouseShift form without waiting.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        '操作補助確認
        Dim box As New MouseShift
        box.Show()
    End Sub
End Class
