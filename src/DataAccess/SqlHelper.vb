Imports System.Data.SqlClient
Imports System.Text
Imports System.Net
Imports LORVAVEX.EVRERA.Clases
Imports LORVAVEX.EVRERA.Data.GeneralTables

Namespace DataAccess
    ''' <summary>
    ''' Shared helpers that send SQL text, stored procedures and maintenance statements to SQL
    ''' Server and return a DataTable, DataSet, scalar, reader or affected-row count. Most overloads
    ''' that take a connection string first check whether the shared _CHKConnections holder is set
    ''' and whether GetCHKConnections maps that string to one of its three connections. On a match
    ''' the command runs on that already-open connection inside its transaction; otherwise a new
    ''' connection is opened and closed around the call. Most failures are written to the console
    ''' and rethrown as a plain Exception with only a message and no InnerException, so SqlException
    ''' cannot be caught above these calls.
    ''' </summary>
    Public Class SqlHelper


#Region "Constants"
        Public Const VWBaseName As String = "uvw_Query_"
#End Region

#Region "Variables"
        ''' <summary>
        ''' Because it is Shared, one value serves every caller and thread in the process. While it
        ''' is Nothing, each overload that tests it skips GetCHKConnections and opens its own
        ''' connection. Once it is set, its connections must already be open, and any connection
        ''' GetCHKConnections inspects must not be Nothing.
        ''' </summary>
        Public Shared _CHKConnections As CLS_CHKConnections

        ''' <summary>
        ''' Exposes the same field as a property. GetSchemaTable tests this property while the other
        ''' methods test the field directly, but both read the one shared value.
        ''' </summary>
        Public Shared Property CHKConnections As CLS_CHKConnections
            Get
                Return _CHKConnections
            End Get
            Set(value As CLS_CHKConnections)
                _CHKConnections = value
            End Set
        End Property

