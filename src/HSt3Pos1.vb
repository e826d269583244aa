''' <summary>
''' 等高線図の作画: the structure drawing window in its stress mode, a contour map of one nodal
''' stress chosen in the window, read from the result file Fy into Tfd.
''' </summary>
Public Class HSt3Pos1
    Inherits HSt3Draw

    Public Sub New()
        MyBase.New()
        KindStress = 1
    End Sub

End Class
