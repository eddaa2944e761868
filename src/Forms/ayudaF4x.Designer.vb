Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ayudaF4x
    Inherits ayudaBase

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(700, 398)
        Me.Name = "ayudaF4x"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