#End Region
        ''' <summary>
        ''' Picks the held connection-and-transaction pair whose connection string contains the
        ''' database named by ConnectionString, or returns Nothing. It does not test _CHKConnections
        ''' for Nothing itself, so callers check that first. The held connections are tried in a
        ''' fixed order (Ebook, then Estuder, then Password), and the first whose connection string
        ''' contains the name wins. Matching is a plain substring test, so a name such as Sales also
        ''' matches a held string whose catalog is SalesArchive, and whichever of those is checked
        ''' first is returned.
        ''' </summary>
        Public Shared Function GetCHKConnections(ConnectionString As String) As System.Tuple(Of SqlConnection, SqlTransaction)

            ' SqlConnectionStringBuilder throws ArgumentException for a string it cannot parse,
            ' and that exception propagates to the caller of this method.
            Dim sqlbuilder As New SqlConnectionStringBuilder(ConnectionString)
            Dim DatabaseName As String = Nothing

            'When we have the database name in the connectionstring as a property
            If Not sqlbuilder Is Nothing Then DatabaseName = sqlbuilder.InitialCatalog
            ' InitialCatalog is filled from either the Initial Catalog or the Database keyword, so
            ' the manual search below runs only when neither keyword produced a name.
            If Not String.IsNullOrEmpty(DatabaseName) Then
                If _CHKConnections.ConnectionEbook.ConnectionString.Contains(DatabaseName) Then
                    Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionEbook, _CHKConnections.TransactionEbook)
                ElseIf _CHKConnections.ConnectionEstuder.ConnectionString.Contains(DatabaseName) Then
                    Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionEstuder, _CHKConnections.TransactionEstuder)
                ElseIf _CHKConnections.ConnectionPassword.ConnectionString.Contains(DatabaseName) Then
                    Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionPassword, _CHKConnections.TransactionPassword)
                End If

                'When connection string is defined properly
            ElseIf ConnectionString.Contains(p.a(-863869075)) Then
                ' The name is read by position. StartIndex lands 16 characters after the start of
                ' the first p.a(-863869075) match, and the length runs to the next p.a(-863844272)
                ' found from there. For example, a match at index 10 gives StartIndex 26, and a
                ' terminator at 34 gives length 8, covering characters 26 to 33. If no terminator
                ' follows, IndexOf returns -1, the length goes negative and Substring throws
                ' ArgumentOutOfRangeException.
                Dim StartIndex As Integer = ConnectionString.IndexOf(p.a(-863869075)) + 16
                Dim _DatabaseName As String = ConnectionString.Substring(StartIndex, ConnectionString.IndexOf(p.a(-863844272), StartIndex) - StartIndex)
                If _DatabaseName IsNot Nothing Then
                    ' Applies the same ordered substring test as above to the name cut out of the
                    ' raw string.
                    If _CHKConnections.ConnectionEbook.ConnectionString.Contains(_DatabaseName) Then
                        Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionEbook, _CHKConnections.TransactionEbook)
                    ElseIf _CHKConnections.ConnectionEstuder.ConnectionString.Contains(_DatabaseName) Then
                        Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionEstuder, _CHKConnections.TransactionEstuder)
                    ElseIf _CHKConnections.ConnectionPassword.ConnectionString.Contains(_DatabaseName) Then
                        Return New System.Tuple(Of SqlConnection, SqlTransaction)(_CHKConnections.ConnectionPassword, _CHKConnections.TransactionPassword)
                    End If
                End If
            End If

            ' Nothing tells callers that no held connection applies, and they fall back to opening
            ' a new SqlConnection from the string.
            Return Nothing
        End Function
        ''' <summary>
        ''' Convenience overload that fixes the command timeout at 90 seconds and passes no
        ''' parameters.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, ConnectionString As String) As DataTable
            Return ExecuteDatatable(SelectStatement, ConnectionString, 90)
        End Function

        ''' <summary>
        ''' Forwards a Nothing parameter table, so no SqlParameters are added.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, ConnectionString As String, CommandTimeout As Integer) As DataTable
            Return ExecuteDatatable(SelectStatement, Nothing, ConnectionString, CommandTimeout)
        End Function

        ''' <summary>
        ''' Runs a select with optional named parameters and returns every row in one DataTable. An
        ''' empty SQL text or connection string is rejected before any connection work.
        ''' GetCHKConnections is evaluated twice, once in the test and again to fetch the pair, and
        ''' each call re-parses the connection string. On the held path the table is filled on the
        ''' shared connection and its transaction; otherwise a connection is opened, used and
        ''' disposed inside the Using block.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, Parameters As Hashtable, ConnectionString As String, CommandTimeout As Integer) As DataTable
            Try
                If String.IsNullOrEmpty(SelectStatement) OrElse String.IsNullOrEmpty(ConnectionString) Then
                    Throw New Exception(p.a(-863869182))
                End If

                If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(ConnectionString) IsNot Nothing Then
                    Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(ConnectionString)
                    If Not conn Is Nothing Then
                        Dim ds As New DataTable
                        ' The held transaction is passed with the connection because SqlClient
                        ' refuses to run a command on a connection with a pending local
                        ' transaction unless the command is enlisted in it. The connection is
                        ' neither opened nor closed here, so it has to be open already.
                        Using Command As New SqlCommand(SelectStatement, conn.Item1, conn.Item2)
                            Command.CommandTimeout = CommandTimeout
                            Call AddSqlParameters(Command, Parameters)
                            Using da As New SqlDataAdapter(Command)
                                ' Fill leaves an already-open connection open, so the shared
                                ' connection stays usable for the next call.
                                da.Fill(ds)
                            End Using
                        End Using
                        Return ds
                    End If
                Else

                    Dim ds As New DataTable
                    ' Disposing the connection at the end of the Using block closes it or returns
                    ' it to the pool. The filled DataTable stays valid because it holds its own
                    ' copy of the rows.
                    Using Connection As New SqlConnection(ConnectionString)
                        Connection.Open()
                        Dim Command As New SqlCommand(SelectStatement, Connection)
                        Command.CommandTimeout = CommandTimeout
                        If Parameters IsNot Nothing Then
                            Call AddSqlParameters(Command, Parameters)
                        End If
                        Dim da As New SqlDataAdapter(Command)
                        da.Fill(ds)
                        If Not Command Is Nothing Then
                            Command.Dispose()
                        End If
                        If Not da Is Nothing Then
                            da.Dispose()
                        End If
                    End Using
                    Return ds
                End If

                Return Nothing
            Catch ex As Exception
                ' The same prefixed text goes to the console and into the new Exception, so only
                ' the message of the original failure reaches the caller.
                Console.WriteLine(p.a(-863869140) & ex.Message)
                Throw New Exception(p.a(-863869140) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs the select on a caller-owned connection inside the caller's transaction; this
        ''' method never opens, closes or disposes the connection. The command timeout is copied
        ''' from Connection.ConnectionTimeout, the connect timeout parsed from the connection
        ''' string, so a string with Connect Timeout=60 also lets the query run for 60 seconds. A
        ''' Nothing connection fails with NullReferenceException inside the validation and is
        ''' rethrown wrapped.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection, Transaction As SqlTransaction) As DataTable
            Try
                If String.IsNullOrEmpty(SelectStatement) OrElse String.IsNullOrEmpty(Connection.ConnectionString) Then
                    Throw New Exception(p.a(-863869182))
                End If

                Dim ds As New DataTable
                Dim Command As New SqlCommand(SelectStatement, Connection, Transaction)
                Command.CommandTimeout = Connection.ConnectionTimeout
                Dim da As New SqlDataAdapter(Command)
                da.Fill(ds)
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
                If Not da Is Nothing Then
                    da.Dispose()
                End If
                Return ds
            Catch ex As Exception
                Console.WriteLine(p.a(-863869140) & ex.Message)
                Throw New Exception(p.a(-863869140) & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same as the transaction overload but without a transaction. If the connection is closed,
        ''' Fill opens it for the fill and closes it again; an open connection is left open. The
        ''' command timeout again comes from the connect timeout.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection) As DataTable
            Try
                If String.IsNullOrEmpty(SelectStatement) OrElse String.IsNullOrEmpty(Connection.ConnectionString) Then
                    Throw New Exception(p.a(-863869182))
                End If

                Dim ds As New DataTable
                Dim Command As New SqlCommand(SelectStatement, Connection)
                Command.CommandTimeout = Connection.ConnectionTimeout
                Dim da As New SqlDataAdapter(Command)
                da.Fill(ds)
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
                If Not da Is Nothing Then
                    da.Dispose()
                End If
                Return ds
            Catch ex As Exception
                Console.WriteLine(p.a(-863869140) & ex.Message)
                Throw New Exception(p.a(-863869140) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same as the previous overload, except that the caller chooses the command timeout in
        ''' seconds; 0 makes SqlClient wait without a limit.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection, TimeOut As Integer) As DataTable
            Try
                If String.IsNullOrEmpty(SelectStatement) OrElse String.IsNullOrEmpty(Connection.ConnectionString) Then
                    Throw New Exception(p.a(-863869182))
                End If

                Dim ds As New DataTable
                Dim Command As New SqlCommand(SelectStatement, Connection)
                Command.CommandTimeout = TimeOut
                Dim da As New SqlDataAdapter(Command)
                da.Fill(ds)
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
                If Not da Is Nothing Then
                    da.Dispose()
                End If
                Return ds
            Catch ex As Exception
                Console.WriteLine(p.a(-863869140) & ex.Message)
                Throw New Exception(p.a(-863869140) & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Takes both the connection and the timeout from the transaction. After a commit or
        ''' rollback, SqlTransaction.Connection returns Nothing, so passing a finished transaction
        ''' fails with NullReferenceException in the validation and is rethrown wrapped.
        ''' </summary>
        Public Shared Function ExecuteDatatable(SelectStatement As String, Transaction As SqlTransaction) As DataTable
            Try
                If String.IsNullOrEmpty(SelectStatement) OrElse String.IsNullOrEmpty(Transaction.Connection.ConnectionString) Then
                    Throw New Exception(p.a(-863869182))
                End If

                Dim ds As New DataTable
                Dim Command As New SqlCommand(SelectStatement, Transaction.Connection, Transaction)
                Command.CommandTimeout = Transaction.Connection.ConnectionTimeout
                Dim da As New SqlDataAdapter(Command)
                da.Fill(ds)
                If Not Command Is Nothing Then
                    Command.Dispose()
                End If
                If Not da Is Nothing Then
                    da.Dispose()
                End If
                Return ds
            Catch ex As Exception
                Console.WriteLine(p.a(-863869140) & ex.Message)
                Throw New Exception(p.a(-863869140) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies every Hashtable entry into Command.Parameters with AddWithValue, using the key as
        ''' the parameter name and letting SqlClient infer the SQL type from the value's .NET type.
        ''' Hashtable order is unspecified, which does not matter because parameters are bound by
        ''' name. A Nothing or empty table adds nothing.
        ''' </summary>
        Private Shared Sub AddSqlParameters(ByRef Command As SqlCommand, _Parameters As Hashtable)
            If _Parameters IsNot Nothing Then
                If _Parameters.Keys.Count > 0 Then
                    For Each skey In _Parameters.Keys
                        Command.Parameters.AddWithValue(skey, _Parameters.Item(skey))
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs a statement and returns the affected-row count SqlClient reports, which is -1 for
        ''' statements that report none. No timeout is set, so the SqlCommand default of 30 seconds
        ''' applies on both paths: the held path passes a TimeOut of 0, which the target overload
        ''' treats as leave unchanged. The error message is formatted through p.a(-863870796) with
        ''' both the error text and the query.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(Query As String, Connectionstring As String) As Integer

            Try
                ' These ArgumentExceptions are raised inside the Try, so callers receive them as
                ' the plain Exception built by the catch block below.
                If String.IsNullOrEmpty(Query) Then Throw New ArgumentException(p.a(-863870767))
                If String.IsNullOrEmpty(Connectionstring) Then Throw New ArgumentException(p.a(-863870723))

                If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                    Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                    If Not conn Is Nothing Then
                        Return ExecuteNonQuery(Query, conn.Item1, conn.Item2)
                    End If
                Else
                    Using Connection As New SqlConnection(Connectionstring)
                        Connection.Open()
                        Using Command As New SqlCommand(Query)
                            Command.Connection = Connection
                            Return Command.ExecuteNonQuery()
                        End Using
                    End Using
                End If

            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870796), ex.Message, Query))
                Throw New Exception(String.Format(p.a(-863870796), ex.Message, Query))

            End Try

        End Function

        ''' <summary>
        ''' Runs a statement on a caller-owned connection and transaction, which must already be
        ''' open because ExecuteNonQuery does not open it. TimeOut 0 is treated as leave the
        ''' default, so through this overload a caller cannot request the SqlCommand meaning of 0,
        ''' which is no limit.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(Query As String, Connection As SqlConnection, Transaction As SqlTransaction, Optional TimeOut As Integer = 0) As Integer
            Try
                ' A missing query or connection goes to the ArgumentException below, which the
                ' catch block rewraps.
                If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then

                    Dim Command As New SqlCommand(Query, Connection, Transaction)
                    If TimeOut <> 0 Then
                        Command.CommandTimeout = TimeOut
                    End If
                    Return Command.ExecuteNonQuery()
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870796), ex.Message, Query))
                Throw New Exception(String.Format(p.a(-863870796), ex.Message, Query))
            End Try

        End Function
        ''' <summary>
        ''' Like the two-argument overload but with an explicit timeout, and the two paths read 0
        ''' differently. On a new connection, Timeout 0 is assigned directly and means no limit. On
        ''' the held path it is forwarded to the overload that ignores 0, leaving 30 seconds.
        ''' BackupDatabase passes Nothing here, which VB turns into 0.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(Query As String, Connectionstring As String, Timeout As Integer) As Integer

            Try
                If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then

                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                        If Not conn Is Nothing Then
                            Return ExecuteNonQuery(Query, conn.Item1, conn.Item2, Timeout)
                        End If
                    Else
                        Using Connection As New SqlConnection(Connectionstring)
                            Connection.Open()
                            Using Command As New SqlCommand(Query)
                                Command.Connection = Connection
                                Command.CommandTimeout = Timeout
                                Return Command.ExecuteNonQuery()
                            End Using
                        End Using
                    End If
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                ' Unlike the two-argument overload, this message carries only the error text, not
                ' the query.
                Console.WriteLine(String.Format(p.a(-863870967), ex.Message))
                Throw New Exception(String.Format(p.a(-863870967), ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Executes a command the caller has already built, so its CommandType and parameters are
        ''' kept; only its Connection, and on the held path its Transaction, are overwritten. On the
        ''' new-connection path, cmd.Connection still points to the disposed connection after the
        ''' call returns, so a caller reusing cmd must assign a connection again.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(cmd As SqlCommand, Connectionstring As String) As Integer
            Try
                If cmd IsNot Nothing Then
                    ' On the held path the command takes the shared connection and transaction, so
                    ' it joins whatever transaction is pending there.
                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                        If Not conn Is Nothing Then
                            cmd.Connection = conn.Item1
                            cmd.Transaction = conn.Item2
                            Return cmd.ExecuteNonQuery()
                        End If
                    Else
                        Using Connection As New SqlConnection(Connectionstring)
                            Connection.Open()
                            cmd.Connection = Connection
                            Return cmd.ExecuteNonQuery()
                        End Using
                    End If

                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870919), ex.Message))
                Throw New Exception(String.Format(p.a(-863870919), ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Convenience overload with a 30-second command timeout.
        ''' </summary>
        Public Shared Function ExecuteScalar(Query As String, Connectionstring As String) As Object
            Return ExecuteScalar(Query, Connectionstring, 30)
        End Function

        ''' <summary>
        ''' Returns the first column of the first row, Nothing when the query yields no rows, or
        ''' DBNull.Value when that cell is null, as SqlCommand.ExecuteScalar behaves. CommandTimeout
        ''' is applied only on the new-connection path. The held path forwards to an overload that
        ''' keeps the 30-second default, so a request for 120 seconds has no effect when a held
        ''' connection matches.
        ''' </summary>
        Public Shared Function ExecuteScalar(Query As String, Connectionstring As String, CommandTimeout As Integer) As Object
            Try
                If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then


                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                        If Not conn Is Nothing Then
                            Return ExecuteScalar(Query, conn.Item1, conn.Item2)
                        End If
                    Else
                        Using Connection As New SqlConnection(Connectionstring)
                            Connection.Open()
                            Using Command As New SqlCommand(Query)
                                Command.Connection = Connection
                                Command.CommandTimeout = CommandTimeout
                                Return Command.ExecuteScalar()
                            End Using
                        End Using
                    End If
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870572), Query, ex.Message))
                Throw New Exception(String.Format(p.a(-863870572), Query, ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Scalar counterpart of the command-based ExecuteNonQuery, with the same rewiring of
        ''' cmd.Connection and cmd.Transaction. ExecuteStoredProcedure uses it so that the output
        ''' parameters it adds can be read back from cmd afterwards.
        ''' </summary>
        Public Shared Function ExecuteScalar(cmd As SqlCommand, Connectionstring As String) As Object
            Try
                If cmd IsNot Nothing Then
                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                        If Not conn Is Nothing Then
                            cmd.Connection = conn.Item1
                            cmd.Transaction = conn.Item2
                            Return cmd.ExecuteScalar()
                        End If
                    Else
                        Using Connection As New SqlConnection(Connectionstring)
                            Connection.Open()
                            cmd.Connection = Connection
                            Return cmd.ExecuteScalar()
                        End Using
                    End If

                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870919), ex.Message))
                Throw New Exception(String.Format(p.a(-863870919), ex.Message))
            End Try

        End Function
        ''' <summary>
        ''' Runs on a caller-owned open connection. The Using disposes only the command, never the
        ''' connection, and no timeout is set, so SqlClient's 30-second default applies.
        ''' </summary>
        Public Shared Function ExecuteScalar(Query As String, Connection As SqlConnection, Transaction As SqlTransaction) As Object
            Try
                If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then
                    Using Command As New SqlCommand(Query, Connection, Transaction)
                        Return Command.ExecuteScalar()
                    End Using
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870572), Query, ex.Message))
                Throw New Exception(String.Format(p.a(-863870572), Query, ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Convenience overload with a 30-second command timeout.
        ''' </summary>
        Public Shared Function ExecuteReader(Query As String, Connectionstring As String) As SqlDataReader

            Return ExecuteReader(Query, Connectionstring, 30)
        End Function

        ''' <summary>
        ''' Returns an open SqlDataReader, which the caller must close or dispose. On the
        ''' new-connection path the connection is not in a Using block, because disposing it here
        ''' would close the reader before the caller reads it. CommandBehavior.CloseConnection makes
        ''' closing the reader close the connection.
        ''' </summary>
        Public Shared Function ExecuteReader(Query As String, Connectionstring As String, CommandTimeout As Integer) As SqlDataReader
            Try
                If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then
                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(Connectionstring) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(Connectionstring)
                        If Not conn Is Nothing Then
                            ' On the held path the reader occupies the shared connection: unless
                            ' that connection allows multiple active result sets, no other command
                            ' can run on it until the reader is closed. CommandTimeout is not
                            ' forwarded here, so the default applies.
                            Return ExecuteReader(Query, conn.Item1, conn.Item2)
                        End If
                    Else
                        Dim Connection As New SqlConnection(Connectionstring)
                        Connection.Open()
                        Using Command As New SqlCommand(Query)
                            Command.Connection = Connection
                            Command.CommandTimeout = CommandTimeout
                            ' If ExecuteReader throws, no reader owns the connection yet, so it is
                            ' disposed here before the error is rethrown.
                            Try
                                ' Disposing the command when the Using block ends does not close
                                ' the returned reader.
                                Return Command.ExecuteReader(CommandBehavior.CloseConnection)
                            Catch
                                Connection.Dispose()
                                Throw
                            End Try
                        End Using
                    End If
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870602), Query, ex.Message))
                Throw New Exception(String.Format(p.a(-863870602), Query, ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' The reader is opened without CloseConnection, so closing it leaves the caller's
        ''' connection open. The Using block disposes only the command.
        ''' </summary>
        Public Shared Function ExecuteReader(Query As String, Connection As SqlConnection, Transaction As SqlTransaction) As SqlDataReader
            Try
                If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then
                    Using Command As New SqlCommand(Query, Connection, Transaction)
                        Return Command.ExecuteReader()
                    End Using
                Else
                    Throw New ArgumentException(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870602), Query, ex.Message))
                Throw New Exception(String.Format(p.a(-863870602), Query, ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Forwards with no parameters and ends at the 90-second overload, because the Nothing
        ''' argument binds to the Hashtable parameter.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(SPName As String, ConnectionString As String) As DataTable
            Return GetTableFromStoredProcedure(SPName, Nothing, ConnectionString)
        End Function

        ''' <summary>
        ''' Forwards with no parameters and the caller's timeout.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(SPName As String, ConnectionString As String, TimeOut As Integer) As DataTable
            Return GetTableFromStoredProcedure(SPName, Nothing, ConnectionString, TimeOut)
        End Function

        Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String) As DataTable
            Return GetTableFromStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
        End Function

        ''' <summary>
        ''' Variant for an existing SqlConnection, with a 90-second timeout.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As SqlConnection) As DataTable
            Return GetTableFromStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
        End Function

        ''' <summary>
        ''' Runs SPName as a stored procedure and returns the first result set as a DataTable. Each
        ''' Hashtable key, converted with ToString, becomes a parameter name. An empty procedure
        ''' name or connection string is rejected. On failure, the message joins p.a(-863870265),
        ''' the exception type name, the message and the stack trace, with p.a(-863831568) between
        ''' them, so the original stack trace survives as text.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String, TimeOut As Integer) As DataTable
            Try
                If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                    Dim ds As New DataTable
                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(ConnectionString) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(ConnectionString)
                        ' The command is bound to the shared connection and transaction. Fill
                        ' finds the connection already open and leaves it open, and disposing the
                        ' adapter afterwards does not close it.
                        Dim dataAdapter As New SqlDataAdapter(New SqlCommand(SPName, conn.Item1, conn.Item2))
                        With dataAdapter
                            .SelectCommand.CommandType = CommandType.StoredProcedure
                            .SelectCommand.CommandTimeout = TimeOut
                            If ParameterValues IsNot Nothing Then
                                If ParameterValues.Count > 0 Then
                                    For Each skey In ParameterValues.Keys
                                        .SelectCommand.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                                    Next
                                End If
                            End If
                            .Fill(ds)
                            .Dispose()
                            Return ds
                        End With
                    Else
                        ' The SqlDataAdapter(String, String) constructor creates its own
                        ' connection from the string. Fill opens it and closes it again once the
                        ' rows are loaded.
                        Dim dataAdapter As New SqlDataAdapter(SPName, ConnectionString)
                        With dataAdapter
                            .SelectCommand.CommandType = CommandType.StoredProcedure
                            .SelectCommand.CommandTimeout = TimeOut
                            If ParameterValues IsNot Nothing Then
                                If ParameterValues.Count > 0 Then
                                    For Each skey In ParameterValues.Keys
                                        .SelectCommand.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                                    Next
                                End If
                            End If
                            .Fill(ds)
                            .Dispose()
                            Return ds
                        End With
                    End If


                Else
                    Throw New Exception(p.a(-863869182))
                End If

            Catch ex As Exception
                Dim msg As String = p.a(-863870265) & ex.[GetType]().ToString() & p.a(-863831568) & ex.Message & p.a(-863831568) & ex.StackTrace
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Same flow as the string-based GetTableFromStoredProcedure, but it fills a DataSet, so
        ''' each result set the procedure returns becomes its own table, named Table, Table1 and so
        ''' on. A procedure with two SELECT statements therefore yields ds.Tables(0) and
        ''' ds.Tables(1). Its error message starts with p.a(-863870219) instead.
        ''' </summary>
        Public Shared Function GetDataSetFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String, TimeOut As Integer) As DataSet
            Try
                If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                    Dim ds As New DataSet
                    If _CHKConnections IsNot Nothing AndAlso GetCHKConnections(ConnectionString) IsNot Nothing Then
                        Dim conn As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(ConnectionString)
                        Dim dataAdapter As New SqlDataAdapter(New SqlCommand(SPName, conn.Item1, conn.Item2))
                        With dataAdapter
                            .SelectCommand.CommandType = CommandType.StoredProcedure
                            .SelectCommand.CommandTimeout = TimeOut
                            If ParameterValues IsNot Nothing Then
                                If ParameterValues.Count > 0 Then
                                    For Each skey In ParameterValues.Keys
                                        .SelectCommand.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                                    Next
                                End If
                            End If
                            .Fill(ds)
                            .Dispose()
                            Return ds
                        End With
                    Else
                        Dim dataAdapter As New SqlDataAdapter(SPName, ConnectionString)
                        With dataAdapter
                            .SelectCommand.CommandType = CommandType.StoredProcedure
                            .SelectCommand.CommandTimeout = TimeOut
                            If ParameterValues IsNot Nothing Then
                                If ParameterValues.Count > 0 Then
                                    For Each skey In ParameterValues.Keys
                                        .SelectCommand.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                                    Next
                                End If
                            End If
                            .Fill(ds)
                            .Dispose()
                            Return ds
                        End With
                    End If

                Else
                    Throw New Exception(p.a(-863869182))
                End If

            Catch ex As Exception
                Dim msg As String = p.a(-863870219) & ex.[GetType]().ToString() & p.a(-863831568) & ex.Message & p.a(-863831568) & ex.StackTrace
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Forwards with a 90-second timeout and no output parameters.
        ''' </summary>
        Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String) As Object
            Return ExecuteStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
        End Function

        Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String, Timeout As Integer) As Object
            Return ExecuteStoredProcedure(SPName, ParameterValues, Nothing, ConnectionString, Timeout)
        End Function

        ''' <summary>
        ''' Runs a stored procedure through the command-based ExecuteScalar, so held connections are
        ''' honoured, and returns the first column of the first row. Keys of ParameterValues become
        ''' input parameters. Keys of OutputParameters become output parameters, and their current
        ''' values are ignored. After execution, each output parameter's value is written back into
        ''' OutputParameters under its parameter name, so the caller reads results from the same
        ''' Hashtable it passed in.
        ''' </summary>
        Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, OutputParameters As Hashtable, ConnectionString As String, Timeout As Integer) As Object
            Try
                If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                    Dim result As Object = Nothing
                    Using command As New SqlCommand(SPName)
                        command.CommandType = CommandType.StoredProcedure
                        command.CommandTimeout = Timeout
                        If ParameterValues IsNot Nothing Then
                            If ParameterValues.Count > 0 Then
                                For Each skey In ParameterValues.Keys
                                    command.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                                Next
                            End If
                        End If
                        If OutputParameters IsNot Nothing Then
                            If OutputParameters.Count > 0 Then
                                For Each skey In OutputParameters.Keys
                                    ' The BigInt given to the constructor is replaced in the With
                                    ' block, so every output parameter is declared as NVarChar
                                    ' with size 4000, whatever type the procedure itself uses.
                                    Dim Param As New SqlParameter(skey.ToString(), SqlDbType.BigInt)
                                    With Param
                                        .Direction = ParameterDirection.Output
                                        .SqlDbType = SqlDbType.NVarChar
                                        .Size = 4000
                                    End With
                                    command.Parameters.Add(Param)
                                Next
                            End If
                        End If
                        ' ExecuteScalar closes its internal reader before returning, which is what
                        ' makes the output values available on command.Parameters afterwards.
                        result = ExecuteScalar(command, ConnectionString)
                        If OutputParameters IsNot Nothing Then
                            If OutputParameters.Count > 0 Then
                                ' Only parameters with Direction Output are copied back, so input
                                ' values are never written into OutputParameters. A table passed
                                ' with key @Total comes back with @Total holding the procedure's
                                ' value.
                                For Each p As SqlParameter In command.Parameters
                                    If p.Direction = ParameterDirection.Output Then
                                        OutputParameters(p.ParameterName) = p.Value
                                    End If
                                Next
                            End If
                        End If
                    End Using
                    Return result
                Else
                    Throw New Exception(p.a(-863869182))
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format(p.a(-863870299), ex.Message))
                Throw New Exception(String.Format(p.a(-863870299), ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Fills from a stored procedure on a caller-supplied SqlConnection, despite the parameter
        ''' name. No transaction is attached. Fill opens a closed connection for the fill and leaves
        ''' an open one open. Names are not validated here, and failures use the same message layout
        ''' as the string-based overload.
        ''' </summary>
        Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As SqlConnection, TimeOut As Integer) As DataTable
            Try
                Dim ds As New DataTable
                Dim dataAdapter As New SqlDataAdapter(SPName, ConnectionString)
                With dataAdapter
                    .SelectCommand.CommandType = CommandType.StoredProcedure
                    .SelectCommand.CommandTimeout = TimeOut
                    If ParameterValues IsNot Nothing Then
                        If ParameterValues.Count > 0 Then
                            For Each skey In ParameterValues.Keys
                                .SelectCommand.Parameters.AddWithValue(skey.ToString, ParameterValues.Item(skey))
                            Next
                        End If
                    End If
                    .Fill(ds)
                    .Dispose()
                    Return ds
                End With
            Catch ex As Exception
                Dim msg As String = p.a(-863870265) & ex.[GetType]().ToString() & p.a(-863831568) & ex.Message & p.a(-863831568) & ex.StackTrace
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

#Region "Database Schema"


        ''' <summary>
        ''' Executes SelectStatement and returns the reader's schema table, which describes each
        ''' result column (name, type, size and so on) as one row. The statement runs with default
        ''' behaviour, so the server executes it in full, not just for metadata. On the held path it
        ''' runs on the shared connection and transaction; otherwise a connection is opened just for
        ''' this call.
        ''' </summary>
        Public Shared Function GetSchemaTable(SelectStatement As String, ConnectionString As String) As DataTable
            Dim result As DataTable

            If CHKConnections IsNot Nothing AndAlso GetCHKConnections(ConnectionString) IsNot Nothing Then
                Dim connectionCHK As System.Tuple(Of SqlConnection, SqlTransaction) = GetCHKConnections(ConnectionString)
                If connectionCHK IsNot Nothing Then
                    Using Command As New SqlCommand(SelectStatement, connectionCHK.Item1, connectionCHK.Item2)
                        Dim Reader As SqlDataReader = Command.ExecuteReader()
                        Dim DT As DataTable = Reader.GetSchemaTable()
                        ' Closing the reader frees the shared connection for the next command; the
                        ' schema DataTable does not depend on the reader.
                        Reader.Close()
                        Return DT
                    End Using
                End If
            Else
                ' Delegates to the SqlConnection overload, whose ExecuteReader needs the
                ' connection already open; hence the explicit Open.
                Using Connection As New SqlConnection(ConnectionString)
                    Connection.Open()
                    result = GetSchemaTable(SelectStatement, Connection)
                    Connection.Close()
                End Using
            End If

            Return result
        End Function
        ''' <summary>
        ''' The connection must already be open, and any pending transaction on it is not attached
        ''' to this command.
        ''' </summary>
        Public Shared Function GetSchemaTable(SQLStatement As String, Connection As SqlConnection) As DataTable
            Using Command As New SqlCommand(SQLStatement, Connection)
                Dim Reader As SqlDataReader = Command.ExecuteReader()
                Dim DT As DataTable = Reader.GetSchemaTable()
                Reader.Close()
                Return DT
            End Using
        End Function

        ''' <summary>
        ''' Returns True when the scalar of the p.a(-863870370) query, converted with CInt, is
        ''' greater than Nothing, which as an Integer is 0. So 1 or 5 give True and 0 gives False. A
        ''' query with no rows returns Nothing, which CInt turns into 0, giving False. A
        ''' DBNull.Value result makes CInt throw, which surfaces as a wrapped Exception.
        ''' </summary>
        Public Shared Function TableExists(Tablename As String, ConnectionString As String) As Boolean
            Try
                Dim sb As New StringBuilder
                sb.AppendFormat(p.a(-863870370), Tablename)
                If (CInt(ExecuteScalar(sb.ToString(), ConnectionString)) > Nothing) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Dim message As String = p.a(-863869998) & ex.Message
                Console.WriteLine(message)
                Throw New Exception(message)
            End Try
        End Function
        ''' <summary>
        ''' Returns True when the scalar, converted to String, is not empty. A query returning no
        ''' rows gives Nothing and therefore False. TableName and Column are placed into the query
        ''' text by String.Format. There is no Try block, so errors arrive already wrapped by
        ''' ExecuteScalar.
        ''' </summary>
        Public Shared Function TableContainsColumn(TableName As String, [Column] As String, ConnectionString As String) As Boolean
            Dim Query As String = String.Format(p.a(-863869955), TableName, [Column])
            Return Not String.IsNullOrEmpty(ExecuteScalar(Query, ConnectionString))
        End Function

        ''' <summary>
        ''' An instance method, unlike the rest of the class, so it needs an SqlHelper object. Its
        ''' argument checks sit outside any Try, so callers see the ArgumentNullException itself. It
        ''' returns True only when the scalar compares equal to 1; a missing row gives Nothing and
        ''' False.
        ''' </summary>
        Public Function ViewExists(ViewName As String, ConnectionString As String) As Boolean
            If String.IsNullOrEmpty(ViewName) Then Throw New ArgumentNullException(p.a(-863870106))
            If String.IsNullOrEmpty(ConnectionString) Then Throw New ArgumentNullException(p.a(-863870189))

            Dim result As Object = ExecuteScalar(String.Format(p.a(-863871770), ViewName), ConnectionString)
            Return (result IsNot Nothing AndAlso result = 1)
        End Function


        ''' <summary>
        ''' Verifies SQL Server credentials by opening and immediately closing a connection. When
        ''' all four values are non-blank after trimming, the connection string is assembled by
        ''' concatenating them between p.a fragments. Otherwise, when Server and Database are merely
        ''' non-empty, the Windows-authentication overload is tried. A failure is reported by an
        ''' exception, never by False, and Throw ex rethrows the same object but restarts its stack
        ''' trace here.
        ''' </summary>
        Public Shared Function VerifyDatabaseConnection(Server As String, User As String, Password As String, Database As String) As Boolean
            Try
                If Server IsNot Nothing AndAlso Server.Trim() <> String.Empty Then
                    If User IsNot Nothing AndAlso User.Trim() <> String.Empty Then
                        If Password IsNot Nothing AndAlso Password.Trim() <> String.Empty Then
                            If Database IsNot Nothing AndAlso Database.Trim() <> String.Empty Then
                                Using Connection As New SqlConnection
                                    With Connection
                                        .ConnectionString = p.a(-863830114) & Server & p.a(-863830100) & User & p.a(-863830088) & Password & p.a(-863830204) & Database
                                        .Open()
                                        .Close()
                                        Return True
                                    End With
                                End Using
                            End If
                        End If
                    End If
                End If

                ' This test does not trim, so a Server or Database made only of spaces still
                ' passes here and reaches the Windows-authentication check, which trims and then
                ' throws.
                If Not String.IsNullOrEmpty(Server) AndAlso Not String.IsNullOrEmpty(Database) Then
                    Return VerifyDatabaseConnectionWithWindowsAuth(Server, Database)
                End If
                Throw New Exception(p.a(-863871811))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Inicia una conexion a SQL con los parámetros indicados
        ''' </summary>
        ''' <param name="Server">Servidor de SQL</param>
        ''' <param name="Database">Base de datos a la que se va a conectar</param>
        ''' <returns>Booleano indicando la conexión</returns>
        Public Shared Function VerifyDatabaseConnectionWithWindowsAuth(Server As String, Database As String) As Boolean
            ' Runs the same open-and-close test without a user or password. The format
            ' p.a(-863871873) takes Database as item 0 and Server as item 1. Blank inputs throw
            ' rather than return False.
            Try
                If Server IsNot Nothing AndAlso Server.Trim() <> String.Empty Then
                    If Database IsNot Nothing AndAlso Database.Trim() <> String.Empty Then
                        Using Connection As New SqlConnection
                            Connection.ConnectionString = String.Format(p.a(-863871873), Database, Server)
                            With Connection
                                .Open()
                                .Close()
                                Return True
                            End With
                        End Using
                    End If
                End If
                Throw New Exception(p.a(-863871811))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Unlike the credential overloads, a connection that fails to open returns False; only a
        ''' blank string throws. Assigning a malformed string to ConnectionString throws
        ''' ArgumentException before the inner Try, so that case also surfaces as an exception
        ''' rather than False.
        ''' </summary>
        Public Shared Function VerifyDatabaseConnection(ConnectionString As String) As Boolean
            Try
                If ConnectionString IsNot Nothing AndAlso ConnectionString.Trim() <> String.Empty Then
                    Using Connection As New SqlConnection
                        Connection.ConnectionString = ConnectionString
                        Try
                            Connection.Open()
                            Connection.Close()
                            Return True
                        Catch
                            Return False
                        End Try
                    End Using
                End If
                Throw New Exception(p.a(-863871811))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Throw ex
            End Try
        End Function

        Public Shared Function VerifyDatabaseConnection(ConnectionString As String, Timeout As Integer) As Boolean
            Try
                If ConnectionString IsNot Nothing AndAlso ConnectionString.Trim() <> String.Empty Then
                    ' Appends p.a(-863871525) to the caller's string and passes the whole result
                    ' through String.Format with Timeout as item 0. Because the caller's part is
                    ' also read as format text, it must contain no { or } characters, or
                    ' String.Format throws FormatException.
                    Using Connection As New SqlConnection(String.Format(ConnectionString & p.a(-863871525), Timeout))
                        Try
                            ' Writes the ConnectionTimeout that the combined string yields to the
                            ' console before the open attempt. A failure to open returns False.
                            Dim msg As String = p.a(-863871495) & Connection.ConnectionTimeout
                            Console.Write(msg)
                            Connection.Open()
                            Connection.Close()
                            Return True
                        Catch
                            Return False
                        End Try
                    End Using
                Else
                    Throw New Exception(p.a(-863871811))
                End If

            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Builds one batch from the schema rows, sends it through ExecuteNonQuery, and returns
        ''' True or throws with p.a(-863871356) prefixed. Each row with a FieldName contributes a
        ''' column definition made from FieldName, SQLTypeName, an identity piece when IsIdentity is
        ''' set, and one of two nullability pieces chosen by AllowNull. Rows without a FieldName
        ''' contribute only their InitializeQuery text. Unlike most methods here, errors are not
        ''' written to the console.
        ''' </summary>
        Public Shared Function CreateTable(dtSchema As DatabaseSchemaDataTable, CurrentConnectionString As String) As Boolean
            Try
                Dim sSQL As String = String.Empty
                Dim OtherQuery As String = String.Empty
                Dim AlterTableQuery As String = String.Empty
                For Each row As DatabaseSchemaRow In dtSchema.Rows
                    If Not String.IsNullOrEmpty(row.FieldName.ToString()) Then
                        Dim columnQuery As String = p.a(-863869314) & row.FieldName & p.a(-863871598) & row.SQLTypeName & p.a(-863837948) &
                             IIf(row.IsIdentity, p.a(-863871587), String.Empty) & IIf(Not row.AllowNull, p.a(-863871568), p.a(-863871679))

                        ' The separator p.a(-863842062) goes only before the second and later
                        ' definitions: after A the text is A, and adding B gives A, the separator,
                        ' then B.
                        sSQL &= IIf(sSQL.Trim() <> String.Empty, p.a(-863842062) & columnQuery, columnQuery)

                        ' Each identity row overwrites AlterTableQuery, so if several rows are
                        ' marked IsIdentity, only the last one's statement reaches the batch.
                        If row.IsIdentity Then
                            AlterTableQuery = p.a(-863871670) & dtSchema.TableName & p.a(-863871650) & dtSchema.TableName & p.a(-863871622) & row.FieldName.ToString().Trim() & p.a(-863871715)
                        End If
                    Else
                        ' Initialization pieces are concatenated directly, with trimming and no
                        ' separator, so each must be able to stand next to the following one in
                        ' the batch.
                        OtherQuery += row.InitializeQuery.ToString().Trim()
                    End If

                Next

                ' The batch order is the definition with its column list, then the identity
                ' statement if any, then the initialization text, so those later statements run
                ' after the table has been defined.
                sSQL = p.a(-863871285) & dtSchema.TableName & p.a(-863871262) & sSQL & p.a(-863871252) &
                    IIf(AlterTableQuery.Trim() <> String.Empty, AlterTableQuery, String.Empty) & OtherQuery

                ExecuteNonQuery(sSQL, CurrentConnectionString)

                Return True
            Catch Ex As Exception
                Throw New Exception(p.a(-863871356) & Ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Adds to an existing table each column listed in dtSchema that the live table lacks, then
        ''' runs the initialization text of those new columns. Live columns are read with
        ''' GetTableWithNoData, so no rows are transferred. All additions go out as one statement
        ''' formatted through p.a(-863871400); the initialization lines follow as a second batch
        ''' only when something was added. For example, a schema listing A, B and C against a table
        ''' with only A adds B and C together, then runs their InitializeQuery lines. A Nothing
        ''' schema or blank connection string does nothing and returns True.
        ''' </summary>
        Public Shared Function VerifyTableDefinition(dtSchema As DatabaseSchemaDataTable, ConnectionString As String) As Boolean
            Try

                If dtSchema IsNot Nothing AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                    Dim dtData As DataTable = GetTableWithNoData(dtSchema.TableName, ConnectionString)
                    Dim NewColumnQuery As New StringBuilder
                    Dim NewInitializeQuery As New StringBuilder
                    For Each row As DatabaseSchemaRow In dtSchema.Rows
                        ' Skips rows whose column the table already has and rows whose FieldName
                        ' or SQLTypeName is empty.
                        If Not dtData.Columns.Contains(row.FieldName) AndAlso Not String.IsNullOrEmpty(row.FieldName) AndAlso Not String.IsNullOrEmpty(row.SQLTypeName) Then
                            If Not String.IsNullOrEmpty(NewColumnQuery.ToString().Trim()) Then NewColumnQuery.Append(p.a(-863871323))
                            ' Items in p.a(-863871316) are the field name, the SQL type, the
                            ' nullability piece chosen by AllowNull, and a default piece, which is
                            ' built through p.a(-863871420) only when DefaultValue is non-blank.
                            NewColumnQuery.Append(String.Format(p.a(-863871316), row.FieldName, row.SQLTypeName,
                                                                           IIf(row.AllowNull, p.a(-863871679), p.a(-863871568)),
                                                                           IIf(Not String.IsNullOrEmpty(row.DefaultValue.ToString().Trim()), String.Format(p.a(-863871420), row.DefaultValue.ToString().Trim()), String.Empty)))
                            If Not String.IsNullOrEmpty(row.InitializeQuery.Trim()) Then
                                NewInitializeQuery.AppendLine(row.InitializeQuery.Trim())
                            End If
                        End If
                    Next
                    If Not String.IsNullOrEmpty(NewColumnQuery.ToString().Trim()) Then
                        ExecuteNonQuery(String.Format(p.a(-863871400), dtSchema.TableName, NewColumnQuery.ToString()), ConnectionString)
                        If Not String.IsNullOrEmpty(NewInitializeQuery.ToString().Trim()) Then
                            ExecuteNonQuery(NewInitializeQuery.ToString(), ConnectionString)
                        End If
                    End If
                End If

                Return True
            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863871370), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Returns a DataTable whose columns, types and keys describe TableName. It uses FillSchema
        ''' with SchemaType.Mapped, which loads structure but no rows. It opens its own connection
        ''' from the string and does not consult the held connections.
        ''' </summary>
        Public Shared Function GetTableWithNoData(TableName As String, ConnectionString As String) As DataTable
            Dim dt As DataTable = Nothing
            Try
                dt = New DataTable(p.a(-863871453))
                Using cnn As New SqlConnection(ConnectionString)
                    cnn.Open()

                    Using sqlcmd As New SqlCommand(String.Format(p.a(-863871435), TableName), cnn)
                        Using sqldap As New SqlDataAdapter(sqlcmd)
                            sqldap.FillSchema(dt, SchemaType.Mapped)
                        End Using
                    End Using
                    cnn.Close()
                End Using
            Catch ex As Exception
                Dim xmsg As String = String.Format(p.a(-863871017), ex.Message)
                Console.WriteLine(xmsg)
                Throw New Exception(xmsg)
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Builds and runs a statement for ViewName and ViewQuery on CONFIG.SystemConnectionString.
        ''' The scalar from the concatenated lookup query is compared with p.a(-863842472) to choose
        ''' which of two texts surrounds ViewName; that text and ViewQuery are then combined through
        ''' p.a(-863872892) and executed. Failures show a MessageBox instead of throwing, and the
        ''' function then returns False, the default Boolean value, because no Return runs.
        ''' </summary>
        Public Shared Function CreateView(ViewName As String, ViewQuery As String) As Boolean
            Try
                Dim vwType As String = ExecuteScalar(p.a(-863870977) & ViewName & p.a(-863871158) & p.a(-863871105) & p.a(-863871204) & p.a(-863871189), CONFIG.SystemConnectionString)
                Dim vwCheck As String
                Select Case vwType
                    Case p.a(-863842472)
                        vwCheck = p.a(-863872826) & ViewName & p.a(-863872799)
                    Case Else
                        vwCheck = p.a(-863872790) & ViewName & p.a(-863872799)
                End Select

                ExecuteNonQuery(String.Format(p.a(-863872892), vwCheck, ViewQuery), CONFIG.SystemConnectionString)

                Return True
            Catch ex As Exception
                MessageBox.Show(p.a(-863872876) & ex.TargetSite.Name & p.a(-863865634) & ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Runs the p.a(-863872838) statement for ViewName, and returns True, only when the same
        ''' type lookup as CreateView returns p.a(-863842472). For any other result nothing is
        ''' executed and the function returns False by default. Errors are shown in a MessageBox and
        ''' also end in False.
        ''' </summary>
        Public Shared Function DropView(ViewName As String) As Boolean
            Try
                Dim sQuery As String = String.Empty
                Dim vwType As String = ExecuteScalar(p.a(-863870977) & ViewName & p.a(-863871158) & p.a(-863871105) & p.a(-863871204) & p.a(-863871189), CONFIG.SystemConnectionString)
                Dim vwCheck As Boolean
                Select Case vwType
                    Case p.a(-863842472)
                        sQuery = p.a(-863872838) & ViewName & p.a(-863869434)
                        vwCheck = True
                    Case Else
                        vwCheck = False
                End Select
                If vwCheck Then
                    ExecuteNonQuery(sQuery, CONFIG.SystemConnectionString)
                    Return True
                End If
            Catch ex As Exception
                MessageBox.Show(p.a(-863872942) & ex.TargetSite.Name & p.a(-863865634) & ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Formats ProcedureName into p.a(-863872906) and executes it on
        ''' CONFIG.SystemConnectionString. There is no Try block, so failures propagate as the
        ''' wrapped Exception from ExecuteNonQuery, and True is returned only on success.
        ''' </summary>
        Public Shared Function DropProcedure(ProcedureName As String) As Boolean
            ExecuteNonQuery(String.Format(p.a(-863872906), ProcedureName), CONFIG.SystemConnectionString) : Return True
        End Function

        ''' <summary>
        ''' Same pattern as DropProcedure, with FunctionName and p.a(-863872972).
        ''' </summary>
        Public Shared Function DropFunction(FunctionName As String) As Boolean
            ExecuteNonQuery(String.Format(p.a(-863872972), FunctionName), CONFIG.SystemConnectionString) : Return True
        End Function

        ''' <summary>
        ''' Both formatted statements go to the server in one ExecuteNonQuery call, one per line, in
        ''' this order; an error raised by the batch surfaces as an exception.
        ''' </summary>
        Public Shared Function DropTable(TableName As String, ConnectionString As String) As Boolean
            Dim sSQL As New StringBuilder
            sSQL.AppendLine(String.Format(p.a(-863872526), TableName))
            sSQL.AppendLine(String.Format(p.a(-863872689), TableName))
            ExecuteNonQuery(sSQL.ToString(), ConnectionString)
            Return True
        End Function

        ''' <summary>
        ''' Returns all rows from ViewName through ExecuteDatatable on CONFIG.SystemConnectionString
        ''' when the type lookup returns p.a(-863842472). For any other result, and after an error
        ''' shown in a MessageBox, it returns Nothing.
        ''' </summary>
        Public Shared Function SelectView(ViewName As String) As DataTable
            Dim vwQuery As String = String.Empty, vwCheck As Boolean
            Try
                Dim vwType As String = ExecuteScalar(p.a(-863870977) & ViewName & p.a(-863871158) & p.a(-863871105) & p.a(-863871204) & p.a(-863871189), CONFIG.SystemConnectionString)

                Select Case vwType
                    Case p.a(-863842472)
                        vwQuery = p.a(-863872670) & ViewName & p.a(-863869434)
                        vwCheck = True
                    Case Else
                        vwQuery = vwCheck
                End Select

                If vwCheck Then Return ExecuteDatatable(vwQuery, CONFIG.SystemConnectionString)
            Catch ex As Exception
                MessageBox.Show(p.a(-863872642) & ex.TargetSite.Name & p.a(-863865634) & ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Returns the scalar of p.a(-863872732) as text. If the query returns no row,
        ''' ExecuteScalar gives Nothing, and calling ToString on it throws NullReferenceException,
        ''' which is rethrown wrapped with p.a(-863872287).
        ''' </summary>
        Public Shared Function GetLogName(ConnectionString As String) As String
            Try
                Return ExecuteScalar(p.a(-863872732), ConnectionString).ToString

            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863872287), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Assembles a connection string from parts with AppendFormat. When Server, User and
        ''' Password are all non-empty, four pieces carry the server, user, password and database.
        ''' Otherwise only the server and database are written, followed by p.a(-863872426), which
        ''' takes no arguments. In VB string comparison Nothing equals an empty string, so a Nothing
        ''' user or password also selects the second branch.
        ''' </summary>
        Public Shared Function BuildSQLConnectionString(Server As String, User As String, Password As String, Database As String) As String
            Try
                ' Se crea un stringBuilder
                Dim concat As New StringBuilder
                ' Si hay servidor, usuario y contraseña
                If Server <> String.Empty AndAlso User <> String.Empty AndAlso Password <> String.Empty Then
                    ' Se concatena en el StringBuilder la información necesaria para conectar
                    concat.AppendFormat(p.a(-863872383), Server)
                    concat.AppendFormat(p.a(-863872365), User)
                    concat.AppendFormat(p.a(-863872352), Password)
                    concat.AppendFormat(p.a(-863872335), Database)
                Else
                    concat.AppendFormat(p.a(-863872383), Server)
                    concat.AppendFormat(p.a(-863872446), Database)
                    concat.AppendFormat(p.a(-863872426))
                End If
                Return concat.ToString
            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863872393), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Runs a fixed sequence of three batches against Database on a connection built by
        ''' BuildSQLConnectionString, after GetLogName confirms a name comes back. The second batch
        ''' gets a 999-second timeout, about 16.6 minutes, while the other two keep the 30-second
        ''' default. Any failure, including an empty connection string or log name, ends in an
        ''' exception with the same message layout as BuildSQLConnectionString.
        ''' </summary>
        Public Shared Function ShrinkLogFile(Server As String, User As String, Password As String, Database As String) As Boolean
            Dim sConn As String
            Try
                sConn = BuildSQLConnectionString(Server, User, Password, Database)
                If Not String.IsNullOrEmpty(sConn) Then
                    ' GetLogName throws when no row comes back, so the Else branch here covers
                    ' only a returned name that is empty.
                    If Not String.IsNullOrEmpty(GetLogName(sConn)) Then
                        Dim sSQL As New StringBuilder

                        sSQL.AppendLine(String.Format(p.a(-863872475), Database))
                        sSQL.AppendLine(p.a(-863872449))

                        ' The three batches run through separate ExecuteNonQuery calls, one after
                        ' another; if one fails, the later ones are not attempted.
                        ExecuteNonQuery(sSQL.ToString(), sConn)

                        Dim sSQL1 As New StringBuilder
                        sSQL1.AppendLine(String.Format(p.a(-863872040), Database))
                        ExecuteNonQuery(sSQL1.ToString(), sConn, 999)

                        Dim sSQL2 As New StringBuilder
                        sSQL2.AppendLine(String.Format(p.a(-863872005), Database))
                        sSQL2.AppendLine(p.a(-863872107))
                        ExecuteNonQuery(sSQL2.ToString(), sConn)

                        Return True
                    Else
                        Throw New Exception(p.a(-863872084))
                    End If

                Else
                    Throw New Exception(p.a(-863872145))
                End If


            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863872393), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' The connection targets the catalog p.a(-863872208), not Database; Database appears only
        ''' inside the statement formatted through p.a(-863872193). Returns True, or throws with
        ''' p.a(-863873831) prefixed.
        ''' </summary>
        Public Shared Function CreateDatabase(Server As String, UserName As String, Password As String, Database As String) As Boolean

            Try

                Dim sConn As String
                sConn = BuildSQLConnectionString(Server, UserName, Password, p.a(-863872208))
                ExecuteNonQuery(String.Format(p.a(-863872193), Database), sConn)
                Return True

            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863873831), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the connection string with a single format, with server, user and password as
        ''' items 0 to 2, instead of BuildSQLConnectionString, so there is no Windows-authentication
        ''' branch. The statement is formatted twice: Database goes into p.a(-863873892), and that
        ''' result plus Database again go into p.a(-863873954). Because the first result is passed
        ''' as a format argument, braces inside it are not read as format items the second time.
        ''' </summary>
        Public Shared Function DropDatabase(Server As String, UserName As String, Password As String, Database As String) As Boolean

            Dim sConn As String, sSQL As String
            Try

                sConn = String.Format(p.a(-863873795), Server, UserName, Password)
                sSQL = String.Format(p.a(-863873892), Database)
                sSQL = String.Format(p.a(-863873954), sSQL, Database)
                ExecuteNonQuery(sSQL, sConn)
                Return True

            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863873926), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Returns True only when the value returned for SPName equals exactly 1, so 0 or 2 give
        ''' False. No row gives Nothing, which CInt turns into 0. DBNull.Value makes CInt throw,
        ''' which is rethrown wrapped with p.a(-863873545).
        ''' </summary>
        Public Shared Function StoreProcedureExists(SPName As String) As Boolean
            Try
                Dim Cant As Integer = CInt(ExecuteScalar(String.Format(p.a(-863874020), SPName), CONFIG.SystemConnectionString))

                Return Cant = 1
            Catch ex As Exception
                Dim msg As String = String.Format(p.a(-863873545), ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds one query by concatenating TableName and ColumnName several times between p.a
        ''' fragments, and returns True when its scalar, through CInt, equals 0. A result of 3 falls
        ''' through the If, and the function returns False by default. No row gives Nothing, which
        ''' CInt turns into 0, so it returns True. An empty name or blank connection string throws.
        ''' </summary>
        Public Shared Function ChechForUniqueColumn(TableName As String, ColumnName As String, ConnectionString As String) As Boolean

            If Not String.IsNullOrEmpty(TableName) AndAlso Not String.IsNullOrEmpty(ColumnName) AndAlso Not ConnectionString Is Nothing AndAlso ConnectionString.Trim() <> String.Empty Then

                Dim Query As String = p.a(-863873631) & TableName & p.a(-863873671) & ColumnName & p.a(-863873742) & TableName & p.a(-863873343) & ColumnName & p.a(-863873310) & ColumnName & p.a(-863873287) & ColumnName & p.a(-863873742) & TableName & p.a(-863873352) & ColumnName & p.a(-863873310) & ColumnName & p.a(-863873461)

                If CInt(ExecuteScalar(Query, ConnectionString)) = Nothing Then
                    Return True

                End If

            Else
                Throw New Exception(p.a(-863873426))
            End If

        End Function

        ''' <summary>
        ''' Inserts BakFile between two p.a fragments and returns the resulting rows through
        ''' ExecuteDatatable with its 90-second timeout; the result is assigned through the function
        ''' name.
        ''' </summary>
        Public Shared Function InfoBackUpToRestore(BakFile As String, ConnectionString As String) As DataTable

            InfoBackUpToRestore = ExecuteDatatable(p.a(-863873485) & BakFile & p.a(-863844697), ConnectionString)

        End Function

        ''' <summary>
        ''' Reads the p.a(-863873062) column of the first two rows of dtBackUpInfo: row 0 goes into
        ''' sMDFName and row 1 into sLDFName, so row order matters and at least two rows are
        ''' required. RestorePath first passes through Funciones.mod_path_. One statement is then
        ''' built in which each new path is RestorePath followed directly by NewDataBaseName and a
        ''' p.a suffix, with no separator added here, and it runs with a 999-second timeout.
        ''' </summary>
        Public Shared Function RestoreDatabase(NewDataBaseName As String, BakFile As String, RestorePath As String, dtBackUpInfo As DataTable, ConnectionString As String) As Boolean

            Dim sLDFName As String, sMDFName As String
            sMDFName = dtBackUpInfo.Rows(0)(p.a(-863873062)).ToString.Trim()
            sLDFName = dtBackUpInfo.Rows(1)(p.a(-863873062)).ToString.Trim()
            RestorePath = Funciones.mod_path_(RestorePath)

            ExecuteNonQuery(p.a(-863873044) & NewDataBaseName & p.a(-863873148) & BakFile & p.a(-863873125) & sMDFName &
                            p.a(-863873105) & RestorePath & NewDataBaseName & p.a(-863873094) & sLDFName &
                            p.a(-863873105) & RestorePath & NewDataBaseName & p.a(-863873202), ConnectionString, 999)

            Return True

        End Function

        ''' <summary>
        ''' Passes Nothing as the Integer Timeout, which VB turns into 0. On a new connection that
        ''' sets CommandTimeout to 0, meaning no limit; on a held connection the target overload
        ''' treats 0 as leave the 30-second default.
        ''' </summary>
        Public Shared Function BackupDatabase(Database As String, BackupFileFullName As String, ConnectionString As String) As Boolean
            ExecuteNonQuery(String.Format(p.a(-863873186), Database, BackupFileFullName), ConnectionString, Nothing) : Return True
        End Function

        ''' <summary>
        ''' Reads the p.a(-863874856) column of the first row as a file path and returns its folder
        ''' through FileInfo.DirectoryName, so D:\Data\x.mdf yields D:\Data. FileInfo does not
        ''' require the file to exist, and the path is interpreted by the client's path rules. With
        ''' no rows the method returns String.Empty.
        ''' </summary>
        Public Shared Function GetSQLDataDirectory(MasterConnectionString As String) As String
            Dim dt As DataTable = ExecuteDatatable(p.a(-863873272), MasterConnectionString), Path As String = String.Empty
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim DatafilePath As String = dt.Rows(0)(p.a(-863874856)).ToString.Trim(), FI As New IO.FileInfo(DatafilePath)
                    Path = FI.DirectoryName
                End If
            End If
            Return Path
        End Function

        ''' <summary>
        ''' Joins the non-blank entries of Fields with p.a(-863871323) and formats them, TableName
        ''' and an optional filter into p.a(-863874828); for Fields A, blank, B the list becomes A,
        ''' separator, B. A Nothing or empty Fields list uses p.a(-863840437) instead. The filter is
        ''' added, prefixed with p.a(-863874925), only when FilterString is non-blank. Returns
        ''' Nothing when TableName is empty or every field entry is blank.
        ''' </summary>
        Public Shared Function GetSelectStatement(Fields As List(Of String), TableName As String, FilterString As String) As String
            GetSelectStatement = Nothing
            If Not String.IsNullOrEmpty(TableName) Then
                Dim sFields As String = String.Empty
                If Fields IsNot Nothing AndAlso Fields.Count > 0 Then
                    For Each sField As String In Fields
                        If sField IsNot Nothing AndAlso sField.Trim() <> String.Empty Then
                            sFields = sFields & IIf(sFields.Trim() <> String.Empty, p.a(-863871323) & sField, sField)
                        End If
                    Next
                Else
                    sFields = p.a(-863840437)
                End If
                If Not String.IsNullOrEmpty(sFields) Then
                    GetSelectStatement = String.Format(p.a(-863874828), sFields, TableName, IIf(FilterString IsNot Nothing AndAlso FilterString.Trim <> String.Empty, p.a(-863874925) & FilterString, String.Empty))
                End If
            End If
        End Function

        ''' <summary>
        ''' Collects the first column of each returned row as text from
        ''' CONFIG.SystemConnectionString. An empty result gives Nothing, not an empty list, so
        ''' callers must test for Nothing. Exceptions are rethrown as a new Exception with the same
        ''' message.
        ''' </summary>
        Public Shared Function GetAllDataBsesFrominstance() As List(Of String)

            Try

                Dim dt As DataTable = Nothing
                dt = ExecuteDatatable(p.a(-863874911), CONFIG.SystemConnectionString)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim lst As New List(Of String)
                        For Each opDataRow As DataRow In dt.Rows
                            lst.Add(opDataRow.Item(0).ToString())
                        Next
                        Return lst
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Returns the scalar as a Double when IsNumeric accepts it, so 50 becomes 50.0. Otherwise,
        ''' including no row or DBNull.Value, it returns Nothing, which as a Double is 0, so 0
        ''' cannot be told apart from a missing value.
        ''' </summary>
        Public Shared Function GetDBFieldLength(Tablename As String, FieldName As String, ConnectionString As String) As Double

            Dim result As Object
            result = ExecuteScalar(String.Format(p.a(-863875004), Tablename, FieldName), ConnectionString)
            If result IsNot Nothing AndAlso IsNumeric(result) Then
                Return result
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' The format items in p.a(-863875012) are CharacterLength, then Tablename, then FieldName.
        ''' Returns True or throws.
        ''' </summary>
        Public Shared Function ResizeCharacterDBField(Tablename As String, FieldName As String, CharacterLength As Integer, ConnectionString As String) As Boolean

            ExecuteNonQuery(String.Format(p.a(-863875012), CharacterLength, Tablename, FieldName), ConnectionString)
            Return True

        End Function

        ''' <summary>
        ''' Checks reachability and returns False instead of throwing. When isIPAddress accepts
        ''' Server, the part before the first backslash is pinged, so host\instance pings host. A
        ''' Nothing reply or any status other than Success throws and becomes False. When
        ''' isIPAddress rejects Server, the result is VerifyDatabaseConnection on
        ''' CONFIG.PassConnectionString, which does not use Server at all.
        ''' </summary>
        Public Shared Function IsHostAvailable(Server As String, Optional Timeout As Integer = 5) As Boolean
            Try
                If isIPAddress(Server) Then
                    Dim Parameters() As String = Server.Split("\"c)
                    Dim pingSender = New System.Net.NetworkInformation.Ping()

                    Using pingSender
                        ' VB checks Integer overflow by default, so a Timeout above 2,147,483
                        ' seconds raises OverflowException, which the catch turns into False. The
                        ' default of 5 gives 5000 ms.
                        Dim timeoutInMs As Integer = Timeout * 1000
                        Dim preply As System.Net.NetworkInformation.PingReply = pingSender.Send(Parameters(0), timeoutInMs)
                        If preply Is Nothing Then Throw New Exception(p.a(-863874715))

                        If preply.Status <> Net.NetworkInformation.IPStatus.Success Then
                            Throw New Exception(p.a(-863836065))
                        End If
                    End Using
                Else
                    Return VerifyDatabaseConnection(CONFIG.PassConnectionString)
                End If


            Catch ex As Exception
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Despite its name, it returns True for three fixed texts, for any literal IP address, and
        ''' for any host name that DNS resolves to at least one address. Only the part before the
        ''' first backslash is examined. Any exception, such as a failed DNS lookup, returns False.
        ''' </summary>
        Private Shared Function isIPAddress(s As String) As Boolean
            Dim Result As Boolean
            Try
                Dim sServer() As String = s.Split("\"c)
                If sServer(0) = p.a(-863874805) OrElse sServer(0) = p.a(-863874791) Or sServer(0) = p.a(-863874779) Then
                    s = p.a(-863874779)
                    Return True
                End If

                Dim Address As System.Net.IPAddress
                If System.Net.IPAddress.TryParse(sServer(0), Address) Then
                    Result = True
                Else
                    Dim Addresses() As System.Net.IPAddress = System.Net.Dns.GetHostAddresses(sServer(0))
                    If Addresses IsNot Nothing AndAlso Addresses.Length > 0 Then
                        Result = True
                        s = Addresses(0).ToString()
                    End If
                End If
                Return Result
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the date from the scalar of p.a(-863874763) for dbName on
        ''' CONFIG.SystemConnectionString. DBNull.Value and any exception both give
        ''' DateTime.MinValue, and a query with no rows yields Nothing, which Convert.ToDateTime
        ''' also turns into DateTime.MinValue. So MinValue covers a missing record and a failure
        ''' alike.
        ''' </summary>
        Public Shared Function VerifyLastBackup(dbName As String) As DateTime
            Try
                Dim dt As Object
                dt = SqlHelper.ExecuteScalar(String.Format(p.a(-863874763), dbName), CONFIG.SystemConnectionString)

                If dt Is System.DBNull.Value Then
                    Return DateTime.MinValue
                Else
                    Return Convert.ToDateTime(dt)
                End If

            Catch ex As Exception
                Return DateTime.MinValue
            End Try

        End Function
    End Class
End Namespace
