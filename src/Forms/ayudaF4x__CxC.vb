Namespace Forms
Public Class ayudaF4x__CxC

    Public Campo1, Campo2, Campo3, Campo4, Campo5, Campo6, Titulo1, Titulo2, Titulo3, Titulo4, Titulo5, Titulo6 As String
    ''' <summary>Muestra el botón Factura, que acepta el renglón como Aceptar.</summary>
    Public btnFactura As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function Columnas() As String()
        ' Six field and caption pairs, which ayudaBase reads two at a time, skipping any empty
        ' Campo.
        Return {Campo1, Titulo1, Campo2, Titulo2, Campo3, Titulo3, Campo4, Titulo4, Campo5, Titulo5, Campo6, Titulo6}
    End Function

    Private Sub ayudaF4x__CxC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Factura stays hidden unless btnFactura is set before the form is shown; when it is
        ' visible, it accepts the current row just as Aceptar does.
        cmdFactura.Visible = btnFactura
    End Sub
End Class
End Namespace
