Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
''' <summary>
''' The subsystems table of the PASS database.
''' </summary>
Public Class CLS_SISTEMA
    Public Shared Function GetAllSistemas_() As DataTable
        Return SqlHelper.ExecuteDatatable("SELECT CmId, Nombre FROM Sistemas ORDER BY CmId", [GLOBAL].CONFIG.CONN_STRING_PASS)
    End Function
End Class
End Namespace
