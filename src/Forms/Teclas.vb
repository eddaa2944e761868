Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class Teclas
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal Keys() As String, ByVal Descriptions() As String)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "Teclas"
    End Sub
End Class
End Namespace
