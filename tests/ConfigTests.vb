Imports System.Xml

Public Class ConfigTests
    Implements IDisposable
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "evrera-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Function NewConfig() As CLS_Config99
        ' Each config points at its own file in Folder, away from any other test's file.
        Return New CLS_Config99() With {.ConfigFileName = Path.Combine(Folder, "SystemConfig.xml")}
    End Function

    <Fact>
    Public Sub ReadOfAMissingFileWritesItEncrypted()
        Dim before As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Folder
        Try
            ' With no file name set, the config uses "SystemConfig.xml" in the current directory,
            ' which is why that directory is switched to Folder.
            Dim config As New CLS_Config99()
            config.Read()
        Finally
            Environment.CurrentDirectory = before
        End Try
        Dim text As String = File.ReadAllText(Path.Combine(Folder, "SystemConfig.xml"))
        ' The missing file is written as base64 AES256 output, never as plain XML.
        Assert.True(Funciones.IsBase64String(text))
        Dim doc As New XmlDocument()
        doc.LoadXml(CLS_Encryption.AES256_Decrypt(text))
        ' The decrypted file is expected to hold these counts of value-bearing elements in its two
        ' sections.
        Assert.Equal(17, doc.SelectNodes("configSystemSettings/xmlConfig/xmlSystem_Parameter/*[@value]").Count)
        Assert.Equal(4, doc.SelectNodes("configSystemSettings/xmlmConfig/*[@value]").Count)
    End Sub

    <Fact>
    Public Sub SaveThenReadGivesTheValuesBack()
        Dim config As CLS_Config99 = NewConfig()
        config.Read()
        config.Server = "SRV1" : config.Username = "app" : config.Password = "x"
        config.ServerPassword = "SRV2" : config.UsernamePassword = "pu" : config.PasswordPassword = "pp"
        config.ServerEstuder = "SRV3" : config.UsernameEstuder = "eu" : config.PasswordEstuder = "ep"
        config.DbSystem = "BOOK" : config.DbPass = "PASS" : config.DbEstuder = "SIST"
        config.LicenseServer = "LIC" : config.LicenseUsername = "lu" : config.LicensePassword = "lp" : config.DbLicense = "LDB"
        config.LicenseCode = "C1" : config.ProjectCode = "P1" : config.ProjectName = "Proyecto" : config.LicenseObjectId = "O1" : config.LicenseSerial = "S1"
        config.Save()
        ' "SRV1" is not visible even after the outer decryption, so each value is encrypted a
        ' second time on its own.
        Assert.DoesNotContain("SRV1", CLS_Encryption.AES256_Decrypt(File.ReadAllText(config.ConfigFileName)))

        Dim read As CLS_Config99 = NewConfig()
        read.Read()
        ' The four connection strings are compared along with the plain fields, so Read must
        ' rebuild them the same way the setters did.
        For Each name As String In {"Server", "Username", "Password", "ServerPassword", "UsernamePassword", "PasswordPassword", "ServerEstuder",
                                    "UsernameEstuder", "PasswordEstuder", "DbSystem", "DbPass", "DbEstuder", "LicenseServer", "LicenseUsername",
                                    "LicensePassword", "DbLicense", "LicenseCode", "ProjectCode", "ProjectName", "LicenseObjectId", "LicenseSerial",
                                    "SystemConnectionString", "PassConnectionString", "EstuderConnectionString", "LicenseConnectionString"}
            Assert.Equal(CallByName(config, name, CallType.Get), CallByName(read, name, CallType.Get))
        Next
        ' Once ServerPassword and its login are set, the Pass string uses them instead of the main
        ' server.
        Assert.Equal("Server=SRV2;uid=pu;pwd=pp;database=PASS;Connect Timeout=500", read.PassConnectionString)
    End Sub

    <Fact>
    Public Sub PlainXmlFileIsReadAndRewrittenEncrypted()
        Dim config As CLS_Config99 = NewConfig()
        ' The server holds a value-cipher string and the user holds plain text. Plain text reads
        ' as empty, and the file is rewritten encrypted with its XML unchanged.
        Dim xml As String = "<configSystemSettings><xmlConfig><xmlSystem_Parameter><xmlSystemServer value=""" & CLS_Encryption.Encrypt("SRV1") &
                            """/><xmlSystemServerUser value=""texto plano""/></xmlSystem_Parameter></xmlConfig></configSystemSettings>"
        File.WriteAllText(config.ConfigFileName, xml)
        config.Read()
        Assert.Equal("SRV1", config.Server)
        Assert.Equal("", config.Username)
        Assert.Equal(xml, CLS_Encryption.AES256_Decrypt(File.ReadAllText(config.ConfigFileName)))
    End Sub

    <Fact>
    Public Sub SettersBuildTheConnectionStrings()
        Dim config As CLS_Config99 = NewConfig()
        config.Server = " SRV1 "
        config.DbSystem = "MAIN"
        ' Without a Username, the system string uses Integrated Security with an empty
        ' AttachDBFilename, and Server is trimmed. SqlConnectionStringBuilder reads its database
        ' keyword as InitialCatalog.
        Assert.Equal("Server=SRV1;Integrated Security=SSPI;AttachDBFilename="""";database=MAIN;Connect Timeout=500", config.SystemConnectionString)
        Assert.Equal("MAIN", New System.Data.SqlClient.SqlConnectionStringBuilder(config.SystemConnectionString).InitialCatalog)
        config = NewConfig()
        config.ServerPassword = "SRVP" : config.UsernamePassword = "pu" : config.PasswordPassword = "pp"
        config.DbPass = "PASS"
        ' With a login, the uid/pwd form is used with the same 500 timeout.
        Assert.Equal("Server=SRVP;uid=pu;pwd=pp;database=PASS;Connect Timeout=500", config.PassConnectionString)
        config = NewConfig()
        config.Server = " SRV1 "
        config.Username = "app"
        config.Password = "w"
        config.DbSystem = "MAIN"
        config.DbPass = "PASS"
        config.DbEstuder = "SIST"
        ' Password is set twice, and only the last value, x, appears in the strings.
        config.Password = "x"
        Assert.Equal("Server=SRV1;uid=app;pwd=x;database=MAIN;Connect Timeout=500", config.SystemConnectionString)
        ' A blank Password or Estuder server takes the main server and login, and follows it until set on its own.
        Assert.Equal("Server=SRV1;uid=app;pwd=x;database=PASS;Connect Timeout=500", config.PassConnectionString)
        Assert.Equal("Server=SRV1;uid=app;pwd=x;database=SIST;Connect Timeout=500", config.EstuderConnectionString)
        ' Setting UsernameEstuder detaches Estuder from the main login. It keeps pwd=x, taken
        ' before the change. Pass is still blank and follows the main login, so it picks up the
        ' new Password y.
        config.UsernameEstuder = "eu"
        config.Password = "y"
        Assert.Equal("Server=SRV1;uid=app;pwd=y;database=PASS;Connect Timeout=500", config.PassConnectionString)
        Assert.Equal("Server=SRV1;uid=eu;pwd=x;database=SIST;Connect Timeout=500", config.EstuderConnectionString)
        config.LicenseServer = "LIC" : config.LicenseUsername = "lu" : config.LicensePassword = "lp" : config.DbLicense = "LDB"
        ' The license string has no Connect Timeout part, unlike the other three.
        Assert.Equal("Server=LIC;uid=lu;pwd=lp;database=LDB", config.LicenseConnectionString)
    End Sub

    <Fact>
    Public Sub CopyGivesAnEqualSeparateObject()
        Dim config As CLS_Config99 = NewConfig()
        config.Username = "app" : config.Password = "x" : config.Server = "SRV1" : config.DbSystem = "MAIN" : config.LicenseCode = "C1"
        ' The copy keeps the derived connection string, the file name and LicenseCode. Changing
        ' the copy's Server does not reach the original.
        Dim copy As CLS_Config99 = config.Copy()
        Assert.NotSame(config, copy)
        Assert.Equal(config.SystemConnectionString, copy.SystemConnectionString)
        Assert.Equal(config.ConfigFileName, copy.ConfigFileName)
        Assert.Equal("C1", copy.LicenseCode)
        copy.Server = "OTRO"
        Assert.Equal("SRV1", config.Server)
    End Sub
End Class
