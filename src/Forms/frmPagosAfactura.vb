Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class frmPagosAfactura
    Inherits Form

    Public CveCtaContable, Referencia, Saldo As String
    Public FhaCorte As DateTime
    Public lEsconderVentanaVacia As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "frmPagosAfactura"
    End Sub
End Class
End Namespace
