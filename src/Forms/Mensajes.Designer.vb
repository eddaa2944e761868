Namespace Forms
Partial Class Mensajes
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.grpRecibidos = New System.Windows.Forms.GroupBox()
        Me.lvMensajes = New System.Windows.Forms.ListView()
        Me.colFecha = New System.Windows.Forms.ColumnHeader()
        Me.colDe = New System.Windows.Forms.ColumnHeader()
        Me.colAsunto = New System.Windows.Forms.ColumnHeader()
        Me.txtLeido = New System.Windows.Forms.TextBox()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.grpNuevo = New System.Windows.Forms.GroupBox()
        Me.lblPara = New System.Windows.Forms.Label()
        Me.cboPara = New System.Windows.Forms.ComboBox()
        Me.lblAsunto = New System.Windows.Forms.Label()
        Me.txtAsunto = New System.Windows.Forms.TextBox()
        Me.txtTexto = New System.Windows.Forms.TextBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.btnEnviar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.grpRecibidos.SuspendLayout()
        Me.grpNuevo.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRecibidos
        '
        Me.grpRecibidos.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvMensajes, Me.txtLeido, Me.btnEliminar})
        Me.grpRecibidos.Location = New System.Drawing.Point(8, 8)
        Me.grpRecibidos.Name = "grpRecibidos"
        Me.grpRecibidos.Size = New System.Drawing.Size(584, 262)
        Me.grpRecibidos.Text = "Recibidos"
        '
        'lvMensajes
        '
        Me.lvMensajes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFecha, Me.colDe, Me.colAsunto})
        Me.lvMensajes.FullRowSelect = True
        Me.lvMensajes.HideSelection = False
        Me.lvMensajes.Location = New System.Drawing.Point(8, 20)
        Me.lvMensajes.MultiSelect = False
        Me.lvMensajes.Name = "lvMensajes"
        Me.lvMensajes.Size = New System.Drawing.Size(568, 120)
        Me.lvMensajes.View = System.Windows.Forms.View.Details
        Me.colFecha.Text = "Fecha"
        Me.colFecha.Width = 125
        Me.colDe.Text = "De"
        Me.colDe.Width = 150
        Me.colAsunto.Text = "Asunto"
        Me.colAsunto.Width = 275
        '
        'txtLeido
        '
        Me.txtLeido.Location = New System.Drawing.Point(8, 146)
        Me.txtLeido.Multiline = True
        Me.txtLeido.Name = "txtLeido"
        Me.txtLeido.ReadOnly = True
        Me.txtLeido.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLeido.Size = New System.Drawing.Size(568, 78)
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(501, 230)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(75, 25)
        Me.btnEliminar.Text = "Eliminar"
        '
        'grpNuevo
        '
        Me.grpNuevo.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPara, Me.cboPara, Me.lblAsunto, Me.txtAsunto, Me.txtTexto, Me.lblEstado, Me.btnEnviar})
        Me.grpNuevo.Location = New System.Drawing.Point(8, 276)
        Me.grpNuevo.Name = "grpNuevo"
        Me.grpNuevo.Size = New System.Drawing.Size(584, 190)
        Me.grpNuevo.Text = "Mensaje nuevo"
        '
        'lblPara
        '
        Me.lblPara.Location = New System.Drawing.Point(8, 23)
        Me.lblPara.Name = "lblPara"
        Me.lblPara.Size = New System.Drawing.Size(60, 20)
        Me.lblPara.Text = "Para:"
        '
        'cboPara
        '
        Me.cboPara.DisplayMember = "Nombre"
        Me.cboPara.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPara.Location = New System.Drawing.Point(72, 20)
        Me.cboPara.Name = "cboPara"
        Me.cboPara.Size = New System.Drawing.Size(250, 21)
        Me.cboPara.ValueMember = "IdUsuario"
        '
        'lblAsunto
        '
        Me.lblAsunto.Location = New System.Drawing.Point(8, 50)
        Me.lblAsunto.Name = "lblAsunto"
        Me.lblAsunto.Size = New System.Drawing.Size(60, 20)
        Me.lblAsunto.Text = "Asunto:"
        '
        'txtAsunto
        '
        Me.txtAsunto.Location = New System.Drawing.Point(72, 47)
        Me.txtAsunto.Name = "txtAsunto"
        Me.txtAsunto.Size = New System.Drawing.Size(504, 20)
        '
        'txtTexto
        '
        Me.txtTexto.Location = New System.Drawing.Point(8, 74)
        Me.txtTexto.Multiline = True
        Me.txtTexto.Name = "txtTexto"
        Me.txtTexto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTexto.Size = New System.Drawing.Size(568, 78)
        '
        'lblEstado
        '
        Me.lblEstado.Location = New System.Drawing.Point(8, 162)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(480, 20)
        '
        'btnEnviar
        '
        Me.btnEnviar.Location = New System.Drawing.Point(501, 158)
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Size = New System.Drawing.Size(75, 25)
        Me.btnEnviar.Text = "Enviar"
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(517, 474)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(75, 25)
        Me.btnCerrar.Text = "Cerrar"
        '
        'Mensajes
        '
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(600, 508)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grpRecibidos, Me.grpNuevo, Me.btnCerrar})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Mensajes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mensajes"
        Me.grpRecibidos.ResumeLayout(False)
        Me.grpRecibidos.PerformLayout()
        Me.grpNuevo.ResumeLayout(False)
        Me.grpNuevo.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents grpRecibidos As System.Windows.Forms.GroupBox
    Friend WithEvents lvMensajes As System.Windows.Forms.ListView
    Friend WithEvents colFecha As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDe As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAsunto As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtLeido As System.Windows.Forms.TextBox
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents grpNuevo As System.Windows.Forms.GroupBox
    Friend WithEvents lblPara As System.Windows.Forms.Label
    Friend WithEvents cboPara As System.Windows.Forms.ComboBox
    Friend WithEvents lblAsunto As System.Windows.Forms.Label
    Friend WithEvents txtAsunto As System.Windows.Forms.TextBox
    Friend WithEvents txtTexto As System.Windows.Forms.TextBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents btnEnviar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
End Namespace
