Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Nota
    Inherits Form

    Public Sub New(ByVal xControl As Control)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal xControl As Control, ByVal Usuario As CLS_USUARIO, ByVal xIndex As String)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal xControl As Control, ByVal Mensaje As String)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Nota"
    End Sub
End Class
End Namespace
