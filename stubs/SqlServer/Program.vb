' Stand-in for SQL Server, for the tests and tries of LORVAVEX.EVRERA (SQL Server cannot be had
' here). It speaks TDS on 127.0.0.1 to the library's System.Data.SqlClient (Mono's, without
' encryption) and hands the SQL on to SQLite, one file per database in a data folder. It serves
' only what the project's own SQL and its tries need: one SQL login, SQL batches, sp_executesql
' and stored procedures, transactions, result sets with SQL Server types, errors, CREATE DATABASE.
'
' Run:    dotnet SqlServer.dll <port> <dataFolder> <user> <password>     (port 0 = any free port)
' Prints: "LISTENING <port>" once it accepts connections, then one line per statement received.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite

Public Module Program
    Public Const ServerName As String = "SQLSTANDIN"
    Public DataFolder As String
    Public LoginUser As String
    Public LoginPassword As String
    Private ReadOnly LogQueue As New BlockingCollection(Of String)(10000)

    Function Main(args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("usage: dotnet SqlServer.dll <port> <dataFolder> <user> <password>")
            Return 2
        End If
        DataFolder = Path.GetFullPath(args(1))
        LoginUser = args(2)
        LoginPassword = args(3)
        Directory.CreateDirectory(DataFolder)
        If Not Databases.Exists("master") Then Databases.Create("master")

        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("LISTENING " & CType(listener.LocalEndpoint, IPEndPoint).Port)
        Console.Out.Flush()
        ' Log lines go out from their own thread, so a reader that stops reading stdout slows
        ' nothing down (lines past the queue's size are dropped).
        Dim logger As New Thread(Sub()
                                     For Each line In LogQueue.GetConsumingEnumerable()
                                         Console.WriteLine(line)
                                     Next
                                 End Sub) With {.IsBackground = True}
        logger.Start()

        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            spid += 1
            Dim session As New Session(client, spid)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Public Sub Log(text As String)
        text = Regex.Replace(text, "\s+", " ").Trim()
        If text.Length > 200 Then text = text.Substring(0, 200) & "…"
        LogQueue.TryAdd(text)
    End Sub
End Module

''' <summary>The SQLite files, one a database: &lt;dataFolder&gt;/&lt;lower-case name&gt;.db.</summary>
Public Module Databases
    Public Function FileOf(name As String) As String
        If Not Regex.IsMatch(name, "^\w+$") Then Throw New TdsError(911, String.Format("Database '{0}' does not exist. Make sure that the name is entered correctly.", name))
        Return Path.Combine(DataFolder, name.ToLowerInvariant() & ".db")
    End Function

    Public Function Exists(name As String) As Boolean
        Return Regex.IsMatch(name, "^\w+$") AndAlso File.Exists(FileOf(name))
    End Function

    Public Sub Create(name As String)
        If Exists(name) Then Throw New TdsError(1801, String.Format("Database '{0}' already exists. Choose a different database name.", name))
        Using c = Open(name, True)
            Using cmd = c.CreateCommand()
                cmd.CommandText = "PRAGMA journal_mode=WAL"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Opens a database. A statement that finds the file locked by another connection's
    ''' writer is retried for up to 10 s (the provider's Default Timeout) before it fails.</summary>
    Public Function Open(name As String, Optional create As Boolean = False) As SqliteConnection
        Dim cs As New SqliteConnectionStringBuilder With {
            .DataSource = FileOf(name), .Mode = If(create, SqliteOpenMode.ReadWriteCreate, SqliteOpenMode.ReadWrite),
            .Pooling = False, .DefaultTimeout = 10, .ForeignKeys = True}
        Dim c As New SqliteConnection(cs.ToString())
        c.Open()
        Return c
    End Function
End Module
