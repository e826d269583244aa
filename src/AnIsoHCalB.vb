Option Explicit On

''' <summary>
''' 解析計算のバッチ処理: runs the calculation on each data file of the list in turn, with the
''' result file named from the data file (.rep), and reports every file at the end.
''' </summary>
Public Class AnIsoHCalB

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '実行
        Dim i, method As Integer
        Dim Fdatm As String = ""
        Dim Kstrx As String
        Dim ResStr As String = ""

        method = AnIsoHCalc.MethodGet(RadioButton1, RadioButton2, RadioButton3)
        For i = 0 To ListBox1.Items.Count - 1
            Fm = ListBox1.Items(i)
            FileName(Fm, Fdatm)
            Fy = Fdatm & ".rep"
            Label2.Text = "計算中： " & Fm
            Label2.Refresh()
            Kstrx = AnIsoHCalc.CalcDataIn()
            If Kstrx = "" Then
                ' The calculation form does its whole run inside Show and sets Kfinish at the end.
                Kfinish = 0
                AnIsoHCalc.CalcShow(method)
                If Kfinish = 1 Then
                    Kstrx = "→ " & Fy
                Else
                    Kstrx = "計算が終了しませんでした！"
                End If
            End If
            ResStr = ResStr & Fm & "  " & Kstrx & Cr
        Next
        KindBatch = 0
        TmpFileOut()
        MsgBox(ResStr, MsgBoxStyle.OkOnly, "バッチ処理の結果")
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        KindBatch = 0
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '追加
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then ListBox1.Items.AddRange(OpenFileDialog1.FileNames)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '削除
        If ListBox1.SelectedIndex >= 0 Then ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub
End Class
