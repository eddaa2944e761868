Imports LORVAVEX.EVRERA.Classes

Namespace Forms
''' <summary>
''' Nota del usuario para un control (tabla Notas de SIST, por forma, control e índice): se muestra,
''' se cambia y Guardar la guarda. Sin usuario se toma gUsuario. Con un mensaje muestra sólo ese
''' mensaje.
''' </summary>
Public Class Nota

    Private mIdUsuario As Integer
    Private mForma As String
    Private mControl As String
    Private mIndice As String
    ''' <summary>
    ''' Records whether a row already existed for this key when the dialog opened; btnGuardar_Click
    ''' uses it to choose UPDATE or INSERT.
    ''' </summary>
    Private mExiste As Boolean

    ''' <summary>
    ''' Uses gUsuario and no index.
    ''' </summary>
    Public Sub New(ByVal xControl As Control)
        Me.New(xControl, gUsuario, String.Empty)
    End Sub

    Public Sub New(ByVal xControl As Control, ByVal Usuario As CLS_USUARIO, ByVal xIndex As String)
        InitializeComponent()
        ' Without a user, the note is stored and looked up under IdUsuario 0.
        mIdUsuario = If(Usuario Is Nothing, 0, Usuario.ID)
        mForma = If(xControl.FindForm() Is Nothing, String.Empty, xControl.FindForm().Name)
        mControl = xControl.Name
        ' A Nothing index becomes String.Empty, so the parameter always has a value. The index is
        ' part of the key, so notes with and without an index for one control are separate rows.
        mIndice = If(xIndex, String.Empty)
        ' Trim removes the spaces left at the ends when the form name or the index is empty.
        lblTitulo.Text = Trim(mForma & " " & mControl & " " & mIndice)
        Dim dt As DataTable = Tabla_("SELECT Texto FROM Notas WHERE IdUsuario = @Usuario AND Forma = @Forma AND Control = @Control AND Indice = @Indice", CONFIG.CONN_STRING_SIST,
                                     "@Usuario", mIdUsuario, "@Forma", mForma, "@Control", mControl, "@Indice", mIndice)
        mExiste = dt.Rows.Count > 0
        If mExiste Then txtNota.Text = dt.Rows(0)("Texto").ToString
    End Sub

    ''' <summary>
    ''' Message-only mode sets no key and hides Guardar, so nothing is read from or written to
    ''' Notas.
    ''' </summary>
    Public Sub New(ByVal xControl As Control, ByVal Mensaje As String)
        InitializeComponent()
        txtNota.Text = Mensaje
        txtNota.ReadOnly = True
        btnGuardar.Visible = False
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Both statements use the same four-part key as the constructor's SELECT. On an update,
        ' Fecha is also refreshed to the server's time.
        If mExiste Then
            Ejecuta_("UPDATE Notas SET Texto = @Texto, Fecha = GETDATE() WHERE IdUsuario = @Usuario AND Forma = @Forma AND Control = @Control AND Indice = @Indice", CONFIG.CONN_STRING_SIST,
                     "@Texto", txtNota.Text, "@Usuario", mIdUsuario, "@Forma", mForma, "@Control", mControl, "@Indice", mIndice)
        Else
            Ejecuta_("INSERT INTO Notas (IdUsuario, Forma, Control, Indice, Texto, Fecha) VALUES (@Usuario, @Forma, @Control, @Indice, @Texto, GETDATE())", CONFIG.CONN_STRING_SIST,
                     "@Usuario", mIdUsuario, "@Forma", mForma, "@Control", mControl, "@Indice", mIndice, "@Texto", txtNota.Text)
        End If
        ' Setting DialogResult closes a modal dialog and reports OK to whoever opened it.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
