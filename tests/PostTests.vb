''' <summary>
''' Drives the program's batch and post-processing forms inside TestUi.Run and checks the files they
''' write and the message boxes recorded in Boxes. Every post-processing test first makes a result
''' file with CalcTests.RunCalc or AnIsoHCalc.CalcShow, then hands it to Post, which sets KindPost,
''' fills AnIsoHPost's two text boxes and clicks its button. Blocks of report files are compared
''' through CalcTests.Block, keyed by their marker lines. Shared globals such as KindBatch,
''' KindPost, DirOpen and Answer are reset by Setup at each Run and set by the test before the form
''' is used.
''' </summary>
Public Class PostTests

    <Fact>
    Public Sub BatchRunsEachFileAsASingleRunAndReportsAMissingOne()
        TestUi.Run(Sub()
                       ' Each file is run alone first, so its report blocks can serve as the
                       ' reference for the batch's reports.
                       Dim singles() As String = {CalcTests.RunCalc("examples/barH.dat", 2), CalcTests.RunCalc("examples/twoH.dat", 2)}
                       Dim batch As New AnIsoHCalB
                       batch.Show()
                       batch.RadioButton3.Checked = True
                       ' The missing file sits between two good ones, so the third file's line in
                       ' the report shows that the batch kept going after the failure.
                       batch.ListBox1.Items.AddRange({"examples/barH.dat", "examples/missingH.dat", "examples/twoH.dat"})
                       batch.Button1.PerformClick()
                       ' Setup sets KindBatch to 1, so 0 here shows that the batch click changed
                       ' it.
                       Assert.Equal(0, KindBatch)
                       Dim report As String = Boxes.Last()
                       Assert.Contains("examples/barH.dat  → examples/barH.rep", report)
                       Assert.Contains("examples/missingH.dat  入力データファイルを読み込めません！", report)
                       Assert.Contains("examples/twoH.dat  → examples/twoH.rep", report)
                       Dim outs() As String = {"examples/barH.rep", "examples/twoH.rep"}
                       For k = 0 To 1
                           For Each marker In {"＊＊ 変位の出力 ＊＊", "＊＊ 節点応力の出力 ＊＊", "＊＊ 拘束境界の節点反力 ＊＊"}
                               ' k pairs singles(k) with outs(k): 0 is barH, 1 is twoH.
                               Assert.Equal(CalcTests.Block(singles(k), marker), CalcTests.Block(outs(k), marker))
                           Next
                       Next
                   End Sub, 300)
    End Sub

    ''' <summary>Runs a post-processing job of AnIsoHPost (KindPost 1 to 4) on a result file.</summary>
    Friend Shared Sub Post(ByVal kind As Integer, ByVal fdat As String, ByVal frep As String)
        KindPost = kind
        Dim post As New AnIsoHPost
        post.Show()
        post.TextBox1.Text = fdat
        post.TextBox2.Text = frep
        ' The click runs the job on this thread, and the dialogs and boxes it opens are answered
        ' by TestUi's timer.
        post.Button1.PerformClick()
    End Sub

    <Fact>
    Public Sub RoundingKeepsTheLinesAndRoundsEachGroupToItsStep()
        TestUi.Run(Sub()
                       ' A result with no displacement at all: every group is 0.
                       LoadData("examples/barH.dat")
                       ' Every node's Temp goes back to TempInit, so CalcShow writes to Fy a
                       ' result from the unchanged loaded state.
                       For i = 1 To Npoint : Temp(i) = TempInit(i) : Next
                       Fy = IO.Path.Combine(DirOpen, "still.rep")
                       AnIsoHCalc.CalcShow(2)
                       Dim results() As String = {Fy, CalcTests.RunCalc("examples/barfreeH.dat", 2), CalcTests.RunCalc("examples/barH.dat", 2)}
                       For Each frep In results
                           Dim original() As String = IO.File.ReadAllLines(frep)
                           ' The save dialog keeps its default name, the result file itself.
                           Post(3, "examples/barH.dat", frep)
                           ' Rounding rewrites the result file in place and must not add or drop
                           ' lines.
                           Assert.Equal(original.Length, IO.File.ReadAllLines(frep).Length)
                       Next
                       For Each r In CalcTests.Block(results(0), "＊＊ 拘束境界の節点反力 ＊＊")
                           ' Column 0 is skipped, and columns 1 to 3 of every reaction row must be
                           ' exactly zero.
                           Assert.Equal({0.0, 0.0, 0.0}, {r(1), r(2), r(3)})
                       Next
                       ' Largest stress 200 gives steps of 0.0001, largest reaction 6666.67 of 0.01.
                       Steps(CalcTests.Block(results(2), "＊＊ 節点応力の出力 ＊＊"), 10000)
                       Steps(CalcTests.Block(results(2), "＊＊ 拘束境界の節点反力 ＊＊"), 100)
                   End Sub, 300)
    End Sub

    Private Shared Sub Steps(ByVal rows As List(Of Double()), ByVal scale As Double)
        For Each r In rows
            For c = 1 To r.Length - 1
                ' Scaled by 10000, 123.4568 gives 1234568 and passes, while 123.45675 gives
                ' 1234567.5 and fails. The 0.01 margin only absorbs floating-point error.
                Assert.True(Math.Abs(r(c) * scale - Math.Round(r(c) * scale)) < 0.01, r(c) & " is not a multiple of " & 1 / scale)
            Next
        Next
    End Sub

    <Fact>
    Public Sub AResultFileWithoutItsMarkersIsReported()
        TestUi.Run(Sub()
                       ' The data file itself stands for a wrong result file.
                       For Each kind In {2, 3, 4}
                           Post(kind, "examples/barH.dat", "examples/barH.dat")
                           Assert.Equal("ファイルエラー: 結果データファイルを読み込めません！", Boxes.Last())
                       Next
                       ' A result that ends after the displacements reaches the contour map's stress reader.
                       Dim lines() As String = IO.File.ReadAllLines(CalcTests.RunCalc("examples/barH.dat", 2))
                       Dim cut As String = IO.Path.Combine(DirOpen, "cut.rep")
                       ' Take stops before the stress marker, so the displacement block is kept
                       ' and the marker and everything after it are dropped.
                       IO.File.WriteAllLines(cut, lines.Take(Array.IndexOf(lines, "＊＊ 節点応力の出力 ＊＊")))
                       Post(1, "examples/barH.dat", cut)
                       Assert.Equal("ファイルエラー: 結果データファイルを読み込めません！", Boxes.Last())
                       ' Single requires exactly one HSt3Pos1 form, which is closed so that it
                       ' does not stay open into later tests.
                       Application.OpenForms.OfType(Of HSt3Pos1)().Single().Close()
                   End Sub, 30)
    End Sub

    <Fact>
    Public Sub KeyValuesAreTheFifteenLinesAfterTheMaximumMarker()
        TestUi.Run(Sub()
                       Dim frep As String = CalcTests.RunCalc("examples/twoH.dat", 2)
                       TestUi.Answer = DialogResult.No
                       Post(4, "examples/twoH.dat", frep)
                       Dim lines() As String = IO.File.ReadAllLines(frep)
                       Dim i As Integer = Array.IndexOf(lines, "＜最大値データ＞")
                       Assert.Equal(Title & Cr & String.Join(Cr, lines, i, 16) & Cr, CalcRes)
                   End Sub)
    End Sub
End Class
