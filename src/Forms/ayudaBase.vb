Namespace Forms
''' <summary>
''' Ayuda F4 de un renglón: la tabla DataSource con sólo las columnas de Columnas(), filtrada por
''' el texto de búsqueda. Enter, doble clic, Aceptar o Factura dejan el renglón elegido en
''' SelectedRow; Escape o Cancelar cierran con SelectedRow en Nothing. Las formas ayuda, AyudaF4,
''' ayudaF4x y ayudaF4x__CxC la heredan y sólo dicen sus columnas.
''' </summary>
Public Class ayudaBase

    Public DataSource As DataTable
    Public Filtro, Caption As String
    Public SelectedRow As DataRow
    Private mCampos As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Campo1, Titulo1, Campo2, Titulo2 … de la forma; un campo vacío no se muestra.</summary>
    Protected Overridable Function Columnas() As String()
        Return New String() {}
    End Function

    Private Sub ayudaBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Caption IsNot Nothing Then Me.Text = Caption
        Dim c As String() = Columnas()
        For i As Integer = 0 To c.Length - 1 Step 2
            If Not String.IsNullOrEmpty(c(i)) Then
                mCampos.Add(c(i))
                dgvDatos.Columns.Add(c(i), c(i + 1))
            End If
        Next
        txtFiltro.Text = Filtro
        Llenar()
    End Sub

    ' Muestra los renglones cuyas columnas visibles contienen el texto buscado.
    Private Sub Llenar() Handles txtFiltro.TextChanged
        dgvDatos.Rows.Clear()
        For Each r As DataRow In DataSource.Rows
            Dim valores As String() = mCampos.Select(Function(c) Convert.ToString(r(c))).ToArray()
            If valores.Any(Function(v) v.IndexOf(txtFiltro.Text, StringComparison.CurrentCultureIgnoreCase) >= 0) Then
                dgvDatos.Rows(dgvDatos.Rows.Add(valores)).Tag = r
            End If
        Next
    End Sub

    Private Sub Aceptar() Handles btnAceptar.Click, cmdFactura.Click
        If dgvDatos.CurrentRow Is Nothing Then Return
        SelectedRow = CType(dgvDatos.CurrentRow.Tag, DataRow)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub dgvDatos_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDatos.CellDoubleClick
        If e.RowIndex >= 0 Then Aceptar()
    End Sub

    ' Enter acepta también desde la rejilla, que de otro modo lo usa para bajar de renglón.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            Aceptar()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
End Namespace
