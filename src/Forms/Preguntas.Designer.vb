Namespace Forms
Partial Class Preguntas
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lvPreguntas = New System.Windows.Forms.ListView()
        Me.colPregunta = New System.Windows.Forms.ColumnHeader()
        Me.colAutor = New System.Windows.Forms.ColumnHeader()
        Me.lblPregunta = New System.Windows.Forms.Label()
        Me.txtPregunta = New System.Windows.Forms.TextBox()
        Me.lblRespuesta = New System.Windows.Forms.Label()
        Me.txtRespuesta = New System.Windows.Forms.TextBox()
        Me.lblAutor = New System.Windows.Forms.Label()
        Me.btnNueva = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvPreguntas
        '
        Me.lvPreguntas.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPregunta, Me.colAutor})
        Me.lvPreguntas.FullRowSelect = True
        Me.lvPreguntas.HideSelection = False
        Me.lvPreguntas.Location = New System.Drawing.Point(8, 8)
        Me.lvPreguntas.MultiSelect = False
        Me.lvPreguntas.Name = "lvPreguntas"
        Me.lvPreguntas.Size = New System.Drawing.Size(584, 150)
        Me.lvPreguntas.View = System.Windows.Forms.View.Details
        Me.colPregunta.Text = "Pregunta"
        Me.colPregunta.Width = 420
        Me.colAutor.Text = "Autor"
        Me.colAutor.Width = 140
        '
        'lblPregunta
        '
        Me.lblPregunta.Location = New System.Drawing.Point(8, 166)
        Me.lblPregunta.Name = "lblPregunta"
        Me.lblPregunta.Size = New System.Drawing.Size(100, 18)
        Me.lblPregunta.Text = "Pregunta:"
        '
        'txtPregunta
        '
        Me.txtPregunta.Location = New System.Drawing.Point(8, 186)
        Me.txtPregunta.Name = "txtPregunta"
        Me.txtPregunta.Size = New System.Drawing.Size(584, 20)
        '
        'lblRespuesta
        '
        Me.lblRespuesta.Location = New System.Drawing.Point(8, 214)
        Me.lblRespuesta.Name = "lblRespuesta"
        Me.lblRespuesta.Size = New System.Drawing.Size(100, 18)
        Me.lblRespuesta.Text = "Respuesta:"
        '
        'txtRespuesta
        '
        Me.txtRespuesta.Location = New System.Drawing.Point(8, 234)
        Me.txtRespuesta.Multiline = True
        Me.txtRespuesta.Name = "txtRespuesta"
        Me.txtRespuesta.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRespuesta.Size = New System.Drawing.Size(584, 130)
        '
        'lblAutor
        '
        Me.lblAutor.Location = New System.Drawing.Point(8, 370)
        Me.lblAutor.Name = "lblAutor"
        Me.lblAutor.Size = New System.Drawing.Size(584, 18)
        '
        'btnNueva
        '
        Me.btnNueva.Location = New System.Drawing.Point(8, 396)
        Me.btnNueva.Name = "btnNueva"
        Me.btnNueva.Size = New System.Drawing.Size(75, 25)
        Me.btnNueva.Text = "Nueva"
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(89, 396)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(75, 25)
        Me.btnGuardar.Text = "Guardar"
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(170, 396)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(75, 25)
        Me.btnEliminar.Text = "Eliminar"
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(517, 396)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(75, 25)
        Me.btnCerrar.Text = "Cerrar"
        '
        'Preguntas
        '
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(600, 430)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvPreguntas, Me.lblPregunta, Me.txtPregunta, Me.lblRespuesta, Me.txtRespuesta, Me.lblAutor, Me.btnNueva, Me.btnGuardar, Me.btnEliminar, Me.btnCerrar})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Preguntas"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preguntas frecuentes"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lvPreguntas As System.Windows.Forms.ListView
    Friend WithEvents colPregunta As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAutor As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblPregunta As System.Windows.Forms.Label
    Friend WithEvents txtPregunta As System.Windows.Forms.TextBox
    Friend WithEvents lblRespuesta As System.Windows.Forms.Label
    Friend WithEvents txtRespuesta As System.Windows.Forms.TextBox
    Friend WithEvents lblAutor As System.Windows.Forms.Label
    Friend WithEvents btnNueva As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnEliminar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
End Namespace
