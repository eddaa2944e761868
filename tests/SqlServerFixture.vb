Imports System.Diagnostics

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) on a free port with a fresh data folder,
''' creates PASS, SIST and BOOK, runs the schema scripts and points [GLOBAL].CONFIG at them as
''' CLS_LIC_LOCAL.LicenciaValida would. LicenciaValida takes CONN_STRING_SIST from the Estuder
''' settings and CONN_STRING_BOOK from the System settings, so DbEstuder names SIST and DbSystem
''' names BOOK.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Used both to start the server process and in every connection string the fixture builds.
    ''' </summary>
    Public Const User As String = "evrera"
    Public Const Password As String = "Clave.2026"
    Public ReadOnly Port As Integer
    Public ReadOnly DataFolder As String
    Public ReadOnly Config As CLS_Config99
    Private ReadOnly _Server As Process

    Public Sub New()
        ' A new GUID in its 32-digit N form gives each run its own data folder.
        DataFolder = Path.Combine(Path.GetTempPath(), "evrera-sql-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(DataFolder)
        Dim standIn As String = Path.Combine(RepoRoot(), "stubs", "SqlServer", "bin", "Release", "net10.0", "SqlServer.dll")
        ' The arguments are port 0, the data folder, the user and the password; the port actually
        ' used comes back as the second word of the first output line.
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" 0 ""{1}"" {2} {3}", standIn, DataFolder, User, Password)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        _Server = Process.Start(info)
        Port = CInt(_Server.StandardOutput.ReadLine().Split(" "c)(1))
        ' Reads and discards the rest of the output so the redirected pipe does not fill.
        Dim drain As New Threading.Thread(Sub()
                                              Do While _Server.StandardOutput.ReadLine() IsNot Nothing
                                              Loop
                                          End Sub) With {.IsBackground = True}
        drain.Start()

        ' The databases are created through master; only PASS and SIST get schema scripts, and
        ' BOOK stays empty.
        For Each Database As String In {"PASS", "SIST", "BOOK"}
            SqlHelper.ExecuteNonQuery("CREATE DATABASE " & Database, ConnectionString("master"))
        Next
        SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(RepoRoot(), "src", "Database", "PASS.sql")), ConnectionString("PASS"))
        SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(RepoRoot(), "src", "Database", "SIST.sql")), ConnectionString("SIST"))

        Config = New CLS_Config99()
        Config.Username = User
        Config.Password = Password
        Config.Server = "127.0.0.1," & Port
        Config.DbSystem = "BOOK"
        Config.DbPass = "PASS"
        Config.DbEstuder = "SIST"
        Config.CONN_STRING_SIST = Config.EstuderConnectionString
        Config.CONN_STRING_PASS = Config.PassConnectionString
        Config.CONN_STRING_BOOK = Config.SystemConnectionString
        ' Code under test reads the global settings, so they must point at these databases before
        ' any test runs.
        [GLOBAL].CONFIG = Config
    End Sub

    Public Function ConnectionString(ByVal Database As String) As String
        Return String.Format("Server=127.0.0.1,{0};uid={1};pwd={2};database={3}", Port, User, Password, Database)
    End Function

    Public Shared Function RepoRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries until a folder holds src/Database. BaseDirectory ends
        ' with a separator, so it is trimmed first: GetDirectoryName of '/r/tests/bin/' would give
        ' '/r/tests/bin', while the trimmed '/r/tests/bin' gives '/r/tests'.
        Do Until Directory.Exists(Path.Combine(folder, "src", "Database"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _Server.HasExited Then _Server.Kill()
        _Server.WaitForExit()
        ' Waiting for the exit first lets the data folder be deleted with no files still held.
        Directory.Delete(DataFolder, True)
    End Sub
End Class

''' <summary>
''' Every class marked with this collection shares one fixture instance, so the server starts once,
''' and xUnit runs those classes one at a time.
''' </summary>
<CollectionDefinition("db")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
