Namespace Forms
''' <summary>
''' Preguntas frecuentes (tabla Preguntas de SIST) con la respuesta de la elegida. Un usuario de
''' nivel 1 las agrega, cambia y elimina; el autor se toma de userInitials y userName.
''' </summary>
Public Class Preguntas

    Public userInitials As String
    Public userName As String
    Public userLevel As Integer
    ''' <summary>
    ''' Zero while the editor holds a new question, otherwise the IdPregunta of the row last
    ''' selected; Guardar inserts on 0 and updates that row otherwise, and Eliminar does nothing on
    ''' 0.
    ''' </summary>
    Private mIdPregunta As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Preguntas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any level other than 1, including 0 when userLevel is not set before the form loads,
        ' gets read-only boxes and no buttons.
        Dim Edita As Boolean = (userLevel = 1)
        txtPregunta.ReadOnly = Not Edita
        txtRespuesta.ReadOnly = Not Edita
        btnNueva.Visible = Edita
        btnGuardar.Visible = Edita
        btnEliminar.Visible = Edita
        Carga()
    End Sub

    Private Sub Carga()
        lvPreguntas.Items.Clear()
        For Each r As DataRow In Tabla_("SELECT IdPregunta, Pregunta, Respuesta, Iniciales, Autor, Fecha FROM Preguntas ORDER BY Pregunta", CONFIG.CONN_STRING_SIST).Rows
            Dim item As ListViewItem = lvPreguntas.Items.Add(r("Pregunta").ToString)
            item.SubItems.Add(r("Autor").ToString)
            ' The whole row rides in Tag, so a selection fills the answer, author and date without
            ' another query.
            item.Tag = r
        Next
        ' Each reload ends with an empty editor and mIdPregunta at 0, so after saving or deleting
        ' the next Guardar inserts rather than overwriting.
        btnNueva_Click(Nothing, Nothing)
    End Sub

    Private Sub lvPreguntas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvPreguntas.SelectedIndexChanged
        ' When the selection is emptied the boxes keep their text and mIdPregunta keeps its value.
        If lvPreguntas.SelectedItems.Count = 0 Then Return
        Dim r As DataRow = CType(lvPreguntas.SelectedItems(0).Tag, DataRow)
        mIdPregunta = CInt(r("IdPregunta"))
        txtPregunta.Text = r("Pregunta").ToString
        txtRespuesta.Text = r("Respuesta").ToString
        lblAutor.Text = String.Format("Autor: {0} ({1}), {2}", r("Autor"), r("Iniciales"), Format(r("Fecha"), "dd/MM/yyyy"))
    End Sub

    Private Sub btnNueva_Click(sender As Object, e As EventArgs) Handles btnNueva.Click
        mIdPregunta = 0
        txtPregunta.Clear()
        txtRespuesta.Clear()
        lblAutor.Text = String.Empty
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' A blank question is not saved; the question is stored trimmed and the answer as typed.
        If txtPregunta.Text.Trim = String.Empty Then Return
        If mIdPregunta = 0 Then
            Ejecuta_("INSERT INTO Preguntas (Pregunta, Respuesta, Iniciales, Autor, Fecha) VALUES (@Pregunta, @Respuesta, @Iniciales, @Autor, GETDATE())", CONFIG.CONN_STRING_SIST,
                     "@Pregunta", txtPregunta.Text.Trim, "@Respuesta", txtRespuesta.Text, "@Iniciales", userInitials, "@Autor", userName)
        Else
            ' An update also rewrites Iniciales, Autor and Fecha, so the list shows the last user
            ' who saved a question and the server's date of that save.
            Ejecuta_("UPDATE Preguntas SET Pregunta = @Pregunta, Respuesta = @Respuesta, Iniciales = @Iniciales, Autor = @Autor, Fecha = GETDATE() WHERE IdPregunta = @Id", CONFIG.CONN_STRING_SIST,
                     "@Pregunta", txtPregunta.Text.Trim, "@Respuesta", txtRespuesta.Text, "@Iniciales", userInitials, "@Autor", userName, "@Id", mIdPregunta)
        End If
        Carga()
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If mIdPregunta = 0 Then Return
        Ejecuta_("DELETE FROM Preguntas WHERE IdPregunta = @Id", CONFIG.CONN_STRING_SIST, "@Id", mIdPregunta)
        Carga()
    End Sub
End Class
End Namespace
