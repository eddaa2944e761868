Imports LORVAVEX.EVRERA.DataAccess

Namespace Forms
''' <summary>
''' Ventana de espera: al mostrarse ejecuta la consulta con SqlHelper, deja el resultado en Tabla y
''' se cierra. Si la consulta falla, Tabla queda en Nothing y el mensaje se muestra al usuario.
''' </summary>
Public Class frmLlenaTabla

    Public Tabla As DataTable
    Private mQuery, mConnectionString As String

    Public Sub New(ByVal Query As String, ByVal ConnectionString As String)
        InitializeComponent()
        mQuery = Query
        mConnectionString = ConnectionString
    End Sub

    Private Sub frmLlenaTabla_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Refresh()
        Try
            Tabla = SqlHelper.ExecuteDatatable(mQuery, mConnectionString)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Close()
    End Sub
End Class
End Namespace
