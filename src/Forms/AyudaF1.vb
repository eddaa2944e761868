Imports LORVAVEX.EVRERA.Classes

Namespace Forms
''' <summary>
''' Ayuda de un control, leída del archivo de texto &lt;Path&gt;/Ayuda/&lt;Forma&gt;_&lt;Control&gt;.txt, o
''' &lt;Forma&gt;_&lt;Control&gt;_&lt;índice&gt;.txt cuando se da un índice (Forma es el Name de la forma
''' del control, Control su Name). Si no hay archivo lo dice. Con un mensaje muestra sólo ese mensaje.
''' </summary>
Public Class AyudaF1

    Public Sub New(ByVal Path As String, ByVal xControl As Control)
        Me.New(Path, xControl, String.Empty, Nothing)
    End Sub

    Public Sub New(ByVal Path As String, ByVal xControl As Control, ByVal xIndex As String, ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
        Dim Nombre As String = If(xControl.FindForm() Is Nothing, String.Empty, xControl.FindForm().Name) & "_" & xControl.Name
        If Not String.IsNullOrEmpty(xIndex) Then Nombre &= "_" & xIndex
        lblTitulo.Text = Nombre
        Dim Archivo As String = System.IO.Path.Combine(Path, "Ayuda", Nombre & ".txt")
        If System.IO.File.Exists(Archivo) Then
            txtAyuda.Text = System.IO.File.ReadAllText(Archivo)
        Else
            txtAyuda.Text = "No hay ayuda para este campo."
        End If
    End Sub

    Public Sub New(ByVal xControl As Control, ByVal Mensaje As String)
        InitializeComponent()
        txtAyuda.Text = Mensaje
    End Sub
End Class
End Namespace
