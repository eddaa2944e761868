Imports LORVAVEX.EVRERA.Classes

Namespace Forms
''' <summary>
''' Entrada al sistema. Aceptar busca el par usuario/contraseña en Usuarios (PASS), con la
''' contraseña guardada como la da Codifica_, y llena el CLS_USUARIO dado. bSalir queda en True
''' mientras no entre nadie (Salir, Escape o cerrar la ventana).
''' </summary>
Public Class xLogin

    Public bSalir As Boolean = True
    Private mUsuario As CLS_USUARIO

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
        mUsuario = Usuario
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Codifica_ no cifra un texto vacío: una contraseña vacía no entra.
        Dim dt As DataTable = Nothing
        If txtPassword.Text <> String.Empty Then
            dt = Tabla_("SELECT IdUsuario, Login, Nombre, Iniciales, Nivel FROM Usuarios WHERE Login = @Login AND Password = @Password",
                        CONFIG.CONN_STRING_PASS, "@Login", txtLogin.Text.Trim, "@Password", Codifica_(txtPassword.Text))
        End If
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            lblMensaje.Text = "Usuario o contraseña incorrectos."
            txtPassword.Clear()
            txtPassword.Focus()
            Return
        End If
        Dim r As DataRow = dt.Rows(0)
        mUsuario.ID = CInt(r("IdUsuario"))
        mUsuario.Login = r("Login").ToString
        mUsuario.Nombre = r("Nombre").ToString
        mUsuario.Iniciales = r("Iniciales").ToString
        mUsuario.Nivel = CInt(r("Nivel"))
        bSalir = False
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
