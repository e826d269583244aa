''' <summary>
''' Sets the cutting plane for the drawing windows. 設定 sets KE3DCut and VE3DCut, KE3DCut(1)
''' last, and hides the elements beyond the plane with PlaneCutElem; the window's Activated handler
''' then redraws. 中止 leaves KE3DCut(1) at 0.
''' </summary>
Public Class E3DPlaneCut

    Private Sub E3DPlaneCut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Select Case KE3DCut(1)
            Case 2
                RadioButton2.Checked = True
            Case 3
                RadioButton3.Checked = True
        End Select
        If KE3DCut(2) <= 0 Then RadioButton5.Checked = True
        TextBox1.Text = Str(VE3DCut(1))
        TextBox2.Text = Str(VE3DCut(2))
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '設定
        If RadioButton4.Checked Then KE3DCut(2) = 1 Else KE3DCut(2) = 0
        VE3DCut(1) = CSng(Val(TextBox1.Text))
        VE3DCut(2) = CSng(Val(TextBox2.Text))
        If RadioButton1.Checked Then
            KE3DCut(1) = 1
        ElseIf RadioButton2.Checked Then
            KE3DCut(1) = 2
        Else
            KE3DCut(1) = 3
        End If
        Call PlaneCutElem()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        KE3DCut(1) = 0
        Me.Close()
    End Sub

End Class
