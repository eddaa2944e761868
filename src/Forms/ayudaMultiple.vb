Namespace Forms
''' <summary>
''' Lista los renglones de DataSource por su columna Display, cada uno con su casilla. Aceptar deja
''' en Valores la columna Valor de los marcados; Cancelar deja Valores en Nothing.
''' </summary>
Public Class ayudaMultiple

    Public DataSource As DataTable
    Public Display, Valor As String
    Public Valores As Array

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ayudaMultiple_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For Each r As DataRow In DataSource.Rows
            clbDatos.Items.Add(Convert.ToString(r(Display)))
        Next
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Valores = clbDatos.CheckedIndices.Cast(Of Integer)().Select(Function(i) DataSource.Rows(i)(Valor)).ToArray()
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
