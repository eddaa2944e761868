Imports LORVAVEX.EVRERA.Classes

Namespace Controls
Public Class CTRL_BANDERAS
    Inherits UserControl

    Public Event RegresarClick As EventHandler
    Public Event NextClick As EventHandler
    Public Event PrevClick As EventHandler

    Public firstRecord As Boolean
    Public lastRecord As Boolean

    Public Sub New(ByVal Usuario As CLS_USUARIO, ByVal IdBandera As Integer, ByVal Navegacion As Boolean)
    End Sub
End Class
End Namespace
