Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
''' <summary>
''' The user-group table of the PASS database.
''' </summary>
Public Class CLS_GROUP
    ''' <summary>
    ''' Reads the PASS connection string from the global settings. A user in no group gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function GroupsIdsByUserId(ByVal UserId As Integer) As List(Of Integer)
        Dim Parameters As New Hashtable From {{"@IdUsuario", UserId}}
        Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT cmGroupId FROM UsuarioGrupo WHERE IdUsuario = @IdUsuario", Parameters, [GLOBAL].CONFIG.CONN_STRING_PASS, 90)
        ' Each row's cmGroupId becomes one list entry, with duplicates kept. The query has no
        ' ORDER BY, so the order is whatever the server returns.
        Return dt.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("cmGroupId"))).ToList()
    End Function
End Class
End Namespace
