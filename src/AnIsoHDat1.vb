Option Explicit On

''' <summary>
''' データ入力・修正: shows and edits the globals Title, Fstruct and KindTemp, and leads to
''' AnIsoHDat2 for the expansion coefficients and temperatures. It keeps no state of its own: each
''' change goes to the globals at once and sets KdataChange.
''' </summary>
Public Class AnIsoHDat1

    ''' <summary>
    ''' Allocates Alpha(Nmat, 3) and TempInit/Temp (Npoint entries for KindTemp 0, Nmat for 1) when
    ''' they are missing or no longer fit the model; values that still fit are kept.
    ''' </summary>
    Private Sub ArraySet()
        Dim n As Integer

        If Alpha Is Nothing OrElse UBound(Alpha, 1) <> Nmat Then ReDim Alpha(Nmat, 3)
        If KindTemp = 0 Then n = Npoint Else n = Nmat
        If TempInit Is Nothing OrElse UBound(TempInit) <> n Then ReDim TempInit(n), Temp(n)
    End Sub

    Private Sub AnIsoHDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = Title
        TextBox2.Text = Fstruct
        If KindTemp > 0 Then RadioButton2.Checked = True
    End Sub

    Private Sub AnIsoHDat1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Call ArraySet()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        'タイトル
        If TextBox1.Text <> Title Then
            Title = TextBox1.Text
            KdataChange = 1
        End If
    End Sub

    Private Sub RadioButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.Click, RadioButton2.Click
        '温度設定方式（0:節点、1:材料）
        Dim k As Integer

        If RadioButton1.Checked Then k = 0 Else k = 1
        If k <> KindTemp Then
            KindTemp = k
            KdataChange = 1
            Call ArraySet()
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '構造ファイル指定
        Dim tstr As String = ""
        Dim ErrorCode As Integer = 0

        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|構造ファイル(*.csv)|*.csv"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fstruct
        OpenFileDialog1.ShowDialog()
        If KfileOK = 0 Then Exit Sub
        Try
            Call AnIsoFEMFileU(OpenFileDialog1.FileName, tstr)
        Catch ex As System.Exception
            ErrorCode = -1
        End Try
        If ErrorCode < 0 Then
            MsgBox("AnIsoFEM構造ファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        Fstruct = OpenFileDialog1.FileName
        TextBox2.Text = Fstruct
        KdataChange = 1
        Call ArraySet()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '線膨張係数・温度の入力
        Call ArraySet()
        Dim Dat2 As New AnIsoHDat2
        Dat2.Show()
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'データチェック
        Dim num As Integer
        Call DataCheck(1, num)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '終了
        Me.Close()
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
