' Wraps one SQL Server connection and a single read-committed transaction that the constructor
' opens, and forwards every statement to SqlHelper together with that transaction. Callers run
' statements, then end the work with CommitTransaction or RollBackTransaction, and each of these
' closes the connection afterwards. Dispose releases the transaction and connection when neither
' was called.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace DataAccess
Public Class CLS_SqlCommandWithTransaction
    Implements IDisposable

    Public Sub New(ConnectionString As String)
        Call Me.Initialize(ConnectionString)
    End Sub

    Public Property Connection As SqlConnection

    Public Property Transaction As SqlTransaction

    ''' <summary>
    ''' The connection must be open before BeginTransaction is called. If either step fails, the
    ''' connection is disposed and a new Exception is thrown instead. It carries only the original
    ''' message text, prefixed with "Fehler: ", so construction fails rather than leaving an
    ''' instance without a transaction.
    ''' </summary>
    Private Sub Initialize(ByVal connectionString As String)
        Try
            Me.Connection = New SqlConnection(connectionString)
            Me.Connection.Open()
            Me.Transaction = Me.Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Catch ex As Exception
            If Me.Connection IsNot Nothing Then Me.Connection.Dispose()
            Dim s As String = String.Format("Fehler: {0}", ex.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        End Try
    End Sub

    Public Function ExecuteDatable(ByVal SelectStatement As String) As DataTable
        Return SqlHelper.ExecuteDatatable(SelectStatement, Me.Transaction)
    End Function
    Public Function ExecuteScalar(ByVal SqlStatement As String) As Object

        Return SqlHelper.ExecuteScalar(SqlStatement, Me.Connection, Me.Transaction)

    End Function

    Public Function ExecuteNonQuery(ByVal SqlStatement As String) As Integer
        Return SqlHelper.ExecuteNonQuery(SqlStatement, Me.Connection, Me.Transaction, 0)
    End Function


    ''' <summary>
    ''' Commits and disposes the transaction. The Finally block then closes the connection whether
    ''' or not the commit succeeded, and a failure surfaces as a new Exception carrying only the
    ''' message.
    ''' </summary>
    Public Sub CommitTransaction()
        Try
            If Me.Transaction IsNot Nothing Then
                Me.Transaction.Commit()
                Me.Transaction.Dispose()
            End If
        Catch e As Exception
            Dim s As String = String.Format("Fehler: {0}", e.Message)
            Console.WriteLine(s)
            Throw New Exception(s)

        Finally
            Me.DisposeConnectionAndTransaction()
        End Try

    End Sub

    Public Sub RollBackTransaction()
        Try
            If Me.Transaction IsNot Nothing Then
                Me.Transaction.Rollback()
                Me.Transaction.Dispose()
            End If
        Catch e As Exception
            Dim s As String = String.Format("Fehler: {0}", e.Message)
            Console.WriteLine(s)
            Throw New Exception(s)
        Finally
            Me.DisposeConnectionAndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Closes and disposes the connection only while it is still open; a connection in any other
    ''' state is left untouched.
    ''' </summary>
    Private Sub DisposeConnectionAndTransaction()
        If Me.Connection IsNot Nothing Then
            If Me.Connection.State = ConnectionState.Open Then
                Me.Connection.Close()
                Me.Connection.Dispose()
            End If
        End If
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' So ermitteln Sie überflüssige Aufrufe.


    ''' <summary>
    ''' The transaction is disposed only when disposing is True. The connection is closed if it is
    ''' open and is disposed in either case. Once disposedValue is set, repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Me.Transaction IsNot Nothing Then
                    Me.Transaction.Dispose()
                End If
            End If
            If Me.Connection IsNot Nothing Then
                If Me.Connection.State = ConnectionState.Open Then
                    Me.Connection.Close()
                End If
                Me.Connection.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ersetzen Sie diesen Code nicht durch den Bereinigungscode oben.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
