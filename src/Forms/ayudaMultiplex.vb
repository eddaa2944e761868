Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ayudaMultiplex
    Inherits Form

    Public DataSource As DataTable
    Public Seleccion, Caption, Campo1, Campo2, Campo3, Campo4, Titulo1, Titulo2, Titulo3, Titulo4 As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ayudaMultiplex"
    End Sub
End Class
End Namespace
