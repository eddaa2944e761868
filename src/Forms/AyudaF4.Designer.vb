Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AyudaF4
    Inherits ayudaBase

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Name = "AyudaF4"
    End Sub
End Class
End Namespace
