Public Class CalcTests

    ''' <summary>
    ''' Runs 解析計算の実行 as the menu does: the form's boxes, the method's radio button and 実行.
    ''' Returns the result file's path.
    ''' </summary>
    Friend Shared Function RunCalc(ByVal fdat As String, ByVal method As Integer) As String
        Fm = fdat : Fy = ""
        Dim calc As New AnIsoHCalc
        calc.Show()
        Dim radios() As RadioButton = {calc.RadioButton1, calc.RadioButton2, calc.RadioButton3, calc.RadioButton4}
        radios(method).Checked = True
        calc.TextBox2.Text = IO.Path.Combine(DirOpen, IO.Path.GetFileNameWithoutExtension(fdat) & method & ".rep")
        calc.Button1.PerformClick()
        Return Fy
    End Function

    ''' <summary>The rows of the first block after the marker line and its header, as numbers.</summary>
    Friend Shared Function Block(ByVal frep As String, ByVal marker As String, Optional ByVal nth As Integer = 1) As List(Of Double())
        Dim rows As New List(Of Double())
        Dim lines() As String = IO.File.ReadAllLines(frep)
        Dim i As Integer = -1
        For k As Integer = 1 To nth
            i = Array.IndexOf(lines, marker, i + 1)
        Next
        For i = i + 2 To lines.Length - 1
            Dim f() As String = lines(i).Split(","c)
            If Len(f(0)) > 10 Or f.Length < 2 Then Exit For
            rows.Add(Array.ConvertAll(f, Function(x) Val(x)))
        Next
        Return rows
    End Function

    ''' <summary>Node rows of a block by node number (the last row of a node wins).</summary>
    Friend Shared Function ByNode(ByVal rows As List(Of Double())) As Dictionary(Of Integer, Double())
        Dim d As New Dictionary(Of Integer, Double())
        For Each r In rows : d(CInt(r(0))) = r : Next
        Return d
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, Optional ByVal tol As Double = 0.05)
        Assert.True(Math.Abs(expected - actual) <= tol, "expected " & expected & ", got " & actual)
    End Sub

    <Fact>
    Public Sub EachMethodGivesTheAnswersOfBarAndTwo()
        TestUi.Run(Sub()
                       For m = 0 To 3
                           Dim f = RunCalc("examples/barH.dat", m)
                           For Each r In Block(f, "＊＊ 節点応力の出力 ＊＊")
                               Near(-200, r(1))
                               For c = 2 To 6 : Near(0, r(c)) : Next
                           Next
                           Dim u = ByNode(Block(f, "＊＊ 変位の出力 ＊＊"))
                           Near(0.023, u(44)(2), 0.000001) : Near(0.038, u(44)(3), 0.000001)
                           Dim re = ByNode(Block(f, "＊＊ 拘束境界の節点反力 ＊＊"))
                           Near(-1666.67, re(1)(1), 0.1) : Near(6666.67, re(2)(1), 0.1) : Near(1666.67, re(44)(1), 0.1)
                           Near(0, re(1)(2)) : Near(0, re(1)(3)) : Near(0, re(6)(3))

                           f = RunCalc("examples/twoH.dat", m)
                           For k = 1 To 2
                               For Each r In Block(f, "＊＊ 節点応力の出力 ＊＊", k)
                                   Near(-133.333, r(1)) : Near(0, r(2)) : Near(0, r(4))
                               Next
                           Next
                           u = ByNode(Block(f, "＊＊ 変位の出力 ＊＊"))
                           Near(0.0033333, u(13)(1), 0.000001) : Near(0, u(13)(2), 0.000001)
                           re = ByNode(Block(f, "＊＊ 拘束境界の節点反力 ＊＊"))
                           Near(-1111.11, re(1)(1), 0.1) : Near(4444.44, re(2)(1), 0.1)
                       Next
                   End Sub, 600)
    End Sub

    <Fact>
    Public Sub AFreeBarHasNoStressesAndNoReactions()
        TestUi.Run(Sub()
                       Dim f = RunCalc("examples/barfreeH.dat", 0)
                       For Each r In Block(f, "＊＊ 節点応力の出力 ＊＊")
                           For c = 1 To 10 : Near(0, r(c)) : Next
                       Next
                       For Each r In Block(f, "＊＊ 拘束境界の節点反力 ＊＊")
                           For c = 1 To 3 : Near(0, r(c)) : Next
                       Next
                       Dim u = ByNode(Block(f, "＊＊ 変位の出力 ＊＊"))
                       Near(0.03, u(44)(1), 0.000001) : Near(0.02, u(44)(2), 0.000001)
                   End Sub, 300)
    End Sub

    ''' <summary>
    ''' tests/data/loads: the bar fixed at x = 0, heated by 100, with a load (0, 0, −100) at node 44,
    ''' (0, 50, 0) at (20, 5, 10), a pressure of 2 on the face x = 30 (area 100), its weight 3000
    ''' along −Z, rotation about X at 1 rev/s (ω²/g·∫y dV = ω²/g·∫z dV = 60.43) and a Z spring at
    ''' node 40, whose constant the solvers take off the diagonal, so −1000 supports the node.
    ''' </summary>
    <Fact>
    Public Sub ReactionsBalanceEveryKindOfLoadAndTheMethodsAgree()
        TestUi.Run(Sub()
                       Dim first As List(Of Double()) = Nothing
                       For m = 0 To 3
                           Dim f = RunCalc("tests/data/loadsH.dat", m)
                           Dim re = Block(f, "＊＊ 拘束境界の節点反力 ＊＊")
                           Dim w40 As Double = ByNode(Block(f, "＊＊ 変位の出力 ＊＊"))(40)(3)
                           Near(200, re.Sum(Function(r) r(1)), 0.1)
                           Near(-110.426, re.Sum(Function(r) r(2)), 0.1)
                           Near(3039.57 + 1000 * w40, re.Sum(Function(r) r(3)), 0.1)
                           If first Is Nothing Then first = re
                           For i = 0 To re.Count - 1
                               For c = 1 To 3 : Near(first(i)(c), re(i)(c), 0.5) : Next
                           Next
                       Next
                   End Sub, 600)
    End Sub

    ''' <summary>
    ''' A copy of the data file fdat and of its structure file fcsv in the work folder, named
    ''' nameH.dat and name.csv, the structure changed by edit; returns the copy's data file.
    ''' </summary>
    Private Shared Function Altered(ByVal fdat As String, ByVal fcsv As String, ByVal name As String, ByVal edit As Func(Of String, String)) As String
        Dim f As String = IO.Path.Combine(DirOpen, name & "H.dat")
        Dim c As String = IO.Path.Combine(DirOpen, name & ".csv")
        IO.File.WriteAllText(c, edit(IO.File.ReadAllText(fcsv)))
        IO.File.WriteAllText(f, IO.File.ReadAllText(fdat).Replace(fcsv, c))
        Return f
    End Function

    ''' <summary>
    ''' The free bar with a stiff axial spring from node 44 (30, 10, 10) to node 25 (20, 0, 0): the
    ''' second node has the lower number and the direction has x, y and z parts. The spring holds
    ''' the two nodes closer than free expansion would, and every method gives the same answer.
    ''' </summary>
    <Fact>
    Public Sub ASpringBetweenTwoNodesActsAlikeInEachMethod()
        TestUi.Run(Sub()
                       Dim f = Altered("examples/barfreeH.dat", "examples/barfree.csv", "spring", Function(s) s.Replace("バネ数,0", "バネ数,1") _
                           & "節点バネ支持" & vbCrLf & "節点バネ支持(節点番号,節点番号2,X方向,Y方向,Z方向)" & vbCrLf _
                           & "1,44,25,-100000.0,0.0,0,0,0,0" & vbCrLf)
                       Dim first As Dictionary(Of Integer, Double()) = Nothing
                       For m = 0 To 3
                           Dim u = ByNode(Block(RunCalc(f, m), "＊＊ 変位の出力 ＊＊"))
                           ' Free, node 44 would move (0.01, 0.02, 0.03) from node 25.
                           Assert.InRange(u(44)(1) - u(25)(1), 0.0, 0.009)
                           If first Is Nothing Then first = u
                           For Each n In u.Keys
                               For c = 1 To 3 : Near(first(n)(c), u(n)(c), 0.00001) : Next
                           Next
                       Next
                   End Sub, 300)
    End Sub

    <Fact>
    Public Sub ACoordinateLoadOutsideTheStructureStopsTheRunWithItsMessage()
        TestUi.Run(Sub()
                       Dim f = Altered("tests/data/loadsH.dat", "tests/data/loads.csv", "outside", Function(s) s.Replace("1,20.0,5.0,10.0,", "1,20.0,5.0,50.0,"))
                       For m = 0 To 3
                           Kfinish = 0
                           RunCalc(f, m)
                           Assert.Contains("データエラー: 座標位置荷重の座標が構造外にあります！", Boxes)
                           Assert.Equal(0, Kfinish)
                       Next
                   End Sub, 300)
    End Sub

    <Fact>
    Public Sub ResultNameOfferedIsBesideADataFileInAFolderWithADot()
        TestUi.Run(Sub()
                       Fm = IO.Path.Combine(DirOpen, "run.2", "barH.dat") : Fy = ""
                       Dim calc As New AnIsoHCalc
                       calc.Show()
                       Assert.Equal(IO.Path.Combine(DirOpen, "run.2", "barH.rep"), calc.TextBox2.Text)
                       calc.Close()
                   End Sub)
    End Sub
End Class
