Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class frmLlenaTabla
    Inherits Form

    Public Tabla As DataTable

    Public Sub New(ByVal Query As String, ByVal ConnectionString As String)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "frmLlenaTabla"
    End Sub
End Class
End Namespace
