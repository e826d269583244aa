' Lets the user choose an ANISOH data file to read or write, depending on InOut, and then records
' the chosen path. Load shows an open or save dialog, and the FileOk handlers set KfileOK, which
' Load checks before doing anything. Reading goes through DfileIn, which reads the data file once,
' loads the structure file named by Fstruct, and then reads the data file again. After success,
' the path joins the recent-file list and TmpFileOut is called; the form closes itself on every
' path.
Option Strict Off
Option Explicit On

Public Class AnIsoHDat6
    Inherits System.Windows.Forms.Form

    '****************************************************
    '*  ANISOHデータファイルのデータをアクセスする関数  *
    '****************************************************

    Private Sub DfileIn()

        '*** ANISOHデータファイル入力 ***

        Dim Ffm, Ffs As String
        Ffm = ""
        Ffs = "" 'Ver0.09.23 追加
        'バックアップ
        If KdataBackup > 0 Then
            Call FileName(Fm, Ffm)
            Ffm = Ffm & ".bak"
            If System.IO.File.Exists(Ffm) Then
                System.IO.File.Delete(Ffm)
            End If
            System.IO.File.Copy(Fm, Ffm)
        End If
        Dim Id As Integer
        Dim Ie As Integer

        Ie = 0
        Try
            ' Pass 0 reads the data file before the structure file is loaded; a failure here or
            ' later clears KfileOK so Load records nothing.
            Call DfileInputU(Fm, 0)
            KdataChange = 0
        Catch excepG As Exception
            Ie = -1
        End Try
        If Ie < 0 Then
            KfileOK = 0
            MsgBox("入力データファイルを読み込めません！", , "ファイルエラー")
            Me.Close()
            Exit Sub
        End If
        If System.IO.File.Exists(Fstruct) Then 'Ver0.07.34 変更
            Ie = 0
            Try
                Call AnIsoFEMFileU(Fstruct, Ffs) 'Ver0.09.23 変更
            Catch excepA As Exception
                Ie = -1
            End Try
            If Ie < 0 Then
                KfileOK = 0
                MsgBox("AnIsoFEM構造ファイルを読み込めません！", , "ファイルエラー")
                Me.Close()
                Exit Sub
            End If
            Ie = 0
            Try
                ' Pass 1 rereads the same data file once AnIsoFEMFileU has loaded the structure.
                Call DfileInputU(Fm, 1)
            Catch excepV As Exception
                Ie = -1
                FileClose(Id)
            End Try
            If Ie < 0 Then
                KfileOK = 0
                MsgBox("入力データファイルを読み込めません！", , "ファイルエラー")
                Me.Close()
                Exit Sub
            End If
        Else
            ' This branch does not close the form; the cleared KfileOK makes Load close it
            ' instead.
            KfileOK = 0
            MsgBox("構造ファイルが見つかりません！", , "データエラー")
        End If

    End Sub


    ''' <summary>
    ''' Runs only when the user confirms the dialog, so KfileOK stays 0 on cancel.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub AnIsoHDat6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Ffm As String
        Ffm = ""
        ' For output, the default name is the name FileName derives from Fstruct plus "H.dat"; for
        ' input with no current file, TmpFileIn is called to set Fm.
        If InOut > 0 Then
            Call FileName(Fstruct, Ffm)
            Fm = Ffm & "H.dat"
        ElseIf Fm = "" Then
            Call TmpFileIn()
        End If

        KfileOK = 0

        If InOut = 0 Then
            OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            OpenFileDialog1.FilterIndex = 2
            OpenFileDialog1.FileName = Fm
            OpenFileDialog1.ShowDialog()
            If KfileOK > 0 Then
                Fm = OpenFileDialog1.FileName
                Try
                    ' Opening and closing a reader only tests that the file can be read; on
                    ' failure KfileOK is cleared, so nothing below runs.
                    Dim SR As New System.IO.StreamReader(Fm)
                    SR.Close()
                Catch excepA As Exception
                    KfileOK = 0
                    MsgBox("指定されたデータファイルが開けません！", , "オープンエラー")
                    Me.Close()
                End Try
            End If
        Else
            SaveFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
            SaveFileDialog1.FilterIndex = 2
            SaveFileDialog1.FileName = Fm
            SaveFileDialog1.CreatePrompt = True
            SaveFileDialog1.OverwritePrompt = True
            SaveFileDialog1.ShowDialog()
            If KfileOK > 0 Then
                Fm = SaveFileDialog1.FileName
            End If
        End If
        If KfileOK > 0 Then
            If InOut = 0 Then

                ''*** ANISOHデータファイル入力 ***
                Call DfileIn()
                ' DfileIn clears KfileOK when the data could not be loaded; such a file goes
                ' neither into the recent list nor into the work file.
                If KfileOK = 0 Then Me.Close() : Exit Sub
            Else

                ''*** ANISOHデータファイル出力 ***

                Call DfileOutU(Fm)
                KdataChange = 0
            End If
            ' The path is added to the recent list only when it is not already at position 1, and
            ' KnewUFileA marks that the list changed.
            If Fm <> UFileA(1) Then
                UFileA(0) = Fm
                Call UFileAddA()
                KnewUFileA = 1
            End If

            ' Fy is cleared before TmpFileOut runs.
            Fy = ""
            Call TmpFileOut()
        End If
        Me.Close()

    End Sub

End Class
