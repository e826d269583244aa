''' <summary>
''' Drives a staged data-entry page. Stage 0 edits three expansion coefficients per material. Stage
''' 1 edits either initial node temperatures or, when KindTemp is above zero, an initial and a load
''' temperature per material. Stage 2 edits load node temperatures. Each stage is shown by a Disp
''' routine that builds a fresh DataTable from the shared arrays and binds it as Dtx to DataGrid1,
''' and is read back by the matching Store routine, so a Store must run while Dtx still holds that
''' stage's table. Button1 stores the page and advances KStage, opening AnIsoHDat1 once the stages
''' run out; paste and cancel share DataBuf, Inum, Jnum and KStageP, and node temperatures can also
''' be filled in bulk or loaded from a result file.
''' </summary>
Public Class AnIsoHDat2
    ''' <summary>
    ''' Snapshot that PasteTreat takes of the grid just before it pastes, indexed (column, row) with
    ''' column 0 left empty; CancelTreat writes it back. It stays Nothing until the first paste.
    ''' </summary>
    Dim DataBuf As String(,)
    ''' <summary>
    ''' Inum and Jnum are a grid row and column used for the scroll position and the current cell.
    ''' Kchange is this page's edit flag, which makes Button1 store the grid. KStageP records the
    ''' stage in which DataBuf was taken.
    ''' </summary>
    Dim Inum, Jnum, Kchange, KStageP As Integer
    ''' <summary>
    ''' The table currently bound to DataGrid1; every Disp routine replaces it and every Store
    ''' routine reads from it by row and column position.
    ''' </summary>
    Dim Dtx As New DataTable()

    ''' <summary>
    ''' Builds one row per material: column 0 is the material number and columns 1 to 3 hold
    ''' Alpha(i,1..3) as text via Str, which puts a leading space before non-negative numbers. The
    ''' bulk-set and file buttons are hidden because they only act on node temperatures. Unlike the
    ''' other Disp routines, it does not set the scroll position.
    ''' </summary>
    Private Sub AlpDisp()
        Dim i, j As Integer
        Dim Dt As New DataTable()

        Label1.Text = "線膨張係数の入力"
        Label2.Text = ""
        Button3.Visible = False
        Button3.Enabled = False
        Button4.Visible = False
        Button4.Enabled = False

        Dt.MinimumCapacity = Nmat
        Dt.Columns.Add("材料番号", GetType(String))
        Dt.Columns.Add("αx", GetType(String))
        Dt.Columns.Add("αy", GetType(String))
        Dt.Columns.Add("αz", GetType(String))
        For i = 1 To Nmat
            Dim Dr As DataRow = Dt.NewRow()
            Dr(0) = Str(i)
            For j = 1 To 3
                Dr(j) = Str(Alpha(i, j))
            Next j
            Dt.Rows.Add(Dr)
        Next i
        Dtx = Dt
        DataGrid1.DataSource = Dtx
    End Sub

    ''' <summary>
    ''' Reads Dtx back into Alpha: grid row i-1 holds material i, and Val turns each cell into a
    ''' number, so a blank or non-numeric cell becomes 0.
    ''' </summary>
    Private Sub AlpStore()
        Dim i, j, k As Integer

        For i = 1 To Nmat
            j = i - 1
            For k = 1 To 3
                Alpha(i, k) = Val(Dtx.Rows(j).Item(k))
            Next k
        Next i
    End Sub

    ''' <summary>
    ''' Undoes the last paste by writing DataBuf back. The stage check stops a snapshot taken on one
    ''' page from being written into another page's layout. Node-temperature pages are restored
    ''' through TempInit or Temp followed by a redisplay, because their tables are rebuilt; other
    ''' pages are restored cell by cell in the grid. The current cell returns to where the paste
    ''' started.
    ''' </summary>
    Private Sub CancelTreat()
        Dim i, j As Integer
        Dim nx As Integer = 0
        Dim mx As Integer = 0

        ' Before the first paste there is nothing to restore.
        If DataBuf Is Nothing Then Exit Sub
        If KStage <> KStageP Then
            MsgBox("貼り付けたデータ種類が異なります！", , "操作エラー")
            Exit Sub
        End If
        ' nx and mx are the last row and last data column to restore, matching the sizes
        ' PasteTreat used for the same stage.
        Select Case KStage
            Case 0
                nx = Nmat - 1
                mx = 3
            Case 1
                If KindTemp > 0 Then
                    nx = Nmat - 1
                    mx = 2
                End If
        End Select

        ' On node pages only column 1 was saved, and DataBuf(1, i-1) belongs to node i.
        If KStage = 1 And KindTemp = 0 Then
            For i = 1 To Npoint
                TempInit(i) = Val(DataBuf(1, i - 1))
            Next i
            TempIDisp()
        ElseIf KStage = 2 Then
            For i = 1 To Npoint
                Temp(i) = Val(DataBuf(1, i - 1))
            Next i
            TempDisp()
        Else
            For i = 0 To nx
                For j = 1 To mx
                    DataGrid1.Item(j, i).Value = DataBuf(j, i)
                Next j
            Next i
        End If
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    ''' <summary>
    ''' Pastes clipboard text starting at the current cell, with rows split on line breaks and
    ''' columns on tabs or commas. It first stores the grid into the shared arrays, then snapshots
    ''' the grid into DataBuf for CancelTreat, and only then writes the pasted values. Lines that
    ''' would fall past the last grid row are dropped, and so are values that would land in column 0
    ''' or beyond the last data column.
    ''' </summary>
    Private Sub PasteTreat()
        Dim spill(), spilln() As String
        Dim nx, mx, i, j, k, mcnt, m, ix, jx As Integer

        nx = 0 : mx = 0
        Dim deli1() As Char = {ChrW(13)}
        Dim deli2() As Char = {ChrW(9), ChrW(44)}

        If Not Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If
        ' CR LF, CR alone and LF alone each end a row. A copied grid ends with a newline, which
        ' leaves one empty last item that is dropped below.
        spill = Clipboard.GetText().Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(deli1)

        mcnt = spill.Length
        If spill(mcnt - 1) = "" Then
            mcnt = mcnt - 1
        End If
        ix = DataGrid1.CurrentCell.ColumnIndex
        jx = DataGrid1.CurrentCell.RowIndex

        ' The start cell is kept because the redisplay on node pages rebuilds the table and loses
        ' the current cell.
        Inum = jx : Jnum = ix
        KStageP = KStage

        ' Storing first makes the arrays match the screen before a node page is rebuilt from them;
        ' nx is the last row index and mx the last data column for this page's layout.
        Select Case KStage
            Case 0
                AlpStore()
                nx = Nmat - 1
                mx = 3
            Case 1
                If KindTemp = 0 Then
                    TempIStore()
                    nx = Npoint - 1
                    mx = 1
                Else
                    TempMStore()
                    nx = Nmat - 1
                    mx = 2
                End If
            Case 2
                TempStore()
                nx = Npoint - 1
                mx = 1
        End Select

        ' The first index is the column and the second the row; column 0 is never filled.
        ReDim DataBuf(mx, nx)

        For i = 0 To nx
            For j = 1 To mx
                DataBuf(j, i) = DataGrid1.Item(j, i).Value
            Next j
        Next i

        ' Example: on the initial node temperature page (mx = 1), with the current cell at column
        ' 1, row 4, pasting three lines fills TempInit(5), TempInit(6) and TempInit(7). A second
        ' value on a line would land in column 2 and is skipped. m is k + 1 because node numbers
        ' start at 1 while grid rows start at 0.
        If KStage = 1 And KindTemp = 0 Then
            For i = 0 To mcnt - 1
                k = jx + i
                If k > nx Then
                    Exit For
                End If
                m = k + 1
                spilln = spill(i).Split(deli2)
                For j = 0 To spilln.Length - 1
                    k = ix + j
                    If k <= mx And k > 0 Then
                        TempInit(m) = Val(spilln(j))
                    End If
                Next j
            Next i
            TempIDisp()
        ElseIf KStage = 2 Then
            For i = 0 To mcnt - 1
                k = jx + i
                If k > nx Then
                    Exit For
                End If
                m = k + 1
                spilln = spill(i).Split(deli2)
                For j = 0 To spilln.Length - 1
                    k = ix + j
                    If k <= mx And k > 0 Then
                        Temp(m) = Val(spilln(j))
                    End If
                Next j
            Next i

            TempDisp()

        Else
            ' Example: stage 0 with Nmat = 5, the current cell at column 3, row 3, and clipboard
            ' lines "1,2" and "3,4". Row 3 column 3 gets 1 and row 4 column 3 gets 3. The values 2
            ' and 4 would land in column 4, past mx = 3, and are dropped. A third line would reach
            ' row 5 > nx = 4 and ends the loop. Values stay as text until a Store routine converts
            ' them.
            For i = 0 To mcnt - 1
                k = jx + i
                If k > nx Then
                    Exit For
                End If
                spilln = spill(i).Split(deli2)
                For j = 0 To spilln.Length - 1
                    k = ix + j
                    If k <= mx And k > 0 Then
                        DataGrid1.Item(k, jx + i).Value = spilln(j)
                    End If
                Next j
            Next i
        End If
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    ''' <summary>
    ''' Shows one row per node with its load temperature from Temp and enables the bulk-set and file
    ''' buttons. The old table's columns are cleared before Dtx is replaced. The view scrolls to
    ''' Inum/Jnum so a redisplay after a paste, cancel or load stays near the edited cells.
    ''' </summary>
    Private Sub TempDisp()
        Dim i As Integer
        Dim Dt As New DataTable()

        Label1.Text = "負荷節点温度の入力"
        Label2.Text = "注）熱歪みのある状態"
        Button3.Visible = True
        Button3.Enabled = True
        Button4.Visible = True
        Button4.Enabled = True

        Dt.MinimumCapacity = Npoint
        Dt.Columns.Add("節点番号", GetType(String))
        Dt.Columns.Add("負荷温度", GetType(String))
        For i = 1 To Npoint
            Dim Dr As DataRow = Dt.NewRow()
            Dr(0) = Str(i)
            Dr(1) = Str(Temp(i))
            Dt.Rows.Add(Dr)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Same layout as TempDisp, but for the initial node temperatures in TempInit, which TempIStore
    ''' reads back.
    ''' </summary>
    Private Sub TempIDisp()
        Dim i As Integer
        Dim Dt As New DataTable()

        Label1.Text = "初期節点温度の入力"
        Label2.Text = "注）歪みなしの状態"
        Button3.Visible = True
        Button3.Enabled = True
        Button4.Visible = True
        Button4.Enabled = True

        Dt.MinimumCapacity = Npoint
        Dt.Columns.Add("節点番号", GetType(String))
        Dt.Columns.Add("初期温度", GetType(String))
        For i = 1 To Npoint
            Dim Dr As DataRow = Dt.NewRow()
            Dr(0) = Str(i)
            Dr(1) = Str(TempInit(i))
            Dt.Rows.Add(Dr)
        Next i
        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads column 1 of each row back into TempInit; row i-1 is node i.
    ''' </summary>
    Private Sub TempIStore()
        Dim i As Integer

        For i = 1 To Npoint
            TempInit(i) = Val(Dtx.Rows(i - 1).Item(1))
        Next i
    End Sub

    ''' <summary>
    ''' Per-material page used in stage 1 when KindTemp is above zero. Here TempInit and Temp are
    ''' indexed by material number, with column 1 the initial temperature and column 2 the load
    ''' temperature. The node-only buttons are hidden.
    ''' </summary>
    Private Sub TempMDisp()
        Dim i As Integer
        Dim Dt As New DataTable()

        Label1.Text = "材料温度の入力"
        Label2.Text = "注）初期温度では熱歪みなし"
        Button3.Visible = False
        Button3.Enabled = False
        Button4.Visible = False
        Button4.Enabled = False

        Dt.MinimumCapacity = Nmat
        Dt.Columns.Add("材料番号", GetType(String))
        Dt.Columns.Add("初期温度", GetType(String))
        Dt.Columns.Add("負荷温度", GetType(String))
        For i = 1 To Nmat
            Dim Dr As DataRow = Dt.NewRow()
            Dr(0) = Str(i)
            Dr(1) = Str(TempInit(i))
            Dr(2) = Str(Temp(i))
            Dt.Rows.Add(Dr)
        Next i

        Dtx.Columns.Clear()
        Dtx = Dt
        DataGrid1.DataSource = Dtx
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum
    End Sub

    ''' <summary>
    ''' Reads both temperature columns of each material row back into TempInit and Temp.
    ''' </summary>
    Private Sub TempMStore()
        Dim i As Integer

        For i = 1 To Nmat
            TempInit(i) = Val(Dtx.Rows(i - 1).Item(1))
            Temp(i) = Val(Dtx.Rows(i - 1).Item(2))
        Next i
    End Sub

    ''' <summary>
    ''' Reads column 1 back into Temp, with node i taken from row i-1.
    ''' </summary>
    Private Sub TempStore()
        Dim i As Integer

        For i = 1 To Npoint
            Temp(i) = Val(Dtx.Rows(i - 1).Item(1))
        Next i
    End Sub

    ''' <summary>
    ''' Reads one block of node temperatures from a result file into TempInit (stage 1) or Temp
    ''' (stage 2). After three skipped lines, the second field of the fourth line selects the
    ''' layout. A value of 0 means a single block, taken after the first temperature header.
    ''' Otherwise, ntimeb &gt; 0 selects a block by count, and ntimeb = 0 selects it by cycle and
    ''' step. After the header come Npoint lines, and only field 1 of each is used, in file order.
    ''' </summary>
    Private Sub TfileInputU(ByVal fxx As String, ByVal ntimeb As Integer, ByVal itime As Integer, ByVal icycle As Integer, ByVal istep As Integer)
        Dim ss As String
        Dim spill() As String
        Dim i, icl, ist, kcnt As Integer
        Dim st As New System.IO.StreamReader(fxx)
        For i = 1 To 3
            ss = st.ReadLine
        Next i
        ss = st.ReadLine
        spill = ss.Split(","c)
        ' Every search below stops at the end of the file (ss Nothing) when the block asked for
        ' is not in it.
        If CInt(spill(1)) = 0 Then
            Do
                ss = st.ReadLine
            Loop Until ss = "＜節点番号、温度＞" Or ss Is Nothing
        Else
            ' kcnt counts the temperature headers already passed, starting at 0, so itime picks a
            ' zero-based block: with itime = 2, the first two headers are skipped and reading
            ' starts after the third.
            If ntimeb > 0 Then
                kcnt = 0
                Do
                    ss = st.ReadLine
                    If ss Is Nothing Then Exit Do
                    If ss = "＜節点番号、温度＞" Then
                        If kcnt = itime Then
                            Exit Do
                        Else
                            kcnt = kcnt + 1
                        End If
                    End If
                Loop
            Else
                ' Cycle 0 takes the first block. Otherwise the search looks for a record line
                ' whose fields 1 and 2 equal icycle and istep.
                If icycle = 0 Then
                    Do
                        ss = st.ReadLine
                    Loop Until ss = "＜節点番号、温度＞" Or ss Is Nothing
                Else
                    Do
                        ss = st.ReadLine
                        If ss Is Nothing Then Exit Do
                        spill = ss.Split(","c)
                        If spill(0) = "＜サイクル番号、ステップ番号、時間＞" Then
                            icl = spill(1)
                            ist = spill(2)
                            If icl = icycle And ist = istep Then
                                Exit Do
                            End If
                        End If
                    Loop
                    ' Skips the one line that follows the matching record, so node lines start
                    ' with the next read.
                    ss = st.ReadLine
                End If
            End If
        End If
        If ss Is Nothing Then
            st.Close()
            MsgBox("指定の温度データはファイルにありません！", , "データエラー")
            Exit Sub
        End If

        ' Any other stage reads no values, but the file is still closed below.
        Select Case KStage
            Case 1
                For i = 1 To Npoint
                    ss = st.ReadLine
                    spill = ss.Split(","c)
                    TempInit(i) = spill(1)
                Next i
            Case 2
                For i = 1 To Npoint
                    ss = st.ReadLine
                    spill = ss.Split(","c)
                    Temp(i) = spill(1)
                Next i
        End Select
        st.Close()
    End Sub

    ''' <summary>
    ''' Reads only the header of a result file and reports its layout through the ByRef arguments.
    ''' mstatb comes from the fourth line. Then either ntimeb comes from field 3 of a line whose
    ''' first field is the marker checked here, or ncycleb and idcycleb come from fields 1 and 3 and
    ''' nstepb from field 1 of the following line. ntimeb is reset to 0 first, so a nonzero value
    ''' means the count layout; the cycle values are left untouched when they are not read.
    ''' </summary>
    Private Sub TfileSpecU(ByVal fxx As String, ByRef mstatb As Integer, ByRef ntimeb As Integer, ByRef ncycleb As Integer, ByRef idcycleb As Integer, ByRef nstepb As Integer)
        Dim spill() As String
        Dim i As Integer
        Dim st As New System.IO.StreamReader(fxx)
        For i = 1 To 3
            st.ReadLine()
        Next i
        spill = st.ReadLine.Split(","c)
        mstatb = spill(1)
        ntimeb = 0
        If mstatb > 0 Then
            spill = st.ReadLine.Split(","c)
            If spill(0) = "計算打切り時間" Then
                ntimeb = spill(3)
            Else
                ncycleb = spill(1)
                idcycleb = spill(3)
                spill = st.ReadLine.Split(","c)
                nstepb = spill(1)
            End If
        End If
        st.Close()
    End Sub

    ''' <summary>
    ''' Moves to the next page, storing grid edits only when Kchange shows the page was touched.
    ''' Stages run 0 to 1 to 2 to 3, except that with per-material temperatures (KindTemp &gt; 0)
    ''' stage 1 jumps to 3, because the load temperature was already entered on the material page.
    ''' Reaching stage 3 opens AnIsoHDat1 and closes this form. Inum, Jnum and Kchange are reset so
    ''' the next page starts at the top and counts as unchanged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Kchange > 0 Then
            Select Case KStage
                Case 0
                    AlpStore()
                Case 1
                    If KindTemp = 0 Then
                        TempIStore()
                    Else
                        TempMStore()
                    End If
                Case 2
                    TempStore()
                Case Else
            End Select
        End If
        If KindTemp > 0 And KStage = 1 Then
            KStage = 3
        Else
            KStage = KStage + 1
        End If
        Inum = 0 : Jnum = 0 : Kchange = 0
        Select Case KStage
            Case 1
                If KindTemp = 0 Then
                    TempIDisp()
                Else
                    TempMDisp()
                End If
            Case 2
                TempDisp()
            Case Else
                Dim AnIsoHDat1 As New AnIsoHDat1()
                AnIsoHDat1.Show()
                Close()
        End Select
    End Sub

    ''' <summary>
    ''' Returns to AnIsoHDat1 without calling any Store routine, so grid edits not yet stored are
    ''' not written to the shared arrays.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim AnIsoHDat1 As New AnIsoHDat1()
        AnIsoHDat1.Show()
        Close()
    End Sub

    ''' <summary>
    ''' Sets every node on the current page to one entered value; an empty entry cancels, and Val
    ''' turns non-numeric text into 0. The page is rebuilt from the array, and both change flags are
    ''' set so Button1 stores it.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim msg1, msg2, msgtx As String
        Dim i As Integer
        Dim temp1 As Single

        msg1 = "一括設定の節点温度を入力してください。"
        msg2 = "節点温度入力"

        Try
            msgtx = InputBox(msg1, msg2, , , )
            If msgtx = "" Then Exit Sub
            temp1 = Val(msgtx)
        Catch
            Exit Sub
        End Try

        Inum = 0 : Jnum = 0

        Select Case KStage
            Case 1
                For i = 1 To Npoint
                    TempInit(i) = temp1
                Next i
                TempIDisp()
            Case 2
                For i = 1 To Npoint
                    Temp(i) = temp1
                Next i
                TempDisp()
        End Select
        KdataChange = 1 : Kchange = 1
    End Sub

    ''' <summary>
    ''' Loads node temperatures from a result file. KfileOK is cleared before the dialog and set
    ''' only by the FileOk handler, so a cancelled dialog leaves it at 0. The file is opened once to
    ''' confirm it can be read, and a failure closes this form. TfileSpecU supplies the layout, the
    ''' user then picks a time mesh or a cycle and step, TfileInputU reads the block, and the page
    ''' is redisplayed.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim ic, jc, icl, ist, mstat, ncycle, idcycle, nstep, ier As Integer
        Dim msg1, msgx, fname As String
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            fname = OpenFileDialog1.FileName
            Try
                Dim sr1 As New System.IO.StreamReader(fname)
                sr1.Close()
            Catch
                KfileOK = 0
                MsgBox("指定されたデータファイルが開けません！", , "オープンエラー")
                Close()
                Exit Sub
            End Try
            ' jc receives ntimeb; a positive value means blocks are chosen by count.
            TfileSpecU(fname, mstat, jc, ncycle, idcycle, nstep)
            If mstat = 0 Then
                ic = 0
            Else
                If jc > 0 Then
                    msg1 = "AnIsoTherm解析の時間メッシュ数は" + Str(jc) + "です。"
                    msg1 = msg1 + vbCrLf
                    msg1 = msg1 + "使用する時間メッシュ番号を指定してください。"
                    ic = jc
                    Do
                        ier = 0
                        Try
                            msgx = InputBox(msg1, "メッシュ指定", ic, , )
                            If msgx = "" Then Exit Sub
                            ic = Val(msgx)
                        Catch
                            Exit Do
                        End Try
                        ' Only the upper bound is checked, and the value offered by default is jc.
                        If ic > jc Then
                            msg1 = "指定の計算メッシュ番号がオーバーです！"
                            MsgBox(msg1, , "入力エラー")
                            ier = 1
                        End If
                    Loop Until ier = 0
                Else
                    msg1 = "AnIsoTherm解析のサイクル数、出力サイクル間隔は"
                    msg1 = msg1 + vbCrLf
                    msg1 = msg1 + Str(ncycle) + "、" + Str(idcycle) + "です。"
                    msg1 = msg1 + vbCrLf
                    msg1 = msg1 + "使用するサイクル番号を指定してください。"
                    icl = ncycle
                    Do
                        ier = 0
                        Try
                            msgx = InputBox(msg1, "サイクル指定", icl, , )
                            If msgx = "" Then Exit Sub
                            icl = Val(msgx)
                        Catch
                            Exit Do
                        End Try
                        ' The last cycle, ncycle, is always accepted; an earlier cycle is accepted
                        ' only if it is a multiple of idcycle. Example: with ncycle = 10 and
                        ' idcycle = 3, 6 is accepted, 7 is rejected because 7 Mod 3 = 1, and 10 is
                        ' accepted.
                        If icl > ncycle Then
                            msg1 = "指定のサイクル番号がオーバーです！"
                            MsgBox(msg1, , "入力エラー")
                            ier = 1
                        ElseIf icl < ncycle Then
                            If icl Mod idcycle > 0 Then
                                msg1 = "指定のサイクル番号は出力されていません！"
                                MsgBox(msg1, , "入力エラー")
                                ier = 1
                            End If
                        End If
                    Loop Until ier = 0
                    msg1 = "次に境界条件のステップ数は" + Str(nstep) + "です。"
                    msg1 = msg1 + vbCrLf
                    msg1 = msg1 + "使用するステップ番号を指定してください。"
                    ist = nstep
                    Do
                        ier = 0
                        Try
                            msgx = InputBox(msg1, "ステップ指定", ist, , )
                            If msgx = "" Then Exit Sub
                            ist = Val(msgx)
                        Catch
                            Exit Do
                        End Try
                        If ist > nstep Then
                            msg1 = "指定のステップ番号がオーバーです！"
                            MsgBox(msg1, , "入力エラー")
                            ier = 1
                        End If
                    Loop Until ier = 0
                End If
            End If
            ' jc is passed as ntimeb so TfileInputU takes the same branch that TfileSpecU
            ' reported.
            TfileInputU(fname, jc, ic, icl, ist)
            KdataChange = 1 : Kchange = 1
            Inum = 0 : Jnum = 0
            Select Case KStage
                Case 1
                    TempIDisp()
                Case 2
                    TempDisp()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Every time the form opens, it starts at stage 0 with the coefficient page.
    ''' </summary>
    Private Sub AnIsoHDat2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KStage = 0
        AlpDisp()
    End Sub

    ''' <summary>
    ''' Ctrl+V pastes, and any key press, paste or not, marks the page as changed.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            If e.KeyCode = Keys.V Then
                PasteTreat()
            End If
        End If
        KdataChange = 1 : Kchange = 1
    End Sub

    ''' <summary>
    ''' A mouse release is also treated as a possible edit.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1 : Kchange = 1
    End Sub

    ''' <summary>
    ''' Copies the selected cells in the grid's clipboard format, which includes a tab-separated
    ''' text form that PasteTreat can read back.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        PasteTreat()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        CancelTreat()
    End Sub

    ''' <summary>
    ''' Tells Button4 that the user confirmed a file in the dialog.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
