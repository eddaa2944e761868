Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.Clases

''' <summary>
''' The "db" collection shares one SqlServerFixture. Its tests never run in parallel with each
''' other, which the shared Agenda table and the global CHKConnections need.
''' </summary>
<Collection("db")>
Public Class DataAccessTests
    Private ReadOnly Db As SqlServerFixture
    Private ReadOnly Sist As String

    ''' <summary>
    ''' xUnit runs the constructor before each test, resetting Agenda to two rows. Ana has phone
    ''' 555-01 and Luis has a NULL phone.
    ''' </summary>
    Public Sub New(ByVal fixture As SqlServerFixture)
        Db = fixture
        Sist = fixture.ConnectionString("SIST")
        SqlHelper.ExecuteNonQuery("DELETE FROM Agenda", Sist)
        SqlHelper.ExecuteNonQuery("INSERT INTO Agenda (Nombre, Telefono) VALUES ('Ana', '555-01'); INSERT INTO Agenda (Nombre, Telefono) VALUES ('Luis', NULL)", Sist)
    End Sub

    <Fact>
    Public Sub ExecuteDatatableReadsThroughEveryOverload()
        Dim byString As DataTable = SqlHelper.ExecuteDatatable("SELECT Nombre, Telefono FROM Agenda ORDER BY Nombre", Sist)
        Assert.Equal({"Ana", "Luis"}, byString.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nombre"))))
        ' A NULL column comes back as DBNull, not Nothing.
        Assert.True(IsDBNull(byString.Rows(1)("Telefono")))

        Dim byParameter As DataTable = SqlHelper.ExecuteDatatable("SELECT Telefono FROM Agenda WHERE Nombre = @Nombre", New Hashtable From {{"@Nombre", "Ana"}}, Sist, 30)
        Assert.Equal("555-01", byParameter.Rows(0)(0))

        Using connection As New SqlConnection(Sist)
            connection.Open()
            ' GetSchemaTable returns one row per selected column, so two columns give 2.
            Assert.Equal(2, SqlHelper.GetSchemaTable("SELECT Nombre, Telefono FROM Agenda", connection).Rows.Count)
            Assert.Equal(2, SqlHelper.ExecuteDatatable("SELECT * FROM Agenda", connection).Rows.Count)
            Using transaction As SqlTransaction = connection.BeginTransaction()
                SqlHelper.ExecuteNonQuery("INSERT INTO Agenda (Nombre) VALUES ('Eva')", connection, transaction)
                ' Reading through the same transaction sees the uncommitted Eva row, making 3.
                ' After Rollback, a fresh connection counts 2.
                Assert.Equal(3, SqlHelper.ExecuteDatatable("SELECT * FROM Agenda", connection, transaction).Rows.Count)
                transaction.Rollback()
            End Using
        End Using
        Assert.Equal(2, SqlHelper.ExecuteDatatable("SELECT * FROM Agenda", Sist).Rows.Count)
    End Sub

    <Fact>
    Public Sub NonQueryScalarAndReaderRunTheirStatements()
        ' ExecuteNonQuery returns the number of rows affected.
        Assert.Equal(1, SqlHelper.ExecuteNonQuery("UPDATE Agenda SET Empresa = 'ACME' WHERE Nombre = 'Luis'", Sist))
        Assert.Equal("ACME", SqlHelper.ExecuteScalar("SELECT Empresa FROM Agenda WHERE Nombre = 'Luis'", Sist))
        ' The command has no connection. The overload that takes a connection string supplies one.
        Dim update As New SqlCommand("UPDATE Agenda SET Empresa = @Empresa WHERE Nombre = 'Ana'")
        update.Parameters.AddWithValue("@Empresa", "Sol")
        Assert.Equal(1, SqlHelper.ExecuteNonQuery(update, Sist))
        Assert.Equal("Sol", SqlHelper.ExecuteScalar("SELECT Empresa FROM Agenda WHERE Nombre = 'Ana'", Sist))
        ' DESC order puts Luis first. The Using closes the reader when the block ends.
        Using reader As SqlDataReader = SqlHelper.ExecuteReader("SELECT Nombre FROM Agenda ORDER BY Nombre DESC", Sist)
            Assert.True(reader.Read())
            Assert.Equal("Luis", reader.GetString(0))
        End Using
        Dim schema As DataTable = SqlHelper.GetSchemaTable("SELECT IdContacto, Nombre FROM Agenda", Sist)
        Assert.Equal({"IdContacto", "Nombre"}, schema.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ColumnName"))))
        ' The DataType column holds CLR types, so an int column reports GetType(Integer).
        Assert.Equal(GetType(Integer), schema.Rows(0)("DataType"))
    End Sub

    <Fact>
    Public Sub AStatementTheServerCannotRunGivesItsMessage()
        ' Only the message is checked, not the exception type. It must name the column the server
        ' could not find.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() SqlHelper.ExecuteDatatable("SELECT NoExiste FROM Agenda", Sist))
        Assert.Contains("NoExiste", ex.Message)
        Assert.ThrowsAny(Of Exception)(Sub() SqlHelper.ExecuteNonQuery("INSERT INTO TablaInexistente VALUES (1)", Sist))
        Assert.ThrowsAny(Of Exception)(Sub() SqlHelper.ExecuteDatatable(String.Empty, Sist))
    End Sub

    <Fact>
    Public Sub StoredProceduresGiveTablesDataSetsAndOutputParameters()
        ' Both procedures are created here and dropped in Finally, so a failed assert does not
        ' leave them behind to break the next CREATE.
        SqlHelper.ExecuteNonQuery("CREATE PROCEDURE ContactoPorNombre @Nombre NVARCHAR(100) AS SELECT Nombre, Telefono FROM Agenda WHERE Nombre = @Nombre", Sist)
        SqlHelper.ExecuteNonQuery("CREATE PROCEDURE CuentaContactos @Total NVARCHAR(20) OUTPUT AS SELECT @Total = COUNT(*) FROM Agenda", Sist)
        Try
            Dim byName As New Hashtable From {{"@Nombre", "Ana"}}
            Assert.Equal("555-01", SqlHelper.GetTableFromStoredProcedure("ContactoPorNombre", byName, Sist).Rows(0)("Telefono"))
            Assert.Equal(1, SqlHelper.GetDataSetFromStoredProcedure("ContactoPorNombre", byName, Sist, 30).Tables(0).Rows.Count)
            ' An output parameter is passed as a key with no value. After the call the Hashtable
            ' holds the result, and the count comes back as the string "2" because @Total is
            ' NVARCHAR.
            Dim output As New Hashtable From {{"@Total", Nothing}}
            SqlHelper.ExecuteStoredProcedure("CuentaContactos", Nothing, output, Sist, 30)
            Assert.Equal("2", output("@Total"))
        Finally
            SqlHelper.ExecuteNonQuery("DROP PROCEDURE ContactoPorNombre; DROP PROCEDURE CuentaContactos", Sist)
        End Try
    End Sub

    <Fact>
    Public Sub VerifyDatabaseConnectionTellsReachableFromRefused()
        Assert.True(SqlHelper.VerifyDatabaseConnection(Sist))
        ' A wrong password and an unknown database both give False. An empty connection string
        ' throws instead.
        Assert.False(SqlHelper.VerifyDatabaseConnection(Sist.Replace(SqlServerFixture.Password, "otra")))
        Assert.False(SqlHelper.VerifyDatabaseConnection(Db.ConnectionString("NOEXISTE")))
        Assert.ThrowsAny(Of Exception)(Sub() SqlHelper.VerifyDatabaseConnection(String.Empty))
        Assert.True(SqlHelper.IsHostAvailable("127.0.0.1"))
    End Sub

    <Fact>
    Public Sub TransactionsCommitAndRollBack()
        ' Statements on this object share one transaction, so the read sees the uncommitted
        ' insert. Rollback or commit decides whether the row stays.
        Using command As New CLS_SqlCommandWithTransaction(Sist)
            command.ExecuteNonQuery("INSERT INTO Agenda (Nombre) VALUES ('Eva')")
            Assert.Equal(3, command.ExecuteDatable("SELECT * FROM Agenda").Rows.Count)
            command.RollBackTransaction()
        End Using
        Assert.Equal(2, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Agenda", Sist)))
        Using command As New CLS_SqlCommandWithTransaction(Sist)
            command.ExecuteNonQuery("INSERT INTO Agenda (Nombre) VALUES ('Eva')")
            command.CommitTransaction()
        End Using
        Assert.Equal(3, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Agenda", Sist)))
    End Sub

    <Fact>
    Public Sub CheckModeRunsEveryStatementInsideItsTransactions()
        ' Assigning CHKConnections makes SqlHelper run statements for the BOOK, SIST and PASS
        ' strings on shared connections. The two transactions below decide whether the inserts
        ' stay.
        Dim config As CLS_Config99 = [GLOBAL].CONFIG
        ' Procedure Uno lives in master, which none of the three shared connections use.
        SqlHelper.ExecuteNonQuery("CREATE PROCEDURE Uno AS SELECT 1 AS Uno", Db.ConnectionString("master"))
        ' The first pass rolls back and the second commits, so the Agenda count is expected to be
        ' 2 and then 3.
        For Each commit As Boolean In {False, True}
            SqlHelper.CHKConnections = New CLS_CHKConnections(config.CONN_STRING_BOOK, config.CONN_STRING_SIST, config.CONN_STRING_PASS)
            Try
                SqlHelper.ExecuteNonQuery("INSERT INTO Agenda (Nombre) VALUES ('Eva')", config.CONN_STRING_SIST)
                SqlHelper.ExecuteNonQuery("INSERT INTO Sistemas (CmId, Nombre) VALUES (90, 'Prueba')", config.CONN_STRING_PASS)
                Assert.Equal(3, SqlHelper.ExecuteDatatable("SELECT * FROM Agenda", config.CONN_STRING_SIST).Rows.Count)
                Assert.Equal(1, SqlHelper.ExecuteDatatable("SELECT * FROM Agenda WHERE Nombre = @Nombre", New Hashtable From {{"@Nombre", "Eva"}}, config.CONN_STRING_SIST, 30).Rows.Count)
                ' A database none of the shared connections holds runs on its own connection.
                Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT 1", Db.ConnectionString("master"))))
                Assert.Equal(1, SqlHelper.GetTableFromStoredProcedure("Uno", Db.ConnectionString("master")).Rows.Count)
                If commit Then
                    SqlHelper.CHKConnections.TransactionEstuder.Commit()
                    SqlHelper.CHKConnections.TransactionPassword.Commit()
                Else
                    SqlHelper.CHKConnections.TransactionEstuder.Rollback()
                    SqlHelper.CHKConnections.TransactionPassword.Rollback()
                End If
            Finally
                ' All three connections are closed and CHKConnections is cleared in Finally. Later
                ' statements then go back to separate connections even if an assert fails.
                SqlHelper.CHKConnections.ConnectionEbook.Close()
                SqlHelper.CHKConnections.ConnectionEstuder.Close()
                SqlHelper.CHKConnections.ConnectionPassword.Close()
                SqlHelper.CHKConnections = Nothing
            End Try
            Assert.Equal(If(commit, 3, 2), CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Agenda", Sist)))
        Next
        ' Only the committed pass leaves a Sistemas row, and it is removed here.
        SqlHelper.ExecuteNonQuery("DELETE FROM Sistemas WHERE CmId = 90", config.CONN_STRING_PASS)
        SqlHelper.ExecuteNonQuery("DROP PROCEDURE Uno", Db.ConnectionString("master"))
    End Sub

    <Fact>
    Public Sub SettingsVerifyTheirDatabases()
        Dim config As CLS_Config99 = [GLOBAL].CONFIG
        Assert.True(config.VerifyConnectionToDatabases())
        ' A copy is changed so the global config stays valid for other tests.
        Dim missing As CLS_Config99 = config.Copy()
        missing.DbPass = "NOEXISTE"
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() missing.VerifyConnectionToDatabases())
        ' The error message names the group whose database is missing, here Passwords.
        Assert.Contains("Passwords", ex.Message)

        ' The Consoft server is given as "host,port" to reach the fixture's instance.
        Dim corp As New CLS_ConfigCorp() With {.DbConsoftServer = "127.0.0.1," & Db.Port, .DbConsoftUser = SqlServerFixture.User,
                                               .DbConsoftPassword = SqlServerFixture.Password, .DbConsoftDataBase = "BOOK"}
        Assert.True(corp.VerifyExistDbConsoft())
        corp.DbConsoftDataBase = "NOEXISTE"
        ' A missing Consoft database is expected to give False, not an exception.
        Assert.False(corp.VerifyExistDbConsoft(5))
    End Sub
End Class
