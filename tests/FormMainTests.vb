''' <summary>
''' Drives Form_Main against the stub card by writing the ai, di and do files in a fresh temp folder
''' named by BDAQ_CARD, then checking the label, the do file and private fields. Open starts the
''' form on its own thread and returns once its handle exists, so Invoke can reach it. Dispose
''' closes that form, waits for its thread and deletes the folder. WaitFor polls each condition, so
''' the asserts allow for the card's 10 ms blocks and the form's polling.
''' </summary>
Public Class FormMainTests
    Implements IDisposable
    Private ReadOnly Card As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Form As Form_Main
    Private UI As Thread

    Public Sub New()
        Directory.CreateDirectory(Card)
        Environment.SetEnvironmentVariable("BDAQ_CARD", Card)
        File.WriteAllText(Path.Combine(Card, "ai"), "2.5" & vbLf & "2.57")
        File.WriteAllText(Path.Combine(Card, "di"), "1")
        File.WriteAllText(Path.Combine(Card, "do"), "0")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test may already have closed the form, so Close is sent through Invoke only while the
        ' UI thread still runs.
        If UI.IsAlive Then Form.Invoke(Sub() Form.Close())
        UI.Join()
        Thread.Sleep(300)
        Directory.Delete(Card, True)
    End Sub

    <Fact>
    Public Sub LabelShowsTheConvertedReading()
        Open()
        Assert.True(WaitFor(Function() Reading() = "1.000"))
        Put("ai", "0")
        Assert.True(WaitFor(Function() Reading() = "0.014"))
    End Sub

    <Fact>
    Public Sub StartupCheckNamesTheMissingDevice()
        ' With no card folder the check stops at StaticAi first; restoring the folder and deleting
        ' only di moves the refusal to StaticDi.
        Environment.SetEnvironmentVariable("BDAQ_CARD", Nothing)
        Assert.Equal("StaticAi", Refusal())
        Environment.SetEnvironmentVariable("BDAQ_CARD", Card)
        File.Delete(Path.Combine(Card, "di"))
        Assert.Equal("StaticDi", Refusal())
    End Sub

    <Fact>
    Public Sub LowInputStartsARun()
        Open()
        Put("di", "0")
        Assert.True(WaitFor(Function() Output() = "2"))
    End Sub

    <Fact>
    Public Sub UnreadableInputEndsPolling()
        Open()
        ' x fails Byte.TryParse in the stub, so the read reports ErrorFile, and the later low
        ' input must leave do at 0.
        Put("di", "x")
        Thread.Sleep(200)
        Put("di", "0")
        Thread.Sleep(300)
        Assert.Equal("0", Output())
    End Sub

    <Fact>
    Public Sub ClosingEndsTheCardThreads()
        Open()
        Assert.True(WaitFor(Function() Reading() = "1.000"))
        Form.Invoke(Sub() Form.Close())
        Assert.True(UI.Join(5000))
        Thread.Sleep(300)
        Assert.False(CType(Field("Data_Thread"), Thread).IsAlive)
        ' The testhost ignores exceptions on other threads, so the card's next Stopped is raised here.
        Field("_AiCtrl").Stop()
    End Sub

    <Fact>
    Public Sub PeakCountStaysWithItsPeak()
        ' Written before Open so the card's first Prepare reads this value.
        Put("ai", "3.785")
        Open()
        Assert.True(WaitFor(Function() Tallied(1.5) AndAlso Count(1.5) >= 2))
        ' The new peak must get its own entry in X, and the count kept for 1.5 must not drop.
        Put("ai", "3.035")
        Assert.True(WaitFor(Function() Tallied(1.2)))
        Assert.True(Count(1.5) >= 2)
    End Sub

    Private Sub Open()
        Dim created As New ManualResetEvent(False)
        UI = New Thread(Sub()
                            Form = New Form_Main
                            AddHandler Form.HandleCreated, Sub() created.Set()
                            Application.Run(Form)
                        End Sub)
        UI.Start()
        created.WaitOne()
    End Sub

    ' Answers the message that the form shows at start and returns its caption once the form has closed.
    Private Function Refusal() As String
        Open()
        Dim box As Form = Nothing
        Assert.True(WaitFor(Function()
                                box = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) TypeOf f IsNot Form_Main)
                                Return box IsNot Nothing
                            End Function))
        ' The message text is looked for among the box's private field values.
        Dim text = box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Select(Function(f) f.GetValue(box))
        Assert.Contains(Of Object)("Please select a device in control property!", text)
        Dim caption = box.Text
        box.Invoke(Sub() box.Close())
        Assert.True(UI.Join(5000))
        Return caption
    End Function

    ' Presses the DI trigger once and tells whether X holds the peak.
    Private Function Tallied(peak As Double) As Boolean
        ' Going low and then back high makes one press; the sleeps let the form see each level
        ' before the next change.
        Put("di", "0")
        Thread.Sleep(200)
        Put("di", "1")
        Thread.Sleep(300)
        Return Count(peak) > 0
    End Function

    Private Function Count(peak As Double) As Integer
        Return Form.Invoke(Function()
                               ' The search starts at index 1, so X(0) never matches; the peak
                               ' must equal the stored Double exactly, and the value returned is Y
                               ' at the same index.
                               Dim i = Array.IndexOf(Field("X"), peak, 1)
                               Return If(i > 0, Field("Y")(i), 0)
                           End Function)
    End Function

    Private Function Field(name As String) As Object
        Return GetType(Form_Main).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Private Function Reading() As String
        Return Form.Invoke(Function() Form.Lb_Data.Text)
    End Function

    Private Function Output() As String
        Return File.ReadAllText(Path.Combine(Card, "do"))
    End Function

    Private Sub Put(name As String, text As String)
        File.WriteAllText(Path.Combine(Card, "new"), text)
        ' Replacing the file whole means a reader polling it never finds it empty or half-written.
        File.Replace(Path.Combine(Card, "new"), Path.Combine(Card, name), Nothing)
    End Sub

    Private Function WaitFor(check As Func(Of Boolean)) As Boolean
        Dim watch = Diagnostics.Stopwatch.StartNew()
        While Not check()
            ' Returning False after five seconds makes Assert.True fail instead of leaving the
            ' test hanging.
            If watch.ElapsedMilliseconds > 5000 Then Return False
            Thread.Sleep(20)
        End While
        Return True
    End Function
End Class
