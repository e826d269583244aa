''' <summary>
''' The help window of 説明 in the drawing windows: how Shift + drag rotates the model.
''' </summary>
Public Class MouseShift

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

End Class
