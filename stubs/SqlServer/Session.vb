' One client connection of the SQL Server stand-in: the TDS conversation (PRELOGIN, LOGIN7, SQL
' batches, RPC, transaction manager requests, attention) and the running of statements on the
' connection's own SQLite connection.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

''' <summary>What a batch or a procedure body runs with: its variables and how it ended.</summary>
Public Class ExecContext
    Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public DoneToken As Integer = &HFD ' DONE in a batch, DONEINPROC in an RPC
    Public ReturnStatus As Integer
    Public Returned As Boolean
End Class

''' <summary>What SQLite gave back for one statement.</summary>
Public Class QueryResult
    Public ReadOnly Names As New List(Of String)
    Public Decl As String()
    Public ReadOnly Rows As New List(Of Object())
    Public Affected As Integer
End Class

Public Class Session
    Private Const ProcTable As String = "__procedures"
    Private Shared ReadOnly Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Shared ReadOnly StoredDate As New Regex("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$")
    Private Shared lastTranId As Long
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private packetId As Integer
    Private db As SqliteConnection
    Private dbName As String
    Private loginDb As String
    Private tranCount As Integer
    Private tranId As Long
    Private noCount As Boolean

    Public Sub New(client As TcpClient, spid As Integer)
        Me.client = client : Me.spid = spid
        client.NoDelay = True
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                Dim w As New TdsWriter()
                Select Case type
                    Case &H12 : Prelogin(w)
                    Case &H10
                        If Not Login(msg, w) Then Send(w) : Exit Do
                    Case &H1, &H3, &HE
                        If db Is Nothing Then Exit Do
                        If (status And &H18) <> 0 Then ResetSession()
                        If type = &H1 Then
                            Dim r As New TdsReader(msg)
                            r.SkipAllHeaders()
                            RunBatch(Encoding.Unicode.GetString(msg, r.Pos, msg.Length - r.Pos), New ExecContext(), w)
                        ElseIf type = &H3 Then
                            Rpc(msg, w)
                        Else
                            TransactionRequest(msg, w)
                        End If
                        w.EndResponse()
                    Case &H6 ' attention: Mono's client sends it only once the response is in, so it is just acknowledged
                        Log("ATTENTION")
                        w.Done(&HFD, TdsWriter.DoneAttn, 0, 0)
                    Case Else : Exit Do
                End Select
                Send(w)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Log("session " & spid & " ended: " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose() ' an open transaction is rolled back
            client.Close()
        End Try
    End Sub

#Region "Packets"
    Private Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Dim first = True
        Do
            If Not ReadExact(header) Then Return Nothing
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadExact(body) Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadExact(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = stream.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a response message (type 4) in packets of the negotiated size.</summary>
    Private Sub Send(w As TdsWriter)
        Dim payload = w.ToArray()
        Dim pos = 0
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim pkt(n + 7) As Byte
            packetId = (packetId + 1) And &HFF
            pkt(0) = 4 : pkt(1) = If(last, 1, 0) : pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte(spid >> 8) : pkt(5) = CByte(spid And &HFF) : pkt(6) = CByte(packetId)
            Array.Copy(payload, pos, pkt, 8, n)
            stream.Write(pkt, 0, pkt.Length)
            pos += n
            If last Then Exit Do
        Loop
    End Sub
#End Region

#Region "Login"
    ''' <summary>PRELOGIN answer: version 11.0.2100, encryption not supported, no MARS.</summary>
    Private Sub Prelogin(w As TdsWriter)
        Dim options = {New Byte() {11, 0, &H8, &H34, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.U8(i) : w.U8(offset >> 8) : w.U8(offset) : w.U8(0) : w.U8(options(i).Length)
            offset += options(i).Length
        Next
        w.U8(&HFF)
        For Each o In options : w.Bytes(o) : Next
    End Sub

    Private Function Login(msg As Byte(), w As TdsWriter) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2)
        Dim version = msg.Skip(4).Take(4).Reverse().ToArray()
        Dim size = BitConverter.ToInt32(msg, 8)
        If size >= 512 AndAlso size <= 32767 Then packetSize = size
        Dim user = field(40)
        ' the password's bytes have their nibbles swapped and are XORed with 0xA5
        Dim pw = Encoding.Unicode.GetBytes(field(44)).Select(Function(b) CByte((((b Xor &HA5) << 4) And &HF0) Or ((b Xor &HA5) >> 4))).ToArray()
        Dim password = Encoding.Unicode.GetString(pw)
        Dim database = field(68)
        ' An empty database name in LOGIN7 always opens master here, whereas SQL Server opens the
        ' login's default database.
        If database = "" Then database = "master"
        Log(String.Format("LOGIN user={0} database={1} tds={2:X8}", user, database, BitConverter.ToInt32(msg, 4)))
        ' Only the single login given on the command line exists here; SQL Server checks the name
        ' against its own logins.
        If Not String.Equals(user, LoginUser, StringComparison.OrdinalIgnoreCase) OrElse password <> LoginPassword Then
            w.Message(True, 18456, 14, String.Format("Login failed for user '{0}'.", user))
            w.Done(&HFD, TdsWriter.DoneError, 0, 0)
            Return False
        End If
        If Not Databases.Exists(database) Then
            w.Message(True, 4060, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", database))
            w.Done(&HFD, TdsWriter.DoneError, 0, 0)
            Return False
        End If
        db = Databases.Open(database)
        dbName = database : loginDb = database
        w.EnvChange(1, database, "master")
        w.EnvChangeBytes(7, TdsWriter.Collation, {})
        w.EnvChange(2, "us_english", "")
        w.LoginAck(version)
        w.EnvChange(4, packetSize.ToString(), packetSize.ToString())
        w.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ''' <summary>A pooled connection taken again: roll back, back to the login database.</summary>
    Private Sub ResetSession()
        Log("RESET CONNECTION")
        ' Only the open transaction, NOCOUNT and the current database are reset here; SQL Server's
        ' connection reset also drops temporary objects and restores the other session settings.
        If tranCount > 0 AndAlso InSqliteTransaction Then ExecRaw("ROLLBACK")
        tranCount = 0
        noCount = False
        If Not String.Equals(dbName, loginDb, StringComparison.OrdinalIgnoreCase) Then
            db.Dispose() : db = Databases.Open(loginDb) : dbName = loginDb
        End If
    End Sub
#End Region

#Region "Requests"
    ''' <summary>RPC: sp_executesql (by ProcID 10 or by name) or a stored procedure by name; each
    ''' ends with RETURNSTATUS, RETURNVALUE for the output parameters and DONEPROC.</summary>
    Private Sub Rpc(msg As Byte(), w As TdsWriter)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Do While Not r.AtEnd
            Dim ctx As New ExecContext With {.DoneToken = &HFF}
            Dim name As String
            Dim args As New List(Of RpcParam)
            Try
                Dim n = r.U16()
                ' Only ProcID 10 is recognised; any other well-known ProcID, such as sp_prepare or
                ' sp_execute, becomes a name that is then not found, while SQL Server runs them.
                name = If(n = &HFFFF, If(r.U16() = 10, "sp_executesql", "(unknown procid)"), r.Ucs2(n))
                r.U16() ' option flags
                While Not r.AtEnd AndAlso r.Buf(r.Pos) <> &HFF AndAlso r.Buf(r.Pos) <> &HFE AndAlso r.Buf(r.Pos) <> &H80
                    args.Add(r.ReadParam())
                End While
            Catch ex As Exception
                WriteError(w, ex, &HFE)
                Return
            End Try
            Dim ok = CallProcedure(name, args, ctx, w)
            If ok Then
                Dim tail As New TdsWriter()
                Try
                    tail.ReturnStatus(ctx.ReturnStatus)
                    For i = 0 To args.Count - 1
                        If Not args(i).IsOutput Then Continue For
                        Dim v As Object = Nothing
                        ctx.Vars.TryGetValue(args(i).Name.TrimStart("@"c), v)
                        tail.ReturnValue(i, args(i).Name, args(i).Type, v)
                    Next
                    w.Append(tail)
                Catch ex As Exception
                    WriteError(w, ex, &HFF) : ok = False
                End Try
            End If
            w.Done(&HFE, TdsWriter.DoneMore Or If(ok, 0, TdsWriter.DoneError), 0, 0)
            If Not r.AtEnd Then r.U8() ' batch separator
        Loop
    End Sub

    Private Function CallProcedure(name As String, args As List(Of RpcParam), ctx As ExecContext, w As TdsWriter) As Boolean
        Dim bare = Regex.Replace(name, "^\[?(dbo|sys)\]?\.", "", RegexOptions.IgnoreCase).Trim("["c, "]"c)
        Log("RPC " & bare & "(" & String.Join(", ", args.Select(Function(a) a.Name & If(a.IsOutput, " OUT", ""))) & ")")
        Try
            If bare.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                If args.Count = 0 OrElse args(0).Value Is Nothing Then Throw New TdsError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.")
                ' The second argument, the @params declaration, is skipped unread here, so values
                ' keep the types they arrived with and are not checked against it, unlike SQL
                ' Server, which rejects an argument that is not declared there.
                For Each a In args.Skip(2)
                    ctx.Vars(a.Name.TrimStart("@"c)) = ForSqlite(a.Value)
                Next
                Return RunBatch(CStr(args(0).Value), ctx, w)
            End If
            Dim proc = FindProc(bare)
            If proc Is Nothing Then Throw New TdsError(2812, String.Format("Could not find stored procedure '{0}'.", bare))
            Dim pm As New MaskedSql(CStr(proc(0)))
            Dim decls = ProcParams(pm.Text)
            For Each a In args
                If a.Name <> "" AndAlso Not decls.Any(Function(d) d.Name.Equals(a.Name.TrimStart("@"c), StringComparison.OrdinalIgnoreCase)) Then
                    Throw New TdsError(8145, String.Format("{0} is not a parameter for procedure {1}.", a.Name, bare))
                End If
            Next
            For k = 0 To decls.Count - 1
                Dim d = decls(k)
                Dim a = args.FirstOrDefault(Function(x) x.Name.TrimStart("@"c).Equals(d.Name, StringComparison.OrdinalIgnoreCase))
                If a Is Nothing AndAlso k < args.Count AndAlso args(k).Name = "" Then a = args(k)
                If a IsNot Nothing Then
                    ctx.Vars(d.Name) = ForSqlite(a.Value)
                ElseIf d.DefaultSql IsNot Nothing Then
                    ctx.Vars(d.Name) = Scalar(pm, "SELECT " & d.DefaultSql, ctx)
                Else
                    Throw New TdsError(201, String.Format("Procedure or function '{0}' expects parameter '@{1}', which was not supplied.", bare, d.Name))
                End If
            Next
            Return RunBatch(CStr(proc(1)), ctx, w)
        Catch ex As Exception
            WriteError(w, ex, ctx.DoneToken)
            Return False
        End Try
    End Function

    ''' <summary>Transaction manager request: TM_BEGIN_XACT, TM_COMMIT_XACT, TM_ROLLBACK_XACT.</summary>
    Private Sub TransactionRequest(msg As Byte(), w As TdsWriter)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim kind = r.U16()
        Log("TM " & If(kind = 5, "BEGIN", If(kind = 7, "COMMIT", If(kind = 8, "ROLLBACK", "request " & kind))))
        Try
            Select Case kind
                Case 5
                    ' The isolation level and the transaction name are read and dropped; the
                    ' SQLite file's own locking applies instead of the level SQL Server would use.
                    r.U8() : r.BVarchar() ' isolation level, name
                    BeginTran(w)
                Case 7, 8
                    r.BVarchar()
                    Dim flags = If(r.AtEnd, 0, r.U8())
                    If kind = 7 Then
                        If tranCount > 1 Then tranCount = 1
                        CommitTran(w)
                    Else
                        RollbackTran(w)
                    End If
                    If (flags And 1) <> 0 Then BeginTran(w)
                Case Else
                    Throw New TdsError(8509, "The stand-in takes only local transactions.")
            End Select
            w.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            WriteError(w, ex, &HFD)
        End Try
    End Sub

    ''' <summary>An ERROR token and an errored DONE; SqliteException's message is SQLite's own.</summary>
    Private Sub WriteError(w As TdsWriter, ex As Exception, doneToken As Integer)
        Dim te = TryCast(ex, TdsError)
        Log("  ERROR " & ex.Message)
        w.Message(True, If(te Is Nothing, 50000, te.Number), If(te Is Nothing, 16, te.Class), ex.Message)
        ' SQLite ends a transaction by itself after some errors
        If tranCount > 0 AndAlso db IsNot Nothing AndAlso Not InSqliteTransaction Then
            tranCount = 0 : w.EnvChangeBytes(10, {}, BitConverter.GetBytes(tranId))
        End If
        w.Done(doneToken, TdsWriter.DoneMore Or TdsWriter.DoneError, 0, 0)
    End Sub
#End Region

#Region "Statements"
    ''' <summary>Runs a batch (or a procedure body) statement by statement; stops at the first
    ''' error, which has then been written. CREATE PROCEDURE takes the rest of its batch.</summary>
    Private Function RunBatch(sql As String, ctx As ExecContext, w As TdsWriter) As Boolean
        Dim m As New MaskedSql(sql)
        For Each chunk In SplitGo(m.Text)
            Dim statements = If(Regex.IsMatch(chunk, "^\s*CREATE\s+PROC(EDURE)?\b", Opt), New List(Of String) From {chunk.Trim()}, SplitStatements(chunk))
            For Each s In statements
                Log(m.Unmask(s))
                Try
                    Statement(m, s, ctx, w)
                Catch ex As Exception
                    WriteError(w, ex, ctx.DoneToken)
                    Return False
                End Try
                If ctx.Returned Then Return True
            Next
        Next
        Return True
    End Function

    Private Sub Statement(m As MaskedSql, s As String, ctx As ExecContext, w As TdsWriter)
        Dim wd = Words(s, 3).Concat({"", "", ""}).ToArray()
        Dim rest = Function(pattern As String) Regex.Replace(s, "^\s*" & pattern & "\s*", "", Opt).TrimEnd(";"c, " "c)
        Select Case True
            Case wd(0) = "USE"
                UseDatabase(m.Name(rest("USE")), w)
                w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "CREATE" AndAlso wd(1) = "DATABASE"
                Databases.Create(m.Name(Regex.Match(rest("CREATE\s+DATABASE"), "^[\w\x01\x02]+").Value))
                w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "CREATE" AndAlso (wd(1) = "PROC" OrElse wd(1) = "PROCEDURE")
                CreateProcedure(m, s)
                w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "DROP" AndAlso (wd(1) = "PROC" OrElse wd(1) = "PROCEDURE")
                Dim ifExists = wd(2) = "IF"
                Dim name = m.Name(rest("DROP\s+PROC(?:EDURE)?(?:\s+IF\s+EXISTS)?"))
                If FindProc(name) IsNot Nothing Then
                    ExecRaw("DELETE FROM " & ProcTable & " WHERE name = @a0", name)
                ElseIf Not ifExists Then
                    Throw New TdsError(3701, String.Format("Cannot drop the procedure '{0}', because it does not exist or you do not have permission.", name))
                End If
                w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "BEGIN" AndAlso wd(1).StartsWith("TRAN")
                BeginTran(w) : w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "COMMIT"
                CommitTran(w) : w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "ROLLBACK"
                ' A ROLLBACK that names a savepoint still rolls back the whole transaction and
                ' zeroes the count here, whereas SQL Server rolls back only to that savepoint.
                RollbackTran(w) : w.Done(ctx.DoneToken, TdsWriter.DoneMore, 0, 0)
            Case wd(0) = "SET" AndAlso wd(1).StartsWith("@")
                Dim a = Regex.Match(s, "^\s*SET\s+@(\w+)\s*=\s*(.*?);?\s*$", Opt)
                If Not a.Success Then Throw New TdsError(102, "Incorrect syntax near 'SET'.", 15)
                Assign(a.Groups(1).Value, Scalar(m, "SELECT " & a.Groups(2).Value, ctx), ctx)
            Case wd(0) = "SET"
                ' SET NOCOUNT is kept; other options (SET ANSI_NULLS ON, SET TRANSACTION ISOLATION LEVEL …) are ignored
                If Not Regex.IsMatch(s, "^\s*SET(\s+\w+|\s*,){1,6}\s*;?\s*$", Opt) Then Throw New TdsError(102, "Incorrect syntax near 'SET'.", 15)
                If wd(1) = "NOCOUNT" Then noCount = wd(2) = "ON"
            Case wd(0) = "DECLARE"
                For Each part In SplitTopLevel(rest("DECLARE"), ","c)
                    Dim d = Regex.Match(part, "^\s*@(\w+)\s+(?:AS\s+)?(\w+)(?:\s*\([^)]*\))?\s*(?:=\s*(.*))?$", Opt)
                    ' Table variables are refused here, whereas SQL Server accepts DECLARE @t
                    ' TABLE (…).
                    If Not d.Success OrElse d.Groups(2).Value.ToUpperInvariant() = "TABLE" Then Throw New TdsError(102, "Incorrect syntax near '" & part.Trim() & "'.", 15)
                    ctx.Vars(d.Groups(1).Value) = If(d.Groups(3).Success, Scalar(m, "SELECT " & d.Groups(3).Value, ctx), Nothing)
                Next
            Case wd(0) = "RETURN"
                Dim e = rest("RETURN")
                ctx.ReturnStatus = If(e = "", 0, CInt(ToInt64(If(Scalar(m, "SELECT " & e, ctx), 0L))))
                ctx.Returned = True
            Case wd(0) = "SELECT" AndAlso Regex.IsMatch(s, "^\s*SELECT\s+@\w+\s*=", Opt)
                SelectAssign(m, s, ctx)
            Case Else
                Query(m, s, ctx, w)
        End Select
    End Sub

    ''' <summary>A statement handed on to SQLite; a result set goes out in full or not at all.</summary>
    Private Sub Query(m As MaskedSql, s As String, ctx As ExecContext, w As TdsWriter)
        Dim res = RunSqlite(m, s, ctx)
        If res.Names.Count > 0 Then
            Dim types = ResultTypes(res)
            Dim rs As New TdsWriter()
            rs.ColMetadata(res.Names, types)
            For Each row In res.Rows : rs.Row(types, row) : Next
            rs.Done(ctx.DoneToken, TdsWriter.DoneMore Or If(noCount, 0, TdsWriter.DoneCount), &HC1, res.Rows.Count)
            w.Append(rs)
        Else
            ' Only INSERT, DELETE and UPDATE report a row count here; any other statement without
            ' a result set gets a DONE with no count, unlike SQL Server, which also counts for
            ' example a MERGE.
            Dim curCmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, Words(s, 1)(0)) ' DBCMD 0xC3, 0xC4, 0xC5
            Dim counted = curCmd >= 0 AndAlso Not noCount
            w.Done(ctx.DoneToken, TdsWriter.DoneMore Or If(counted, TdsWriter.DoneCount, 0), If(curCmd >= 0, &HC3 + curCmd, 0), If(counted, res.Affected, 0))
        End If
    End Sub

    Private Function RunSqlite(m As MaskedSql, masked As String, ctx As ExecContext) As QueryResult
        Dim rewritten = Rewrite(masked, m)
        Dim res As New QueryResult()
        Using cmd = db.CreateCommand()
            cmd.CommandText = m.Unmask(rewritten)
            For Each v In Variables(rewritten)
                If Not ctx.Vars.ContainsKey(v) Then Throw New TdsError(137, String.Format("Must declare the scalar variable ""@{0}"".", v), 15)
                cmd.Parameters.AddWithValue("@" & v, If(ctx.Vars(v), DBNull.Value))
            Next
            Using rd = cmd.ExecuteReader()
                For i = 0 To rd.FieldCount - 1 : res.Names.Add(rd.GetName(i)) : Next
                If rd.FieldCount > 0 Then res.Decl = DeclaredTypes(cmd.CommandText, rd.FieldCount)
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    rd.GetValues(row)
                    res.Rows.Add(row)
                End While
                res.Affected = rd.RecordsAffected
            End Using
        End Using
        Return res
    End Function

    ''' <summary>The declared types of a query's columns, with their lengths (the provider's
    ''' GetDataTypeName drops "(50)" and "(18,2)").</summary>
    Private Function DeclaredTypes(sql As String, n As Integer) As String()
        Dim result(n - 1) As String
        Dim stmt As sqlite3_stmt = Nothing
        Dim tail As String = Nothing
        If raw.sqlite3_prepare_v2(db.Handle, sql, stmt, tail) = raw.SQLITE_OK AndAlso stmt IsNot Nothing Then
            Using stmt
                For i = 0 To Math.Min(n, raw.sqlite3_column_count(stmt)) - 1
                    result(i) = raw.sqlite3_column_decltype(stmt, i).utf8_to_string()
                Next
            End Using
        End If
        Return result
    End Function

    ''' <summary>SQL Server types for a result: the declared type where it says one, else what all
    ''' the column's values are (integer, real, text; stored datetimes read back as DATETIME).</summary>
    Private Function ResultTypes(res As QueryResult) As List(Of ColType)
        Dim types As New List(Of ColType)
        For i = 0 To res.Names.Count - 1
            Dim col = i
            Dim values = res.Rows.Select(Function(r) r(col)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
            If values.Any(Function(v) TypeOf v Is Byte()) Then Throw New TdsError(50000, "The stand-in does not return binary data (column '" & res.Names(i) & "').")
            Dim t = ColType.FromDeclared(res.Decl(i))
            If t Is Nothing Then
                If values.Any(Function(v) TypeOf v Is String) Then
                    ' A column without a declared type takes its type from its values, unlike SQL
                    ' Server, which types a column by its expression. An empty or all-null column
                    ' becomes NVARCHAR, and a text column becomes DATETIME only when every value
                    ' has the stored date form.
                    t = New ColType(If(values.All(Function(v) TypeOf v Is String AndAlso StoredDate.IsMatch(CStr(v))), SqlKind.DateTime, SqlKind.NVarChar))
                ElseIf values.Any(Function(v) TypeOf v Is Double) Then
                    t = New ColType(SqlKind.Float)
                ElseIf values.Count > 0 Then
                    t = New ColType(SqlKind.Int)
                Else
                    t = New ColType(SqlKind.NVarChar)
                End If
            End If
            ' An integer column is widened to BIGINT only when some value falls outside the INT
            ' range, so here the same query can give INT or BIGINT depending on the data.
            If t.Kind = SqlKind.Int AndAlso values.Any(Function(v) TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue)) Then t.Kind = SqlKind.BigInt
            If t.Kind = SqlKind.NVarChar AndAlso values.Any(Function(v) ToText(v).Length > 4000) Then t.MaxChars = -1
            types.Add(t)
        Next
        Return types
    End Function

    Private Function Scalar(m As MaskedSql, masked As String, ctx As ExecContext) As Object
        Dim res = RunSqlite(m, masked, ctx)
        If res.Rows.Count = 0 OrElse TypeOf res.Rows(0)(0) Is DBNull Then Return Nothing
        Return res.Rows(0)(0)
    End Function

    Private Sub Assign(name As String, value As Object, ctx As ExecContext)
        If Not ctx.Vars.ContainsKey(name) Then Throw New TdsError(137, String.Format("Must declare the scalar variable ""@{0}"".", name), 15)
        ctx.Vars(name) = value
    End Sub

    ''' <summary>SELECT @a = expr, @b = expr [FROM …]: the last row's values go to the variables.</summary>
    Private Sub SelectAssign(m As MaskedSql, s As String, ctx As ExecContext)
        Dim body = Regex.Replace(s, "^\s*SELECT\s+", "", Opt).TrimEnd(";"c, " "c)
        Dim fromAt = Regex.Matches(body, "\bFROM\b", RegexOptions.IgnoreCase).Cast(Of Match)().
            Where(Function(x) body.Take(x.Index).Count(Function(c) c = "("c) = body.Take(x.Index).Count(Function(c) c = ")"c)).
            Select(Function(x) x.Index).DefaultIfEmpty(body.Length).First()
        Dim names As New List(Of String), exprs As New List(Of String)
        For Each item In SplitTopLevel(body.Substring(0, fromAt), ","c)
            Dim a = Regex.Match(item, "^\s*@(\w+)\s*=\s*(.*)$", Opt)
            If Not a.Success Then Throw New TdsError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.")
            names.Add(a.Groups(1).Value) : exprs.Add(a.Groups(2).Value)
        Next
        Dim res = RunSqlite(m, "SELECT " & String.Join(", ", exprs) & " " & body.Substring(fromAt), ctx)
        For k = 0 To names.Count - 1
            If res.Rows.Count > 0 Then
                Dim v = res.Rows(res.Rows.Count - 1)(k)
                Assign(names(k), If(TypeOf v Is DBNull, Nothing, v), ctx)
            Else
                Assign(names(k), ctx.Vars.GetValueOrDefault(names(k)), ctx)
            End If
        Next
    End Sub

    ''' <summary>Runs plain SQLite SQL with positional values @a0, @a1, …</summary>
    Private Function ExecRaw(sql As String, ParamArray args As Object()) As List(Of Object())
        Using cmd = db.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To args.Length - 1 : cmd.Parameters.AddWithValue("@a" & i, args(i)) : Next
            Dim rows As New List(Of Object())
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    rd.GetValues(row)
                    rows.Add(row)
                End While
            End Using
            Return rows
        End Using
    End Function
#End Region

#Region "Databases, procedures, transactions"
    Private Sub UseDatabase(name As String, w As TdsWriter)
        If Not Databases.Exists(name) Then Throw New TdsError(911, String.Format("Database '{0}' does not exist. Make sure that the name is entered correctly.", name))
        If tranCount > 0 Then Throw New TdsError(226, "The stand-in does not change database inside a transaction.")
        Dim opened = Databases.Open(name)
        db.Dispose() : db = opened
        w.EnvChange(1, name, dbName)
        dbName = name
    End Sub

    ''' <summary>CREATE PROC[EDURE] [dbo.]name [(]@a INT, @b NVARCHAR(50) OUTPUT[)] AS [BEGIN] … [END],
    ''' kept as parameter list and body text in the database's own procedure table.</summary>
    Private Sub CreateProcedure(m As MaskedSql, s As String)
        Dim d = Regex.Match(s, "^\s*CREATE\s+PROC(?:EDURE)?\s+((?:dbo\s*\.\s*)?[\w\x01\x02]+)(.*?)(?<!@\w+\s+)\bAS\b(.*)$", Opt)
        If Not d.Success Then Throw New TdsError(102, "Incorrect syntax near 'PROCEDURE'.", 15)
        Dim name = m.Name(d.Groups(1).Value)
        ProcParams(d.Groups(2).Value) ' checks the list now
        Dim body = d.Groups(3).Value.Trim()
        Dim block = Regex.Match(body, "^BEGIN\b(?!\s+TRAN)(.*)\bEND\s*;?$", Opt)
        If block.Success Then body = block.Groups(1).Value
        ' Procedures are kept as rows of a table named __procedures in each database file, not in
        ' a system catalog as in SQL Server; the table is created by the first CREATE PROCEDURE.
        ExecRaw("CREATE TABLE IF NOT EXISTS " & ProcTable & " (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT NOT NULL, body TEXT NOT NULL)")
        If FindProc(name) IsNot Nothing Then Throw New TdsError(2714, String.Format("There is already an object named '{0}' in the database.", name))
        ExecRaw("INSERT INTO " & ProcTable & " VALUES (@a0, @a1, @a2)", name, m.Unmask(d.Groups(2).Value), m.Unmask(body))
    End Sub

    ''' <summary>A stored procedure's (parameter list, body), or Nothing.</summary>
    Private Function FindProc(name As String) As Object()
        If ExecRaw("SELECT 1 FROM sqlite_master WHERE name = @a0", ProcTable).Count = 0 Then Return Nothing
        Return ExecRaw("SELECT params, body FROM " & ProcTable & " WHERE name = @a0", name).FirstOrDefault()
    End Function

    Private ReadOnly Property InSqliteTransaction As Boolean
        Get
            Return raw.sqlite3_get_autocommit(db.Handle) = 0
        End Get
    End Property

    Private Sub BeginTran(w As TdsWriter)
        If tranCount = 0 Then
            ExecRaw("BEGIN")
            tranId = Interlocked.Increment(lastTranId)
            w.EnvChangeBytes(8, BitConverter.GetBytes(tranId), {})
        End If
        tranCount += 1
    End Sub

    Private Sub CommitTran(w As TdsWriter)
        If tranCount = 0 Then Throw New TdsError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If tranCount = 1 Then
            ExecRaw("COMMIT")
            w.EnvChangeBytes(9, {}, BitConverter.GetBytes(tranId))
        End If
        tranCount -= 1
    End Sub

    Private Sub RollbackTran(w As TdsWriter)
        If tranCount = 0 Then Throw New TdsError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If InSqliteTransaction Then ExecRaw("ROLLBACK")
        tranCount = 0
        w.EnvChangeBytes(10, {}, BitConverter.GetBytes(tranId))
    End Sub
#End Region
End Class
