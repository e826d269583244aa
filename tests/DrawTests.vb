''' <summary>
''' Drives the drawing windows through their buttons and through their private mouse and Activated
''' handlers: isotherms with the view history, the cutting plane, the displacement window and the
''' stress contours. Private handlers are called by reflection, and private fields such as Xmove,
''' Ymove and Tu are read the same way. Results come from CalcTests.RunCalc or CalcShow and are
''' opened with PostTests.Post. Each window is closed at the end of its test, and Single() fails if
''' no window of a kind, or more than one, is open.
''' </summary>
Public Class DrawTests

    Private Shared Function Field(ByVal f As Object, ByVal name As String) As Object
        ' GetField looks only at the object's own type; for any other name it returns Nothing and
        ' GetValue then throws, so a renamed field fails the test.
        Return f.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
    End Function

    ''' <summary>Calls the window's handler (a mouse handler of PictureBox1, or Activated) as its event does.</summary>
    Private Shared Sub Raise(ByVal f As Object, ByVal handler As String, Optional ByVal b As MouseButtons = MouseButtons.None, Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0)
        ' Activated gets EventArgs.Empty, while a mouse event gets one click at (x, y) with no
        ' wheel delta.
        Dim e As EventArgs = If(b = MouseButtons.None, EventArgs.Empty, New MouseEventArgs(b, 1, x, y, 0))
        ' The form itself is passed as the sender.
        f.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, e})
    End Sub

    ''' <summary>A middle-button pan by (50, 30), then a middle click in place, which pans by nothing.</summary>
    Private Shared Sub PanThenClick(ByVal f As Object)
        ' Pressing at (100, 100) and moving to (150, 130) gives pans of 150 − 100 = 50 and 130 −
        ' 100 = 30 on a new window.
        Raise(f, "PictureBox1_MouseDown", MouseButtons.Middle, 100, 100)
        Raise(f, "PictureBox1_MouseMove", MouseButtons.Middle, 150, 130)
        Raise(f, "PictureBox1_MouseUp", MouseButtons.Middle, 150, 130)
        ' A press and release at one point with no move between them must leave both offsets as
        ' they were.
        Raise(f, "PictureBox1_MouseDown", MouseButtons.Middle, 200, 200)
        Raise(f, "PictureBox1_MouseUp", MouseButtons.Middle, 200, 200)
        Assert.Equal(50.0!, CSng(Field(f, "Xmove")))
        Assert.Equal(30.0!, CSng(Field(f, "Ymove")))
    End Sub

    ''' <summary>Shows a temperature choice of 構造の作画 (0 なし, 1 初期温度, 2 負荷温度) and 再描画.</summary>
    Private Shared Sub Iso(ByVal w As HSt3Draw, ByVal k As Integer)
        Dim radios() As RadioButton = {w.RadioButton1, w.RadioButton2, w.RadioButton3}
        ' k indexes the buttons from 0, so 1 is 初期温度 and 2 is 負荷温度.
        radios(k).Checked = True
        w.Button4.PerformClick()
    End Sub

    <Fact>
    Public Sub IsothermsDrawAndTheHistoryReturnsTheEarlierTemperatures()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Dim w As New HSt3Draw
                       w.Show()
                       Iso(w, 1) : Iso(w, 2)
                       PanThenClick(w)
                       ' Tu holds the values being drawn: for 負荷温度, index 5 is 100.
                       Assert.Equal(100.0!, CType(Field(w, "Tu"), Single())(5))
                       ' Button6 steps back through the history; after one step, Tu holds the 初期温度
                       ' values again, 0 at index 5.
                       w.Button6.PerformClick()
                       Assert.Equal(0.0!, CType(Field(w, "Tu"), Single())(5))
                       w.Close()

                       ' Per material, and a uniform field (every value equal).
                       LoadData("examples/twoH.dat")
                       w = New HSt3Draw
                       w.Show()
                       Iso(w, 1) : Iso(w, 2)
                       TempInit(2) = 0 : Temp(1) = 0 : Temp(2) = 0
                       KmouseDchange = 1
                       ' Nothing is asserted after this redraw; the uniform field only has to draw
                       ' without an exception.
                       Iso(w, 1)
                       w.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub PlaneCutKeepsTheElementsBeyondThePlane()
        TestUi.Run(Sub()
                       LoadData("examples/barH.dat")
                       Dim cut As New E3DPlaneCut
                       cut.Show()
                       ' 中止 sets no cut, and KdrawElem keeps all three elements, with index 0
                       ' unused.
                       cut.Button2.PerformClick()
                       Assert.Equal(0, KE3DCut(1))
                       Assert.Equal({0, 1, 1, 1}, KdrawElem)
                       cut = New E3DPlaneCut
                       cut.Show()
                       cut.RadioButton1.Checked = True
                       ' RadioButton4 makes 設定 store 1 in KE3DCut(2), and RadioButton1 gives
                       ' KE3DCut(1) = 1, with the box values 10 and 0.
                       cut.RadioButton4.Checked = True
                       cut.TextBox1.Text = "10"
                       cut.TextBox2.Text = "0"
                       cut.Button1.PerformClick()
                       Assert.Equal(1, KE3DCut(1))
                       ' Element 1 spans x 0..10, elements 2 and 3 x 10..30.
                       Assert.Equal({0, 0, 1, 1}, KdrawElem)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DisplacementDrawingOpensOnAResultWithoutDisplacements()
        TestUi.Run(Sub()
                       Dim ratio As Single = 0
                       ' AdjustRatio turns a ratio of 0 into 1.
                       AdjustRatio(ratio)
                       Assert.Equal(1.0!, ratio)

                       LoadData("examples/barH.dat")
                       ' Each load temperature equals the initial one, so there is no heating.
                       For i = 1 To Npoint : Temp(i) = TempInit(i) : Next
                       Fy = IO.Path.Combine(DirOpen, "still.rep")
                       ' CalcShow(3) runs the skyline form directly on the loaded data, without
                       ' CalcDataIn or its checks.
                       AnIsoHCalc.CalcShow(3)
                       PostTests.Post(2, "examples/barH.dat", Fy)
                       Dim w As FEM3Pos6 = Application.OpenForms.OfType(Of FEM3Pos6)().Single()
                       w.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub DisplacementDrawingStepsBackToARecordedViewAfterViewsWithANodeLabel()
        TestUi.Run(Sub()
                       ' A band-matrix run (method 2) of barH is opened in the displacement
                       ' window.
                       PostTests.Post(2, "examples/barH.dat", CalcTests.RunCalc("examples/barH.dat", 2))
                       Dim w As FEM3Pos6 = Application.OpenForms.OfType(Of FEM3Pos6)().Single()
                       PanThenClick(w)
                       ' The state a right-click on node 44 leaves; each activation redraws.
                       KmousePoint = 44
                       ' Ten activations, each redrawing with node 44 as the mouse point, come
                       ' between the pan and the step back.
                       For i = 1 To 10 : Raise(w, "FEM3Pos6_Activated") : Next
                       w.Button6.PerformClick()
                       Assert.Equal("3", w.TextBox1.Text)
                       Assert.Equal("1", w.TextBox3.Text)
                       ' This is reset so that node 44 does not stay set for later tests.
                       KmousePoint = 0
                       w.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub StressContoursReadEachMaterialsBlockAndDraw()
        TestUi.Run(Sub()
                       Fy = CalcTests.RunCalc("examples/twoH.dat", 2)
                       ' A new Tfd has rows by node and columns by material, all set to 0; the two
                       ' 7s show which entries CfileStressU leaves untouched.
                       ReDim Tfd(Npoint, Nmat)
                       Tfd(20, 2) = 7 : Tfd(32, 1) = 7
                       ' Stress 1 is read into Tfd for each material's nodes; both materials of
                       ' twoH give −133.333.
                       CfileStressU(Fy, 1, Tfd)
                       Assert.Equal(-133.333, Tfd(1, 1), 2)
                       Assert.Equal(-133.333, Tfd(20, 1), 2)
                       Assert.Equal(-133.333, Tfd(32, 2), 2)
                       ' Node 32 has no element of material 1, node 1 none of material 2.
                       Assert.Equal(7.0!, Tfd(32, 1))
                       Assert.Equal(0.0!, Tfd(1, 2))

                       PostTests.Post(1, "examples/twoH.dat", Fy)
                       Dim w As HSt3Pos1 = Application.OpenForms.OfType(Of HSt3Pos1)().Single()
                       ' The contour window opens on stress 1, whose nodal values are all about
                       ' −133.33.
                       Assert.Equal(1, Kvalue)
                       Assert.InRange(VdispMin, -133.34, -133.32)
                       ' RadioButton14 with 再描画 switches to value 10, whose maximum is about
                       ' +133.33.
                       w.RadioButton14.Checked = True
                       w.Button4.PerformClick()
                       Assert.Equal(10, Kvalue)
                       Assert.InRange(VdispMax, 133.32, 133.34)
                       ' Button6 steps back to the stress 1 view.
                       w.Button6.PerformClick()
                       Assert.Equal(1, Kvalue)
                       w.Close()
                   End Sub)
    End Sub

End Class
