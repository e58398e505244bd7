' Stand-in for the data-acquisition card and its .NET library: no device, only a card folder that
' the environment variable BDAQ_CARD names, with one file a control (ai, di, do).

Public Enum ErrorCode
    Success = 0
    ErrorBusy = 1
    ErrorFile = 2
End Enum

<TypeConverter(GetType(DeviceStateStreamerConverter))>
Public Class DeviceStateStreamer
    Public ReadOnly Device As String
    Public Sub New(device As String)
        Me.Device = device
    End Sub
End Class

Public Class DeviceStateStreamerConverter
    Inherits TypeConverter
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        Return New DeviceStateStreamer(value)
    End Function
End Class

Public Class DaqCtrl
    Inherits Component
    Public Property _StateStream As DeviceStateStreamer
    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub
    Protected ReadOnly Property FilePath As String
        Get
            Return Path.Combine(Environment.GetEnvironmentVariable("BDAQ_CARD"), _StateStream.Device)
        End Get
    End Property
    Public ReadOnly Property Initialized As Boolean
        Get
            Return _StateStream IsNot Nothing AndAlso Environment.GetEnvironmentVariable("BDAQ_CARD") IsNot Nothing AndAlso File.Exists(FilePath)
        End Get
    End Property
End Class

Public Class BfdAiEventArgs
    Inherits EventArgs
    Public ReadOnly Property Count As Integer
    Public Sub New(count As Integer)
        Me.Count = count
    End Sub
End Class

Public Class BufferedAiCtrl
    Inherits DaqCtrl
    Public Event DataReady As EventHandler(Of BfdAiEventArgs)
    Public Event Stopped As EventHandler(Of BfdAiEventArgs)
    Private Samples(), Block(9) As Double
    Private Run As Thread
    Public Sub New(container As IContainer)
        MyBase.New(container)
    End Sub
    Public ReadOnly Property BufferCapacity As Integer
        Get
            Return Block.Length
        End Get
    End Property
    Public Function Prepare() As ErrorCode
        Try
            Samples = Array.ConvertAll(File.ReadAllText(FilePath).Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries), Function(s) Double.Parse(s, CultureInfo.InvariantCulture))
            Return If(Samples.Length > 0, ErrorCode.Success, ErrorCode.ErrorFile)
        Catch ex As Exception
            Samples = Nothing
            Return ErrorCode.ErrorFile
        End Try
    End Function
    Public Function Start() As ErrorCode
        SyncLock Me
            If Run IsNot Nothing OrElse Samples Is Nothing OrElse Samples.Length = 0 Then Return ErrorCode.ErrorBusy
            Run = New Thread(AddressOf Acquire) With {.IsBackground = True}
            Run.Start(Samples)
        End SyncLock
        Return ErrorCode.Success
    End Function
    ' Raises DataReady for each block of samples in turn, every 10 ms, wrapping round the file.
    Private Sub Acquire(data As Object)
        Dim samples() As Double = data, i As Integer
        While Run Is Thread.CurrentThread
            Thread.Sleep(10)
            For k = 0 To Block.Length - 1
                Block(k) = samples(i Mod samples.Length)
                i += 1
            Next
            RaiseEvent DataReady(Me, New BfdAiEventArgs(Block.Length))
        End While
    End Sub
    Public Function GetData(count As Integer, data() As Double) As ErrorCode
        Array.Copy(Block, data, count)
        Return ErrorCode.Success
    End Function
    Public Function [Stop]() As ErrorCode
        Dim running As Thread
        SyncLock Me
            running = Run
            Run = Nothing
        End SyncLock
        If running IsNot Nothing Then running.Join()
        RaiseEvent Stopped(Me, New BfdAiEventArgs(0))
        Return ErrorCode.Success
    End Function
End Class

Public Class InstantDiCtrl
    Inherits DaqCtrl
    Public Sub New(container As IContainer)
        MyBase.New(container)
    End Sub
    ''' <summary>
    ''' The port argument is ignored here and the whole file is the one value, whereas the library
    ''' reads the port it is given.
    ''' </summary>
    Public Function Read(port As Integer, ByRef data As Byte) As ErrorCode
        Try
            Return If(Byte.TryParse(File.ReadAllText(FilePath), data), ErrorCode.Success, ErrorCode.ErrorFile)
        Catch ex As IOException
            Return ErrorCode.ErrorFile
        End Try
    End Function
End Class

Public Class InstantDoCtrl
    Inherits DaqCtrl
    Public Sub New(container As IContainer)
        MyBase.New(container)
    End Sub
    ''' <summary>
    ''' The port argument is ignored here and the file is overwritten, whereas the library writes
    ''' the port it is given.
    ''' </summary>
    Public Function Write(port As Integer, data As Byte) As ErrorCode
        File.WriteAllText(FilePath, data)
        Return ErrorCode.Success
    End Function
End Class
