Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ayudaF4x__CxC
    Inherits Form

    Public DataSource As DataTable
    Public Filtro, Caption, Campo1, Campo2, Campo3, Campo4, Campo5, Campo6, Titulo1, Titulo2, Titulo3, Titulo4, Titulo5, Titulo6 As String
    Public btnFactura As Boolean
    Public SelectedRow As DataRow

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ayudaF4x__CxC"
    End Sub
End Class
End Namespace
