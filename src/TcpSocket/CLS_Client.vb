Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace TcpSocket
''' <summary>
''' TCP client that sends and receives one message a line (UTF-8 text ended by a line feed). It
''' connects in the background and keeps reconnecting until Disconnect.
''' </summary>
Public Class CLS_Client
    Public Class ServerConnectionEventArgs
        Inherits EventArgs

        Public Sub New(ByVal IsConnected As Boolean, ByVal Message As String)
            Me.IsConnected = IsConnected
            Me.Message = Message
        End Sub

        Public ReadOnly Property IsConnected As Boolean
        Public ReadOnly Property Message As String
    End Class

    Public Event OnServerConnection(sender As CLS_Client, e As ServerConnectionEventArgs)
    Public Event OnReceive(sender As CLS_Client, data As String)

    Private ReadOnly _lock As New Object
    Private _stop As ManualResetEvent
    Private _tcp As TcpClient
    Private _writer As StreamWriter

    ''' <summary>
    ''' True from Connect until a connection is made, and again while it reconnects.
    ''' </summary>
    Public ReadOnly Property Connecting As Boolean

    Public Sub Connect(ByVal HostName As String, ByVal Port As Integer, ByVal ReconnectionTime As Integer)
        Disconnect()
        Dim stopSignal As New ManualResetEvent(False)
        _stop = stopSignal
        _Connecting = True
        Dim worker As New Thread(Sub() Run(HostName, Port, ReconnectionTime, stopSignal)) With {.IsBackground = True}
        worker.Start()
    End Sub

    Public Sub Disconnect()
        SyncLock _lock
            If _stop IsNot Nothing Then _stop.Set()
            _Connecting = False
            If _tcp IsNot Nothing Then _tcp.Close()
            _tcp = Nothing
            _writer = Nothing
        End SyncLock
    End Sub

    Public Sub Send(ByVal Data As String)
        SyncLock _lock
            If _writer Is Nothing Then Throw New InvalidOperationException("No hay conexión con el servidor")
            _writer.Write(Data & vbLf)
        End SyncLock
    End Sub

    Private Sub Run(ByVal HostName As String, ByVal Port As Integer, ByVal ReconnectionTime As Integer, ByVal stopSignal As ManualResetEvent)
        Do
            Dim message As String
            Dim tcp As New TcpClient()
            Try
                tcp.Connect(HostName, Port)
                If Not SetSocket(stopSignal, tcp) Then
                    tcp.Close()
                    Exit Do
                End If
                RaiseEvent OnServerConnection(Me, New ServerConnectionEventArgs(True, "Conectado a " & HostName & ":" & Port))
                Dim reader As New StreamReader(tcp.GetStream(), Encoding.UTF8)
                Do
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    RaiseEvent OnReceive(Me, line)
                Loop
                message = "Se perdió la conexión con el servidor"
            Catch ex As Exception
                message = ex.Message
            End Try
            tcp.Close()
            If Not SetSocket(stopSignal, Nothing) Then Exit Do
            RaiseEvent OnServerConnection(Me, New ServerConnectionEventArgs(False, message))
        Loop Until stopSignal.WaitOne(ReconnectionTime)
    End Sub

    ''' <summary>
    ''' Makes tcp (or no socket, while it reconnects) the one Send writes to, unless Disconnect has
    ''' stopped this worker: a stopped worker leaves the state of a later Connect alone.
    ''' </summary>
    Private Function SetSocket(ByVal stopSignal As ManualResetEvent, ByVal tcp As TcpClient) As Boolean
        SyncLock _lock
            If stopSignal.WaitOne(0) Then Return False
            _tcp = tcp
            _writer = If(tcp Is Nothing, Nothing, New StreamWriter(tcp.GetStream(), New UTF8Encoding(False)) With {.AutoFlush = True})
            _Connecting = tcp Is Nothing
            Return True
        End SyncLock
    End Function
End Class
End Namespace
