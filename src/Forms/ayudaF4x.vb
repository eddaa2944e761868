Namespace Forms
Public Class ayudaF4x

    Public Campo1, Campo2, Campo3, Campo4, Titulo1, Titulo2, Titulo3, Titulo4 As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function Columnas() As String()
        ' Field and caption pairs in order, read in twos by ayudaBase; any Campo left empty is not
        ' shown.
        Return {Campo1, Titulo1, Campo2, Titulo2, Campo3, Titulo3, Campo4, Titulo4}
    End Function
End Class
End Namespace
