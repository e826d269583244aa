''' <summary>
''' Checks the data side of the program against the example files: the readers behind LoadData,
''' DataCheck, saving with DfileOutU, the temperature form AnIsoHDat2, the recent-file menu and the
''' reading errors of AnIsoHDat6. The model lives in shared globals that an earlier test may have
''' changed, so each test runs its body through TestUi.Run and starts from LoadData. Messages the
''' code would show are collected in Boxes, and the asserts compare each one as caption, colon and
''' text. Replies to prompts come from TestUi.Inputs, and answers to questions come from
''' TestUi.Answer.
''' </summary>
Public Class DataTests

    <Fact>
    Public Sub ReadersLoadTheExamples()
        TestUi.Run(Sub()
                       ' barH.dat gives temperatures per node (KindTemp 0), so Temp is indexed by
                       ' node number up to 44.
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
                       ' twoH.dat gives them per material (KindTemp 1), so TempInit and Temp are
                       ' indexed by material numbers 1 and 2.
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
                       ' Element 2 now names material 3 while Nmat is 2, which DataCheck counts as
                       ' one error and reports in its first message.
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
                           ' Temp.Length - 1 is the upper bound: the last node (44) for barH and
                           ' the last material (2) for twoH, so both layouts are written and read
                           ' back.
                           TempInit(1) = -12.5! : Temp(Temp.Length - 1) = 250.0!
                           Dim f As String = IO.Path.Combine(DirOpen, "saved.dat")
                           DfileOutU(f)
                           ' The title and structure file are cleared and KindTemp is flipped, so
                           ' each of them can match after the reload only if DfileOutU wrote it.
                           Title = "" : Fstruct = "" : KindTemp = 1 - kind
                           LoadData(f)
                           Assert.Equal("changed title", Title)
                           ' The saved file keeps the example's structure file; for example,
                           ' examples/barH.dat gives examples/bar.csv.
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
                       ' The fifth node of element 3 becomes 0, a number that no node has.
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
                       ' 取り消し before any paste leaves the data as it is.
                       f.Button7.PerformClick()
                       Assert.Equal(0.00001!, Alpha(1, 1))
                       f.Button1.PerformClick()
                       f.Button1.PerformClick()
                       ' The rows end in a bare line feed, not CR LF; pasting them at column 1 of
                       ' row 0 must still give one value per row.
                       Clipboard.SetText("20" & vbLf & "30" & vbLf)
                       f.DataGrid1.CurrentCell = f.DataGrid1.Item(1, 0)
                       f.Button6.PerformClick()
                       Assert.Equal(20.0!, Temp(1))
                       Assert.Equal(30.0!, Temp(2))
                       ' 取り消し puts back the temperatures from before the paste, which are 100 at
                       ' every node of barH.
                       f.Button7.PerformClick()
                       Assert.Equal(100.0!, Temp(1))
                       Assert.Equal(100.0!, Temp(2))
                       f.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub AHeatResultImportReportsATimeMeshOrCycleThatIsNotInTheFile()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Dim cycles As String = IO.Path.Combine(DirOpen, "barHeatC.rep")
                       ' The copy swaps the time-mesh header of the transient result for a cycle
                       ' and step header, so one loop covers both kinds of heat result.
                       IO.File.WriteAllText(cycles, IO.File.ReadAllText("examples/barHeatT.rep").Replace("計算打切り時間,30.0,時間メッシュ数,3", _
                           "サイクル数,3,出力サイクル間隔,1" & vbCrLf & "ステップ数,1"))
                       Dim f As New AnIsoHDat2
                       f.Show()
                       f.Button1.PerformClick()
                       ' Time mesh −1; cycle −1 and step −1.
                       For Each c In {New String() {IO.Path.GetFullPath("examples/barHeatT.rep"), "-1"}, New String() {cycles, "-1", "-1"}}
                           f.OpenFileDialog1.FileName = c(0)
                           ' Each reply after the file name answers one prompt: −1 as the time
                           ' mesh, or −1 as cycle and then as step, and neither is in the file.
                           For k = 1 To c.Length - 1 : TestUi.Inputs.Enqueue(c(k)) : Next
                           f.Button4.PerformClick()
                           Assert.Equal("データエラー: 指定の温度データはファイルにありません！", Boxes.Last())
                           ' A failed import changes no temperature, so node 1 keeps its initial
                           ' 0.
                           Assert.Equal(0.0!, TempInit(1))
                       Next
                       f.Close()
                   End Sub, 30)
    End Sub

    <Fact>
    Public Sub ARecentFileAsksFirstWhenTheDataHasChanged()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       ' KdataChange = 1 marks the loaded data as changed, so opening the recent
                       ' file UFileA(1) first asks whether to drop the changes.
                       KdataChange = 1
                       UFileA(1) = IO.Path.GetFullPath("examples/twoH.dat")
                       Dim menu As New AnIsoHMenu
                       TestUi.Answer = DialogResult.No
                       menu.UseFileA1.PerformClick()
                       ' The whole of Boxes is compared, so the warning must be the only message;
                       ' with No, barH stays loaded with its 3 elements.
                       Assert.Equal({"データ変更の警告: examples/barH.datファイルが変更されていますが、保存なしでよいですか？"}, Boxes)
                       Assert.Equal(3, Nelem)
                       TestUi.Answer = DialogResult.Yes
                       menu.UseFileA1.PerformClick()
                       Assert.Equal(2, Nelem)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ADataOrStructureFileThatCannotBeReadIsReportedOnce()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Dim empty As String = IO.Path.Combine(DirOpen, "empty.csv")
                       IO.File.WriteAllText(empty, "")
                       ' brokenH.dat has only its program-name line, and emptyH.dat is twoH.dat
                       ' pointing at an empty structure file, so the first fails in the data file
                       ' and the second fails in the structure file.
                       For Each c In {New String() {"brokenH.dat", "プログラム名,AnIsoHeatSt", "入力データファイル"}, _
                                      New String() {"emptyH.dat", IO.File.ReadAllText("examples/twoH.dat").Replace("examples/two.csv", empty), "AnIsoFEM構造ファイル"}}
                           Fm = IO.Path.Combine(DirOpen, c(0)) : InOut = 0
                           IO.File.WriteAllText(Fm, c(1))
                           Dim dat As New AnIsoHDat6
                           dat.Show()
                           ' Showing AnIsoHDat6 reads Fm, and exactly one error box is expected
                           ' for each file.
                           Assert.Equal({"ファイルエラー: " & c(2) & "を読み込めません！"}, Boxes)
                           ' The list is cleared so that the next file is checked against its own
                           ' message alone.
                           Boxes.Clear()
                       Next
                   End Sub)
    End Sub

End Class
