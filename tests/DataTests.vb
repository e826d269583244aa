Public Class DataTests

    <Fact>
    Public Sub ReadersLoadTheExamples()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Assert.Equal("examples/bar.csv", Fstruct)
                       Assert.Equal(44, Npoint)
                       Assert.Equal(3, Nelem)
                       Assert.Equal(16, NboundP)
                       Assert.Equal(30.0!, Xdata(44))
                       Assert.Equal(200000.0!, EJoung(1, 1))
                       Assert.Equal(0, KindTemp)
                       Assert.Equal(0.00003!, Alpha(1, 3))
                       Assert.Equal(100.0!, Temp(44))
                       LoadData("examples/twoH.dat")
                       Assert.Equal(1, KindTemp)
                       Assert.Equal(2, Nmat)
                       Assert.Equal(20.0!, TempInit(2))
                       Assert.Equal(70.0!, Temp(2))
                   End Sub)
    End Sub

    <Fact>
    Public Sub DataCheckPassesAGoodModelAndReportsAMissingMaterial()
        TestUi.Run(Sub()
                       Dim num As Integer
                       LoadData("examples/twoH.dat")
                       DataCheck(0, num)
                       Assert.Equal(0, num)
                       Assert.Empty(Boxes)
                       NumMat(2) = 3
                       DataCheck(0, num)
                       Assert.Equal(1, num)
                       Assert.Contains("要素番号 2で 材料番号が 3になっています！", Boxes(0))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SaveAndLoadKeepTheDataPerNodeAndPerMaterial()
        TestUi.Run(Sub()
                       For Each fdat In {"examples/barH.dat", "examples/twoH.dat"}
                           LoadData(fdat)
                           Dim kind As Integer = KindTemp
                           Title = "changed title"
                           Alpha(1, 2) = 0.0000125!
                           TempInit(1) = -12.5! : Temp(Temp.Length - 1) = 250.0!
                           Dim f As String = IO.Path.Combine(DirOpen, "saved.dat")
                           DfileOutU(f)
                           Title = "" : Fstruct = "" : KindTemp = 1 - kind
                           LoadData(f)
                           Assert.Equal("changed title", Title)
                           Assert.Equal(fdat.Replace("H.dat", ".csv"), Fstruct)
                           Assert.Equal(kind, KindTemp)
                           Assert.Equal(0.0000125!, Alpha(1, 2))
                           Assert.Equal(-12.5!, TempInit(1))
                           Assert.Equal(250.0!, Temp(Temp.Length - 1))
                       Next
                   End Sub)
    End Sub

    <Fact>
    Public Sub DataCheckReportsAnUndefinedNode()
        TestUi.Run(Sub()
                       Dim num As Integer
                       LoadData("examples/barH.dat")
                       NNelem(3, 5) = 0
                       DataCheck(0, num)
                       Assert.True(num > 0)
                       Assert.Contains("要素番号 3の 節点番号 0は定義されていません！", Boxes(0))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PasteOfLineFeedRowsGivesEachNodeItsValueAndCancelBringsThemBack()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Dim f As New AnIsoHDat2
                       f.Show()
                       f.Button1.PerformClick()
                       f.Button1.PerformClick()
                       Clipboard.SetText("20" & vbLf & "30" & vbLf)
                       f.DataGrid1.CurrentCell = f.DataGrid1.Item(1, 0)
                       f.Button6.PerformClick()
                       Assert.Equal(20.0!, Temp(1))
                       Assert.Equal(30.0!, Temp(2))
                       f.Button7.PerformClick()
                       Assert.Equal(100.0!, Temp(1))
                       Assert.Equal(100.0!, Temp(2))
                       f.Close()
                   End Sub)
    End Sub

End Class
