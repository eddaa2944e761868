Imports System.Net
Imports System.Net.Sockets

Public Class BusinessLayerTests
    Implements IDisposable
    ''' <summary>
    ''' Each instance gets its own uniquely named temp folder. xUnit builds a new instance for every
    ''' test, so no two tests share files.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "evrera-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it also removes the "sub" and "Logs" folders that tests
        ' create inside Folder.
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' The properties cover string, integer, boolean, Color and TimeSpan. This lets one object
    ''' check each kind of value through the XML round trip.
    ''' </summary>
    Public Class Ajustes
        Public Property Nombre As String
        Public Property Edad As Integer
        Public Property Activo As Boolean
        Public Property Fondo As Drawing.Color
        Public Property Duracion As TimeSpan
    End Class

    ''' <summary>Listens on a free loopback port; the action serves the first client.</summary>
    Private Shared Function Serve(Action As Action(Of NetworkStream)) As Integer
        ' Port 0 lets the operating system pick a free loopback port. The real port can only be
        ' read from LocalEndpoint after Start.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' The accept runs on a background task, so Serve returns the port before any client
        ' connects. Only the first client is served, and then the listener stops.
        Threading.Tasks.Task.Run(Sub()
                                     Using client As TcpClient = listener.AcceptTcpClient()
                                         Action(client.GetStream())
                                     End Using
                                     listener.Stop()
                                 End Sub)
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Shared Function Receive(Stream As NetworkStream) As String
        ' One Read returns whatever bytes have arrived, at most 256. Receive gets one chunk, which
        ' is enough for the short messages these tests send.
        Dim buffer(255) As Byte
        Return Text.Encoding.ASCII.GetString(buffer, 0, Stream.Read(buffer, 0, buffer.Length))
    End Function

    Private Shared Sub Send(Stream As NetworkStream, Message As String)
        Dim data As Byte() = Text.Encoding.ASCII.GetBytes(Message)
        Stream.Write(data, 0, data.Length)
    End Sub

    <Fact>
    Public Sub MonthNamesAndDates()
        Assert.Equal("Enero", CLS_DateTime.GetMonthName_ESMX(1))
        Assert.Equal("Diciembre", CLS_DateTime.GetMonthName_ESMX(12))
        ' Month numbers outside 1 to 12 are expected to give Nothing rather than an exception.
        Assert.Null(CLS_DateTime.GetMonthName_ESMX(0))
        Assert.Null(CLS_DateTime.GetMonthName_ESMX(13))
        ' The value "5.3.24" is read day first with a two-digit year, giving 5 March 2024. The ISO
        ' form and Nothing are both rejected with FormatException.
        Assert.Equal(New Date(2024, 3, 5), CLS_DateTime.ParseExact("5.3.24"))
        Assert.Equal(New Date(2024, 12, 25), CLS_DateTime.ParseExact("25/12/2024"))
        Assert.Throws(Of FormatException)(Function() CLS_DateTime.ParseExact("2024-12-25"))
        Assert.Throws(Of FormatException)(Function() CLS_DateTime.ParseExact(Nothing))
    End Sub

    <Fact>
    Public Sub EntityXmlSavesAndLoadsThroughTheMapping()
        ' FieldMapping renames property Nombre to element NOMBRE_COMPLETO. The file is asked for
        ' as "ajustes.cfg" but expected on disk as "ajustes.xml", so the extension is replaced.
        Dim xml As New CLS_EntityObject.EntityXml("ajustes.cfg", Folder, "Config", Nothing) With {
            .FieldMapping = New Hashtable From {{"Nombre", "NOMBRE_COMPLETO"}}}
        xml.Save(New Ajustes With {.Nombre = "Ana", .Edad = 42, .Activo = True, .Fondo = Drawing.Color.Red, .Duracion = New TimeSpan(1, 2, 3, 4)})
        Assert.Contains("<NOMBRE_COMPLETO>Ana</NOMBRE_COMPLETO>", File.ReadAllText(Path.Combine(Folder, "ajustes.xml")))

        Dim read As New Ajustes()
        xml.Load(read)
        Assert.Equal("Ana", read.Nombre)
        Assert.Equal(42, read.Edad)
        Assert.True(read.Activo)
        ' Colors are compared by ARGB value because Color equality also compares the known-color
        ' name, which need not survive the XML round trip.
        Assert.Equal(Drawing.Color.Red.ToArgb(), read.Fondo.ToArgb())
        Assert.Equal(New TimeSpan(1, 2, 3, 4), read.Duracion)
    End Sub

    <Fact>
    Public Sub EntityXmlLoadWithoutFileWritesTheObject()
        ' The "sub" folder does not exist yet and the file name has no extension. Load must cope
        ' with both.
        Dim xml As New CLS_EntityObject.EntityXml("nuevo", Path.Combine(Folder, "sub"), Nothing, Nothing)
        Dim first As New Ajustes With {.Nombre = "Luis", .Edad = 7}
        ' Loading with no file on disk leaves the object unchanged and writes its values out. The
        ' second Load, on an empty object, then reads Luis and 7 back.
        xml.Load(first)
        Assert.Equal("Luis", first.Nombre)
        Dim read As New Ajustes()
        xml.Load(read)
        Assert.Equal("Luis", read.Nombre)
        Assert.Equal(7, read.Edad)
    End Sub

    <Fact>
    Public Sub FillEntityObjectTurnsNullIntoEmptyText()
        Dim table As New DataTable()
        table.Columns.Add("Nombre", GetType(String))
        table.Columns.Add("Edad", GetType(Integer))
        ' DBNull in Nombre becomes an empty string. Activo has no column in the row, so its True
        ' value is left as it was.
        table.Rows.Add(DBNull.Value, 5)
        Dim target As New Ajustes With {.Nombre = "x", .Activo = True}
        Call New CLS_EntityObject().FillEntityObject(target, table.Rows(0))
        Assert.Equal("", target.Nombre)
        Assert.Equal(5, target.Edad)
        Assert.True(target.Activo)
    End Sub

    <Fact>
    Public Sub EventLogAppendsToTheDayFile()
        Dim before As String = Environment.CurrentDirectory
        ' AppendToLogFile works relative to the current directory. The directory is pointed at
        ' Folder and restored in Finally even if a write throws.
        Environment.CurrentDirectory = Folder
        Try
            CLS_EventLog.AppendToLogFile("primero")
            CLS_EventLog.AppendToLogFile("segundo")
        Finally
            Environment.CurrentDirectory = before
        End Try
        ' The day file name uses today's date in yyyyMMdd form under a Logs folder. Two appends
        ' give exactly two lines, in call order.
        Dim lines As String() = File.ReadAllLines(Path.Combine(Folder, "Logs", "Logs." & Date.Now.ToString("yyyyMMdd") & ".log"))
        Assert.Equal(2, lines.Length)
        ' Each line ends in a space followed by the message, so anything the log adds comes before
        ' it.
        Assert.EndsWith(" primero", lines(0))
        Assert.EndsWith(" segundo", lines(1))
        Assert.True(CLS_EventLog.WriteToEventLog("prueba", "EvreraPruebas"))
    End Sub

    <Fact>
    Public Sub SupportServiceModelTakesTheFirstUsableEndpoint()
        ' Three endpoints are written, with a comment node before them. The first has no contract
        ' and the second has a relative address. The third names the contract in lower case and is
        ' the one expected, so contract matching ignores case.
        Dim config As String = Path.Combine(Folder, "Servicio.dll.config")
        File.WriteAllText(config, "<configuration><system.serviceModel><client><!-- comentario -->" &
            "<endpoint address=""https://127.0.0.1/sin-contrato"" />" &
            "<endpoint address=""relativa"" bindingConfiguration=""malo"" contract=""IServicio"" />" &
            "<endpoint address=""https://127.0.0.1/servicio.svc"" bindingConfiguration=""enlace"" contract=""iservicio"" />" &
            "</client></system.serviceModel></configuration>")
        Dim model As New CLS_SupportServiceModel("IServicio", config)
        Assert.Equal(New Uri("https://127.0.0.1/servicio.svc"), model.EndpointAddress_.Uri)
        Assert.Equal("enlace", model.WSHttpBinding_.Name)
        ' The https endpoint's binding takes its name from bindingConfiguration and uses
        ' TransportWithMessageCredential security.
        Assert.Equal(ServiceModel.SecurityMode.TransportWithMessageCredential, model.WSHttpBinding_.Security.Mode)

        ' An unknown contract leaves both values Nothing without throwing. A missing config file
        ' throws FileNotFoundException.
        model = New CLS_SupportServiceModel("IOtro", config)
        Assert.Null(model.EndpointAddress_)
        Assert.Null(model.WSHttpBinding_)
        Assert.Throws(Of FileNotFoundException)(Function() New CLS_SupportServiceModel("IServicio", Path.Combine(Folder, "no.config")))
    End Sub

    <Fact>
    Public Sub SimpleMessageGetsTheReplyInAscii()
        ' The server replies "eco:" plus what it received. ASCII encoding turns the ñ in "año"
        ' into "?", so the reply is "eco:a?o".
        Dim port As Integer = Serve(Sub(s) Send(s, "eco:" & Receive(s)))
        Assert.Equal("eco:a?o", CLS_Sockets.SimpleMessage("127.0.0.1", port, "año"))
    End Sub

    <Fact>
    Public Sub SimpleMessageErrors()
        ' The server reads the message and then stays silent for 1500 ms. The 200 passed below is
        ' far shorter, so the call ends in an IOException.
        Dim port As Integer = Serve(Sub(s)
                                        Receive(s)
                                        Threading.Thread.Sleep(1500)
                                    End Sub)
        Assert.Throws(Of IOException)(Function() CLS_Sockets.SimpleMessage("127.0.0.1", port, 200, "hola"))
        ' Waiting lets the server task finish and stop its listener. The next connection to the
        ' same port is then refused.
        Threading.Thread.Sleep(1500)
        ' Nothing listens there now: the socket error comes as a plain Exception.
        Assert.IsType(Of Exception)(Record.Exception(Function() CLS_Sockets.SimpleMessage("127.0.0.1", port, "hola")))
    End Sub

    <Fact>
    Public Sub MultipleMessageReadsUntilCarriageReturn()
        ' The reply arrives in two writes 300 ms apart. MultipleMessage keeps reading until a
        ' carriage return, so it returns both parts joined, "unodos" plus vbCr.
        Dim port As Integer = Serve(Sub(s)
                                        Receive(s)
                                        Send(s, "uno")
                                        Threading.Thread.Sleep(300)
                                        Send(s, "dos" & vbCr)
                                    End Sub)
        Assert.Equal("unodos" & vbCr, CLS_Sockets.MultipleMessage("127.0.0.1", port, 2000, "hola"))
    End Sub
End Class
