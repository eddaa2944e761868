Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ayudaF4x__CxC
    Inherits ayudaBase

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Name = "ayudaF4x__CxC"
    End Sub
End Class
End Namespace
