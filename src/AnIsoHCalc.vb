Option Explicit On

''' <summary>
''' 解析計算の実行: picks the data file Fm, the result file Fy and the method, loads and checks
''' the data, and shows the calculation form, which does the whole run in its Load event.
''' AnIsoHCalB uses CalcDataIn and CalcShow for each file of a batch.
''' </summary>
Public Class AnIsoHCalc
    ''' <summary>
    ''' The reason CalcDataIn gives when DataCheck found errors; DataCheck has shown them already.
    ''' </summary>
    Friend Const CheckError As String = "データにエラーがあります！"

    ''' <summary>
    ''' Loads Fm and its structure file as AnIsoHDat6.DfileIn does and checks the model. Returns ""
    ''' when the run may start, otherwise the reason it may not.
    ''' </summary>
    Friend Shared Function CalcDataIn() As String
        Dim Ffs As String = ""
        Dim num As Integer
        Dim Ie As Integer = 0

        Try
            Call DfileInputU(Fm, 0)
        Catch ex As Exception
            Ie = -1
        End Try
        If Ie < 0 Then Return "入力データファイルを読み込めません！"
        If Not System.IO.File.Exists(Fstruct) Then Return "構造ファイルが見つかりません！"
        Try
            Call AnIsoFEMFileU(Fstruct, Ffs)
        Catch ex As Exception
            Ie = -1
        End Try
        If Ie < 0 Then Return "AnIsoFEM構造ファイルを読み込めません！"
        Try
            Call DfileInputU(Fm, 1)
        Catch ex As Exception
            Ie = -1
        End Try
        If Ie < 0 Then Return "入力データファイルを読み込めません！"

        ' The solvers' FALoadSet reads KdrawElem through AxisCheck.
        Call Elem3DPrep()
        Call DataCheck(0, num)
        If num > 0 Then Return CheckError
        Return ""
    End Function

    ''' <summary>
    ''' Shows the calculation form of the method: 0 標準（前処理なし）, 1 標準（前処理有り）,
    ''' 2 バンドマトリックス法, 3 スカイライン法. The run is over when Show returns.
    ''' </summary>
    Friend Shared Sub CalcShow(ByVal method As Integer)
        Select Case method
            Case 0, 1
                KindSolver = method
                Dim Cal3 As New AnIsoHCal3
                Cal3.Show()
            Case 2
                Dim Cal4 As New AnIsoHCal4
                Cal4.Show()
            Case Else
                Dim Cal5 As New AnIsoHCal5
                Cal5.Show()
        End Select
    End Sub

    ''' <summary>
    ''' The method chosen with the four radio buttons, as CalcShow numbers it.
    ''' </summary>
    Friend Shared Function MethodGet(ByVal r1 As RadioButton, ByVal r2 As RadioButton, ByVal r3 As RadioButton) As Integer
        If r1.Checked Then Return 0
        If r2.Checked Then Return 1
        If r3.Checked Then Return 2
        Return 3
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '実行
        Dim Kstrx As String

        Fm = TextBox1.Text
        Fy = TextBox2.Text
        Kstrx = CalcDataIn()
        If Kstrx <> "" Then
            If Kstrx <> CheckError Then MsgBox(Kstrx, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        ' Post-processing finds Fm and Fy in the work file.
        TmpFileOut()
        CalcShow(MethodGet(RadioButton1, RadioButton2, RadioButton3))
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'サブルーチン |＊＊＊ 入力ファイル名の設定 ＊＊＊|
        Dim Fdatm As String

        Fdatm = ""
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = TextBox1.Text
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            TextBox1.Text = OpenFileDialog1.FileName
            ' データファイル名を設定した時には, 結果ファイル名を入力データファイル名から作る
            FileName(TextBox1.Text, Fdatm)
            TextBox2.Text = Fdatm & ".rep"
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'サブルーチン |＊＊＊ 計算結果ファイル名の設定 ＊＊＊|
        KfileOK = 0
        Dim Str1 As String = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = Str1 & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox2.Text
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then TextBox2.Text = SaveFileDialog1.FileName
    End Sub

    Private Sub AnIsoHCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Filet1 As String = ""

        If Fm = "" Then TmpFileIn()
        TextBox1.Text = Fm
        If Fm <> "" And Fy = "" Then
            FileName(Fm, Filet1) 'ルートファイル名
            Fy = Filet1 + ".rep"
        End If
        TextBox2.Text = Fy
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
