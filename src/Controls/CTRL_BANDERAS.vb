Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.Forms

Namespace Controls
''' <summary>
''' Muestra una bandera del usuario (tabla Banderas de PASS): fecha, hora, remitente y texto.
''' Regresar, Siguiente y Anterior levantan RegresarClick, NextClick y PrevClick; Navegacion
''' muestra Siguiente y Anterior, que se apagan según lastRecord y firstRecord al cargar el control.
''' </summary>
Public Class CTRL_BANDERAS

    Public Event RegresarClick As EventHandler
    Public Event NextClick As EventHandler
    Public Event PrevClick As EventHandler

    Public firstRecord As Boolean
    Public lastRecord As Boolean

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal IdBandera As Integer, ByVal Navegacion As Boolean)
        InitializeComponent()
        btnAnterior.Visible = Navegacion
        btnSiguiente.Visible = Navegacion
        Dim dt As DataTable = Tabla_("SELECT b.Fecha, b.Texto, u.Nombre FROM Banderas b LEFT JOIN Usuarios u ON u.IdUsuario = b.IdRemitente WHERE b.IdBandera = @Id AND b.IdUsuario = @Usuario",
                                     CONFIG.CONN_STRING_PASS, "@Id", IdBandera, "@Usuario", Usuario.ID)
        If dt.Rows.Count > 0 Then
            Dim Fecha As Date = CDate(dt.Rows(0)("Fecha"))
            lblFecha.Text = Fecha.ToString("dd/MM/yyyy")
            lblHora.Text = Fecha.ToString("HH:mm")
            lblRemitente.Text = dt.Rows(0)("Nombre").ToString
            txtTexto.Text = dt.Rows(0)("Texto").ToString
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' mensajes_visor pone firstRecord y lastRecord después de construir el control.
        btnAnterior.Enabled = Not firstRecord
        btnSiguiente.Enabled = Not lastRecord
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnRegresar_Click(sender As Object, e As EventArgs) Handles btnRegresar.Click
        RaiseEvent RegresarClick(Me, e)
    End Sub

    Private Sub btnSiguiente_Click(sender As Object, e As EventArgs) Handles btnSiguiente.Click
        RaiseEvent NextClick(Me, e)
    End Sub

    Private Sub btnAnterior_Click(sender As Object, e As EventArgs) Handles btnAnterior.Click
        RaiseEvent PrevClick(Me, e)
    End Sub
End Class
End Namespace
