Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ayudaF4x
    Inherits Form

    Public DataSource As DataTable
    Public Filtro, Caption, Campo1, Campo2, Campo3, Campo4, Titulo1, Titulo2, Titulo3, Titulo4 As String
    Public SelectedRow As DataRow

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ayudaF4x"
    End Sub
End Class
End Namespace
