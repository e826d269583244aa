' Main menu form for the AnIsoHeatSt program. Handlers set shared module-level values (InOut, Fm,
' KindBatch, KindPost, KdataBackup) and then open another form that carries out the chosen task.
' Most handlers first call DataStoreCheck and stop if it returns No. On load, the option file and
' the recent-file list are read, and the six recent-file menu items are built from UFileA(1) to
' UFileA(6). The list is rebuilt when the menu pops up, but only while KnewUFileA is above zero.
Option Strict Off
Option Explicit On

Public Class AnIsoHMenu
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the form's default instance, so it is the main window and closing it ends the
        ' message loop.
        Application.Run(AnIsoHMenu)
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region
    '
    'AnIsoHMenu.vb：AnIsoHeatSt主メニュー画面
    '
    Private Sub UFileAOpen(ByVal i As Integer)
        ' As データファイル読み込み does, unsaved changes are confirmed first.
        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        ' The chosen slot's path is stored in Fm before the data form opens. InOut 0 marks a load,
        ' the same setting MenuFile0_Click uses.
        Fm = UFileA(i)
        InOut = 0
        Dim Dat As New AnIsoHDat6
        Dat.Show()
    End Sub
    ''' <summary>
    ''' Each of the six slots goes through the same test. An empty entry disables its item and
    ''' blanks its text. Any other entry is shown with its slot number, so UFileA(2) = "data.txt"
    ''' shows as "2: data.txt".
    ''' </summary>
    Private Sub UFileAtreat()
        '最近使用したファイルメニューの扱い
        If UFileA(1) <> "" Then
            UseFileA1.Enabled = True
            UseFileA1.Text = "1: " & UFileA(1)
        Else
            UseFileA1.Enabled = False
            UseFileA1.Text = ""
        End If
        If UFileA(2) <> "" Then
            UseFileA2.Enabled = True
            UseFileA2.Text = "2: " & UFileA(2)
        Else
            UseFileA2.Enabled = False
            UseFileA2.Text = ""
        End If
        If UFileA(3) <> "" Then
            UseFileA3.Enabled = True
            UseFileA3.Text = "3: " & UFileA(3)
        Else
            UseFileA3.Enabled = False
            UseFileA3.Text = ""
        End If
        If UFileA(4) <> "" Then
            UseFileA4.Enabled = True
            UseFileA4.Text = "4: " & UFileA(4)
        Else
            UseFileA4.Enabled = False
            UseFileA4.Text = ""
        End If
        If UFileA(5) <> "" Then
            UseFileA5.Enabled = True
            UseFileA5.Text = "5: " & UFileA(5)
        Else
            UseFileA5.Enabled = False
            UseFileA5.Text = ""
        End If
        If UFileA(6) <> "" Then
            UseFileA6.Enabled = True
            UseFileA6.Text = "6: " & UFileA(6)
        Else
            UseFileA6.Enabled = False
            UseFileA6.Text = ""
        End If
        ' Clearing the flag means later popups skip the rebuild until KnewUFileA is raised above
        ' zero again.
        KnewUFileA = 0
    End Sub
    Private Sub MenuFile0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile0.Click
        'データファイル読み込み
        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        ' A No from DataStoreCheck cancels this action; any other value lets it go on.
        If ReturnCode = MsgBoxResult.No Then Exit Sub

        ' InOut 0 here and 1 in MenuFile2_Click is the only thing that separates loading from
        ' saving. Both open the same AnIsoHDat6 form.
        InOut = 0
        Dim Dat As New AnIsoHDat6
        Dat.Show()
    End Sub

    Private Sub MenuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile1.Click
        'データ入力・修正
        Dim Dat1 As New AnIsoHDat1
        Dat1.Show()
    End Sub

    Private Sub MenuFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile2.Click
        'ファイルへ保存
        InOut = 1
        Dim Dat As New AnIsoHDat6
        Dat.Show()
    End Sub

    Private Sub MenuFile4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile4.Click
        '構造の作画
        Dim tstr As String = ""
        ' A missing structure file and a read that throws each show their own message and stop.
        ' Elem3DPrep and the drawing form are reached only after AnIsoFEMFileU returns without an
        ' exception.
        If System.IO.File.Exists(Fstruct) Then
            Dim ErrorCode As Integer = 0
            Try
                Call AnIsoFEMFileU(Fstruct, tstr)
            Catch ex As System.Exception
                ' Any exception becomes the sentinel -1, so the test below needs only a sign
                ' check.
                ErrorCode = -1
            End Try
            If ErrorCode < 0 Then
                MsgBox("AnIsoFEM構造ファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
        Else
            MsgBox("構造ファイルが見つかりません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If

        Call Elem3DPrep()

        Dim No3Draw As New HSt3Draw
        No3Draw.Show()
    End Sub

    Private Sub AnIsoHMenu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '立上時処理
        DirOpen = Application.StartupPath
        ' Cr holds a CR+LF pair, available to other code as a line break.
        Cr = Chr(13) & Chr(10)
        ' The default of 1 is set before OptFileIn, so a value read from the options file replaces
        ' it rather than being overwritten afterwards.
        KdataBackup = 1                       '異方性熱解析バックアップファイル（AnIsoHバックアップファイル名.txt）生成選択KdataBackup=1（生成）,=0(未作成）
        Call OptFileIn()              '異方性熱解析の起動条件（AnIsoHオプション.txt）を読み込む
        ' This only ever sets the check mark; a zero value leaves the item's initial state
        ' unchanged.
        If KdataBackup > 0 Then MenuItem2.Checked = True

        ' The recent-file array must be filled before UFileAtreat runs, because that method builds
        ' the menu items from it.
        Call UseFileAIn()      '異方性熱解析（AnIsoHInFiles.txt）ファイルを読み込み UFileA(6)に格納
        Call UFileAtreat()          '最近使用したファイルメニューの扱い
    End Sub
    Private Sub MenuCal0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal0.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '解析計算の実行
        KindBatch = 0
        Dim Calc As New AnIsoHCalc
        Calc.Show()
    End Sub

    Private Sub MenuContour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuContour.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '後処理（等高線図）の処理
        KindPost = 1
        Dim Post As New AnIsoHPost
        Post.Show()
    End Sub

    Private Sub MenuDisp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDisp.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '後処理（変位図）の処理
        KindPost = 2
        Dim Post As New AnIsoHPost
        Post.Show()
    End Sub

    Private Sub MenuPostM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostM.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '後処理（解析結果の端数処理）の処理
        KindPost = 3
        Dim Post As New AnIsoHPost
        Post.Show()
    End Sub

    Private Sub MenuPostKD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostKD.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '後処理（解析結果の主要値表示）の処理
        KindPost = 4
        Dim Post As New AnIsoHPost
        Post.Show()
    End Sub

    Private Sub MenuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEnd.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        ' End ends the program at once. It runs only when DataStoreCheck does not return No.
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        End
    End Sub

    ''' <summary>
    ''' The six recent-file handlers pass their slot number, 1 to 6, to UFileAOpen. That number
    ''' indexes UFileA directly.
    ''' </summary>
    Private Sub UseFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        '最近使用したデータファイル
        Call UFileAOpen(1)
    End Sub

    Private Sub UseFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        Call UFileAOpen(2)
    End Sub

    Private Sub UseFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        Call UFileAOpen(3)
    End Sub

    Private Sub UseFileA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        Call UFileAOpen(4)
    End Sub

    Private Sub UseFileA5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        Call UFileAOpen(5)
    End Sub

    Private Sub UseFileA6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        Call UFileAOpen(6)
    End Sub

    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        ' Rebuilding only when KnewUFileA is above zero avoids redoing the six items on every
        ' popup.
        If KnewUFileA > 0 Then Call UFileAtreat()          '最近使用したファイルメニューの扱い
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        'オプション　バックアップファイル作成
        If MenuItem2.Checked = True Then
            MenuItem2.Checked = False
            KdataBackup = 0
        Else
            MenuItem2.Checked = True
            KdataBackup = 1
        End If
        ' The new setting is written out straight away, so the next start sees it through
        ' OptFileIn.
        Call OptFileOut()
    End Sub

    Private Sub MenuCalB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCalB.Click

        Dim ReturnCode As Integer
        Call DataStoreCheck(ReturnCode)
        If ReturnCode = MsgBoxResult.No Then Exit Sub
        '解析計算のバッチ処理
        KindBatch = 1
        Dim Calb As New AnIsoHCalB
        Calb.Show()
    End Sub

End Class
