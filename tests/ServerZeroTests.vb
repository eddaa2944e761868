Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Client = LORVAVEX.EVRERA.BusinessLayer.CLS_ServerZeroClient

Public Class ServerZeroTests
    ''' <summary>Starts stubs/ServerZero on a loopback port and keeps the lines it prints.</summary>
    Private Class StandIn
        Implements IDisposable
        ''' <summary>
        ''' Taken from the second space-separated word of the first line the process prints, so
        ''' passing 0 leaves the choice of port to the process.
        ''' </summary>
        Public ReadOnly Port As Integer
        Public ReadOnly Lines As New ConcurrentQueue(Of String)
        Private ReadOnly _process As Process

        Public Sub New(ByVal Port As Integer)
            Dim dll As String = Path.Combine(SqlServerFixture.RepoRoot(), "stubs", "ServerZero", "bin", "Release", "net10.0", "ServerZero.dll")
            _process = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" {1}", dll, Port)) With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            Me.Port = CInt(_process.StandardOutput.ReadLine().Split(" "c)(1))
            ' Keeps reading the rest of the output into Lines, so tests can look for the server's
            ' messages and the redirected pipe does not fill. A background thread does not keep
            ' the test run alive.
            Dim drain As New Thread(Sub()
                                        Dim line As String = _process.StandardOutput.ReadLine()
                                        Do While line IsNot Nothing
                                            Lines.Enqueue(line)
                                            line = _process.StandardOutput.ReadLine()
                                        Loop
                                    End Sub) With {.IsBackground = True}
            drain.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Killing first and then waiting makes sure the process has ended before the next test
            ' starts another one.
            If Not _process.HasExited Then _process.Kill()
            _process.WaitForExit()
        End Sub
    End Class

    ''' <summary>A client whose status changes, monitoring answers, requests and responses are kept.</summary>
    Private Class Probe
        Public ReadOnly Zero As Client
        ''' <summary>
        ''' The queues are filled from event handlers while the test thread polls them, and they
        ''' keep events in the order raised.
        ''' </summary>
        Public ReadOnly Status As New ConcurrentQueue(Of Client.eStatus)
        Public ReadOnly Monitoring As New ConcurrentQueue(Of Boolean)
        Public ReadOnly Requests As New ConcurrentQueue(Of Client.Request)
        Public ReadOnly Responses As New ConcurrentQueue(Of Client.Response)

        Public Sub New(ByVal Id As String, Optional ByVal Monitorable As Boolean = True)
            Zero = New Client(New Client.Client_Info With {.Id = Id, .Module = "PRUEBAS", .Name = "Pruebas " & Id, .Monitorable = Monitorable})
            AddHandler Zero.OnStatusChange, Sub(s) Status.Enqueue(s)
            AddHandler Zero.OnMonitoring, Sub(m) Monitoring.Enqueue(m.IsMonitoring)
            AddHandler Zero.OnResquest, Sub(c, r) Requests.Enqueue(r)
            AddHandler Zero.OnResponse, Sub(c, r) Responses.Enqueue(r)
        End Sub
    End Class

    Private Shared Sub WaitUntil(ByVal Condition As Func(Of Boolean))
        ' Polls for up to five seconds and fails the test with a message instead of hanging.
        Assert.True(SpinWait.SpinUntil(Condition, 5000), "Tiempo de espera agotado")
    End Sub

    <Fact>
    Public Sub ConstructorChecksTheClientInfo()
        ' Each case leaves out one required piece: the whole info, the Id, the Module or the Name.
        Assert.Throws(Of Exception)(Function() New Client(Nothing))
        Assert.Throws(Of Exception)(Function() New Client(New Client.Client_Info With {.Module = "M", .Name = "N"}))
        Assert.Throws(Of Exception)(Function() New Client(New Client.Client_Info With {.Id = "I", .Name = "N"}))
        Assert.Throws(Of Exception)(Function() New Client(New Client.Client_Info With {.Id = "I", .Module = "M"}))
    End Sub

    <Fact>
    Public Sub ConnectRegistersAndIsMonitored()
        Using server As New StandIn(0)
            Dim a As New Probe("A")
            a.Zero.Connect("127.0.0.1", server.Port)
            WaitUntil(Function() a.Status.Contains(Client.eStatus.MONITOREANDO))
            ' Status must pass through DESCONECTADO and CONECTADO to MONITOREANDO, with one
            ' monitoring answer of True, and the server must log the registration with the
            ' client's name.
            Assert.Equal({Client.eStatus.DESCONECTADO, Client.eStatus.CONECTADO, Client.eStatus.MONITOREANDO}, a.Status.ToArray())
            Assert.Equal({True}, a.Monitoring.ToArray())
            Assert.Contains(server.Lines, Function(l) l.StartsWith("RECEIVED REGISTER_APPLICATION") AndAlso l.Contains("Pruebas A"))
            a.Zero.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub RequestReachesTheOtherClientAndItsResponseComesBack()
        Using server As New StandIn(0)
            Dim a As New Probe("A"), b As New Probe("B", False)
            a.Zero.Connect("127.0.0.1", server.Port)
            b.Zero.Connect("127.0.0.1", server.Port)
            WaitUntil(Function() a.Monitoring.Count = 1 AndAlso b.Monitoring.Count = 1)
            ' B registered as not monitorable, so its answer is False and it stays CONECTADO.
            Assert.Equal({False}, b.Monitoring.ToArray())
            Assert.Equal(Client.eStatus.CONECTADO, b.Status.Last())

            Dim request As New Client.Request With {.ResquestType = Client.eRequestType.INICIAR_PROCESO, .Data = "Año"}
            a.Zero.SendRequest(request)
            WaitUntil(Function() b.Requests.Count = 1)
            Dim received As Client.Request = b.Requests.Single()
            Assert.Equal(request.Id, received.Id)
            Assert.Equal(Client.eRequestType.INICIAR_PROCESO, received.ResquestType)
            ' The Id, the type and the non-ASCII data survive the trip to the other client.
            Assert.Equal("Año", received.Data)
            ' The dates are marked UTC, so they must be the UTC time (tests/run sets a zone other than UTC).
            Assert.InRange(received.RequestDate, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
            ' The sender does not receive its own request.
            Assert.Empty(a.Requests)

            ' The response carries the request's Id, which is what A gets back as RequestId.
            b.Zero.SendResponse(New Client.Response(received.Id) With {.OK = True})
            WaitUntil(Function() a.Responses.Count = 1)
            Assert.Equal(request.Id, a.Responses.Single().RequestId)
            Assert.True(a.Responses.Single().OK)
            Assert.InRange(a.Responses.Single().ResponseDate, Date.UtcNow.AddMinutes(-1), Date.UtcNow)

            Assert.Throws(Of Exception)(Sub() a.Zero.SendRequest(Nothing))
            Assert.Throws(Of Exception)(Sub() a.Zero.SendResponse(Nothing))
            a.Zero.Disconnect()
            b.Zero.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectStopsTheConnection()
        Using server As New StandIn(0)
            Dim a As New Probe("A")
            a.Zero.Connect("127.0.0.1", server.Port, 100)
            WaitUntil(Function() a.Monitoring.Count = 1)
            a.Zero.Disconnect()
            Assert.Equal(Client.eStatus.DESCONECTADO, a.Status.Last())
            Assert.False(a.Zero.Connecting)
            WaitUntil(Function() server.Lines.Contains("DISCONNECTED"))
            ' After Disconnect, sending throws InvalidOperationException.
            Assert.Throws(Of InvalidOperationException)(Sub() a.Zero.SendRequest(New Client.Request()))
            Thread.Sleep(500)
            ' After half a second there must still be one CONNECTED line, so Disconnect stopped
            ' any retry; StartsWith keeps DISCONNECTED lines from counting.
            Assert.Equal(1, server.Lines.Where(Function(l) l.StartsWith("CONNECTED")).Count())
            Assert.Equal(Client.eStatus.DESCONECTADO, a.Status.Last())
        End Using
    End Sub

    <Fact>
    Public Sub ConnectAgainKeepsTheNewConnection()
        Using server As New StandIn(0)
            Dim a As New Probe("A")
            For i As Integer = 1 To 20
                ' Each pass waits for one more monitoring answer, so every new Connect has to
                ' register again; n keeps this pass's count for the lambda.
                Dim n As Integer = i
                a.Zero.Connect("127.0.0.1", server.Port, 100)
                WaitUntil(Function() a.Monitoring.Count >= n)
            Next
            Thread.Sleep(300)
            ' A replaced connection must not surface as a connection error in the 300 ms after the
            ' last Connect.
            Assert.DoesNotContain(Client.eStatus.ERROR_DE_CONEXION, a.Status)
            a.Zero.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub ReconnectsOnceTheServerStarts()
        ' Takes a free port and releases it, so the first Connect finds nothing listening.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Dim a As New Probe("A")
        a.Zero.Connect("127.0.0.1", port, 200)
        WaitUntil(Function() a.Status.Contains(Client.eStatus.ERROR_DE_CONEXION))
        ' After the error the client is still trying, so starting the server process on that port
        ' must reach MONITOREANDO and end Connecting.
        Assert.True(a.Zero.Connecting)
        Using server As New StandIn(port)
            WaitUntil(Function() a.Status.Contains(Client.eStatus.MONITOREANDO))
            Assert.False(a.Zero.Connecting)
            a.Zero.Disconnect()
        End Using
    End Sub
End Class
