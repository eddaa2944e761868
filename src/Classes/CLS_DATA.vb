Imports System.Data.SqlClient

Namespace Classes
''' <summary>
''' A connection and a data adapter whose select command runs on it.
''' </summary>
Public Class CLS_DATA
    Private _Connection As SqlConnection

    Public Property DataAdapter As SqlDataAdapter

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        SetConnection_(ConnectionString)
    End Sub

    Public Sub SetConnection_(ByVal ConnectionString As String)
        _Connection = New SqlConnection(ConnectionString)
    End Sub

    Public Sub SetDataAdapter_(ByVal SelectStatement As String)
        DataAdapter = New SqlDataAdapter(SelectStatement, _Connection)
    End Sub
End Class
End Namespace
