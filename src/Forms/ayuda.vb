Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ayuda
    Inherits Form

    Public DataSource As DataTable
    Public Filtro, Caption, Campo1, Campo2, Campo3, Titulo1, Titulo2, Titulo3 As String
    Public SelectedRow As DataRow

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ayuda"
    End Sub
End Class
End Namespace
