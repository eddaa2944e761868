Imports LORVAVEX.EVRERA.Classes

Namespace Forms
''' <summary>
''' Cambio de contraseña del usuario: la actual debe coincidir con la guardada en Usuarios (PASS) y
''' la nueva se escribe dos veces igual; se guarda como la da Codifica_.
''' </summary>
Public Class ChPass

    Private mUsuario As CLS_USUARIO

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
        mUsuario = Usuario
    End Sub

    ''' <summary>
    ''' formPermisivos es la forma desde la que se abrió: queda como dueña y el diálogo se centra en ella.
    ''' </summary>
    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal formPermisivos As Object)
        Me.New(Usuario)
        If TypeOf formPermisivos Is Form Then
            Me.Owner = CType(formPermisivos, Form)
            Me.StartPosition = FormStartPosition.CenterParent
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim dt As DataTable = Tabla_("SELECT Password FROM Usuarios WHERE IdUsuario = @Id", CONFIG.CONN_STRING_PASS, "@Id", mUsuario.ID)
        ' Codifica_ no cifra un texto vacío: se revisa antes de llamarla.
        If txtActual.Text = String.Empty OrElse dt.Rows.Count = 0 OrElse dt.Rows(0)("Password").ToString <> Codifica_(txtActual.Text) Then
            lblMensaje.Text = "La contraseña actual no es correcta."
        ElseIf txtNueva.Text = String.Empty Then
            lblMensaje.Text = "Escriba la nueva contraseña."
        ElseIf txtNueva.Text <> txtConfirma.Text Then
            lblMensaje.Text = "La confirmación no coincide con la nueva contraseña."
        Else
            Ejecuta_("UPDATE Usuarios SET Password = @Password WHERE IdUsuario = @Id", CONFIG.CONN_STRING_PASS,
                     "@Password", Codifica_(txtNueva.Text), "@Id", mUsuario.ID)
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
End Namespace
