Namespace Forms
''' <summary>
''' Lista de teclas de acceso rápido con su descripción.
''' </summary>
Public Class Teclas

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Los atajos Alt que atiende Funciones.Teclas_.
        Llena_({"Alt + S", "Alt + D", "Alt + C", "Alt + M", "Alt + L", "Alt + P"},
               {"Calculadora", "Agenda", "Calendario", "Mensajes", "Cambio de contraseña", "Preguntas frecuentes"})
    End Sub

    Public Sub New(ByVal Keys() As String, ByVal Descriptions() As String)
        MyBase.New()
        InitializeComponent()
        Llena_(Keys, Descriptions)
    End Sub

    Private Sub Llena_(ByVal Keys() As String, ByVal Descriptions() As String)
        For i As Integer = 0 To Keys.Length - 1
            lvTeclas.Items.Add(New ListViewItem(New String() {Keys(i), Descriptions(i)}))
        Next
    End Sub

End Class
End Namespace
