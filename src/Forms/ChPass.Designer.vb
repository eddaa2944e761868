Namespace Forms
Partial Class ChPass
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblActual = New System.Windows.Forms.Label()
        Me.txtActual = New System.Windows.Forms.TextBox()
        Me.lblNueva = New System.Windows.Forms.Label()
        Me.txtNueva = New System.Windows.Forms.TextBox()
        Me.lblConfirma = New System.Windows.Forms.Label()
        Me.txtConfirma = New System.Windows.Forms.TextBox()
        Me.lblMensaje = New System.Windows.Forms.Label()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblActual
        '
        Me.lblActual.Location = New System.Drawing.Point(12, 18)
        Me.lblActual.Name = "lblActual"
        Me.lblActual.Size = New System.Drawing.Size(130, 20)
        Me.lblActual.Text = "Contraseña actual:"
        '
        'txtActual
        '
        Me.txtActual.Location = New System.Drawing.Point(146, 15)
        Me.txtActual.Name = "txtActual"
        Me.txtActual.PasswordChar = "*"c
        Me.txtActual.Size = New System.Drawing.Size(170, 20)
        '
        'lblNueva
        '
        Me.lblNueva.Location = New System.Drawing.Point(12, 48)
        Me.lblNueva.Name = "lblNueva"
        Me.lblNueva.Size = New System.Drawing.Size(130, 20)
        Me.lblNueva.Text = "Nueva contraseña:"
        '
        'txtNueva
        '
        Me.txtNueva.Location = New System.Drawing.Point(146, 45)
        Me.txtNueva.Name = "txtNueva"
        Me.txtNueva.PasswordChar = "*"c
        Me.txtNueva.Size = New System.Drawing.Size(170, 20)
        '
        'lblConfirma
        '
        Me.lblConfirma.Location = New System.Drawing.Point(12, 78)
        Me.lblConfirma.Name = "lblConfirma"
        Me.lblConfirma.Size = New System.Drawing.Size(130, 20)
        Me.lblConfirma.Text = "Confirmar contraseña:"
        '
        'txtConfirma
        '
        Me.txtConfirma.Location = New System.Drawing.Point(146, 75)
        Me.txtConfirma.Name = "txtConfirma"
        Me.txtConfirma.PasswordChar = "*"c
        Me.txtConfirma.Size = New System.Drawing.Size(170, 20)
        '
        'lblMensaje
        '
        Me.lblMensaje.ForeColor = System.Drawing.Color.Firebrick
        Me.lblMensaje.Location = New System.Drawing.Point(12, 106)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(304, 20)
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(160, 134)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 25)
        Me.btnAceptar.Text = "Aceptar"
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(241, 134)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 25)
        Me.btnCancelar.Text = "Cancelar"
        '
        'ChPass
        '
        Me.AcceptButton = Me.btnAceptar
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(330, 172)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblActual, Me.txtActual, Me.lblNueva, Me.txtNueva, Me.lblConfirma, Me.txtConfirma, Me.lblMensaje, Me.btnAceptar, Me.btnCancelar})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChPass"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cambio de contraseña"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblActual As System.Windows.Forms.Label
    Friend WithEvents txtActual As System.Windows.Forms.TextBox
    Friend WithEvents lblNueva As System.Windows.Forms.Label
    Friend WithEvents txtNueva As System.Windows.Forms.TextBox
    Friend WithEvents lblConfirma As System.Windows.Forms.Label
    Friend WithEvents txtConfirma As System.Windows.Forms.TextBox
    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
End Namespace
