Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ayudaF4x__CxC
    Inherits ayudaBase

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(860, 398)
        Me.Name = "ayudaF4x__CxC"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
