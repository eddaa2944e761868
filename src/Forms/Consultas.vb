Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess

Namespace Forms
''' <summary>
''' SQL con parámetros de los diálogos del usuario, por medio de SqlHelper. Valores alterna el
''' nombre de cada parámetro y su valor: "@Id", 5, "@Texto", "hola".
''' </summary>
Friend Module Consultas
    Friend Function Tabla_(ByVal Sql As String, ByVal Conn As String, ByVal ParamArray Valores() As Object) As DataTable
        Dim Parametros As New Hashtable
        For i As Integer = 0 To Valores.Length - 1 Step 2
            Parametros.Add(Valores(i), Valores(i + 1))
        Next
        Return SqlHelper.ExecuteDatatable(Sql, Parametros, Conn, 30)
    End Function

    Friend Sub Ejecuta_(ByVal Sql As String, ByVal Conn As String, ByVal ParamArray Valores() As Object)
        Using Cmd As New SqlCommand(Sql)
            For i As Integer = 0 To Valores.Length - 1 Step 2
                Cmd.Parameters.AddWithValue(CStr(Valores(i)), Valores(i + 1))
            Next
            SqlHelper.ExecuteNonQuery(Cmd, Conn)
        End Using
    End Sub
End Module
End Namespace
