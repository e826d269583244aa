' Runs the post-processing step picked by KindPost for a finite element result file: contour or
' displacement views, rounding of results, or a summary of the key values. Button1_Click checks
' that both files open, then reads the input and structure data. For the two view kinds it also
' loads displacements before opening a form. The rounding path scans the result file once to find
' maximum sizes and count reaction rows, then rewrites the file. The summary path shows the
' maximum-value block. KfileOK, set only by the dialogs' FileOk handlers, tells each caller
' whether a dialog was accepted.
Option Explicit On

Imports System.Math
Imports System.IO

Public Class AnIsoHPost
    ''' <summary>
    ''' Number of constraint rows counted by ResDataTreat; ResFileMakeU reads exactly this many
    ''' reaction rows, so the scan must run before the rewrite.
    ''' </summary>
    Dim Nboundb As Integer

    ''' <summary>
    ''' Shows the title and the maximum-value block in a message box, and offers to copy that text
    ''' to the clipboard.
    ''' </summary>
    Private Sub ResDataKeyDisp()
        '解析結果の主要値の表示をする ***

        Dim P As String, Key As String
        Dim ncntr As Integer
        Dim Fres As StreamReader

        Key = ""
        'データファイルを開く
        Fres = New StreamReader(Fy)
        ' 解析の種類・節点数等の読み込み
        P = Fres.ReadLine  ' データ出力の年月日などの読み込み
        ' CalcRes starts from the second line of the file, because the first line is read into P
        ' and dropped.
        Title = Fres.ReadLine
        CalcRes = Title

        ' The file must contain this marker line, and everything before it is skipped. A file
        ' that ends without it is reported.
        Do While Key <> "＜最大値データ＞"
            Key = Fres.ReadLine  '最初の１行を読み込む
            If Key Is Nothing Then Fres.Close() : MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー") : Exit Sub
        Loop
        CalcRes = CalcRes & Cr & Key

        ' The block is taken as the marker plus the next 15 lines, whatever they hold.
        For ncntr = 1 To 15
            Key = Fres.ReadLine  '各行を読み込む
            CalcRes = CalcRes & Cr & Key
        Next
        CalcRes = CalcRes & Cr
        Fres.Close()

        Key = CalcRes & Cr & Cr & "クリップボードにコピーしますか？"
        If MsgBox(Key, MsgBoxStyle.YesNo, "解析結果の主要値表示") = MsgBoxResult.Yes Then
            Clipboard.SetData(DataFormats.Text, CalcRes)
        End If

    End Sub

    ''' <summary>
    ''' Scans the result file for three maxima, passes each one scaled to RoundPrep, then writes a
    ''' rounded copy to a file the user picks.
    ''' </summary>
    Private Sub ResDataTreat()
        '解析結果の端数処理をする ***

        Dim Str1 As String, Str2 As String, Kindst As String
        Dim ix As Integer, Nst As Integer
        Dim kind(3) As Integer, nx(3) As Integer
        Dim hvalue, Buff, RoundX As Single, BuffMax(3) As Single
        Dim Fres As StreamReader

        ' The scale applied to each maximum: a maximum of 2500 gives RoundX = 2500 * 0.000001 =
        ' 0.0025.
        hvalue = 0.000001
        Kindst = ""
        ' Slot 1 collects reaction values, slot 2 the first three maximum-value rows, and slot 3
        ' the other ten; ResFileMakeU uses kind and nx with the same slot numbers.
        BuffMax(1) = 0 ' 拘束境界の最大移動量の初期化
        BuffMax(2) = 0 ' 構成要素の応力値の最大の初期化
        BuffMax(3) = 0 ' 構成要素のひずみ値の最大値の初期化
        '結果ファイルを開く
        Fres = New StreamReader(Fy)
        ' ----------------------------------------------
        ' 拘束境界の最大移動量を求める
        ' ----------------------------------------------
        ' A file that ends before a marker line is reported.
        Do While Kindst <> "＊＊ 拘束境界の節点反力 ＊＊" '結果ファイルの先頭へ
            Kindst = Fres.ReadLine  '最初の１行
            If Kindst Is Nothing Then Fres.Close() : MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー") : Exit Sub
        Loop
        ' Skips the unit line that follows the heading.
        Kindst = Fres.ReadLine  '単位	
        Nboundb = 0
        Do
            Kindst = Fres.ReadLine  '拘束境界１
            Dim Kr = Kindst.Split(","c)
            ' A row whose first field is longer than 10 characters ends the reaction block; only
            ' the rows before it are counted.
            If Len(Kr(0)) > 10 Then Exit Do
            ' Only the first Ndim fields after the node number are compared, by absolute value.
            For ix = 1 To Ndim
                Buff = Math.Abs(CSng(Kr(ix)))
                If Buff > BuffMax(1) Then BuffMax(1) = Buff
            Next ix
            Nboundb += 1 ' 節点反力を出力する拘束節点数
        Loop '  Do 拘束境界１

        Do While Kindst <> "＜最大値データ＞"
            Kindst = Fres.ReadLine  '最初の１行
            If Kindst Is Nothing Then Fres.Close() : MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー") : Exit Sub
        Loop
        Kindst = Fres.ReadLine  '単位
        ' Skips the unit and translation lines, so the next 13 lines are the maximum-value rows.
        Kindst = Fres.ReadLine  'トランスレーション

        ' ----------------------------------------------
        ' 構成要素の応力の最大値を求める
        ' ----------------------------------------------
        For Nst = 1 To 13
            Kindst = Fres.ReadLine
            Dim Kr = Kindst.Split(","c)
            ' Only the second field of each row counts, by absolute value.
            Buff = Math.Abs(CSng(Kr(1)))
            If Nst <= 3 Then
                If Buff > BuffMax(2) Then BuffMax(2) = Buff
            Else
                If Buff > BuffMax(3) Then BuffMax(3) = Buff
            End If
        Next Nst

        Fres.Close() ' *** ファイルを閉じる ***
        ' ----------------------------------------------
        ' 端数処理方法の入力
        ' ----------------------------------------------
        For Nst = 1 To 3
            RoundX = BuffMax(Nst) * hvalue
            RoundPrep(kind(Nst), nx(Nst), RoundX)
        Next Nst
        '　端数処理の実行
        KfileOK = 0
        Str1 = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = Str1 & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        ' The dialog suggests the result file itself, so the user may choose to overwrite the file
        ' being processed.
        SaveFileDialog1.FileName = Fy
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then '端数処理をした計算結果出力の入力が有効の時
            Str2 = SaveFileDialog1.FileName
            ' The rounded copy is first built in a work file under DirOpen, so that fyy is fully
            ' read before the target, which may be the same path, is replaced.
            Str1 = DirOpen & "\ResFileBuf.dat"
            ResFileMakeU(Fy, Str1, kind, nx)
            ' File.Copy without an overwrite flag fails on an existing target, so the old file is
            ' deleted first.
            If File.Exists(Str2) Then File.Delete(Str2)
            File.Copy(Str1, Str2)
            File.Delete(Str1)
            Str1 = "端数処理した解析結果のファイル出力が終了しました。"
            MsgBox(Str1, MsgBoxStyle.OkOnly, "ファイル出力理完了")
        End If

    End Sub

    ''' <summary>
    ''' Copies fyy to fxx line by line, rounding numeric fields with RoundTreat using the slot for
    ''' each section; the line counts it expects come from Npoint, Nmat, Ndim and Nboundb.
    ''' </summary>
    Private Sub ResFileMakeU(ByVal fyy As String, ByVal fxx As String, ByVal kind() As Integer, ByVal nx() As Integer)
        '解析結果の端数処理済み出力ファイルを読み込む ***

        Dim P As String, Buff As Single
        Dim KSTR, Node As Integer, ix As Integer, Nst As Integer
        Dim Kr() As String

        P = ""
        Dim Fres As StreamReader = New StreamReader(fyy)
        Dim Fresx As StreamWriter = New StreamWriter(fxx)
        ' ----------------------------------------------
        ' ４行のタイトルの読み込み
        ' ----------------------------------------------
        Do While P <> "＊＊ 変位の出力 ＊＊" '結果ファイルの先頭へ
            P = Fres.ReadLine  '最初の１行
            Fresx.WriteLine(P)
        Loop
        P = Fres.ReadLine '節点番号から単位n
        Fresx.WriteLine(P)
        ' ----------------------------------------------
        ' 変位の読み込み
        ' ----------------------------------------------
        For Node = 1 To Npoint
            P = Fres.ReadLine  '行を読み込む
            Kr = P.Split(","c)
            ' The node field is rewritten as the loop count, not taken from the row; Str gives
            ' non-negative numbers a leading space.
            P = Str(Node)
            For ix = 1 To Ndim
                Buff = CSng(Kr(ix))
                ' Displacements are rounded with slot 2, the slot whose maximum came from the
                ' first three maximum-value rows.
                RoundTreat(kind(2), nx(2), Buff)
                P = P & ",  " & Str(Buff)
            Next ix
            Fresx.WriteLine(P)
        Next Node
        ' ----------------------------------------------
        ' 応力の読み込み
        ' ----------------------------------------------
        If Nmat = 1 Then '1材料の時 *********************
            ' With one material: three header lines, then Npoint rows of 10 values each, then one
            ' separator line.
            For Nst = 1 To 3
                P = Fres.ReadLine  '単位n(n=1,2,3)   {1.0}"
                Fresx.WriteLine(P)
            Next
            For Node = 1 To Npoint
                P = Fres.ReadLine  '要素、単元集合、計算打ち切り内部y番号、応力の打ち出しの最初の１行を読み込む
                Kr = P.Split(","c)
                P = Str(Node)
                For KSTR = 1 To 10
                    Buff = CSng(Kr(KSTR))
                    RoundTreat(kind(3), nx(3), Buff)
                    P = P & ",  " & Str(Buff)
                Next
                Fresx.WriteLine(P)
            Next Node
            P = Fres.ReadLine  '-----------------------------------
            Fresx.WriteLine(P)
        Else '複数の材料（Nmat > 1)

            For Node = 1 To Nmat

                ' The stress heading appears once, before the first material's block.
                If Node = 1 Then
                    P = Fres.ReadLine
                    Fresx.WriteLine(P) '"＊＊ 応力の出力 ＊＊"
                End If

                For Nst = 1 To 4
                    P = Fres.ReadLine
                    Fresx.WriteLine(P) ' "第* 材の応力"～単位n(n=1,2,3,4sig)のとき  {1.0}
                Next
                Do
                    P = Fres.ReadLine  '要素、単元集合、計算打ち切り内部y番号、応力の打ち出しの最初の１行を読み込む
                    Kr = P.Split(","c)
                    ' As in the reaction scan, a row with a first field longer than 10 characters
                    ' ends the material's rows; that row is not copied, and a dashed line is
                    ' written in its place.
                    If Len(Kr(0)) > 10 Then Exit Do
                    ' Here the first field is kept as read, unlike the single-material case.
                    P = Kr(0)
                    For KSTR = 1 To 10
                        Buff = CSng(Kr(KSTR))
                        RoundTreat(kind(3), nx(3), Buff)
                        P = P & ",  " & Str(Buff)
                    Next
                    Fresx.WriteLine(P)
                Loop

                Fresx.WriteLine("----------------------------------------------")
            Next Node
        End If  ' 応力の読み込み
        '  *************************************
        ' 全節点及び要素分割数の読み込み {ipoint} {nposix} {nposiy} {ndimen}
        For Nst = 1 To 2
            P = Fres.ReadLine
            Fresx.WriteLine(P)
        Next Nst
        ' ----------------------------------------------
        ' 節点反力の読み込み
        ' ----------------------------------------------
        For Node = 1 To Nboundb
            ' Reads Nboundb reaction rows, keeping the node field and rounding Ndim values with
            ' slot 1.
            P = Fres.ReadLine  '節点番号（拘束境界）
            Kr = P.Split(","c)
            P = Kr(0)
            For ix = 1 To Ndim  'trans(1:3)回転回転(4:6)
                Buff = CSng(Kr(ix))
                RoundTreat(kind(1), nx(1), Buff)
                P = P & ",  " & Str(Buff)
            Next ix
            Fresx.WriteLine(P)
        Next Node
        ' Four lines are copied without change before the 13 maximum-value rows.
        For Nst = 1 To 4
            P = Fres.ReadLine '{1.0} データ{44}内部y番号、積分点番号、n、応力の打ち出しの
            Fresx.WriteLine(P)
        Next
        For Nst = 1 To 13
            P = Fres.ReadLine  '１行を読み込む
            Kr = P.Split(","c)
            Buff = CSng(Kr(1))
            ' Rows 1 to 3 use slot 2 and the others use slot 3, matching how ResDataTreat split
            ' the maxima.
            If Nst <= 3 Then
                RoundTreat(kind(2), nx(2), Buff)
            Else
                RoundTreat(kind(3), nx(3), Buff)
            End If
            ' The third field must parse as an integer; it is written back unchanged.
            KSTR = CInt(Kr(2))
            P = Kr(0) & ",  "
            ' Pads the line so that the value starts at column 11 and the integer at column 31;
            ' for example, "Ux,  " is 5 characters, so 5 spaces are added.
            P = P & Space(10 - Len(P)) & Str(Buff) & ",  "
            P = P & Space(30 - Len(P)) & Str(KSTR)
            Fresx.WriteLine(P)
        Next Nst '応力最大値,入力ファイル名等の読み込み
        P = Fres.ReadLine  '終了
        Fresx.WriteLine(P)

        Fres.Close()
        Fresx.Close()

    End Sub

    'サブルーチン |＊＊＊ データ一覧出力処理終了 ＊＊＊|
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Kstrx As String
        Dim Fdatm As String
        Dim ResStr As String
        Dim Icount1 As Integer

        Kstrx = ""
        ResStr = ""

        Fm = TextBox1.Text  '入力ファイルの名称の代入（再設定）
        Fy = TextBox2.Text  '出力ファイルの名称の代入
        '"入力ファイル名のオープン(確認が目的）
        For Icount1 = 1 To 2
            If Icount1 = 1 Then
                Fdatm = Fm
            Else
                Fdatm = Fy
            End If
            Try
                Dim fopen As New System.IO.StreamReader(Fdatm)
                fopen.Close()
            Catch
                If Icount1 = 1 Then
                    Kstrx = "入力"
                Else
                    Kstrx = "結果"
                End If

                KfileOK = 0 'オープンエラー
                Kstrx = Kstrx & "データファイルが開けません！"
                MsgBox(Kstrx, MsgBoxStyle.OkOnly, "オープンエラー")
                Exit Sub
            End Try
        Next Icount1
        Dim IErr As Integer = 0

        Try
            DfileInputU(Fm, 0)
        Catch ex As Exception
            IErr = -1
        End Try
        ' 入力データファイルの読み込み
        If IErr < 0 Then
            Kstrx = "入力データファイルを読み込めません！"
            MsgBox(Kstrx, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If

        IErr = 0
        ' AnIsoFEMの固有なデータを読み込む
        Try
            AnIsoFEMFileU(Fstruct, ResStr)

        Catch ex As Exception
            IErr = -1
        End Try

        If IErr < 0 Then
            Kstrx = "AnIsoFEM構造ファイルを読み込めません！"
            MsgBox(Kstrx, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If

        ' AnIsoFEMのデータは入力ソリューションデータに追加する
        TmpFileOut()
        '作業用ソリューションデータの書き込み

        If KindPost < 3 Then '変位の読み込みまで

            ' ReDim gives upper bounds, so index Npoint is valid and the arrays hold Npoint + 1
            ' entries in their first dimension.
            ReDim Tdisp(Npoint, 3)
            ReDim Tfd(Npoint, Nmat)
            ReDim Xnew(Npoint)
            ReDim Ynew(Npoint)
            ReDim Znew(Npoint)

            Elem3DPrep() '温度計算に必要な要素情報の準備
            Try
                CfileDispU(Fy, Tdisp)
            Catch ex As Exception
                MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End Try

        End If
        ' 解析結果の読み込み

        Select Case KindPost
            Case 1  '等高線図の作成
                Dim C1 As New HSt3Pos1()
                C1.Show()

            Case 2 '変位図の作成
                Dim C2 As New FEM3Pos6()
                C2.Show()

            Case 3  ' 解析結果の端数処理
                ResDataTreat()

            Case 4  '解析結果の主要値表示
                ResDataKeyDisp()

        End Select

        ' The form closes after every branch, including after a view form has been shown.
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '入力データファイルの指定取り消し
        Me.Close()

    End Sub

    ''' <summary>
    ''' Lets the user pick the input file; once it is accepted, the result name becomes the input
    ''' path with ".rep" in place of its extension.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'サブルーチン |＊＊＊ 入力ファイル名の設定 ＊＊＊|

        Dim Fdatm As String

        Fdatm = ""
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            ' データファイル名を設定した時には, 結果ファイル名を入力データファイル名から作る
            If Fm <> "" Then
                FileName(Fm, Fdatm) '入力データファイル名から拡張子を除く
                ' For example, an input of C:\w\beam.dat gives C:\w\beam.rep.
                Fy = Fdatm & ".rep"
                TextBox2.Text = Fy
            End If
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'サブルーチン |＊＊＊ 計算結果ファイル名の設定 ＊＊＊|
        KfileOK = 0

        Dim Str1 As String = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        OpenFileDialog1.Filter = Str1 & "rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        ' The current text is used as the starting name only if it is not empty.
        If TextBox2.Text <> "" Then OpenFileDialog1.FileName = TextBox2.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = OpenFileDialog1.FileName
            TextBox2.Text = Fy
        End If

    End Sub

    ''' <summary>
    ''' Sets the heading for KindPost and fills in both file names.
    ''' </summary>
    Private Sub AnIsoHPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Filet1 As String

        Filet1 = ""

        Select Case KindPost
            Case 1
                Label1.Text = "等高線図の作成"

            Case 2
                Label1.Text = "変位図の作成"

            Case 3
                Label1.Text = "解析結果の端数処理"

            Case 4
                Label1.Text = "解析結果の主要値表示"

        End Select

        ' TmpFileIn is called only when no input name is held yet.
        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        ' データファイル名を設定した時には, 結果ファイル名を入力データファイル名から作る
        If Fm <> "" And Fy = "" Then
            FileName(Fm, Filet1) 'ルートファイル名
            Fy = Filet1 + ".rep"
        End If
        TextBox2.Text = Fy

    End Sub

    ''' <summary>
    ''' Runs only when the user accepts the dialog, so a cancel leaves KfileOK at 0.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
