Imports LORVAVEX.EVRERA.Classes

Namespace Forms
Public Class AyudaF1
    Inherits Form

    Public Sub New(ByVal Path As String, ByVal xControl As Control)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal Path As String, ByVal xControl As Control, ByVal xIndex As String, ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal xControl As Control, ByVal Mensaje As String)
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Text = "AyudaF1"
    End Sub
End Class
End Namespace
