' Plain stand-in for Server Zero, for the tests and tries of this library. Server Zero itself
' commands other applications and is not rebuilt here. This one listens on the loopback only,
' takes the envelopes of CLS_ServerZeroClient (one JSON message a line, UTF-8), answers a
' REGISTER_APPLICATION with a MONITORING_STATUS (IsMonitoring = the client's Monitorable), passes a
' REQUEST or RESPONSE on to the other connected clients and prints what it receives.
' Usage: dotnet ServerZero.dll [port]   (default 3578; 0 picks a free port)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.Json
Imports System.Threading

Public Enum MessageKind
    REQUEST = 0
    RESPONSE = 1
    REGISTER_APPLICATION = 2
    MONITORING_STATUS = 3
End Enum

Public Class Envelope
    Public Property Type As MessageKind
    Public Property Key As String
    Public Property Data As String
End Class

Public Class ClientInfo
    Public Property Monitorable As Boolean
End Class

Public Class MonitoringStatus
    Public Property IsMonitoring As Boolean
End Class

Module Program
    Private ReadOnly Clients As New List(Of StreamWriter)
    Private ReadOnly Output As New Object

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 3578)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Print("LISTENING " & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Do
            Dim tcp As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(tcp)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(tcp As TcpClient)
        Dim stream As NetworkStream = tcp.GetStream()
        Dim writer As New StreamWriter(stream, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbLf}
        Dim reader As New StreamReader(stream, Encoding.UTF8)
        SyncLock Clients
            Clients.Add(writer)
        End SyncLock
        Print("CONNECTED " & tcp.Client.RemoteEndPoint.ToString())
        Try
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Handle(line, writer)
            Loop
        Catch ex As IOException
        End Try
        SyncLock Clients
            Clients.Remove(writer)
        End SyncLock
        tcp.Close()
        Print("DISCONNECTED")
    End Sub

    Private Sub Handle(line As String, sender As StreamWriter)
        Dim message As Envelope
        Try
            message = JsonSerializer.Deserialize(Of Envelope)(line)
        Catch ex As JsonException
            Print("INVALID " & line)
            Return
        End Try
        Print("RECEIVED " & message.Type.ToString() & " " & line)
        Select Case message.Type
            Case MessageKind.REGISTER_APPLICATION
                Dim info As ClientInfo = JsonSerializer.Deserialize(Of ClientInfo)(message.Data)
                Dim status As New MonitoringStatus With {.IsMonitoring = info.Monitorable}
                Dim answer As New Envelope With {.Type = MessageKind.MONITORING_STATUS, .Key = message.Key,
                    .Data = JsonSerializer.Serialize(status)}
                Send(sender, JsonSerializer.Serialize(answer))
            Case MessageKind.REQUEST, MessageKind.RESPONSE
                Dim others As StreamWriter()
                SyncLock Clients
                    others = Clients.Where(Function(c) c IsNot sender).ToArray()
                End SyncLock
                For Each other As StreamWriter In others
                    Send(other, line)
                Next
        End Select
    End Sub

    Private Sub Send(writer As StreamWriter, line As String)
        Try
            SyncLock writer
                writer.WriteLine(line)
            End SyncLock
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Print(line As String)
        SyncLock Output
            Console.WriteLine(line)
            Console.Out.Flush()
        End SyncLock
    End Sub
End Module
