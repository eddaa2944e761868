Namespace Forms
Public Class AyudaF4

    Private mColumnas As String()

    ''' <summary>
    ''' The table and filter go to the base's DataSource and Filtro. The three column and title
    ''' pairs are kept for Columnas.
    ''' </summary>
    Public Sub New(ByVal Tabla As DataTable, ByVal Filtro As String, ByVal Columna1 As String, ByVal Titulo1 As String, ByVal Columna2 As String, ByVal Titulo2 As String, ByVal Columna3 As String, ByVal Titulo3 As String)
        InitializeComponent()
        DataSource = Tabla
        Me.Filtro = Filtro
        mColumnas = {Columna1, Titulo1, Columna2, Titulo2, Columna3, Titulo3}
    End Sub

    Public ReadOnly Property RowSelected As DataRow
        Get
            Return SelectedRow
        End Get
    End Property

    ''' <summary>
    ''' Returns the array built in the constructor: column names at even indexes, their titles at
    ''' odd ones.
    ''' </summary>
    Protected Overrides Function Columnas() As String()
        Return mColumnas
    End Function
End Class
End Namespace
