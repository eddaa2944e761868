Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class ayudaMultiple
    Inherits Form

    Public DataSource As DataTable
    Public Display, Valor As String
    Public Valores As Array

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "ayudaMultiple"
    End Sub
End Class
End Namespace
