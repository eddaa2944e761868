Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class AyudaF4
    Inherits Form

    Public RowSelected As DataRow

    Public Sub New(ByVal Tabla As DataTable, ByVal Filtro As String, ByVal Columna1 As String, ByVal Titulo1 As String, ByVal Columna2 As String, ByVal Titulo2 As String, ByVal Columna3 As String, ByVal Titulo3 As String)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "AyudaF4"
    End Sub
End Class
End Namespace
