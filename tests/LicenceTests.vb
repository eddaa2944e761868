''' <summary>
''' Runs the licence check against a licence server address where nothing listens, and requires it
''' to fail with -1 while still leaving the connection settings pointed at the fixture's databases.
''' The settings copy the fixture's server and credentials, and add a licence folder and a licence
''' database, before Read is called.
''' </summary>
<Collection("db")>
Public Class LicenceTests
    Private ReadOnly Db As SqlServerFixture

    Public Sub New(ByVal fixture As SqlServerFixture)
        Db = fixture
    End Sub

    <Fact>
    Public Sub TheCheckRefusesWhenNoLicenceServerAnswersAndStillPointsTheSettingsAtTheDatabases()
        Dim folder As String = Path.Combine(Db.DataFolder, "licencia") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Dim config As New CLS_Config99("PRUEBA", folder) With {.Username = SqlServerFixture.User, .Password = SqlServerFixture.Password}
        config.Server = [GLOBAL].CONFIG.Server
        config.DbSystem = "BOOK" : config.DbPass = "PASS" : config.DbEstuder = "SIST"
        config.LicenseUsername = SqlServerFixture.User : config.LicensePassword = SqlServerFixture.Password : config.DbLicense = "LICENCIAS"
        ' A listener on port 0 gets a free port from the system, and stopping it at once leaves
        ' that port closed.
        Dim closed As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        closed.Start()
        config.LicenseServer = "127.0.0.1," & CType(closed.LocalEndpoint, Net.IPEndPoint).Port
        closed.Stop()
        config.Read()

        Dim code As String = Nothing, objectId As String = Nothing, master As Integer
        Assert.Equal(-1, CLS_LIC_LOCAL.LicenciaValida(config, "PRUEBA", 1, code, objectId, master))
        Assert.Equal(config.EstuderConnectionString, config.CONN_STRING_SIST)
        Assert.Equal(config.PassConnectionString, [GLOBAL].CONFIG.CONN_STRING_PASS)
        Assert.Equal("PRUEBA", [GLOBAL].CONFIG.CLAVE_SISTEMA)
        Assert.True(SqlHelper.VerifyDatabaseConnection([GLOBAL].CONFIG.CONN_STRING_SIST))
    End Sub
End Class
