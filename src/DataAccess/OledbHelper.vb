' Runs OLE DB queries, commands and scalar lookups, each in two overloads. The connection-string
' overload opens its own connection, delegates to the overload that takes an open connection, and
' disposes the connection in Finally. Errors are caught and shown in a message box, and the caller
' then gets Nothing, or -1 for commands.
Imports System.Data.OleDb

Namespace DataAccess
Public Class OledbHelper


    Public Shared Function ExecutaDatatable_(ByVal strconn As String, ByVal sql As String) As DataTable
        Dim tb As DataTable = Nothing
        Dim cn As New OleDbConnection(strconn)

        Try
            cn.Open()
            tb = ExecutaDatatable_(cn, sql)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Fehler: " & ex.Message)
        Finally
            cn.Dispose()
        End Try
        Return tb
    End Function

    ''' <summary>
    ''' Fills a separate table and returns it only after Fill succeeds, so a failed query yields
    ''' Nothing rather than a partly filled table.
    ''' </summary>
    Public Shared Function ExecutaDatatable_(ByVal cn As OleDbConnection, ByVal sql As String) As DataTable
        Dim tb As DataTable = Nothing
        Dim bf As DataTable = New DataTable
        Try
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, cn)
            da.Fill(bf)
            tb = bf
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(String.Format("Fehler: {0}", ex.Message))
        End Try
        Return tb
    End Function

    ''' <summary>
    ''' Finally disposes the connection even though Try returns. The result is -1 both when Open
    ''' fails and when the inner overload reports a failure.
    ''' </summary>
    Public Shared Function ExecutaNoQuery_(ByVal strconn As String, ByVal sql As String) As Integer
        Dim cn As OleDbConnection = New OleDbConnection(strconn)

        Try
            cn.Open()
            Return (ExecutaNoQuery_(cn, sql))
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Fehler: " & ex.Message)
            Return (-1)
        Finally
            cn.Dispose()
        End Try
    End Function

    Public Shared Function ExecutaNoQuery_(ByVal cn As OleDbConnection, ByVal sql As String) As Integer
        Dim cm As OleDbCommand = New OleDbCommand

        Try
            cm.Connection = cn
            cm.CommandText = sql
            Return (cm.ExecuteNonQuery())
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Fehler: " & ex.Message)
            Return (-1)
        End Try
    End Function

    Public Shared Function ExecutaScalar_(ByVal strconn As String, ByVal sql As String) As Object
        Dim vl As Object = Nothing
        Dim cn As OleDbConnection = New OleDbConnection(strconn)

        Try
            cn.Open()
            vl = ExecutaScalar_(cn, sql)
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message)
        Finally
            cn.Dispose()
        End Try
        Return vl
    End Function

    Public Shared Function ExecutaScalar_(ByVal cn As OleDbConnection, ByVal sql As String) As Object
        Dim vl As Object = Nothing

        Try
            vl = New OleDbCommand(sql, cn).ExecuteScalar()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message)
        End Try
        Return vl
    End Function

End Class
End Namespace
