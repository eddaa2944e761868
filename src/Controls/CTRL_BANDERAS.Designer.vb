Namespace Controls
Partial Class CTRL_BANDERAS
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblFechaT = New System.Windows.Forms.Label()
        Me.lblFecha = New System.Windows.Forms.Label()
        Me.lblHoraT = New System.Windows.Forms.Label()
        Me.lblHora = New System.Windows.Forms.Label()
        Me.lblRemitenteT = New System.Windows.Forms.Label()
        Me.lblRemitente = New System.Windows.Forms.Label()
        Me.txtTexto = New System.Windows.Forms.TextBox()
        Me.btnAnterior = New System.Windows.Forms.Button()
        Me.btnSiguiente = New System.Windows.Forms.Button()
        Me.btnRegresar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblFechaT
        '
        Me.lblFechaT.Location = New System.Drawing.Point(0, 4)
        Me.lblFechaT.Name = "lblFechaT"
        Me.lblFechaT.Size = New System.Drawing.Size(45, 20)
        Me.lblFechaT.Text = "Fecha:"
        '
        'lblFecha
        '
        Me.lblFecha.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblFecha.Location = New System.Drawing.Point(48, 4)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(90, 20)
        '
        'lblHoraT
        '
        Me.lblHoraT.Location = New System.Drawing.Point(146, 4)
        Me.lblHoraT.Name = "lblHoraT"
        Me.lblHoraT.Size = New System.Drawing.Size(40, 20)
        Me.lblHoraT.Text = "Hora:"
        '
        'lblHora
        '
        Me.lblHora.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblHora.Location = New System.Drawing.Point(188, 4)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(60, 20)
        '
        'lblRemitenteT
        '
        Me.lblRemitenteT.Location = New System.Drawing.Point(256, 4)
        Me.lblRemitenteT.Name = "lblRemitenteT"
        Me.lblRemitenteT.Size = New System.Drawing.Size(30, 20)
        Me.lblRemitenteT.Text = "De:"
        '
        'lblRemitente
        '
        Me.lblRemitente.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblRemitente.Location = New System.Drawing.Point(288, 4)
        Me.lblRemitente.Name = "lblRemitente"
        Me.lblRemitente.Size = New System.Drawing.Size(350, 20)
        '
        'txtTexto
        '
        Me.txtTexto.Location = New System.Drawing.Point(0, 28)
        Me.txtTexto.Multiline = True
        Me.txtTexto.Name = "txtTexto"
        Me.txtTexto.ReadOnly = True
        Me.txtTexto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTexto.TabStop = False
        Me.txtTexto.Size = New System.Drawing.Size(640, 200)
        '
        'btnAnterior
        '
        Me.btnAnterior.Location = New System.Drawing.Point(0, 238)
        Me.btnAnterior.Name = "btnAnterior"
        Me.btnAnterior.Size = New System.Drawing.Size(90, 25)
        Me.btnAnterior.Text = "< Anterior"
        '
        'btnSiguiente
        '
        Me.btnSiguiente.Location = New System.Drawing.Point(96, 238)
        Me.btnSiguiente.Name = "btnSiguiente"
        Me.btnSiguiente.Size = New System.Drawing.Size(90, 25)
        Me.btnSiguiente.Text = "Siguiente >"
        '
        'btnRegresar
        '
        Me.btnRegresar.Location = New System.Drawing.Point(550, 238)
        Me.btnRegresar.Name = "btnRegresar"
        Me.btnRegresar.Size = New System.Drawing.Size(90, 25)
        Me.btnRegresar.Text = "Regresar"
        '
        'CTRL_BANDERAS
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFechaT, Me.lblFecha, Me.lblHoraT, Me.lblHora, Me.lblRemitenteT, Me.lblRemitente, Me.txtTexto, Me.btnAnterior, Me.btnSiguiente, Me.btnRegresar})
        Me.Name = "CTRL_BANDERAS"
        Me.Size = New System.Drawing.Size(640, 268)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblFechaT As System.Windows.Forms.Label
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents lblHoraT As System.Windows.Forms.Label
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblRemitenteT As System.Windows.Forms.Label
    Friend WithEvents lblRemitente As System.Windows.Forms.Label
    Friend WithEvents txtTexto As System.Windows.Forms.TextBox
    Friend WithEvents btnAnterior As System.Windows.Forms.Button
    Friend WithEvents btnSiguiente As System.Windows.Forms.Button
    Friend WithEvents btnRegresar As System.Windows.Forms.Button
End Class
End Namespace
