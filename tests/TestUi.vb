<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test code on one thread of its own, as the program's forms expect, and answers the message
''' boxes that the program shows, recording their texts. Nothing waits longer than the time given.
''' </summary>
Friend Module TestUi
    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private UiThread As System.Threading.Thread
    ''' <summary>An exception in a form's event, which Mono hands to Application.ThreadException.</summary>
    Private Thrown As Exception

    ''' <summary>The texts (caption, then message) of the boxes answered during the last Run.</summary>
    Friend Boxes As New List(Of String)
    ''' <summary>The answer given to a Yes/No box during Run.</summary>
    Friend Answer As DialogResult = DialogResult.Yes
    ''' <summary>The texts typed, in turn, into the InputBox prompts of Run.</summary>
    Friend Inputs As New Queue(Of String)

    Friend Sub Run(ByVal act As Action, Optional ByVal seconds As Integer = 120)
        If UiThread Is Nothing Then
            UiThread = New System.Threading.Thread(Sub()
                                                       For Each a In Work.GetConsumingEnumerable()
                                                           a()
                                                       Next
                                                   End Sub)
            UiThread.IsBackground = True
            UiThread.SetApartmentState(System.Threading.ApartmentState.STA)
            UiThread.Start()
            Work.Add(Sub() AddHandler Application.ThreadException, Sub(s, e) Thrown = e.Exception)
        End If
        Dim failure As Exception = Nothing
        Dim done As New System.Threading.ManualResetEventSlim(False)
        Work.Add(Sub()
                     Boxes.Clear()
                     Dim tm As New Timer With {.Interval = 100}
                     AddHandler tm.Tick, AddressOf CloseBoxes
                     tm.Start()
                     Thrown = Nothing
                     Try
                         Setup()
                         act()
                     Catch ex As Exception
                         failure = ex
                     End Try
                     If failure Is Nothing Then failure = Thrown
                     tm.Stop()
                     tm.Dispose()
                     done.Set()
                 End Sub)
        If Not done.Wait(seconds * 1000) Then Throw New TimeoutException("the test did not end in time")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
    End Sub

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" Then
                Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Boxes.Add(f.Text & ": " & CStr(fld.GetValue(f)))
                f.DialogResult = Answer
                Exit Sub
            End If
        Next
        For Each f As Form In Application.OpenForms
            ' Mono's InputBox is a plain Form with a TextBox and an OK button.
            If f.GetType() Is GetType(Form) AndAlso Inputs.Count > 0 Then
                f.Controls.OfType(Of TextBox)().Single().Text = Inputs.Dequeue()
                f.BeginInvoke(New MethodInvoker(AddressOf f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick))
                Exit Sub
            End If
            If f.GetType().FullName = "System.Windows.Forms.CommonDialog+DialogForm" Then
                ' A file dialog keeps the name it was given. The click is posted, so that a box
                ' it opens is answered by a later tick.
                f.BeginInvoke(New MethodInvoker(AddressOf CType(f.AcceptButton, Button).PerformClick))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The program's start-up state (AnIsoHMenu_Load) with a work folder of its own, and the
    ''' repository's root as the current folder so that the examples' paths resolve.
    ''' </summary>
    Private Sub Setup()
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(d, "examples"))
            d = IO.Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        IO.Directory.SetCurrentDirectory(d)
        DirOpen = IO.Path.Combine(IO.Path.GetTempPath(), "anisoh-tests")
        IO.Directory.CreateDirectory(DirOpen)
        Cr = Chr(13) & Chr(10)
        KdataBackup = 0
        KindBatch = 1
        Answer = DialogResult.Yes
        Inputs.Clear()
    End Sub

    ''' <summary>Loads and checks a data file and its structure file as 解析計算の実行 does.</summary>
    Friend Sub LoadData(ByVal fdat As String)
        Fm = fdat
        Assert.Equal("", AnIsoHCalc.CalcDataIn())
    End Sub
End Module
