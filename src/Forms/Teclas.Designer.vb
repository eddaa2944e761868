Namespace Forms
Partial Class Teclas
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Variable del diseñador requerida.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Limpiar los recursos que se estén utilizando.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lvTeclas As System.Windows.Forms.ListView
    Friend WithEvents colTecla As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescripcion As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCerrar As System.Windows.Forms.Button

#Region " Código generado por el Diseñador de Windows Forms "
    '
    '''Método necesario para admitir el Diseñador, no se puede modificar 
    ''' el contenido del método con el editor de código .
    '''
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lvTeclas = New System.Windows.Forms.ListView()
        Me.colTecla = New System.Windows.Forms.ColumnHeader()
        Me.colDescripcion = New System.Windows.Forms.ColumnHeader()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvTeclas
        '
        Me.lvTeclas.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTecla, Me.colDescripcion})
        Me.lvTeclas.FullRowSelect = True
        Me.lvTeclas.GridLines = True
        Me.lvTeclas.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvTeclas.Location = New System.Drawing.Point(8, 8)
        Me.lvTeclas.MultiSelect = False
        Me.lvTeclas.Name = "lvTeclas"
        Me.lvTeclas.Size = New System.Drawing.Size(376, 224)
        Me.lvTeclas.TabIndex = 0
        Me.lvTeclas.View = System.Windows.Forms.View.Details
        '
        'colTecla
        '
        Me.colTecla.Text = "Tecla"
        Me.colTecla.Width = 120
        '
        'colDescripcion
        '
        Me.colDescripcion.Text = "Descripción"
        Me.colDescripcion.Width = 230
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(304, 240)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(80, 24)
        Me.btnCerrar.TabIndex = 1
        Me.btnCerrar.Text = "&Cerrar"
        '
        'Teclas
        '
        Me.AcceptButton = Me.btnCerrar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(392, 272)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.lvTeclas)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Teclas"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Teclas de acceso rápido"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class

End Namespace
