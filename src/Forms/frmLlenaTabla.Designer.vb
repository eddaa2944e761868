Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmLlenaTabla
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblMensaje = New System.Windows.Forms.Label()
        Me.pbEspera = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblMensaje
        '
        Me.lblMensaje.AutoSize = True
        Me.lblMensaje.Location = New System.Drawing.Point(12, 12)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Text = "Consultando información, espere por favor..."
        '
        'pbEspera
        '
        Me.pbEspera.Location = New System.Drawing.Point(12, 36)
        Me.pbEspera.Name = "pbEspera"
        Me.pbEspera.Size = New System.Drawing.Size(296, 18)
        Me.pbEspera.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'frmLlenaTabla
        '
        Me.ClientSize = New System.Drawing.Size(320, 66)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMensaje)
        Me.Controls.Add(Me.pbEspera)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmLlenaTabla"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Espere"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents pbEspera As System.Windows.Forms.ProgressBar
End Class
End Namespace
