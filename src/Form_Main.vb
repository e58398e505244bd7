' Samples an analog input in timed runs and shows a processed reading on the form. Two background
' threads started at load share the sample arrays, extremes and Timer: one repeats short
' acquisitions around a 100 ms sleep, and the other polls bit 0 of digital port 0 and keeps an
' acquisition running while that bit stays low. AiCtrl_DataReady turns each buffer into a scaled
' value and records it. AiCtrl_Stopped runs on the UI thread, tallies each run's peak in X and Y,
' and updates Lb_Data.
Imports Automation.BDaq
Imports System.Threading
Imports System.Threading.Thread
Imports System.IO
Public Class Form_Main
    Dim ReadDI As New Thread(AddressOf ReadPort)     '高电平时检测数据
    Dim Data_Thread As New Thread(AddressOf Data)
    Dim FlgRun As Boolean
    Dim FlgCheck As Boolean                        '端口初始化
    Dim portData1 As Byte                           '端口返回的值
    ''' <summary>
    ''' Extremes start at -5 or 0.001 for maxima and 5 for minima, so the first recorded value
    ''' replaces them.
    ''' </summary>
    Dim Max, Min, MaxShow, MaxShow_OK, MaxShow1, MinShow As Double
    Dim Values(), ValueShows(), ValueShows_OK(), Temp() As Double
    Dim NumberValues As Integer = 0
    Dim NumberValuesShow As Integer = 0
    Dim NumberValuesShow_NG As Integer = 0
    Dim NumberValuesShow_OK As Integer = 0
    Dim MaxNumber As Integer = 500
    ''' <summary>
    ''' X holds distinct run peaks in ascending order and Y holds their counts at matching indexes,
    ''' starting from slot 1.
    ''' </summary>
    Dim X(0) As Double
    Dim Y(0) As Integer
    Dim Timer As Long
    Dim Data_Offset As Double = 0.003567
    Dim Value_ave As Double = 0
    'sw   - 用于写入 Stream
    Dim sw As StreamWriter
    'path - Stream 地址
    Dim path As String
    'TxtName - txt 名
    Dim TxtName As String
    Dim SaveData As String
    Dim SaveTime As String
    Dim File_name As String
    Private Sub Form_Main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Both worker loops check FlgCheck only at the top of each pass, so they stop after the
        ' pass they are in.
        FlgCheck = False
    End Sub

    Private Sub Form_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MaxShow1 = -5
        '采样端口初始化
        If Not AiCtrl.Initialized Then
            MessageBox.Show("Please select a device in control property!", "StaticAi")
            Close()
            Return
        End If
        ' Temp is sized to the full buffer capacity so that GetData can always copy a whole batch
        ' into it.
        ReDim Temp(AiCtrl.BufferCapacity - 1)
        If Not DiCtrl.Initialized Then
            MessageBox.Show("Please select a device in control property!", "StaticDi")
            Close()
            Return
        End If
        If Not DoCtrl.Initialized Then
            MessageBox.Show("Please select a device in control property!", "StaticDo")
            Close()
            Return
        End If
        ' FlgCheck must be set before the threads start, or both loops would exit at once.
        FlgCheck = True
        Data_Thread.Start()
        ReadDI.Start()
    End Sub
    Public Sub Data()
        While FlgCheck
            NumberValues = 0
            NumberValuesShow = 0
            ReDim Values(100)
            ReDim ValueShows(100)
            Max = -5
            MaxShow = -5
            AiCtrl.Prepare()
            AiCtrl.Start()
            Timer = Now.Ticks \ TimeSpan.TicksPerMillisecond
            Sleep(100)
            ' Timer ends up as the elapsed milliseconds around the sleep, and AiCtrl_Stopped
            ' compares that figure against 100.
            Timer = Now.Ticks \ TimeSpan.TicksPerMillisecond - Timer
            AiCtrl.Stop()
        End While
    End Sub
    Private Sub ReadPort()
        While FlgCheck
            '读取电磁炉上传的数据
            Dim ec As ErrorCode
            Dim value As Byte = 0
            ec = DiCtrl.Read(0, value)

            ' On a read error this thread ends, so edge detection stops while the Data loop keeps
            ' running.
            If ec <> ErrorCode.Success Then
                Exit Sub
            End If
            '检测上升沿
            If (value And 1) = 0 Then
                If Not FlgRun Then
                    FlgRun = True
                    ReDim Values(300)
                    ReDim ValueShows(200)
                    ReDim ValueShows_OK(200)
                    Max = 0.001
                    Min = 5
                    MaxShow = 0.001
                    MaxShow_OK = 0.001
                    MinShow = 5
                    ' Writes 2 to digital output port 0 at the start of every run.
                    DoCtrl.Write(0, 2)
                    AiCtrl.Prepare()

                    Timer = Now.Ticks \ TimeSpan.TicksPerMillisecond

                    AiCtrl.Start()

                End If
            Else
                '检测下降沿  
                If FlgRun Then
                    portData1 = 0
                    FlgRun = False
                    DiCtrl.Read(0, portData1)
                    Timer = Now.Ticks \ TimeSpan.TicksPerMillisecond - Timer
                    ' The run's peak is copied before Stop so that the Stopped handler sees it
                    ' even if MaxShow is reset afterwards.
                    MaxShow1 = MaxShow
                    AiCtrl.Stop()

                    '检测完成
                End If
            End If
            Sleep(1)
        End While
    End Sub
    Private Sub AiCtrl_DataReady(ByVal sender As Object, ByVal e As Automation.BDaq.BfdAiEventArgs) Handles AiCtrl.DataReady
        Dim i As Integer
        Dim Value As Double = 0
        Dim ValueShow As Double = 0

        AiCtrl.GetData(e.Count, Temp)

        '电压值
        For i = 0 To e.Count - 1
            Value += Temp(i)
        Next
        ' Averages the batch, subtracts 0.035, divides by 2.5 and rounds to 3 places: a mean of
        ' 2.535 gives (2.535 - 0.035) / 2.5 = 1.000.
        Value = Math.Round((Value / e.Count - 0.035) / 2.5, 3)
        If Value < 0 Then
            Value = Math.Abs(Value)
        End If
        If Min > Value Then
            Min = Value
        End If
        ' Storing stops at Length - 1, so the last slot stays empty and Max covers only stored
        ' values, while Min keeps updating.
        If NumberValues < Values.Length - 1 Then
            If Max < Value Then
                Max = Value
            End If
            Values(NumberValues) = Value
            NumberValues += 1
        End If

        '电流电压值
        For i = 0 To e.Count - 1

            ValueShow += Temp(i)
        Next
        ValueShow = Math.Round((ValueShow / e.Count - 0.035) / 2.5, 3)
        If ValueShow < 0 Then
            ValueShow = Math.Abs(ValueShow)
        End If
        If MinShow > ValueShow Then
            MinShow = ValueShow
        End If
        If NumberValuesShow < ValueShows.Length - 1 Then
            If MaxShow < ValueShow Then
                MaxShow = ValueShow
            End If
            ValueShows(NumberValuesShow) = ValueShow
            NumberValuesShow += 1

        End If

    End Sub

    Private Delegate Sub ShowValue(ByVal sender As Object, ByVal e As Automation.BDaq.BfdAiEventArgs)

    Private Sub AiCtrl_Stopped(ByVal sender As Object, ByVal e As BfdAiEventArgs) Handles AiCtrl.Stopped
        ' Timer is the run length in ms, and runs under 100 ms leave the display unchanged, as
        ' does a run that ends after the form has closed.
        If Timer < 100 Or Not FlgCheck Then Exit Sub
        If Me.InvokeRequired Then
            Dim newCallBack As New ShowValue(AddressOf AiCtrl_Stopped)
            Me.Invoke(newCallBack, New Object() {sender, e})
            Return
        End If
        '统计重复数字
        Dim i, j As Integer
        Dim flg As Boolean = False
        ' Index 0 of X and Y never holds a result, and the sort below uses X(0) and Y(0) as swap space.
        For i = 1 To X.Length - 1
            ' X values are rounded to 3 places when stored, and peaks are already rounded, so an
            ' equal peak raises that entry's count.
            If X(i) = MaxShow1 Then
                flg = True
                Y(i) += 1
                Exit For
            End If
        Next
        If Not flg Then
            ' Growing both arrays by one keeps X and Y the same length.
            ReDim Preserve X(X.Length)
            ReDim Preserve Y(Y.Length)
            X(X.Length - 1) = Math.Round(MaxShow1, 3)
            Y(Y.Length - 1) = 1
        End If
        '排序
        For i = 1 To X.Length - 2
            For j = i To X.Length - 1
                If X(i) > X(j) Then
                    X(0) = X(i)
                    X(i) = X(j)
                    X(j) = X(0)
                    Y(0) = Y(i)
                    Y(i) = Y(j)
                    Y(j) = Y(0)
                End If
            Next
        Next

        Dim ii As Integer
        ' The loop leaves Value_ave holding ValueShows(NumberValuesShow - 1). With nothing stored
        ' it keeps its earlier value.
        For ii = 0 To NumberValuesShow - 1
            Value_ave = ValueShows(ii)
        Next

        '显示
        Lb_Data.Text = Value_ave.ToString("#0.000")
    End Sub

End Class
