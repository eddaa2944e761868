Namespace Forms
Partial Class Agenda
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblBuscar = New System.Windows.Forms.Label()
        Me.txtBuscar = New System.Windows.Forms.TextBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lvContactos = New System.Windows.Forms.ListView()
        Me.lblNombre = New System.Windows.Forms.Label()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.txtEmpresa = New System.Windows.Forms.TextBox()
        Me.lblTelefono = New System.Windows.Forms.Label()
        Me.txtTelefono = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblDireccion = New System.Windows.Forms.Label()
        Me.txtDireccion = New System.Windows.Forms.TextBox()
        Me.btnNuevo = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.colNombre = New System.Windows.Forms.ColumnHeader()
        Me.colEmpresa = New System.Windows.Forms.ColumnHeader()
        Me.colTelefono = New System.Windows.Forms.ColumnHeader()
        Me.colEmail = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'lblBuscar
        '
        Me.lblBuscar.Location = New System.Drawing.Point(8, 12)
        Me.lblBuscar.Name = "lblBuscar"
        Me.lblBuscar.Size = New System.Drawing.Size(60, 20)
        Me.lblBuscar.Text = "Buscar:"
        '
        'txtBuscar
        '
        Me.txtBuscar.Location = New System.Drawing.Point(70, 9)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(300, 20)
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(376, 7)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(75, 25)
        Me.btnBuscar.Text = "Buscar"
        '
        'lvContactos
        '
        Me.lvContactos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colNombre, Me.colEmpresa, Me.colTelefono, Me.colEmail})
        Me.lvContactos.FullRowSelect = True
        Me.lvContactos.HideSelection = False
        Me.lvContactos.Location = New System.Drawing.Point(8, 38)
        Me.lvContactos.MultiSelect = False
        Me.lvContactos.Name = "lvContactos"
        Me.lvContactos.Size = New System.Drawing.Size(584, 190)
        Me.lvContactos.View = System.Windows.Forms.View.Details
        Me.colNombre.Text = "Nombre"
        Me.colNombre.Width = 180
        Me.colEmpresa.Text = "Empresa"
        Me.colEmpresa.Width = 140
        Me.colTelefono.Text = "Teléfono"
        Me.colTelefono.Width = 100
        Me.colEmail.Text = "Correo"
        Me.colEmail.Width = 140
        '
        'lblNombre
        '
        Me.lblNombre.Location = New System.Drawing.Point(8, 241)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(80, 20)
        Me.lblNombre.Text = "Nombre:"
        '
        'txtNombre
        '
        Me.txtNombre.Location = New System.Drawing.Point(90, 238)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(502, 20)
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Location = New System.Drawing.Point(8, 269)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(80, 20)
        Me.lblEmpresa.Text = "Empresa:"
        '
        'txtEmpresa
        '
        Me.txtEmpresa.Location = New System.Drawing.Point(90, 266)
        Me.txtEmpresa.Name = "txtEmpresa"
        Me.txtEmpresa.Size = New System.Drawing.Size(502, 20)
        '
        'lblTelefono
        '
        Me.lblTelefono.Location = New System.Drawing.Point(8, 297)
        Me.lblTelefono.Name = "lblTelefono"
        Me.lblTelefono.Size = New System.Drawing.Size(80, 20)
        Me.lblTelefono.Text = "Teléfono:"
        '
        'txtTelefono
        '
        Me.txtTelefono.Location = New System.Drawing.Point(90, 294)
        Me.txtTelefono.Name = "txtTelefono"
        Me.txtTelefono.Size = New System.Drawing.Size(502, 20)
        '
        'lblEmail
        '
        Me.lblEmail.Location = New System.Drawing.Point(8, 325)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(80, 20)
        Me.lblEmail.Text = "Correo:"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(90, 322)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(502, 20)
        '
        'lblDireccion
        '
        Me.lblDireccion.Location = New System.Drawing.Point(8, 353)
        Me.lblDireccion.Name = "lblDireccion"
        Me.lblDireccion.Size = New System.Drawing.Size(80, 20)
        Me.lblDireccion.Text = "Dirección:"
        '
        'txtDireccion
        '
        Me.txtDireccion.Location = New System.Drawing.Point(90, 350)
        Me.txtDireccion.Name = "txtDireccion"
        Me.txtDireccion.Size = New System.Drawing.Size(502, 20)
        '
        'btnNuevo
        '
        Me.btnNuevo.Location = New System.Drawing.Point(8, 382)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(75, 25)
        Me.btnNuevo.Text = "Nuevo"
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(89, 382)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(75, 25)
        Me.btnGuardar.Text = "Guardar"
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(170, 382)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(75, 25)
        Me.btnEliminar.Text = "Eliminar"
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(517, 382)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(75, 25)
        Me.btnCerrar.Text = "Cerrar"
        '
        'Agenda
        '
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(600, 416)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblBuscar, Me.txtBuscar, Me.btnBuscar, Me.lvContactos, Me.lblNombre, Me.txtNombre, Me.lblEmpresa, Me.txtEmpresa, Me.lblTelefono, Me.txtTelefono, Me.lblEmail, Me.txtEmail, Me.lblDireccion, Me.txtDireccion, Me.btnNuevo, Me.btnGuardar, Me.btnEliminar, Me.btnCerrar})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Agenda"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Directorio"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblBuscar As System.Windows.Forms.Label
    Friend WithEvents txtBuscar As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents lvContactos As System.Windows.Forms.ListView
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents lblEmpresa As System.Windows.Forms.Label
    Friend WithEvents txtEmpresa As System.Windows.Forms.TextBox
    Friend WithEvents lblTelefono As System.Windows.Forms.Label
    Friend WithEvents txtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblDireccion As System.Windows.Forms.Label
    Friend WithEvents txtDireccion As System.Windows.Forms.TextBox
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents colNombre As System.Windows.Forms.ColumnHeader
    Friend WithEvents colEmpresa As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTelefono As System.Windows.Forms.ColumnHeader
    Friend WithEvents colEmail As System.Windows.Forms.ColumnHeader
End Class
End Namespace
