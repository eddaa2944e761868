Imports LORVAVEX.EVRERA.DataAccess

Namespace Forms
''' <summary>
''' Pagos (tabla PagosFactura de SIST) de la cuenta CveCtaContable y la referencia Referencia con
''' fecha hasta FhaCorte, con el Saldo de la factura. Sin pagos y con lEsconderVentanaVacia se
''' cierra sin mostrarse.
''' </summary>
Public Class frmPagosAfactura

    Public CveCtaContable, Referencia, Saldo As String
    Public FhaCorte As DateTime
    Public lEsconderVentanaVacia As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmPagosAfactura_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Parametros As New Hashtable From {{"@CveCtaContable", CveCtaContable}, {"@Referencia", Referencia}, {"@FhaCorte", FhaCorte}}
        Dim Pagos As DataTable = SqlHelper.ExecuteDatatable("SELECT Fecha, Importe, Concepto FROM PagosFactura WHERE CveCtaContable = @CveCtaContable AND Referencia = @Referencia AND Fecha <= @FhaCorte ORDER BY Fecha", Parametros, [GLOBAL].CONFIG.CONN_STRING_SIST, 90)
        If Pagos.Rows.Count = 0 AndAlso lEsconderVentanaVacia Then
            Me.DialogResult = DialogResult.Cancel
            Return
        End If
        lblDatos.Text = String.Format("Cuenta: {0}    Referencia: {1}{4}Saldo: {2}    Pagos al {3:d}", CveCtaContable, Referencia, Saldo, FhaCorte, vbCrLf)
        dgvPagos.DataSource = Pagos
        dgvPagos.Columns("Fecha").DefaultCellStyle.Format = "d"
        dgvPagos.Columns("Importe").DefaultCellStyle.Format = "N2"
    End Sub
End Class
End Namespace
