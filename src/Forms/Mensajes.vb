Imports LORVAVEX.EVRERA.Classes

Namespace Forms
''' <summary>
''' Mensajes del usuario (tabla Mensajes de PASS): los recibidos, del más nuevo al más viejo y en
''' negritas los no leídos; elegir uno lo muestra y lo marca leído; Eliminar lo borra. Abajo se
''' escribe un mensaje nuevo para otro usuario.
''' </summary>
Public Class Mensajes

    ''' <summary>
    ''' This is the user whose received messages are listed and who is recorded as the sender of new
    ''' ones.
    ''' </summary>
    Private mUsuario As CLS_USUARIO

    Public Sub New(ByVal Usuario As CLS_USUARIO)
        InitializeComponent()
        mUsuario = Usuario
    End Sub

    Private Sub Mensajes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Lists other users only, so nobody can send a message to themselves. SelectedIndex -1
        ' leaves no recipient chosen until the user picks one.
        cboPara.DataSource = Tabla_("SELECT IdUsuario, Nombre FROM Usuarios WHERE IdUsuario <> @Id ORDER BY Nombre", CONFIG.CONN_STRING_PASS, "@Id", mUsuario.ID)
        cboPara.SelectedIndex = -1
        CargaMensajes()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the database on each call, so deletions and newly arrived messages
    ''' show. It also empties the message text box.
    ''' </summary>
    Private Sub CargaMensajes()
        lvMensajes.Items.Clear()
        txtLeido.Clear()
        Dim dt As DataTable = Tabla_("SELECT m.IdMensaje, m.Fecha, u.Nombre, m.Asunto, m.Texto, m.Leido FROM Mensajes m LEFT JOIN Usuarios u ON u.IdUsuario = m.IdRemitente " &
                                     "WHERE m.IdDestinatario = @Id ORDER BY m.Fecha DESC, m.IdMensaje DESC", CONFIG.CONN_STRING_PASS, "@Id", mUsuario.ID)
        For Each r As DataRow In dt.Rows
            Dim item As ListViewItem = lvMensajes.Items.Add(Format(r("Fecha"), "dd/MM/yyyy HH:mm"))
            item.SubItems.Add(r("Nombre").ToString)
            item.SubItems.Add(r("Asunto").ToString)
            item.Tag = r
            ' Bold marks an unread message. The selection handler checks this font, not the row's
            ' Leido, to decide whether to mark the message read.
            If Not CBool(r("Leido")) Then item.Font = New Font(lvMensajes.Font, FontStyle.Bold)
        Next
    End Sub

    Private Sub lvMensajes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvMensajes.SelectedIndexChanged
        If lvMensajes.SelectedItems.Count = 0 Then Return
        Dim item As ListViewItem = lvMensajes.SelectedItems(0)
        Dim r As DataRow = CType(item.Tag, DataRow)
        txtLeido.Text = r("Texto").ToString
        ' Because of the Bold check, the UPDATE runs at most once per unread item per load.
        ' Afterwards the item uses the normal font, while its cached row keeps Leido as it was
        ' loaded.
        If item.Font.Bold Then
            Ejecuta_("UPDATE Mensajes SET Leido = 1 WHERE IdMensaje = @Id", CONFIG.CONN_STRING_PASS, "@Id", r("IdMensaje"))
            item.Font = lvMensajes.Font
        End If
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If lvMensajes.SelectedItems.Count = 0 Then Return
        Dim r As DataRow = CType(lvMensajes.SelectedItems(0).Tag, DataRow)
        ' The IdDestinatario condition restricts the delete to a message this user received, even
        ' if the row id were wrong.
        Ejecuta_("DELETE FROM Mensajes WHERE IdMensaje = @Id AND IdDestinatario = @Usuario", CONFIG.CONN_STRING_PASS, "@Id", r("IdMensaje"), "@Usuario", mUsuario.ID)
        CargaMensajes()
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles btnEnviar.Click
        ' Only a recipient is required; the subject and text may be empty.
        If cboPara.SelectedIndex < 0 Then
            lblEstado.Text = "Elija a quién enviar el mensaje."
            Return
        End If
        ' GETDATE stamps the database server's time, and every new message starts unread.
        Ejecuta_("INSERT INTO Mensajes (IdRemitente, IdDestinatario, Fecha, Asunto, Texto, Leido) VALUES (@De, @Para, GETDATE(), @Asunto, @Texto, 0)", CONFIG.CONN_STRING_PASS,
                 "@De", mUsuario.ID, "@Para", cboPara.SelectedValue, "@Asunto", txtAsunto.Text, "@Texto", txtTexto.Text)
        txtAsunto.Clear()
        txtTexto.Clear()
        ' The recipient stays selected, so the next message goes to the same user unless another
        ' is picked.
        lblEstado.Text = "Mensaje enviado a " & cboPara.Text & "."
    End Sub

End Class
End Namespace
