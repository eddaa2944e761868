Namespace Forms
''' <summary>
''' Rejilla de Campo1…Campo4 con una casilla por renglón. Entran marcados los renglones cuyo
''' Campo1 está en Seleccion (valores separados por comas); Aceptar deja en Seleccion los Campo1
''' marcados, separados por comas; Cancelar la deja como llegó.
''' </summary>
Public Class ayudaMultiplex

    Public DataSource As DataTable
    Public Seleccion, Caption, Campo1, Campo2, Campo3, Campo4, Titulo1, Titulo2, Titulo3, Titulo4 As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ayudaMultiplex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Caption
        Dim campos As New List(Of String)
        For Each c As String() In {({Campo1, Titulo1}), ({Campo2, Titulo2}), ({Campo3, Titulo3}), ({Campo4, Titulo4})}
            If Not String.IsNullOrEmpty(c(0)) Then
                campos.Add(c(0))
                dgvDatos.Columns(dgvDatos.Columns.Add(c(0), c(1))).ReadOnly = True
            End If
        Next
        Dim marcados As String() = Seleccion.Split(","c).Select(Function(s) s.Trim()).ToArray()
        For Each r As DataRow In DataSource.Rows
            Dim valores As New List(Of Object) From {marcados.Contains(Convert.ToString(r(Campo1)))}
            valores.AddRange(campos.Select(Function(c) r(c)))
            dgvDatos.Rows.Add(valores.ToArray())
        Next
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        dgvDatos.EndEdit()
        Seleccion = String.Join(",", From fila As DataGridViewRow In dgvDatos.Rows
                                     Where CBool(fila.Cells(0).Value)
                                     Select Convert.ToString(DataSource.Rows(fila.Index)(Campo1)))
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
