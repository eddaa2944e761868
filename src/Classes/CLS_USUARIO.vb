Namespace Classes
''' <summary>
''' The user logged in to the application (see xLogin).
''' </summary>
Public Class CLS_USUARIO
    Public Property ID As Integer
    Public Property Login As String
    Public Property Nombre As String
    Public Property Iniciales As String
    Public Property Nivel As Integer
End Class
End Namespace
