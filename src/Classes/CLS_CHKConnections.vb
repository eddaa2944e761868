Imports System.Data.SqlClient

Namespace Clases
''' <summary>
''' One open connection and one transaction on each of the three databases, so that SqlHelper runs
''' every statement of a check (CHK mode) inside them.
''' </summary>
Public Class CLS_CHKConnections
    Public ReadOnly Property ConnectionEbook As SqlConnection
    Public ReadOnly Property ConnectionEstuder As SqlConnection
    Public ReadOnly Property ConnectionPassword As SqlConnection
    Public ReadOnly Property TransactionEbook As SqlTransaction
    Public ReadOnly Property TransactionEstuder As SqlTransaction
    Public ReadOnly Property TransactionPassword As SqlTransaction

    Public Sub New(ByVal EbookConnectionString As String, ByVal EstuderConnectionString As String, ByVal PasswordConnectionString As String)
        _ConnectionEbook = New SqlConnection(EbookConnectionString)
        _ConnectionEbook.Open()
        _TransactionEbook = _ConnectionEbook.BeginTransaction()
        _ConnectionEstuder = New SqlConnection(EstuderConnectionString)
        _ConnectionEstuder.Open()
        _TransactionEstuder = _ConnectionEstuder.BeginTransaction()
        _ConnectionPassword = New SqlConnection(PasswordConnectionString)
        _ConnectionPassword.Open()
        _TransactionPassword = _ConnectionPassword.BeginTransaction()
    End Sub
End Class
End Namespace
