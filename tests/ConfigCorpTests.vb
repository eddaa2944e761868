Imports System.Xml

Public Class ConfigCorpTests
    Implements IDisposable
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "evrera-" & Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' These are the names of 25 string properties. CallByName sets and reads each one by late
    ''' binding, so every property is covered without writing each call out.
    ''' </summary>
    Private Shared ReadOnly Properties As String() = {"Server", "Username", "Password", "DbSystem", "ServerPassword", "UsernamePassword", "PasswordPassword",
        "DbPass", "ServerEstuder", "UsernameEstuder", "PasswordEstuder", "DbEstuder", "LicenseServer", "LicenseUsername", "LicensePassword", "DbLicense",
        "DbConsoftServer", "DbConsoftUser", "DbConsoftPassword", "DbConsoftDataBase", "LicenseCode", "ProjectCode", "ProjectName", "LicenseObjectId", "LicenseSerial"}

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Function Plain(Config As CLS_ConfigCorp) As String
        ' The whole file is AES256 text, so decrypting it gives the XML.
        Return CLS_Encryption.AES256_Decrypt(File.ReadAllText(Config.ConfigFileName))
    End Function

    <Fact>
    Public Sub ReadOfAMissingFileWritesEveryKeyEncrypted()
        ' The file name is Folder plus the given name plus "_config_corp.xml". Reading a missing
        ' file writes a full default file.
        Dim config As New CLS_ConfigCorp("Ventas", Folder)
        config.Read()
        Assert.Equal(Path.Combine(Folder, "Ventas_config_corp.xml"), config.ConfigFileName)
        Dim doc As New XmlDocument()
        doc.LoadXml(Plain(config))
        ' Expected are 21 value-bearing elements under system/database, in document order.
        ' LicenseCode and the other project fields sit there too. Only the four license-database
        ' fields sit under license.
        Assert.Equal("server username password serverpassword usernamepassword passwordpassword serverestuder usernameestuder passwordestuder " &
                     "dbsystem dbpass dbestuder licensecode projectcode projectname licenseobjectid licenseserial dbconsoftserver dbconsoftuser " &
                     "dbconsoftpassword dbconsoftdatabase|server username password database",
                     String.Join(" ", doc.SelectNodes("/setup/system/database/*[@value]").Cast(Of XmlNode).Select(Function(n) n.Name)) & "|" &
                     String.Join(" ", doc.SelectNodes("/setup/license/*[@value]").Cast(Of XmlNode).Select(Function(n) n.Name)))
    End Sub

    <Fact>
    Public Sub SaveThenReadGivesEveryGroupBack()
        Dim config As New CLS_ConfigCorp("Ventas", Folder)
        config.Read()
        For Each name As String In Properties
            ' CallType.Let assigns through the property setter, the same path normal code uses.
            CallByName(config, name, CallType.Let, name & " valor")
        Next
        config.Save()
        ' Even after the outer decryption no "valor" is visible, so each value is also encrypted
        ' inside the file.
        Assert.DoesNotContain("valor", Plain(config))

        Dim read As New CLS_ConfigCorp("Ventas", Folder)
        read.Read()
        For Each name As String In Properties
            Assert.Equal(name & " valor", CallByName(read, name, CallType.Get))
        Next
        ' The CONN_STRING_ names are expected to give the same strings as the ConnectionString
        ' properties.
        Assert.Equal(read.SystemConnectionString, read.CONN_STRING_SIST)
        Assert.Equal(read.DbConsoftConnectionString, read.CONN_STRING_CONSOFT)
    End Sub

    <Fact>
    Public Sub PlainXmlIsReadAndRewrittenEncrypted()
        Dim config As New CLS_ConfigCorp("Ventas", Folder)
        ' The server value is encrypted with the value cipher, while username is plain text.
        ' Reading gives SRV01 and an empty username. The file is rewritten encrypted with the same
        ' XML inside.
        Dim xml As String = "<setup><system><database><server value=""" & CLS_Encryption.Encrypt("SRV01") &
                            """ /><username value=""texto plano"" /></database></system></setup>"
        File.WriteAllText(config.ConfigFileName, xml)
        config.Read()
        Assert.Equal("SRV01", config.Server)
        Assert.Equal("", config.Username)
        Assert.Equal(xml, Plain(config))
    End Sub

    <Fact>
    Public Sub ConnectionStringsWithAndWithoutUser()
        ' Leading and trailing spaces in Server are trimmed. Groups with a user get User Id and
        ' Password. Pass and Consoft have no user here, so they get Integrated Security=SSPI.
        Dim config As New CLS_ConfigCorp() With {.Server = " SRV01 ", .Username = "app", .Password = "p", .DbSystem = "Main",
            .ServerPassword = "SRV02", .DbPass = "Pass", .DbConsoftServer = "SRV03", .DbConsoftDataBase = "Consoft",
            .LicenseServer = "LIC", .LicenseUsername = "lu", .LicensePassword = "lp", .DbLicense = "Lic"}
        Assert.Equal("Server=SRV01;Database=Main;User Id=app;Password=p;", config.SystemConnectionString)
        Assert.Equal("Server=SRV02;Database=Pass;Integrated Security=SSPI;", config.PassConnectionString)
        Assert.Equal("Server=SRV03;Database=Consoft;Integrated Security=SSPI;", config.DbConsoftConnectionString)
        Assert.Equal("Server=LIC;Database=Lic;User Id=lu;Password=lp;", config.LicenseConnectionString)
    End Sub

    <Fact>
    Public Sub CopyGivesAnEqualSeparateObject()
        Dim config As New CLS_ConfigCorp("Ventas", Folder)
        For Each name As String In Properties
            CallByName(config, name, CallType.Let, name & " valor")
        Next
        ' The copy must be a separate object. Changing its Server afterwards leaves the original's
        ' value untouched.
        Dim copy As CLS_ConfigCorp = config.Copy()
        Assert.NotSame(config, copy)
        Assert.Equal(config.ConfigFileName, copy.ConfigFileName)
        For Each name As String In Properties
            Assert.Equal(name & " valor", CallByName(copy, name, CallType.Get))
        Next
        copy.Server = "OTRO"
        Assert.Equal("Server valor", config.Server)
    End Sub

    <Fact>
    Public Sub VerifyConnectionToDatabasesThrowsItsLongMessage()
        ' The listener grabs a free port and stops at once, so nothing listens there and the
        ' connection fails.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim config As New CLS_ConfigCorp() With {.Server = "127.0.0.1," & port, .Username = "u", .Password = "p", .DbSystem = "SIST"}
        ' The failure is expected as a plain Exception. Its message starts with the list of
        ' possible causes and ends with the underlying error text.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() config.VerifyConnectionToDatabases())
        Assert.StartsWith("Se ha producido un error. Posibles causas:", ex.Message)
        Assert.EndsWith("error: Imposible encontrar el server", ex.Message)
    End Sub
End Class
