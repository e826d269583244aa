' A form that shows node or material temperatures in a grid and writes the edited values back into
' shared arrays. The Load handler picks one of four display routines from KDrawDatMod (0 edits one
' item, otherwise bulk) and KindTemp (0 for nodes, otherwise materials). Each display routine
' builds a DataTable, keeps it in Dtx and binds it to DataGrid1. The store routines read Dtx cells
' by fixed row and column position, so each must run against the table built by its matching
' display routine. Button1 stores and closes, Button3 stores one pair of values to every point,
' and Button2 closes without storing.
Option Strict Off
Option Explicit On

Public Class HSt3Draw2
    ''' <summary>
    ''' Dtx holds the table last bound to the grid; store routines read its cells by index, so the
    ''' column order must stay as each display routine builds it.
    ''' </summary>
    Dim Ndata, KDset() As Integer
    Dim Dtx As DataTable = New DataTable

    Private Sub TempDispE()
        'answer 解析要素番号
        Dim Temp2(8) As Integer
        Dim iset, inum, i As Integer
        Dim DTable As DataTable = New DataTable
        Dim NTemp As Integer
        ' Only KindElem 0 gives eight rows; otherwise NTemp stays zero and the loop adds no rows.
        If KindElem = 0 Then NTemp = 8
        Label1.Text = "節点温度の入力"
        DTable.MinimumCapacity = NTemp
        DTable.Columns.Add("節点番号", GetType(String))
        DTable.Columns.Add("初期温度", GetType(String))
        DTable.Columns.Add("負荷温度", GetType(String))

        For iset = 1 To NTemp
            Dim row As DataRow = DTable.NewRow()
            ' KsurfPoint maps row position to node number, so row iset shows node
            ' KsurfPoint(iset); Str gives a leading space for non-negative values.
            inum = KsurfPoint(iset)
            row(0) = Str(inum)
            row(1) = Str(TempInit(inum))
            row(2) = Str(Temp(inum))
            DTable.Rows.Add(row)
        Next
        Dtx = DTable
        DataGrid1.DataSource = Dtx
    End Sub

    Private Sub TempDispS()
        Dim i, inum As Integer
        Dim DTable As DataTable = New DataTable
        Label1.Text = "節点温度の一括設定"
        DTable.MinimumCapacity = 1
        DTable.Columns.Add("初期温度", GetType(String))
        DTable.Columns.Add("負荷温度", GetType(String))
        Dim row As DataRow = DTable.NewRow()
        For i = 1 To Npoint
            ' The single row shows the values of the first point with positive KAppPoint; if there
            ' is none, the row is added with its cells unset.
            If KAppPoint(i) <= 0 Then Continue For
            row(0) = Str(TempInit(i))
            row(1) = Str(Temp(i))
            Exit For
        Next
        DTable.Rows.Add(row)
        Dtx = DTable
        DataGrid1.DataSource = Dtx
    End Sub
    Private Sub TempMDispE()
        Dim inum As Integer
        Dim DTable As DataTable = New DataTable
        Label1.Text = "材料温度の入力"
        DTable.MinimumCapacity = 1
        DTable.Columns.Add("材料番号", GetType(String))
        DTable.Columns.Add("初期温度", GetType(String))
        DTable.Columns.Add("負荷温度", GetType(String))
        Dim row As DataRow = DTable.NewRow()
        ' Here TempInit and Temp are indexed by the material number of element KmouseElem, not by
        ' a node number.
        inum = NumMat(KmouseElem)
        row(0) = Str(inum)
        row(1) = Str(TempInit(inum))
        row(2) = Str(Temp(inum))
        DTable.Rows.Add(row)
        Dtx = DTable
        DataGrid1.DataSource = Dtx
    End Sub
    Private Sub TempMDispS()
        Dim i, j, inum As Integer
        Dim DTable As DataTable = New DataTable
        Label1.Text = "材料温度の一括設定"
        DTable.MinimumCapacity = 1
        DTable.Columns.Add("初期温度", GetType(String))
        DTable.Columns.Add("負荷温度", GetType(String))
        Dim row As DataRow = DTable.NewRow()
        For i = 1 To Nelem
            If KdrawElem(i) <= 0 Then Continue For
            inum = NumMat(i)
            row(0) = Str(TempInit(inum))
            row(1) = Str(Temp(inum))
            Exit For
        Next
        DTable.Rows.Add(row)
        Dtx = DTable
        DataGrid1.DataSource = Dtx
    End Sub
    Private Sub TempMStoreE()
        'answer:材料温度の入力変数への格納
        Dim j, inum As Integer
        inum = NumMat(KmouseElem)
        ' Val reads leading numeric text and gives 0 for text that does not start with a number;
        ' columns 1 and 2 are the initial and load temperatures from TempMDispE.
        TempInit(inum) = Val(Dtx.Rows(0).Item(1))
        Temp(inum) = Val(Dtx.Rows(0).Item(2))
    End Sub

    Private Sub TempMStoreS()
        'answer:材料温度の一括入力変数への一括格納
        Dim Temp2(2) As Single
        Dim i, j, inum As Integer
        ' Columns 0 and 1 of the single bulk row hold the initial and load temperatures; they are
        ' stored as Single.
        Temp2(1) = Val(Dtx.Rows(0).Item(0))
        Temp2(2) = Val(Dtx.Rows(0).Item(1))
        ' Each element with positive KdrawElem writes its material, so several elements sharing
        ' one material write the same values again.
        For i = 1 To Nelem
            If KdrawElem(i) <= 0 Then Continue For
            inum = NumMat(i)
            TempInit(inum) = Temp2(1)
            Temp(inum) = Temp2(2)
        Next i
    End Sub

    Private Sub TempStoreE()
        'answer 解析要素番号
        Dim j, inum, iset, NTemp As Integer
        If KindElem = 0 Then NTemp = 8
        For iset = 1 To NTemp
            ' j turns the 1-based iset into the 0-based row index, matching the row order that
            ' TempDispE built from KsurfPoint.
            j = iset - 1
            inum = KsurfPoint(iset)
            TempInit(inum) = Val(Dtx.Rows(j).Item(1))
            Temp(inum) = Val(Dtx.Rows(j).Item(2))
        Next
    End Sub

    Private Sub TempStoreS()
        Dim i, inum As Integer
        Dim Temp2(2) As Single
        Temp2(1) = Val(Dtx.Rows(0).Item(0))
        Temp2(2) = Val(Dtx.Rows(0).Item(1))
        ' Only points with positive KAppPoint are changed; all others keep their temperatures.
        For i = 1 To Npoint
            If KAppPoint(i) <= 0 Then Continue For
            TempInit(i) = Temp2(1)
            Temp(i) = Temp2(2)
        Next
    End Sub

    Private Sub TempStoreSA()
        'answer:一括入力全節点に対して一括格納
        Dim i As Integer
        Dim Temp2(2) As Single
        Temp2(1) = Val(Dtx.Rows(0).Item(0))
        Temp2(2) = Val(Dtx.Rows(0).Item(1))
        ' Unlike TempStoreS, this writes every point from 1 to Npoint regardless of KAppPoint.
        For i = 1 To Npoint
            TempInit(i) = Temp2(1)
            Temp(i) = Temp2(2)
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        '設定
        If KDrawDatMod = 0 Then
            If KindTemp = 0 Then
                TempStoreE()
            Else
                TempMStoreE()
            End If
        Else
            If KindTemp = 0 Then
                TempStoreS()
            Else
                TempMStoreS()
            End If
            Dim i As Integer
            ' After a bulk store, KdrawElem is restored from KdrawElemOld.
            For i = 1 To Nelem
                KdrawElem(i) = KdrawElemOld(i)
            Next i
        End If
        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        ' KmouseDchange is set to 1 after every store path, before the form closes.
        KmouseDchange = 1
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        '中止
        If KDrawDatMod > 0 And KindTemp > 0 Then
            Dim i As Integer
            For i = 1 To Nelem
                KdrawElem(i) = KdrawElemOld(i)
            Next i
        End If
        Me.Close()
    End Sub
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        ' Button3 stays visible only in bulk node mode, where Dtx has the two-column layout that
        ' TempStoreSA reads.
        TempStoreSA()
        MsgBox("データ変更を終了しました。", MsgBoxStyle.OkOnly, "処理終了")
        KmouseDchange = 1
        Me.Close()
    End Sub

    Private Sub HSt3Draw2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If KDrawDatMod > 0 Then
            Dim kElem1, kElem2, i, j As Integer
            kElem1 = KE1
            kElem2 = KE2
            If KindTemp = 0 Then
                ' PointSearch returns a count in j; zero means no node is selected.
                Call PointSearch(j)
                If j = 0 Then
                    MsgBox("節点が入っていません！", MsgBoxStyle.OkOnly, "操作エラー")
                    Me.Close()
                End If
            Else
                Call ElemSearch(kElem1, kElem2, Xscreen, Yscreen)
                ' A kElem1 below 1 means no element was found, so KdrawElem is restored before
                ' closing.
                If kElem1 < 1 Then
                    For i = 1 To Nelem
                        KdrawElem(i) = KdrawElemOld(i)
                    Next i
                    MsgBox("要素が入っていません！", MsgBoxStyle.OkOnly, "操作エラー")
                    Me.Close()
                End If
            End If
        End If

        If KDrawDatMod = 0 Then
            ' Button3 is hidden and disabled in single-item mode and again in bulk material mode.
            Button3.Visible = False
            Button3.Enabled = False
            If KindTemp = 0 Then
                TempDispE()
            Else
                TempMDispE()
            End If
        Else
            If KindTemp = 0 Then
                TempDispS()
            Else
                Button3.Visible = False
                Button3.Enabled = False
                TempMDispS()
            End If
        End If

        Exit Sub

    End Sub
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        ' Any mouse-up on the grid sets KdataChange to 1, even when no cell was edited.
        KdataChange = 1
    End Sub
End Class
