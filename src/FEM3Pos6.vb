Public Class FEM3Pos6

    ''' <summary>
    ''' Every full draw goes into this bitmap. Wheel zoom, middle-drag pan and ReDrawExe copy it
    ''' onto the control, scaled by DrawRatio and offset by Xmove/Ymove. It is recreated whenever
    ''' the picture box changes size.
    ''' </summary>
    Dim PicImage As Bitmap                               '描画しているビットマップ
    ''' <summary>
    ''' Set to -1 around draws that must not write a history record (stepping back, a right-click
    ''' node label); DrawExecute records only while it is 0.
    ''' </summary>
    Dim Kbackward As Integer                             '指示された前の描画をするとき、ストアの追加描画を止める
    ''' <summary>
    ''' 1 while Shift is held (set on KeyDown, cleared on any KeyUp); it turns a left drag into a
    ''' rotation instead of a zoom box.
    ''' </summary>
    Dim KeyShift As Integer
    ''' <summary>
    ''' Nonzero makes DrawExecute call OuterReset instead of InnerCheck2 and skip the history
    ''' record; DrawExecute puts it back to 0 after every draw.
    ''' </summary>
    Dim KindRot As Integer                               '初期回転判断で、0のとき 初期回転　Shift＋マウスドラッグ回転で
    ''' <summary>
    ''' 0 idle, 1 left button pressed or a zoomed view being drawn, 2 once a rubber-band box is on
    ''' screen. While it is nonzero during an InitFlag 0 draw, DrawExecute keeps the current centre
    ''' and rotation instead of rebuilding them.
    ''' </summary>
    Dim KmouseDrag As Integer                            'マウスドラッグにより拡大一部表示するとき　その継続判断
    ''' <summary>
    ''' 1 rebuilds eye height, view, perspective, scale and face order on the next draw; 2 (after a
    ''' Shift rotation) does the same but keeps the current Eyeh. Cleared at the end of every
    ''' DrawExecute.
    ''' </summary>
    Dim KparamChange As Integer                          'パラメータが変化し、そのため再初期化する場合、　0=しない
    Dim KPointDisp As Integer                            '節点の変位表示をするか
    ''' <summary>
    ''' 1 also draws the faces of the first coordinate set (Xscreen) under the Xscreen2 outlines; 0
    ''' leaves only the Xscreen2 outlines. Toggled by Button12.
    ''' </summary>
    Dim Kstruct As Integer                               '指定された要素の構造図作画（既作画データの消去）
    ''' <summary>
    ''' Blue pen width for the Xscreen2 outlines, clamped to 1..3 by TextInputAll; changing it alone
    ''' never sets KparamChange.
    ''' </summary>
    Dim LineWidth As Integer
    ''' <summary>
    ''' Index of the current history slot, 0..8. Callers that start a new view add 1 before drawing,
    ''' DrawExecute shifts the slots down once it passes 8, and Button6 steps it back.
    ''' </summary>
    Dim Nstore As Integer                                '元の描画データの追加用ストア数
    ''' <summary>
    ''' Stays 0 when no element is flagged, which suppresses the maximum-displacement label.
    ''' </summary>
    Dim NumPoint As Integer                              'RangeDispの到達した節点データ番号
    ''' <summary>
    ''' Reset to 1 by every full draw and multiplied by 1.1 or 0.9 per wheel step.
    ''' </summary>
    Dim DrawRatio As Single                              '描画したビットマップを表示PictureBoxへ描画するときの倍率
    Dim Xm0 As Single, Ym0 As Single                     'マウス中ボタン推下時のモニター座標系座標
    ''' <summary>
    ''' Last repainted position during a middle drag. MouseMove skips repainting until the cursor is
    ''' more than 5 px from both this point and the press point.
    ''' </summary>
    Dim Xm1 As Single, Ym1 As Single                     '全画面マウスドラッグ中の座標
    ''' <summary>
    ''' Also holds the last seen cursor position, so MouseMove can ignore events in which the cursor
    ''' did not move.
    ''' </summary>
    Dim Xmb As Single, Ymb As Single                     'マウスドラッグ開始点
    ''' <summary>
    ''' Pixel offset of the bitmap's top-left corner on the control; changed by a middle-button
    ''' release and by wheel zoom, and reset to 0 by every full draw.
    ''' </summary>
    Dim Xmove As Single, Ymove As Single                 '全画面マウスドラッグ量
    Dim XYfocus As Rectangle                             'マウスによる描画２点を対角線とする矩形を作るための座標
    ''' <summary>
    ''' Nine-slot view history (indices 0..8) indexed by Nstore. Each slot holds the element range,
    ''' the per-element draw flags (KdrawStore is sized 8 by Nelem in Load), the material filter,
    ''' the zoom flag, the hidden-surface flag, the distance and height factors, the pen width and
    ''' the node-label flag.
    ''' </summary>
    Dim KdrawStore(,) As Integer, KE1Store(8) As Integer, KE2Store(8) As Integer
    Dim KMatStore(8) As Integer, KMDragStore(8) As Integer
    Dim KPdispStore(8) As Integer, KrearStore(8) As Integer
    Dim LineWStore(8) As Integer, DistFStore(8) As Single, HFactStore(8) As Single
    ''' <summary>
    ''' Second coordinate set, from Xnew. It is centred on the same CenterPos and turned by the same
    ''' matrices as Xmodel, then taken through the view and perspective steps into
    ''' Xscreen2/Yscreen2, which drive the blue outlines, the node labels and the right-click
    ''' search.
    ''' </summary>
    Dim Xmodel2() As Single, Ymodel2() As Single, Zmodel2() As Single
    Dim Xscreen2() As Single, Yscreen2() As Single
    Dim Xview2() As Single, Yview2() As Single, Zview2() As Single
    ''' <summary>
    ''' Maximum-displacement line, shown under the title on Label1 and reprinted on the page.
    ''' </summary>
    Dim LabBuf As String
    ''' <summary>
    ''' 0 makes DrawExecute recompute extents, centre, labels and the ZRotate turn; handlers that
    ''' keep the current orientation set 2.
    ''' </summary>
    Dim InitFlag As Integer                              'InitDrawExe実行で、その前に呼び出されていたら0とする
    '                                                ' 0 = 初期作画(再実行も含む)　1=実行中 2=実行後

    '  印刷情報　－－－－－－－－－－－－－－－－－－－－－－－
    '     PrintDocument1での印刷作業を指定するスクリプト

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Printing goes through the PrintPage handler, which reprints PictureBox1.Image with the
        ' current title and factors.
        PrintDocument1.Print()
        Application.DoEvents()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows all elements again. The range is reset to 1..Nelem and every flag to 1, which also
    ''' brings back elements hidden earlier by the material filter; a fresh history slot is opened
    ''' before the full re-initialisation.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '   全要素描画時の処理をする
        KE1 = 1 : KE2 = Nelem
        Dim M1 As Integer
        For M1 = 1 To Nelem Step 1                     '描画指示番号の全要素での更新
            KdrawElem(M1) = 1
        Next
        Nstore = Nstore + 1
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 0
        KparamChange = 1
        ZRotate = 30
        InitDrawExe()
    End Sub

    ''' <summary>
    ''' Redraws with the current centre and rotation (InitFlag 2, no extra turn) into a new history
    ''' slot. View transforms are rebuilt only if ParamInp or a radio button flagged a change.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' 再描画する
        '     要素選択せず、右下隅に再描画ボタンが出ているとき、
        InitFlag = 2
        ZRotate = 0
        Nstore = Nstore + 1
        KmouseDrag = 0
        InitFlag = 2
        InitDrawExe()
    End Sub

    ''' <summary>
    ''' Restores the default factors (distance 3, height 2, pen width 1) in the text boxes without
    ''' drawing; the next draw's ParamInp reads them back.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim jj As Integer, rpara As Single
        ' Before the first draw refPara stays 0, so any nonzero default then counts as a change.
        Dim refPara(2) As Single                               '初期描画と異なるとき又はdisposed時 KparamChange=1
        If InitFlag > 0 Then
            refPara(1) = DistFactor
            refPara(2) = HFactor
        End If
        DistFactor = 3 : HFactor = 2                          'パラメータを初期設定する
        LineWidth = 1
        TextDispAll()
        For jj = 1 To 2                                    'パラメータ値に異動があったかのチェック(LineWidth以外）
            Select Case jj
                Case 1
                    rpara = DistFactor
                Case 2
                    rpara = HFactor
            End Select
            ' Only DistFactor and HFactor are compared, because a different pen width needs no
            ' recomputation.
            If rpara <> refPara(jj) Then KparamChange = 1
        Next

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        '     ひとつ前の描画をする。 Nstrore>=1の時先に行なう必要はない
        Dim M1 As Integer, Ms As Integer
        If Nstore <= 0 Then Exit Sub
        Kbackward = -1                                'ひとつ前ではなく、指定描画作画する
        ' Ms is the zoom flag stored with the view being left, so it is read before Nstore drops.
        Ms = KMDragStore(Nstore)
        ' Example: with Nstore 3, the slot-3 view is abandoned and the settings of slot 2 are
        ' restored.
        Nstore = Nstore - 1
        '
        KE1 = KE1Store(Nstore) : KE2 = KE2Store(Nstore)
        KdispMat = KMatStore(Nstore)
        KrearTreat = KrearStore(Nstore)
        DistFactor = DistFStore(Nstore)
        HFactor = HFactStore(Nstore)
        LineWidth = LineWStore(Nstore)
        KPointDisp = KPdispStore(Nstore)
        ' The restored values must go into the text boxes and radio buttons, because DrawExecute's
        ' ParamInp reads them back and would otherwise overwrite them.
        ParamDisp()
        ' Only flags inside the restored range are copied; flags outside KE1..KE2 keep their
        ' present values.
        For M1 = KE1 To KE2 Step 1                     '描画指示番号を記録から更新
            KdrawElem(M1) = KdrawStore(Nstore, M1)
        Next
        KmouseDrag = 0 : KindRot = 0
        ' Leaving a zoomed view needs a fresh centre and the initial 30 turn for the restored
        ' range; otherwise the current orientation is kept.
        If Ms > 0 Then
            InitFlag = 0
            ZRotate = 30
        Else
            InitFlag = 2
            ZRotate = 0
        End If
        KparamChange = 1
        InitDrawExe()
        ' Cleared only after the draw, so DrawExecute does not write the restored view into the
        ' history again.
        Kbackward = 0
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        '      normal screen右下隅の設定変更ボタンのスクリプト
        If Kscreen = 0 Then
            Kscreen = 1                                '　標準に　ボタンが来たとき
        Else
            Kscreen = 0                                '   全画面に ボタンが来たとき
        End If
        Call OptFileOut()                                     '次の実行のために記録する
        ' Kscreen 0 fills the working area and leaves 200 px to the right of the picture box and
        ' 160 px below it for controls; otherwise the form gets a fixed 816 by 651 with a 600 by
        ' 450 picture.
        If Kscreen = 0 Then                            '標準に
            Me.DesktopBounds = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
        Else                                           '全画面に
            Me.SetDesktopBounds(0, 0, 816, 651)
            PictureBox1.Size = New Size(600, 450)
        End If
        InitFlag = 2
        KmouseDrag = 0
        KindRot = 1                                    '再描画 Backgroundのみ（最適Eye選択）
        KparamChange = 1
        ZRotate = 0
        ' Margins and the bitmap must follow the new picture size before drawing, or the image
        ' would keep the old dimensions.
        Call DrawAreaSet()
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Returns to the home view. InitFlag 0 recentres and rebuilds both point sets and applies the
    ''' 30 turn, while KindRot 1 keeps this draw out of the history.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' 指定最適視点としてホームボタン、初期データから最初の描画を続ける
        ZRotate = 30
        InitFlag = 0
        KmouseDrag = 0
        KindRot = 1
        KparamChange = 1
        InitDrawExe()
    End Sub

    ''' <summary>
    ''' Opens E3DPlaneCut without blocking this form.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim SW As E3DPlaneCut
        SW = New E3DPlaneCut
        SW.Show()
    End Sub

    '    ********************************************
    Private Sub AxisDoubleCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmaxb As Single)
        '   与えられた要素全ての座標を調べ、最大最小、最大長をrlenmaxbにセット、
        Dim nn As Integer, ne As Integer, jk As Integer, rrlen As Single, renum As Integer, nd As Integer
        ' Gathers the bounding box over both coordinate sets (Xdata and Xnew) of every node of
        ' each flagged element in k1..k2, so the box fits the model in either state; nodes shared
        ' by several elements are simply visited again.
        Dim nncount As Integer, numne As Integer

        ' numne is the node count per element, 20 for KindElem 0.
        If KindElem = 0 Then
            numne = 20
        End If
        nncount = 0
        For ne = k1 To k2
            If KdrawElem(ne) > 0 Then                        'この要素を描画するなら
                For nd = 1 To numne
                    nn = NNelem(ne, nd)                      '節点番号
                    ' The first node seeds min and max. If no element is flagged, AxisMin and
                    ' AxisMax keep their previous values.
                    If nncount = 0 Then
                        nncount = 1                          '節点が既に1個以上あり
                        AxisMin(1) = Xdata(nn)               '代入のために置き換える
                        AxisMin(2) = Ydata(nn)
                        AxisMin(3) = Zdata(nn)
                        For jk = 1 To 3
                            AxisMax(jk) = AxisMin(jk)
                        Next
                    Else                                     '　２個めからこれによる判断
                        ' ElseIf is enough here: a value below the minimum cannot also be above
                        ' the maximum, because min never exceeds max once seeded.
                        For jk = 1 To 3                      ' 座標Xから順次
                            Select Case jk
                                Case 1
                                    rrlen = Xdata(nn)
                                Case 2
                                    rrlen = Ydata(nn)
                                Case 3
                                    rrlen = Zdata(nn)
                            End Select
                            '
                            If rrlen < AxisMin(jk) Then      '最大、最小座標の更新チェック
                                AxisMin(jk) = rrlen
                            ElseIf rrlen > AxisMax(jk) Then  '  上に該当しないとき
                                AxisMax(jk) = rrlen
                            End If
                        Next
                    End If
                    '
                    For jk = 1 To 3
                        ' The Xnew coordinates of the same node widen the same box; they need no
                        ' seeding, because the Xdata pass has already run for this node.
                        Select Case jk
                            Case 1
                                rrlen = Xnew(nn)         '座標Xから順次
                            Case 2
                                rrlen = Ynew(nn)
                            Case 3
                                rrlen = Znew(nn)
                        End Select
                        If rrlen < AxisMin(jk) Then
                            AxisMin(jk) = rrlen                  '最大、最小座標の更新チェック
                        ElseIf rrlen > AxisMax(jk) Then
                            AxisMax(jk) = rrlen
                        End If
                    Next
                Next
            End If
        Next
        '
        '    (3) 最大最小座標に基づき、モデルの最大長さを求める
        rlenmaxb = AxisMax(1) - AxisMin(1)                      '最大はX座標で初期化
        ' The longest of the three spans becomes the model size; spans 10, 4 and 6 give 10.
        For renum = 2 To 3                                      '残りはY,Z座標として長さを求め　最大を採択
            rrlen = AxisMax(renum) - AxisMin(renum)
            If rrlen > rlenmaxb Then rlenmaxb = rrlen
        Next
    End Sub

    '    ********************************************************
    Private Sub CoordiChange2(ByVal rlenb As Single)
        ' Maps the second set into view axes: model Z becomes view Y and model Y plus rlenb
        ' becomes view depth. For example, point (1, 2, 3) with rlenb 30 becomes (1, 3, 32).
        Dim nn As Integer
        For nn = 1 To Npoint
            Xview2(nn) = Xmodel2(nn)
            Yview2(nn) = Zmodel2(nn)
            Zview2(nn) = Ymodel2(nn) + rlenb
        Next
    End Sub

    '    **********************************************************
    ' 面の等分要素ごとの分割線の作画
    Private Sub DispDraw(ByVal gr As System.Drawing.Graphics, ByVal kind As Integer)
        ' Draws one face of the Xscreen2 set from the eight node numbers in KsurfPoint. With
        ' hidden surfaces on and the structure hidden, it first fills the face white, so lines
        ' already drawn behind it are covered.
        Dim nn As Integer, re1 As Single, ry1 As Single, re2 As Single, ry2 As Single
        Dim x As Integer, y As Integer, wax As Integer
        Dim pen1 As New System.Drawing.Pen(Color.Blue)
        pen1.Width = LineWidth
        '      節点番号の直接指定での分割作画、Xscreen2等を使用(<=前もって呼出必要）
        If KindElem = 0 Then wax = 8

        ' With the structure shown, SurfaceDraw2 has already filled the face from the first
        ' coordinate set, so no second fill is made here.
        If KrearTreat > 0 And Kstruct = 0 Then           '構造図が未消去
            For x = 1 To wax
                nn = KsurfPoint(x)                       ' 節点番号
                re1 = Xscreen2(nn)
                ry1 = Yscreen2(nn)
                Call XYCalc(re1, ry1)
                Xdraw(x) = re1
                Ydraw(x) = ry1
            Next
            Call PaintExe(gr, wax, Color.White, kind)
        End If

        ' Starting from the last node closes the polygon: node 8 to 1, then 1 to 2 and so on,
        ' eight segments in all.
        y = KsurfPoint(wax)
        re1 = Xscreen2(y)
        ry1 = Yscreen2(y)
        Call XYCalc(re1, ry1)
        For x = 1 To wax
            y = KsurfPoint(x)
            re2 = Xscreen2(y)
            ry2 = Yscreen2(y)
            Call XYCalc(re2, ry2)
            gr.DrawLine(pen1, re1, ry1, re2, ry2)
            re1 = re2 : ry1 = ry2
        Next
        pen1.Dispose()
    End Sub

    '    *********************************************************************
    Private Sub DispRange(ByVal k1 As Integer, ByVal k2 As Integer, _
                          ByRef deltamax As Single)
        '   与えられた要素全ての節点変位を調べ、最大変位をdeltamaxにセット、
        Dim nn As Integer, ne As Integer, jk As Integer, nd As Integer
        ' Finds the largest displacement magnitude among the nodes of flagged elements in k1..k2,
        ' and stores its node in NumPoint. Squared sums are compared and only the winner is
        ' rooted; for example (3, 4, 0) gives 25, reported as 5. Ties keep the first node found,
        ' and with nothing flagged the result is 0 and NumPoint stays 0.
        Dim rtemp As Single
        Dim numne As Integer

        If KindElem = 0 Then
            numne = 20
        End If
        deltamax = 0.0
        NumPoint = 0
        For ne = k1 To k2
            If KdrawElem(ne) > 0 Then                      '作成要素指示フラグからセット
                For nd = 1 To numne
                    nn = NNelem(ne, nd)                    '節点番号
                    rtemp = 0.0                            '変位^2の各成分の和を求める
                    For jk = 1 To 3
                        rtemp = rtemp + Tdisp(nn, jk) ^ 2
                    Next
                    If rtemp > deltamax Then
                        deltamax = rtemp                   '最大をとして採択
                        NumPoint = nn
                    End If
                Next
            End If
        Next
        deltamax = Math.Sqrt(deltamax)
    End Sub

    '    ***********************************************************
    Private Sub DrawAreaSet()
        'モニター座標系での作画範囲の設定   (InitDrawExe,ReDrawExe)
        Xlower = 40
        ' 40 px margins on every side; a 600 by 450 picture gives X 40..560 and Y 40..410, whose
        ' width and height DrawExecute passes to DrawScale and within which PointDisp places
        ' labels.
        Xupper = PictureBox1.Width - 40
        Ylower = 40
        Yupper = PictureBox1.Height - 40
    End Sub

    '    *************************************************************
    Private Sub DrawExecute(ByRef gr As System.Drawing.Graphics)
        'メイン描画      描画元はダイレクト処理による
        Dim KPoint As String, mk As Integer, me1 As Integer, mm As Integer, mpoint As Integer, rlenmax0 As Single
        Dim rpix As Single, rpiy As Single, rmax As Single
        Dim rwidth As Single, rlen As Single, rleneye As Single
        Dim Xaxismin2 As Single, Xaxismax2 As Single, Yaxismin2 As Single, Yaxismax2 As Single
        rpix = gr.DpiX : rpiy = gr.DpiY
        rwidth = Xupper - Xlower : rlen = Yupper - Ylower

        ' Pulls factors, pen width, material filter and radio states from the controls and may set
        ' KparamChange, so it must run before the KparamChange test below.
        ParamInp()
        ' The material filter only clears flags. A positive KdispMat keeps only that material, and
        ' a negative one hides material |KdispMat| (for example -2 hides material 2). Nothing here
        ' sets flags back, so elements stay hidden until Button3 or a history step restores them.
        If Nmat > 1 And KdispMat <> 0 Then       '指定材料のみを描画
            If KdispMat > 0 Then
                For mk = 1 To Nelem
                    If NumMat(mk) <> KdispMat Then KdrawElem(mk) = 0
                Next
            Else
                mm = System.Math.Abs(KdispMat)
                For mk = 1 To Nelem
                    If NumMat(mk) = mm Then KdrawElem(mk) = 0
                Next
            End If
        End If

        '      座標軸設定　-----------------------------
        If InitFlag = 0 Then
            ' Extents cover only the current element range, so after a zoom the labels and the
            ' maximum displacement describe the selected region.
            Call AxisDoubleCheck(KE1, KE2, rlenmax0)          '最大モデル長と座標軸の最大最小指定、重心座標指定
            ' Rlenmax is fixed by the first draw after Load, which zeroes it. This keeps eye
            ' height and distance in proportion to the whole model even after zooming into a
            ' region.
            If Rlenmax = 0 Then Rlenmax = rlenmax0            '第１回目のみ行われる
            ' During a zoom draw the old centre is kept, so the rotated model is not reset.
            If KmouseDrag = 0 Then                      '全画面像マウスドラッグをしていないなら
                '      重心座標をセット
                For mk = 1 To 3
                    ' The centre is the midpoint of the combined box; for example, X from -2 to 8
                    ' gives 3.
                    CenterPos(mk) = 0.5 * (AxisMin(mk) + AxisMax(mk))
                Next
                For mk = 1 To Npoint
                    Xmodel(mk) = Xdata(mk) - CenterPos(1)
                    Ymodel(mk) = Ydata(mk) - CenterPos(2)
                    Zmodel(mk) = Zdata(mk) - CenterPos(3)
                Next
                '      始点座標を原点とするモデル座標に修正
            End If
            KPoint = "X座標 " & (Str$(AxisMin(1))) & "～" & (Str$(AxisMax(1)))
            KPoint = KPoint & "    Y座標 " & (Str$(AxisMin(2))) & "～" & (Str$(AxisMax(2)))
            Label12.Text = KPoint & "    Z座標 " & (Str$(AxisMin(3))) & "～" & (Str$(AxisMax(3)))
            ' rmax receives the maximum displacement magnitude, and NumPoint is set here for the
            ' node label.
            Call DispRange(KE1, KE2, rmax)
            KPoint = "作画範囲の最大変位量＝" & (Str$(rmax))
            LabBuf = KPoint
            Label1.Text = Title + Cr + LabBuf
            '     モニター座標定数の修正
            If KmouseDrag = 0 Then
                ' The second set is centred on the same CenterPos, so both shapes overlay
                ' consistently.
                For mk = 1 To Npoint
                    Xmodel2(mk) = Xnew(mk) - CenterPos(1)
                    Ymodel2(mk) = Ynew(mk) - CenterPos(2)
                    Zmodel2(mk) = Znew(mk) - CenterPos(3)
                Next
                '     視点座標設定
                Eyeh = Rlenmax * HFactor

                ' Eyeh was set just above as Rlenmax times HFactor, for example 10 × 2 = 20.
                ' ZRotate is the third angle of the matrix built here, and the same matrix turns
                ' both point sets; handlers pass 30 for an initial view and 0 to keep the
                ' orientation.
                Call TmatrixCalD(0, 0, ZRotate, TransMat)
                Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)
                Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
            End If
        End If                                'checked by initflag check
        '                 座標軸設定ここまで
        '          新しい座標系でのデータ、座標軸番号、返還のためのスケール設定を行なう
        '          注意　KE1,KE2　KindElem/draw数指示は描画区間番号
        If KparamChange > 0 Then                          'InitFlag と異なる判断
            ' KparamChange 2 (a Shift rotation) skips this line, so the eye height is not reset.
            If KparamChange = 1 Then Eyeh = Rlenmax * HFactor     'モデル長その他の更新と視点高さ
            '                  モデル上の座標と長さ
            Rlenmodel = Rlenmax * DistFactor
            ' Rlenmodel, the view distance, is Rlenmax times DistFactor, for example 10 × 3 = 30.
            Call CoordiChange(Rlenmodel)
            Call CoordiChange2(Rlenmodel)
            ' rleneye is 0.8 of the model size, for example 8 for Rlenmax 10, and is handed to
            ' both perspective calculations.
            rleneye = 0.8 * Rlenmax                             'leneyecal用
            '                  モニター座標上の座標等　lenviewでの座標中間データ不要
            Call PerspecCalc(KE1, KE2, rleneye, _
                Xview, Yview, Zview, Xscreen, Yscreen)
            Call PerspecCalc(KE1, KE2, rleneye, _
                Xview2, Yview2, Zview2, Xscreen2, Yscreen2)

            ' The screen extents of the two sets are merged, so one scale fits both shapes on the
            ' picture.
            Call AxisCheckS(KE1, KE2, XaxisMin, XaxisMax, YaxisMin, YaxisMax, Xscreen, Yscreen)
            Call AxisCheckS(KE1, KE2, Xaxismin2, Xaxismax2, Yaxismin2, Yaxismax2, Xscreen2, Yscreen2)
            If Xaxismin2 < XaxisMin Then XaxisMin = Xaxismin2
            If Xaxismax2 > XaxisMax Then XaxisMax = Xaxismax2
            If Yaxismin2 < YaxisMin Then YaxisMin = Yaxismin2
            If Yaxismax2 > YaxisMax Then YaxisMax = Yaxismax2
            Call DrawScale(rpix, rpiy, rwidth, rlen, XaxisMin, XaxisMax, YaxisMin, YaxisMax)

            ' KindRot 0 rebuilds KSelem from scratch through InnerCheck2; rotation-only and layout
            ' draws call OuterReset instead.
            If KindRot = 0 Then
                ReDim KSelem(Nelem, 6)
                Call InnerCheck2(KE1, KE2)                            ' KSelemの要素比較判断
            Else
                Call OuterReset(KE1, KE2)
            End If
            ' Eye check and face sorting run only with hidden surfaces on, the only case in which
            ' SurfaceDraw2 walks NSdraw, KEorder and KSorder.
            If KrearTreat > 0 Then                        '隠線、面を表示
                Call EyeCheck(KE1, KE2, Xmodel2, Ymodel2, Zmodel2)
                Call SurfSort(KE1, KE2)
            End If

        End If

        ' draw surface
        '      実際のビットマップ上のメイン作画
        Call SurfaceDraw2(gr, KE1, KE2, 1)

        '    節点変位の最大表示 / 下に作画範囲の最大を表示(1回目）/ エラーのとき作画されず
        If KPointDisp > 0 And NumPoint > 0 Then
            ' The maximum-displacement label is drawn first. PointDisp clears KmousePoint when it
            ' equals NumPoint, so the same node is not labelled twice.
            Call PointCheck(mpoint, NumPoint)
            ' draw node force
            Call PointDisp(gr, mpoint, 0, NumPoint)
        End If
        If KmousePoint > 0 Then
            Call PointCheck(mpoint, KmousePoint)
            Call PointDisp(gr, mpoint, 1, KmousePoint)
        End If

        ' Views reached by Shift-drag rotation or by stepping back are not recorded, nor is the
        ' redraw that only puts up a clicked node's label (it sets Kbackward too). Every other
        ' draw records its view, so a slot a caller opened is never left empty.
        If KindRot = 0 And Kbackward = 0 Then   '初期描画のデータ記録　未回転の時
            '     再描画情報データ作成
            If Nstore > 8 Then
                ' With nine slots 0..8, overflow moves slots 1..8 down to 0..7 and rewrites slot
                ' 8, so the oldest view is lost; for example, Nstore 9 becomes 8.
                Nstore = 8
                For mk = 1 To Nstore                      '前に戻って記録し直す
                    me1 = mk - 1
                    For mm = 1 To Nelem
                        KdrawStore(me1, mm) = KdrawStore(mk, mm)
                    Next
                    KE1Store(me1) = KE1Store(mk)
                    KE2Store(me1) = KE2Store(mk)
                    KMatStore(me1) = KMatStore(mk)
                    KMDragStore(me1) = KMDragStore(mk)
                    KrearStore(me1) = KrearStore(mk)
                    DistFStore(me1) = DistFStore(mk)
                    HFactStore(me1) = HFactStore(mk)
                    LineWStore(me1) = LineWStore(mk)
                    KPdispStore(me1) = KPdispStore(mk)
                Next
            End If
            '
            For mm = KE1 To KE2
                ' Only the flags inside the current range are stored; Button6 copies back the same
                ' range.
                KdrawStore(Nstore, mm) = KdrawElem(mm)    '　要素個数分（Nelem全体）だが一部使用
            Next
            KE1Store(Nstore) = KE1
            KE2Store(Nstore) = KE2
            KMatStore(Nstore) = KdispMat
            KMDragStore(Nstore) = KmouseDrag
            KrearStore(Nstore) = KrearTreat
            DistFStore(Nstore) = DistFactor
            HFactStore(Nstore) = HFactor
            LineWStore(Nstore) = LineWidth
            KPdispStore(Nstore) = KPointDisp
        End If
        ' Resetting these flags makes each later draw recompute only what its caller asks for
        ' again.
        KparamChange = 0                                    '初期設定　データ引き継ぐ
        KindRot = 0
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Draws the rubber-band box in screen coordinates, as DrawReversibleFrame requires. Drawing
    ''' the same rectangle a second time erases it, which MouseMove relies on to remove the previous
    ''' box. The corners are sorted first, so width and height are never negative.
    ''' </summary>
    Private Sub DrawFocusRect2()
        '      マウスドラッグにおける2座標を対角線とする矩形の描画
        Dim rect2 As Rectangle, p1 As Point, p2 As Point
        If Xmouse(1) <= Xmouse(2) Then                        '2座標の値による座標XをXYフォーカス矩形に入力
            p1.X = Xmouse(1) : p2.X = Xmouse(2)
        Else
            p1.X = Xmouse(2) : p2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then                        '2座標の値による座標YをXYフォーカス矩形に入力
            p1.Y = Ymouse(1) : p2.Y = Ymouse(2)
        Else
            p1.Y = Ymouse(2) : p2.Y = Ymouse(1)
        End If
        p1 = PictureBox1.PointToScreen(p1)
        p2 = PictureBox1.PointToScreen(p2)
        rect2.X = p1.X : rect2.Y = p1.Y
        rect2.Width = p2.X - p1.X
        rect2.Height = p2.Y - p1.Y
        ControlPaint.DrawReversibleFrame(rect2, Color.DarkGray, FrameStyle.Dashed)
    End Sub

    ''' <summary>
    ''' Entry point for a full draw: it attaches PicImage to the picture box, clears it white and
    ''' runs DrawExecute on it. It then resets zoom to 1 and pan to zero, because the new image is
    ''' drawn at picture size. Callers set the control flags beforehand.
    ''' </summary>
    Private Sub InitDrawExe()
        '
        PictureBox1.Image = PicImage
        Dim g As Graphics
        g = Graphics.FromImage(PictureBox1.Image)
        g.Clear(Color.White)
        Call DrawExecute(g)                         'PicImagにはDEdraw処理を通して描画する
        DrawRatio = 1                               'hscale 及び vscale　PictureBox1 と縮尺
        ' InitFlag 2 here means later draws keep the current centre and rotation unless a caller
        ' sets 0 again.
        InitFlag = 2
        Xmove = 0 : Ymove = 0
        g.Dispose()
        Application.DoEvents()
    End Sub

    '     *************************************************************
    Private Sub ParamDisp()
        '     データの中間表示
        Call TextDispAll()
        ' Pushes the state into the controls, the reverse of ParamInp, so the next draw reads the
        ' same values back.
        If KrearTreat = 0 Then                               '隠面処理
            RadioButton1.Checked = True                      'ない　　が設定
        Else
            RadioButton2.Checked = True                          'あり　　の設定
        End If
        If KPointDisp = 1 Then
            RadioButton3.Checked = True                     '節点変位の標示
        Else
            RadioButton3.Checked = False
        End If
    End Sub

    '    ************************************************************
    Private Sub ParamInp()
        '      中間パラメータの入力
        Call TextInputAll()

        ' Reads the controls back into the shared state. It is called at the start of every
        ' DrawExecute, so text box edits take effect on any redraw.
        If RadioButton1.Checked = True Then                  '隠面処理
            KrearTreat = 0                                   'なし(Checked)の設定
        Else
            KrearTreat = 1                                    'あり(Checked)の設定
        End If
        If RadioButton3.Checked = True Then                  '節点変位の標示
            KPointDisp = 1
        Else
            KPointDisp = 0
        End If
    End Sub

    '      **************************************************************
    Private Sub PointDisp(ByRef gr As System.Drawing.Graphics, ByVal kind As Integer, _
                          ByVal ksp As Integer, ByVal numb As Integer)
        '   節点変位の数字表示　numb=NumPoint(節点番号）、 ksp=0  最大値
        '                       KmousePoint=NumPoint(節点番号）、 ksp=1 マウスで指示した点
        Dim moji As String, j1 As Integer, j2 As Integer, j3 As Integer, nv As Integer
        ' Draws a 16 px circle around node numb and a four-line label giving the magnitude and the
        ' X, Y and Z components. kind, which comes from PointCheck, chooses a dotted or solid
        ' circle; ksp chooses the 最大δ or 全δ caption.
        Dim rv As Single, rbuf As Single, renickj As Single, rx As Single, ry As Single
        Dim rspan As Single
        Dim vec(3) As Single
        Dim pen As New System.Drawing.Pen(Color.Purple)
        pen.Width = 3
        For nv = 1 To 3                     ' 三方向成分表示用
            vec(nv) = Tdisp(numb, nv)
        Next
        ' The node position comes from the second set and is converted to pixels by XYCalc, like
        ' the outlines.
        rx = Xscreen2(numb) : ry = Yscreen2(numb)
        Call XYCalc(rx, ry)                 '  座標上でのモニター座標実数～pictureBox上の倍率による変換
        rbuf = 8                            'buf : pixel単位での節点表示円の半径
        rspan = 2 * rbuf
        If kind = 0 Then
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Else
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        End If
        gr.DrawEllipse(pen, rx - rbuf, ry - rbuf, rspan, rspan)
        ' Clearing the clicked node when it equals the maximum node stops DrawExecute from
        ' labelling it a second time.
        If KmousePoint = NumPoint Then KmousePoint = 0
        rx = rx - rbuf
        ' Near the right edge the label is pulled left by an estimated width of 7 px per character
        ' of the longest component plus 3; for example, 10 characters give Xupper - 91.
        If Xupper - rx < 121 Then
            j3 = Len(Str(vec(1)))
            For j2 = 2 To 3
                j1 = Len(Str$(vec(j2)))
                If j1 > j3 Then j3 = j1
            Next
            rspan = Xupper - 7 * (3 + j3)
            If rspan < rx Then rx = rspan
        End If
        'Ylower YupperでのY表示座標決定 y座標の大小により上下を設定  Xlower Xupperも可能
        rspan = 0.5 * (XaxisMax + XaxisMin)
        renickj = 0.5 * (YaxisMax + YaxisMin)
        Call XYCalc(rspan, renickj)
        rspan = ry
        ' A node above the centre gets its label 54 px above the circle, or below it if that would
        ' leave less than 10 px at the top. Otherwise the label goes below, and moves above if it
        ' would come within 50 px of Yupper.
        If ry < renickj Then              ' renickj:グラフ上中央の px. yより小なるとき下、そうでないとき上に変位表示
            ry = rspan - rbuf - 54
            If ry < 10 Then ry = rspan + rbuf + 5
        Else
            ry = rspan + rbuf + 5
            If Yupper < ry + 50 Then
                ry = rspan - rbuf - 54
            End If
        End If
        ' The magnitude is the Euclidean length; for example, (1, 2, 2) gives 3.
        rv = Math.Sqrt(vec(1) ^ 2 + vec(2) ^ 2 + vec(3) ^ 2)
        If ksp = 0 Then                                    '最大値
            moji = "最大δ" & (Str$(rv)) & vbCrLf
        Else
            moji = "全δ" & (Str$(rv)) & vbCrLf             '全節点
        End If

        moji = moji & "δX " & (Str$(vec(1))) & vbCrLf
        moji = moji & "δY " & (Str$(vec(2))) & vbCrLf
        moji = moji & "δZ " & (Str$(vec(3)))
        Call DrawNodeVar(gr, moji, rx, ry)
    End Sub
    ' ********************************************************************
    Private Sub ReDrawExe()
        ''''''               back Data       ''''''''''''''''''''''''''''''''''''''
        Dim ys As Integer, xs As Integer
        ' Repaints the model into PictureBox1.Image, which InitDrawExe and ResizeEnd point at
        ' PicImage, then copies PicImage onto the control at the current zoom and pan. Unlike
        ' InitDrawExe, it keeps DrawRatio, Xmove and Ymove.
        Dim g2 As Graphics

        g2 = Graphics.FromImage(PictureBox1.Image)
        g2.Clear(Color.White)
        Call DrawExecute(g2)                            'PicImageの前照面描画（要素状態による）
        g2.Dispose()

        g2 = PictureBox1.CreateGraphics
        ' Example: DrawRatio 1.1 on a 600 by 450 bitmap paints a 660 by 495 copy at (Xmove,
        ' Ymove).
        xs = DrawRatio * PicImage.Width : ys = DrawRatio * PicImage.Height
        g2.Clear(Color.White)
        g2.DrawImage(PicImage, Xmove, Ymove, xs, ys)       'Xmove、 Ymove: 縮小により入れず　拡大により入れる
        g2.Dispose()                                   'Xmoveは出力位置座標にXmove(op=0) を減じてセット、普通は0としておく
        Application.DoEvents()
    End Sub

    '   **************************************************************************
    Private Sub SurfaceDraw2(ByRef gr As System.Drawing.Graphics, ByVal k1 As Integer, ByVal k2 As Integer, _
                            ByVal kind As Integer)
        ' 面 作成  Gr=Graphic class k1,k2:要素番号; kind=1  CT=1のときの作画判断 2:構造図変化時のみ

        Dim ns As Integer, mn As Integer, mnd As Integer, nd As Integer, ne As Integer
        ' Paints every face once. With hidden surfaces on, it follows the NSdraw face order given
        ' by KEorder (element) and KSorder (face); otherwise it visits all six faces of each
        ' flagged element in k1..k2. SurfaceSet fills KsurfPoint with the face's node numbers,
        ' which DispDraw then reuses, so SurfaceSet must run before both.
        Dim nn As Integer, re1 As Single, re2 As Single, ry1 As Single, ry2 As Single, my As Integer
        Dim wax As Integer, wap As Integer
        Dim pen1 As New System.Drawing.Pen(Color.Blue)

        pen1.Width = LineWidth                ' pen width setting
        ' Element type 0 has 6 faces of 8 nodes each.
        If KindElem = 0 Then wax = 6 : wap = 8  '値設定、標準条件
        If KrearTreat > 0 Then
            ' draw surface
            For ns = 1 To NSdraw      ' 要素作成ループ
                mn = KEorder(ns)
                mnd = KSorder(ns)
                If KindElem = 0 Then
                    Call SurfaceSet(mn, mnd, KsurfPoint)      '描画４点とその節点番号  前提Xscreen等の座標設定
                End If
                ' With the structure shown, the face of the first coordinate set is filled white,
                ' so lines behind it disappear before the Xscreen2 outline is drawn.
                If Kstruct > 0 Then
                    For nn = 1 To wap
                        nd = KsurfPoint(nn)
                        re1 = Xscreen(nd)
                        ry1 = Yscreen(nd)
                        Call XYCalc(re1, ry1)
                        Xdraw(nn) = re1                         'Xdraw  図像作画座標配列
                        Ydraw(nn) = ry1                         'Ydraw  　　　　修正
                    Next
                    Call PaintExe(gr, wap, Color.White, kind)   '白色を塗る
                End If
                Call DispDraw(gr, kind)                   ' 面内の細線の作画  前提:Xdraw()の座標実数データ
                '    配列の再設定はないが、同じこと。
            Next
        Else
            For ne = k1 To k2                      ' 要素作成 一般的場合
                If KdrawElem(ne) > 0 Then                 '
                    For ns = 1 To wax
                        If KindElem = 0 Then              'ks=2のときは再設定しない処理が必要  (≠　WithZone)
                            Call SurfaceSet(ne, ns, KsurfPoint)      '描画４点とその節点番号
                        End If
                        ' Without hidden surfaces the structure appears as a black closed outline
                        ' from the first set, starting at node 8 so the loop closes.
                        If Kstruct > 0 Then      '   再描画フラグ
                            my = KsurfPoint(wap)
                            re1 = Xscreen(my)
                            ry1 = Yscreen(my)
                            Call XYCalc(re1, ry1)
                            For nn = 1 To wap
                                my = KsurfPoint(nn)
                                re2 = Xscreen(my)
                                ry2 = Yscreen(my)
                                Call XYCalc(re2, ry2)     'X,Yはモニター座標初期値　実数型
                                gr.DrawLine(Pens.Black, re1, ry1, re2, ry2)
                                re1 = re2 : ry1 = ry2
                            Next
                        End If
                        Call DispDraw(gr, kind)                   ' 面内の細線の作画  前提:Xdraw()の座標実数データ
                        '    配列の再設定はないが、同じこと。
                    Next
                End If
            Next
        End If
        pen1.Dispose()
    End Sub
    '     *******************************************************
    Private Sub SurfLineDraw(ByRef gr As System.Drawing.Graphics)
        ' Draws a closed black polygon through the eight pixel points already in Xdraw/Ydraw,
        ' starting at the last point so the loop closes.
        Dim x As Integer, wax As Integer, xx As Single, yy As Single, rex As Single, ry As Single
        If KindElem = 0 Then wax = 8   '節点その他の面ごと節点数
        xx = Xdraw(wax) : yy = Ydraw(wax)
        For x = 1 To wax
            rex = Xdraw(x) : ry = Ydraw(x)
            gr.DrawLine(Pens.Black, xx, yy, rex, ry)
            xx = rex : yy = ry
        Next
    End Sub

    '****************************************************************************
    Private Sub TextDispAll()
        'テクストボックス数値の初期表示  InitDrawExeとParamDispの一部で呼ばれる
        TextBox1.Text = LTrim(Str$(DistFactor))
        ' LTrim removes the leading space that Str$ puts before non-negative numbers.
        TextBox2.Text = LTrim(Str$(HFactor))
        TextBox3.Text = LTrim(Str$(LineWidth))
        TextBox6.Text = LTrim(Str$(KdispMat))                  '表示指定材料（0=全、−なしの指定）
    End Sub

    '****************************************************************************
    Private Sub TextInputAll()
        ' Reads the factors, pen width and material filter from the text boxes. After the first
        ' draw it compares the old and new material and factors and sets KparamChange when one
        ' differs; before that, callers set KparamChange themselves.
        Dim JJ As Integer, RJ As Single, KmatBuf As Integer
        Dim rpara(2) As Single                    '初期描画と異なるとき又はdisposed時 KparamChange=1
        If InitFlag > 0 Then
            KmatBuf = KdispMat                    'コントロール表示インデックスのデータ、初期変更検査
            rpara(1) = DistFactor                 '距離倍率、Zアップ倍率
            rpara(2) = HFactor
        End If
        ' Val reads the leading number and gives 0 for text without one.
        DistFactor = Val(TextBox1.Text)           'テキストからデータ
        HFactor = Val(TextBox2.Text)
        LineWidth = Val(TextBox3.Text)            'データの範囲規制
        ' Pen width is forced into 1..3; for example, 5 becomes 3 and 0 becomes 1.
        If LineWidth < 1 Then
            LineWidth = 1
        ElseIf LineWidth > 3 Then
            LineWidth = 3
        End If
        KdispMat = Val(TextBox6.Text)             '表示材料指定  0で全材料
        ' A material number above Nmat falls back to 0 (all materials) and the box shows the
        ' corrected value; negative numbers are kept as a hide filter.
        If KdispMat > Nmat Then
            KdispMat = 0
            TextBox6.Text = LTrim(Str$(KdispMat))         '範囲外は全材料にする
        End If

        If InitFlag > 0 Then
            If KmatBuf <> KdispMat Then KparamChange = 1  '前回と異なるとき　初期描画ステップからで　再計算が必要
            For JJ = 1 To 2                                    'パラメータ値に異動があったかのチェック（LineWidth以外）
                Select Case JJ
                    Case 1
                        RJ = DistFactor
                    Case 2
                        RJ = HFactor
                End Select
                If RJ <> rpara(JJ) Then
                    KparamChange = 1                     '再度の初期モデル処理
                    If JJ = 3 Then
                        InitFlag = 0
                        ZRotate = 30
                    End If
                End If
            Next
        End If
    End Sub

    '    ************************************************************
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' The left button starts either a rotation drag (with Shift) or a zoom box; the middle
        ' button starts a pan; the right button picks a node through MousePointSearch and
        ' relabels. Presses on or outside the picture edge are ignored, because the bounds tests
        ' are strict.
        Dim kpoint As Integer, rr As Single, ry As Single, rxm As Single, rym As Single
        Select Case e.Button
            Case MouseButtons.Left
                ' For a rotation both corners start at the press point, so a click without
                ' movement measures 0 px and rotates nothing.
                If KeyShift > 0 Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y                ' マウスドラッグスタート点座標
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    Else
                        Exit Sub
                    End If
                Else
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y                ' マウスドラッグスタート点座標
                        Xmouse(1) = Xmb : Ymouse(1) = Ymb
                        KmouseDrag = 1                  'マウスドラッグのスタートを0から1へ　(public)
                    Else
                        Exit Sub
                    End If
                End If
            Case MouseButtons.Middle
                If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                    Xm0 = e.X : Ym0 = e.Y            ' モニター座標系座標i、j　　ドラッグスタート点　MouseDown
                    ' A press without a drag pans by nothing on MouseUp.
                    Xm1 = Xm0 : Ym1 = Ym0
                End If
            Case MouseButtons.Right '  値を示す点の抽出
                ' Node picking is offered only with hidden surfaces on.
                If KrearTreat > 0 Then                              '隠面処理
                    ' Undoing pan and zoom maps the click back to bitmap pixels; a click at 250
                    ' with Xmove 50 and DrawRatio 2 gives 100.
                    rr = (e.X - Xmove) / DrawRatio : ry = (e.Y - Ymove) / DrawRatio
                    Call MouseCalcS(rr, rxm, ry, rym)   'pictureBox上(rr,ry）に対応するモニター座標上の座標rxm,rymをセット()
                    Call MousePointSearch(kpoint, rxm, rym, Xscreen2, Yscreen2)
                    KmousePoint = kpoint
                    ' The label alone is no new view (描画保存はなし).
                    Kbackward = -1
                    Call ReDrawExe()
                    Kbackward = 0
                End If
        End Select
    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseEnter
        PictureBox1.Select()
    End Sub

    ''' <summary>
    ''' Tracks drags. Shift-left records only the end corner, plain left redraws the rubber-band
    ''' box, and middle repaints the bitmap shifted by the drag without committing the shift.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        ''''''             マウスドラッグによる矩形のマーキング描画  ''''''''''''''''''''
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If KeyShift > 0 Then
                If e.X <> Xmb Or e.Y <> Ymb Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        Xmb = e.X : Ymb = e.Y            ' モニター座標系座標i、j　　ドラッグスタート点　MouseDown
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Else
                ' Events without a position change are ignored, so the reversible box is not
                ' toggled needlessly.
                If e.X <> Xmb Or e.Y <> Ymb Then             '　マウスカーソル座標の変化
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        ' A box already on screen (state 2) is drawn again first, which erases it,
                        ' before the new corner is taken.
                        If KmouseDrag > 1 Then
                            Call DrawFocusRect2()
                            KmouseDrag = 1
                        End If
                        Xmb = e.X : Ymb = e.Y            ' モニター座標系座標i、j　　ドラッグスタート点　MouseDown
                        ' Xmouse(1), Ymouse(1) stays the press point; the corners are ordered
                        ' where the box is used.
                        Xmouse(2) = Xmb : Ymouse(2) = Ymb
                        '     XYフォーカス矩形の描画
                        XYfocus.X = Xmouse(1) : XYfocus.Y = Ymouse(1)
                        XYfocus.Width = Xmouse(2) - Xmouse(1)
                        XYfocus.Height = Ymouse(2) - Ymouse(1)
                        Call DrawFocusRect2()
                        KmouseDrag = 2          '2=Mousedragする
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            End If
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Middle Then
            Dim rdistc As Single
            rdistc = 5
            ' Repainting waits until the cursor is more than 5 px from the press point and from
            ' the last repainted point; for example, 3 px of jitter does nothing.
            If System.Math.Abs(e.X - Xm0) > rdistc Or _
               System.Math.Abs(e.Y - Ym0) > rdistc Then
                If System.Math.Abs(e.X - Xm1) > rdistc Or _
                   System.Math.Abs(e.Y - Ym1) > rdistc Then
                    If e.X > 0 And e.Y > 0 And e.X < PictureBox1.Width And e.Y < PictureBox1.Height Then
                        '全画面に関してPictureBox座標上の座標(e.x,e.y)が作画領域内にあるとき
                        Xm1 = e.X : Ym1 = e.Y
                        Dim g2 As Graphics
                        Dim xs As Integer, ys As Integer, rr As Single, ry As Single
                        ' The preview offset is the committed pan plus the drag so far; Xmove
                        ' itself changes only on release.
                        rr = Xmove + Xm1 - Xm0 : ry = Ymove + Ym1 - Ym0
                        g2 = PictureBox1.CreateGraphics
                        xs = DrawRatio * PicImage.Width : ys = DrawRatio * PicImage.Height
                        g2.Clear(Color.White)
                        g2.DrawImage(PicImage, rr, ry, xs, ys)              'PicImageを作画
                        g2.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

    '     ***************************************************************
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ' Finishes a drag. Shift-left rotates the model, a plain left drag with a box offers to
        ' zoom to the enclosed elements, and middle commits the pan.
        Dim kc As Integer, mk As Integer, mn1 As Integer, mn2 As Integer, g2 As Graphics
        Dim rxt As Single, ryb As Single, rxb As Single, ryt As Single, kmouse As Integer
        Dim kcx As Integer, kcy As Integer
        Dim kdrawBuf() As Integer, rsita As Single, rsum As Single, Trate2(4, 4) As Single

        g2 = PictureBox1.CreateGraphics

        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then          'マウスドラッグ中指定終了
            ''''''''' XYrectが描画されている場合、　消去して再描画　''''''''''''''
            If KeyShift > 0 Then
                KindRot = 1
                InitFlag = 2
                kcx = Xmouse(2) - Xmouse(1) : kcy = Ymouse(2) - Ymouse(1)
                ' Drags of 50 px or less in both directions are ignored.
                If Math.Abs(kcx) > 50 Or Math.Abs(kcy) > 50 Then
                    ' The inner 20%..80% of width and height separates the edge bands from the
                    ' centre; on a 600 px width the bands are below 120 and above 480.
                    rxt = 0.2 * PictureBox1.Width : rxb = 0.8 * PictureBox1.Width
                    ryt = 0.2 * PictureBox1.Height : ryb = 0.8 * PictureBox1.Height
                    ' A horizontal drag inside the top or bottom band turns by the third angle at
                    ' 3 per 50 px; for example, 100 px gives 6.
                    If (Ymouse(1) < ryt And Ymouse(2) < ryt) Or _
                    (Ymouse(1) > ryb And Ymouse(2) > ryb) Then
                        rsita = 3 * kcx / 50
                        Call TmatrixCalD(0, 0, rsita, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)    '実際の移動
                        Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                    ElseIf (Xmouse(1) < rxt And Xmouse(2) < rxt) Or _
                    (Xmouse(1) > rxb And Xmouse(2) > rxb) Then
                        ' A vertical drag inside the left or right band turns by the first angle
                        ' in the same way; for example, -50 px gives -3.
                        Call TmatrixCalD(3 * kcy / 50, 0, 0, TransMat)
                        Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)    '実際の移動
                        Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                    Else
                        ' Otherwise the quadrant holding the drag's midpoint picks kmouse: 1 top
                        ' right, 2 top left, 3 bottom left, 4 bottom right. Comparing the
                        ' coordinate sums with the full size avoids halving them.
                        rsum = Xmouse(1) + Xmouse(2)
                        If (Ymouse(1) + Ymouse(2)) < PictureBox1.Height Then ' top
                            If rsum < PictureBox1.Width Then                'left
                                kmouse = 2
                            Else                                       'right
                                kmouse = 1
                            End If
                        Else                                    'bottom
                            If rsum < PictureBox1.Width Then                'left
                                kmouse = 3
                            Else                                       'right
                                kmouse = 4
                            End If
                        End If
                        Call RotateCalc(kmouse, rsita)
                        If kmouse > 0 Then
                            ' EyeAngle comes from atan(Eyeh / Rlenmodel) scaled by 180 / Pai. The
                            ' rsita turn is set between a first-angle turn of 90 - EyeAngle and
                            ' its reverse, combined by the two TmatMulti calls, before both point
                            ' sets are transformed.
                            EyeAngle = Math.Atan(Eyeh / Rlenmodel) * 180 / Pai
                            Call TmatrixCalE((90 - EyeAngle), 0, 0, TransMat)
                            Call TmatrixCalD(0, 0, rsita, Trate2)
                            Call TmatMulti(TransMat, Trate2)
                            Call TmatrixCalE((EyeAngle - 90), 0, 0, TransMat)
                            Call TmatMulti(Trate2, TransMat)
                            Call ModelTrans(Npoint, Xmodel, Ymodel, Zmodel)    '実際の移動
                            Call ModelTrans(Npoint, Xmodel2, Ymodel2, Zmodel2)
                        End If
                    End If
                    ' KparamChange 2 rebuilds view and perspective but keeps Eyeh, and KindRot 1
                    ' keeps this rotation out of the history.
                    KparamChange = 2
                    Call InitDrawExe()
                    Xmouse(1) = Xmouse(2) : Ymouse(1) = Ymouse(2)
                End If
            ElseIf KmouseDrag > 1 Then
                kc = 0
                KindRot = 0
                DrawFocusRect(g2)
                ' The corners are sorted because the drag may go in any direction.
                rxt = Math.Min(Xmouse(1), Xmouse(2)) : ryt = Math.Min(Ymouse(1), Ymouse(2))
                rxb = Math.Max(Xmouse(1), Xmouse(2)) : ryb = Math.Max(Ymouse(1), Ymouse(2))
                kcx = MsgBox("選択領域を拡大しますか？", MsgBoxStyle.YesNo, "画像の拡大")
                If kcx = vbYes Then
                    ' The corners are mapped from control pixels to bitmap pixels by removing pan
                    ' and zoom before MouseCalc converts them; for example, 220 with Xmove 20 and
                    ' DrawRatio 2 gives 100.
                    Xmouse(1) = (rxt - Xmove) / DrawRatio                  'Xmove, Ymoveは出力位置座標（前定義 初期値0)
                    Ymouse(1) = (ryt - Ymove) / DrawRatio                  'Drawratioは描画基準から拡大された原画像の倍率
                    Xmouse(2) = (rxb - Xmove) / DrawRatio                  'XmoveはPictureBox上の座標にかんするもの（実座標)
                    Ymouse(2) = (ryb - Ymove) / DrawRatio
                    '     3つのビットマップでの座標具合　　--->　PictureBox座標　--->　モニター座標

                    Call MouseCalc()                        'Xmouse,...モニター座標->座標:Xscreen,...
                    mn1 = KE1 : mn2 = KE2
                    ' ElemSearch can change KE1, KE2 and the flags, and KE1 below 1 signals that
                    ' nothing was found, so the old values are kept for restoring.
                    ReDim kdrawBuf(Nelem)
                    For mk = mn1 To mn2
                        kdrawBuf(mk) = KdrawElem(mk)
                    Next
                    Call ElemSearch(KE1, KE2, Xscreen2, Yscreen2)        ' Xscreen2,...モニター座標下座標:要素描画　計算された面内（要素内)
                    ' 描画要素座標指示の判断
                    If KE1 < 1 Then
                        MsgBox("拡大する要素がありません！", MsgBoxStyle.OkOnly, "操作エラー")
                        KE1 = mn1 : KE2 = mn2
                        For mk = mn1 To mn2
                            KdrawElem(mk) = kdrawBuf(mk)
                        Next
                    Else
                        kc = 1
                    End If
                End If
                ' Declining, or finding nothing, only repaints to remove the box. A hit opens a
                ' new history slot and redraws the selected elements with KmouseDrag 1, which
                ' keeps the current orientation and marks the slot as a zoom for Button6.
                If kc = 0 Then
                    Call ReDrawExe()                                                '再描画
                Else
                    Nstore = Nstore + 1
                    KmouseDrag = 1
                    InitFlag = 0
                    KparamChange = 1
                    PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
                    Call InitDrawExe()
                End If
                KmouseDrag = 0                         '一部拡大表示が最後に実行されたら、KparamChangeやINITからの
            End If

        ElseIf e.Button = System.Windows.Forms.MouseButtons.Middle Then    'テンポラリ（マウス放置状態に）
            ' Commits the pan; a release after a drag from 100 to 160 with Xmove 0 leaves Xmove at
            ' 60.
            KindRot = 0
            ''''''''''''''     マウスドラッグ終了、作画座標系の移動  '''''''''''''''''
            Xmove = Xmove + Xm1 - Xm0
            'PictureBox上Xmove : もとのPictureAでのY座標に原画の大きさrset(ratio)を掛けたものとの差
            Ymove = Ymove + Ym1 - Ym0
        End If
        g2.Dispose()
    End Sub

    '    ************************************************************************
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
        ' Zooms the displayed bitmap about the cursor: each notch scales by 1.1 or 0.9, and the
        ' offset is chosen so the bitmap point under the cursor stays put. For example, cursor 300
        ' and Xmove 100 give xx 200, and a zoom in gives a new Xmove of 80. Only the copy is
        ' rescaled; the bitmap is not redrawn.
        Dim xs As Integer, ys As Integer, xx As Integer, yy As Integer, gs As Single
        Dim g2 As Graphics
        If e.Delta <> 0 Then
            xx = e.X - Xmove : yy = e.Y - Ymove
            g2 = PictureBox1.CreateGraphics
            If e.Delta > 0 Then
                gs = 1.1                     'Ratio of WheelUp
            Else
                gs = 0.9                     'Ratio of WheelDown
            End If
            DrawRatio = gs * DrawRatio
            Xmove = e.X - gs * xx
            Ymove = e.Y - gs * yy
            xs = DrawRatio * PicImage.Width : ys = DrawRatio * PicImage.Height
            g2.Clear(Color.White)
            g2.DrawImage(PicImage, Xmove, Ymove, xs, ys)        '　新倍率での作画
            g2.Dispose()
        End If
    End Sub

    '      *****************************************************************************************
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        '         印刷関数の本体
        Dim gr As Graphics = e.Graphics
        ' The page shows the title, the maximum-displacement line, both eye factors and DispRatio,
        ' then the current image stretched to 600 by 450 at (20, 120).
        Dim KPoint As String
        Dim FTitle As Font = New Font("ＭＳ ゴシック", 12)
        Dim FSt As Font = New Font("ＭＳ ゴシック", 10)
        Dim brush As Brush = New SolidBrush(Color.Black)

        gr.DrawString(Title, FTitle, brush, 20, 20)
        gr.DrawString(LabBuf, FSt, brush, 20, 40)
        KPoint = "    視点とモデルの距離倍率＝"
        KPoint = KPoint & Str$(DistFactor)
        gr.DrawString(KPoint, FSt, brush, 20, 60)
        KPoint = "    視点の高さ倍率＝"
        KPoint = KPoint & Str$(HFactor)
        gr.DrawString(KPoint, FSt, brush, 20, 80)
        KPoint = "変位作画の倍率" & Str$(DispRatio)
        gr.DrawString(KPoint, FSt, brush, 20, 100)

        gr.DrawImage(PictureBox1.Image, 20, 120, 600, 450)
    End Sub


    '     *****************************************************************************************
    Private Sub FEM3Pos6_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Every activation redraws into a new history slot. A nonzero KE3DCut(1) asks for full
        ' re-initialisation and is cleared, so it takes effect once; otherwise the current
        ' orientation is kept.
        If KE3DCut(1) = 0 Then
            InitFlag = 2
            ZRotate = 0
        Else
            InitFlag = 0
            ZRotate = 30
            KparamChange = 1
            KE3DCut(1) = 0
        End If
        Nstore = Nstore + 1
        InitDrawExe()
    End Sub

    Private Sub FEM3Pos6_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only Shift sets the flag, while KeyUp clears it for any key.
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then
            KeyShift = 1
        End If
    End Sub

    '     *******************************************************
    Private Sub FEM3Pos6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape removes a clicked node label and redraws at the current zoom and pan.
        If (e.KeyChar = ChrW(Keys.Escape) And KmousePoint > 0) Then
            KmousePoint = 0
            Call ReDrawExe()
        End If
    End Sub

    '    ********************************************************
    Private Sub FEM3Pos6_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        '       キーがupされたとき　　Shiftをfalseにする
        KeyShift = 0
    End Sub

    '    ***********************************************************
    Private Sub FEM3Pos6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The second coordinate arrays are sized 0..Npoint, and every loop over them uses
        ' 1..Npoint.
        ReDim Xmodel2(Npoint) : ReDim Ymodel2(Npoint) : ReDim Zmodel2(Npoint)
        ReDim Xscreen2(Npoint) : ReDim Yscreen2(Npoint)
        ReDim Xview2(Npoint) : ReDim Yview2(Npoint) : ReDim Zview2(Npoint)
        ReDim Xmouse(2) : ReDim Ymouse(2)       '  マウスドラグポイントの配列を定義　座標モニターへの変換後に使用

        If Kscreen = 0 Then         '1=標準;　0=全画面
            Me.DesktopBounds = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
        Else
            Me.SetDesktopBounds(0, 0, 824, 651)
            PictureBox1.Size = New Size(600, 450)
        End If

        Label1.Text = Title

        KrearTreat = 1                           '隠面処理
        ' Zero makes the first draw take the model size from the extents.
        Rlenmax = 0
        ' The factors are shared, so a reopened form keeps the last values used; the defaults
        ' apply only while DistFactor is still 0.
        If DistFactor = 0 Then                   '初期、左上コーナーに入る
            DistFactor = 3 : HFactor = 2                          'パラメータを初期設定する
        End If
        LineWidth = 1
        KPointDisp = 1
        ParamDisp()
        ' History flags take nine slots by Nelem; Nstore starts at 0, and the draws that follow
        ' add slots.
        ReDim KdrawStore(8, Nelem)                               ' draw restoration
        Nstore = 0
        Call DispRateSet(DispRatio, Tdisp)                       '変位倍率
        TextBox4.Text = Str$(DispRatio)                          'KDispRateの変更に連動する
        Call AxisSet(Tdisp)                                      '座標軸設定(MaxMin関係の設定　新力学)
        Kstruct = 1                                              '構造図の作画/消去(全消去の2種があるフラグ)
        Button12.Text = "構造図消去"                             '作業ボタンとフラグの関係,フラグは後に更新
        KmouseDrag = 0                                           ' KmouseDragは初めての作画で0に
        InitFlag = 0                    '初期作画    InitDrawExeにより0以外に
        KparamChange = 1                '初期設定　最初の描画及び変更指示後の判断 21.02.25(共有変数)
        KindRot = 0                                              '作画回転判断（操作変数）
        ZRotate = 30                                            'Z軸ー回転量
        KmousePoint = 0                                         '2009.02.25追加
        Call DrawAreaSet()
        ' The bitmap must match the picture size set above before the first draw.
        PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Call InitDrawExe()
    End Sub

    ''' <summary>
    ''' Switching hidden surfaces on or off needs the face order and view data rebuilt on the next
    ''' draw, not immediately.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        KrearTreat = 0 : KparamChange = 1
    End Sub

    Private Sub RadioButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        KrearTreat = 1 : KparamChange = 1
    End Sub

    '    ***********************************************************
    Private Sub FEM3Pos6_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' Does nothing until the first draw has set InitFlag. The form is held to at least 824 by
        ' 651, the picture box is resized, and the model is redrawn at zoom 1 with its orientation
        ' kept. Nstore is not advanced, so the record overwrites the current slot.
        Dim g As Graphics
        If InitFlag > 0 Then                ' 最初の掲載以降
            If Me.Width < 824 Then Me.Width = 824
            If Me.Height < 651 Then Me.Height = 651
            PictureBox1.Size = New Size(Me.ClientSize.Width - 200, Me.ClientSize.Height - 160)
            InitFlag = 2                                    'resize最初の描画に戻る
            KparamChange = 1
            PicImage = New Bitmap(PictureBox1.Width, PictureBox1.Height)
            PictureBox1.Image = PicImage
            g = Graphics.FromImage(PictureBox1.Image)
            Call DrawAreaSet()
            g.Clear(Color.White)
            Call DrawExecute(g)                         'PicImagにはDEdraw処理を通して描画する
            DrawRatio = 1                               'hscale 及び vscale　PictureBox1 と縮尺
            Xmove = 0 : Ymove = 0
            g.Dispose()
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        ' Opens MouseShift without blocking this form.
        Dim SW As MouseShift
        SW = New MouseShift
        SW.Show()
    End Sub

    ''' <summary>
    ''' Applies a new displacement scale from TextBox4, calls AxisSet again after the change, and
    ''' rebuilds the whole view from the initial orientation with any node label cleared.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        DispRatio = Val(TextBox4.Text)                          '変位倍率　更新
        Call AxisSet(Tdisp)                                  '座標軸設定(MaxMin関係の設定　新力学)
        '作画確認
        KmouseDrag = 0                   'KmouseDragは初めての作画で0に
        InitFlag = 0                    '初期作画    InitDrawExeにより0以外に
        KparamChange = 1                '初期設定　最初の描画及び変更指示後の判断 21.02.25(共有変数)
        KindRot = 0                     '作画回転判断（操作変数）
        ZRotate = 30                     'Z軸ー回転量
        KmousePoint = 0
        Call InitDrawExe()

    End Sub

    ''' <summary>
    ''' Toggles the structure drawing together with its button caption, then rebuilds from the home
    ''' orientation with any node label cleared.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        '「現在の構造作図の状態と、ボタンへの構造図作画消去/作図の表示」の状態をKstructとの関連で更新する。
        '　　Kstructは後に更新する
        If Kstruct = 0 Then                          '現在　構造図なし  <--------->  ボタン　増加
            Kstruct = 1
            Button12.Text = "構造図消去"
        Else
            Kstruct = 0
            Button12.Text = "構造図作画"
        End If

        '作画確認
        KmouseDrag = 0                   'KmouseDragは初めての作画で0に
        InitFlag = 0                    '初期作画    InitDrawExeにより0以外に
        KparamChange = 1                '初期設定　最初の描画及び変更指示後の判断 21.02.25(共有変数)
        KindRot = 0                     '作画回転判断（操作変数）
        ZRotate = 30                     'Z軸ー回転量
        KmousePoint = 0
        Call InitDrawExe()
    End Sub


    ''' <summary>
    ''' Makes the button work as an on/off toggle: the state shown is the opposite of KPointDisp,
    ''' which ParamInp reads back from the button at the next draw.
    ''' </summary>
    Private Sub RadioButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.Click
        If KPointDisp = 0 Then
            RadioButton3.Checked = True                     '節点変位の標示
        Else
            RadioButton3.Checked = False
        End If
    End Sub
End Class
