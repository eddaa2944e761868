Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.Forms

''' <summary>
''' The user's dialogs, opened through Funciones (and mensajes_visor) and driven by the test against
''' the SQL Server stand-in.
''' </summary>
<Collection("db")>
Public Class UserDialogTests
    Implements IDisposable
    ''' <summary>
    ''' Gives a connection string for each database name used here, "PASS" and "SIST".
    ''' </summary>
    Private ReadOnly fixture As SqlServerFixture
    ''' <summary>
    ''' Only the first action error is kept; later ones are dropped so the original cause is
    ''' reported.
    ''' </summary>
    Private failure As Exception

    Public Sub New(ByVal fixture As SqlServerFixture)
        Me.fixture = fixture
    End Sub

    ''' <summary>
    ''' WhenShown, and then the dialog is closed if it is still open, so that a broken dialog fails the
    ''' test instead of hanging it; an error in the action fails the test in Dispose.
    ''' </summary>
    Private Sub Drive(Of T As Form)(ByVal action As Action(Of T))
        WhenShown(Of T)(Sub(f)
                            Try
                                action(f)
                            Catch ex As Exception
                                ' The exception is caught here because it is raised inside the
                                ' dialog handler, outside the test's own call stack.
                                If failure Is Nothing Then failure = ex
                            Finally
                                ' Skips forms the action already closed or disposed. Closing an
                                ' open modal form ends its ShowDialog, so the Funciones call under
                                ' test returns.
                                If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                            End Try
                        End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, and the kept error becomes the inner exception of
        ' the failure.
        If failure IsNot Nothing Then Throw New Exception("Dialog action failed", failure)
    End Sub

    Private Shared Function C(Of T As Control)(ByVal f As Control, ByVal name As String) As T
        ' With searchAllChildren True, controls inside nested containers are found too. Index 0
        ' throws when no control has the name, and the cast throws for a wrong type.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Put(ByVal f As Control, ByVal name As String, ByVal text As String)
        C(Of Control)(f, name).Text = text
    End Sub

    Private Shared Sub Click(ByVal f As Control, ByVal name As String)
        C(Of Button)(f, name).PerformClick()
    End Sub

    ''' <summary>Runs the SQL and gives the first row's values joined by "|", Nothing when no row.</summary>
    Private Function Db(ByVal database As String, ByVal sql As String, ByVal ParamArray values() As Object) As String
        ' values holds name/value pairs: even indexes are parameter names and odd indexes their
        ' values, so an odd count runs past the end.
        Using cn As New SqlConnection(fixture.ConnectionString(database)), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(values(i)), values(i + 1))
            Next
            cn.Open()
            Using reader As SqlDataReader = cmd.ExecuteReader()
                Do
                    ' Returns the first row of the first result set that has one, using NextResult
                    ' to move past empty sets. DBNull turns into "" through ToString.
                    If reader.Read() Then Return String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader(i).ToString))
                Loop While reader.NextResult()
            End Using
        End Using
        ' Reached when no result set has a row, as with a bare INSERT or a lookup of a deleted
        ' row, which the tests check with Assert.Null.
        Return Nothing
    End Function

    Private Function NewUser(ByVal login As String, ByVal password As String, ByVal name As String) As Integer
        ' The password is stored through Codifica_, so later checks compare encoded values.
        ' Iniciales are the first two characters of the name ("Ana Torres" gives "An"), and Nivel
        ' is always 1. SCOPE_IDENTITY comes back as text and CInt parses it.
        Return CInt(Db("PASS", "INSERT INTO Usuarios (Login, Password, Nombre, Iniciales, Nivel) VALUES (@L, @P, @N, @I, 1); SELECT SCOPE_IDENTITY()",
                       "@L", login, "@P", Funciones.Codifica_(password), "@N", name, "@I", Left(name, 2)))
    End Function

    <Fact>
    Public Sub LoginFillsTheUserOnAGoodPairAndRefusesAWrongOne()
        Dim id As Integer = NewUser("ana", "Clave1", "Ana Torres")
        Dim user As New CLS_USUARIO
        ' Drive is registered first; login_ then shows xLogin, and the action fills it and
        ' accepts.
        Drive(Of xLogin)(Sub(f)
                             Put(f, "txtLogin", "ana") : Put(f, "txtPassword", "Clave1") : Click(f, "btnAceptar")
                         End Sub)
        Assert.True(Funciones.login_(user))
        Assert.Equal({id.ToString, "ana", "Ana Torres", "An", "1"}, {user.ID.ToString, user.Login, user.Nombre, user.Iniciales, user.Nivel.ToString})

        Dim said As New List(Of String), stayed As Boolean
        Drive(Of xLogin)(Sub(f)
                             Put(f, "txtLogin", "ana")
                             ' An empty password and one differing only in case are both refused
                             ' with the same message, so the match is case-sensitive.
                             For Each password As String In {"", "clave1"}
                                 Put(f, "txtPassword", password) : Click(f, "btnAceptar") : said.Add(C(Of Label)(f, "lblMensaje").Text)
                                 ' Clearing the label shows that the second message is new and not
                                 ' left over from the first attempt.
                                 C(Of Label)(f, "lblMensaje").Text = ""
                             Next
                             ' The dialog must still be open after two failed attempts; only Salir
                             ' closes it.
                             stayed = f.Visible
                             Click(f, "btnSalir")
                         End Sub)
        Dim other As New CLS_USUARIO
        ' After Salir, login_ returns False and leaves the user object untouched, so ID stays 0.
        Assert.False(Funciones.login_(other))
        Assert.Equal({"Usuario o contraseña incorrectos.", "Usuario o contraseña incorrectos."}, said)
        Assert.True(stayed)
        Assert.Equal(0, other.ID)
    End Sub

    <Fact>
    Public Sub ChPassChangesThePasswordOnlyWithTheCurrentOneAndAMatchingConfirmation()
        Dim user As New CLS_USUARIO With {.ID = NewUser("beto", "Vieja1", "Beto Luna")}
        Drive(Of ChPass)(Sub(f)
                             Put(f, "txtActual", "Vieja1") : Put(f, "txtNueva", "Nueva2") : Put(f, "txtConfirma", "Nueva2")
                             Click(f, "btnAceptar")
                         End Sub)
        Assert.True(Funciones.ChPass_(user))
        ' The stored value must equal the encoded new password, not the plain text.
        Assert.Equal(Funciones.Codifica_("Nueva2"), Db("PASS", "SELECT Password FROM Usuarios WHERE IdUsuario = @Id", "@Id", user.ID))

        Dim said As New List(Of String)
        ' A shown form is passed as the dialog's opener through the two-argument ChPass_ overload.
        Using opener As New Form
            opener.Show()
            Drive(Of ChPass)(Sub(f)
                                 Put(f, "txtActual", "Vieja1") : Put(f, "txtNueva", "Otra3") : Put(f, "txtConfirma", "Otra3")
                                 ' "Vieja1" is no longer the current password after the first
                                 ' change, so this attempt is refused.
                                 Click(f, "btnAceptar") : said.Add(C(Of Label)(f, "lblMensaje").Text)
                                 ' The current password is right now, but txtNueva still holds
                                 ' "Otra3" against "Otra4" in the confirmation.
                                 Put(f, "txtActual", "Nueva2") : Put(f, "txtConfirma", "Otra4")
                                 Click(f, "btnAceptar") : said.Add(C(Of Label)(f, "lblMensaje").Text)
                                 ' Cancelar makes ChPass_ return False, and the stored password
                                 ' stays at the first change.
                                 Click(f, "btnCancelar")
                             End Sub)
            Assert.False(Funciones.ChPass_(user, opener))
        End Using
        Assert.Equal({"La contraseña actual no es correcta.", "La confirmación no coincide con la nueva contraseña."}, said)
        Assert.Equal(Funciones.Codifica_("Nueva2"), Db("PASS", "SELECT Password FROM Usuarios WHERE IdUsuario = @Id", "@Id", user.ID))
    End Sub

    <Fact>
    Public Sub MensajesListsNewestFirstMarksReadDeletesAndSends()
        Dim carla As Integer = NewUser("carla", "x", "Carla Ruiz"), dario As Integer = NewUser("dario", "x", "Dario Paz")
        Dim insert As String = "INSERT INTO Mensajes (IdRemitente, IdDestinatario, Fecha, Asunto, Texto, Leido) VALUES (@De, @Para, @Fecha, @Asunto, @Texto, 0)"
        ' The older message is inserted first and dated a day earlier, so newest-first order puts
        ' "Nuevo" at index 0.
        Db("PASS", insert, "@De", dario, "@Para", carla, "@Fecha", Now.AddDays(-1), "@Asunto", "Viejo", "@Texto", "Junta el lunes")
        Db("PASS", insert, "@De", dario, "@Para", carla, "@Fecha", Now, "@Asunto", "Nuevo", "@Texto", "Junta cancelada")
        Dim subjects As New List(Of String), shown As String = Nothing
        Drive(Of Mensajes)(Sub(f)
                               Dim list As ListView = C(Of ListView)(f, "lvMensajes")
                               For Each item As ListViewItem In list.Items
                                   ' Subitem 1 holds the sender's name and subitem 2 the subject.
                                   subjects.Add(item.SubItems(1).Text & "/" & item.SubItems(2).Text)
                               Next
                               ' Selecting the older message shows its text and marks it read,
                               ' which the Leido = 1 query checks.
                               list.Items(1).Selected = True
                               shown = C(Of TextBox)(f, "txtLeido").Text
                               ' Deleting the selected newest message leaves one message for
                               ' carla, as the COUNT query checks.
                               list.Items(0).Selected = True
                               Click(f, "btnEliminar")
                               ' The recipient combo's values are user IDs, so the reply goes to
                               ' dario by his ID.
                               C(Of ComboBox)(f, "cboPara").SelectedValue = dario
                               Put(f, "txtAsunto", "Respuesta") : Put(f, "txtTexto", "Enterada")
                               Click(f, "btnEnviar")
                           End Sub)
        Funciones.Mensajes_(New CLS_USUARIO With {.ID = carla})
        Assert.Equal({"Dario Paz/Nuevo", "Dario Paz/Viejo"}, subjects)
        Assert.Equal("Junta el lunes", shown)
        Assert.Equal("Viejo", Db("PASS", "SELECT Asunto FROM Mensajes WHERE IdDestinatario = @Id AND Leido = 1", "@Id", carla))
        Assert.Equal("1", Db("PASS", "SELECT COUNT(*) FROM Mensajes WHERE IdDestinatario = @Id", "@Id", carla))
        Assert.Equal("Enterada", Db("PASS", "SELECT Texto FROM Mensajes WHERE IdRemitente = @De AND IdDestinatario = @Para", "@De", carla, "@Para", dario))
    End Sub

    <Fact>
    Public Sub MensajesVisorShowsTheBanderaAndAnswersItsButtons()
        Dim user As New CLS_USUARIO With {.ID = NewUser("elena", "x", "Elena Gil")}
        Dim sender As Integer = NewUser("fito", "x", "Fito Sanz")
        ' A bandera with a known sender and a fixed timestamp, so the date and time labels have
        ' exact expected text.
        Dim id As Integer = CInt(Db("PASS", "INSERT INTO Banderas (IdUsuario, IdRemitente, Fecha, Texto) VALUES (@U, @R, @F, @T); SELECT SCOPE_IDENTITY()",
                                    "@U", user.ID, "@R", sender, "@F", New Date(2026, 3, 14, 9, 30, 0), "@T", "Llamar al proveedor"))
        Dim seen As New List(Of String)
        ' Builds a visor with the first/last-record flags, records its labels, text and navigation
        ' buttons' Enabled state, then clicks button. Drive is registered before ShowDialog so the
        ' action runs on that visor.
        Dim view = Function(first As Boolean, last As Boolean, button As String) As mensajes_visor
                       Dim visor As New mensajes_visor(user, id) With {.firstRecord = first, .lastRecord = last}
                       Drive(Of mensajes_visor)(Sub(f)
                                                    seen.Add(String.Join("|", C(Of Label)(f, "lblFecha").Text, C(Of Label)(f, "lblHora").Text, C(Of Label)(f, "lblRemitente").Text,
                                                                         C(Of TextBox)(f, "txtTexto").Text, C(Of Button)(f, "btnAnterior").Enabled, C(Of Button)(f, "btnSiguiente").Enabled))
                                                    Click(f, button)
                                                End Sub)
                       visor.ShowDialog()
                       Return visor
                   End Function
        ' Siguiente sets action to 1 without requesting a return, and Anterior below sets 2.
        Dim nextOne = view(True, False, "btnSiguiente")
        Assert.Equal({1, 0}, {nextOne.action, CInt(nextOne.ReturnRequested)})
        Dim previous = view(False, True, "btnAnterior")
        Assert.Equal({2, 0}, {previous.action, CInt(previous.ReturnRequested)})
        ' Regresar is the only button here that sets ReturnRequested.
        Assert.True(view(False, False, "btnRegresar").ReturnRequested)
        ' Only the first two views are compared: on the first record Anterior is disabled, and on
        ' the last record Siguiente is disabled.
        Assert.Equal({"14/03/2026|09:30|Fito Sanz|Llamar al proveedor|False|True", "14/03/2026|09:30|Fito Sanz|Llamar al proveedor|True|False"}, seen.Take(2))
    End Sub

    <Fact>
    Public Sub PreguntasByAltPLetsLevelOneAddChangeAndDelete()
        Dim insert As String = "INSERT INTO Preguntas (Pregunta, Respuesta, Iniciales, Autor, Fecha) VALUES (@P, @R, @I, @A, GETDATE())"
        ' Questions live in the "SIST" database, not in "PASS" with the users.
        Db("SIST", insert, "@P", "¿Cómo imprimo?", "@R", "Con F8.", "@I", "JL", "@A", "Jose Lara")
        Db("SIST", insert, "@P", "¿Cómo salgo?", "@R", "Con Esc.", "@I", "JL", "@A", "Jose Lara")
        Dim answer As String = Nothing
        Drive(Of Preguntas)(Sub(f)
                                Dim list As ListView = C(Of ListView)(f, "lvPreguntas")
                                ' Selecting a question loads its answer, captured before it is
                                ' edited.
                                list.FindItemWithText("¿Cómo imprimo?").Selected = True
                                answer = C(Of TextBox)(f, "txtRespuesta").Text
                                ' Saving an edited answer also sets Autor to the current user's
                                ' Nombre, as the later query shows.
                                Put(f, "txtRespuesta", "Con Ctrl+P.") : Click(f, "btnGuardar")
                                ' Nueva clears the fields for a new question, which gets the
                                ' current user's Iniciales when saved.
                                Click(f, "btnNueva") : Put(f, "txtPregunta", "¿Dónde están mis mensajes?") : Put(f, "txtRespuesta", "En el buzón.")
                                Click(f, "btnGuardar")
                                list.FindItemWithText("¿Cómo salgo?").Selected = True
                                Click(f, "btnEliminar")
                            End Sub)
        ' Alt+P through Teclas_ opens Preguntas for a level-1 user, who may edit.
        Funciones.Teclas_(Nothing, New KeyEventArgs(Keys.P Or Keys.Alt), New CLS_USUARIO With {.Iniciales = "EG", .Nombre = "Elena Gil", .Nivel = 1})
        Assert.Equal("Con F8.", answer)
        Assert.Equal("Con Ctrl+P.|Elena Gil", Db("SIST", "SELECT Respuesta, Autor FROM Preguntas WHERE Pregunta = @P", "@P", "¿Cómo imprimo?"))
        Assert.Equal("EG", Db("SIST", "SELECT Iniciales FROM Preguntas WHERE Pregunta = @P", "@P", "¿Dónde están mis mensajes?"))
        Assert.Null(Db("SIST", "SELECT IdPregunta FROM Preguntas WHERE Pregunta = @P", "@P", "¿Cómo salgo?"))
    End Sub

    <Fact>
    Public Sub PreguntasIsReadOnlyBelowLevelOne()
        Dim state As String = Nothing
        Drive(Of Preguntas)(Sub(f)
                                ' At level 2 the answer box is read-only and the Guardar and
                                ' Eliminar buttons are hidden.
                                state = String.Join("|", C(Of TextBox)(f, "txtRespuesta").ReadOnly, C(Of Button)(f, "btnGuardar").Visible, C(Of Button)(f, "btnEliminar").Visible)
                            End Sub)
        Funciones.Teclas_(Nothing, New KeyEventArgs(Keys.P Or Keys.Alt), New CLS_USUARIO With {.Nivel = 2})
        Assert.Equal("True|False|False", state)
    End Sub

    <Fact>
    Public Sub NotaKeepsTheUsersNoteOfTheControlAndShowsAMessageAlone()
        Dim user As New CLS_USUARIO With {.ID = 77}
        Dim seen As New List(Of String)
        ' Notes are keyed by user ID, host form name, control name and index, so the form and
        ' field need these names.
        Using host As New Form With {.Name = "frmFactura"}
            Dim field As New TextBox With {.Name = "txtCliente"}
            host.Controls.Add(field)
            ' The first opening shows an empty note and the second shows the one just saved.
            ' Saving twice still leaves one row, which holds the newer text.
            For Each note As String In {"Cliente moroso", "Cliente al corriente"}
                Drive(Of Nota)(Sub(f)
                                   seen.Add(C(Of TextBox)(f, "txtNota").Text)
                                   Put(f, "txtNota", note) : Click(f, "btnGuardar")
                               End Sub)
                Funciones.Nota_(field, user, "2")
            Next
            Drive(Of Nota)(Sub(f)
                               seen.Add(C(Of TextBox)(f, "txtNota").Text & "|" & C(Of Button)(f, "btnGuardar").Visible)
                           End Sub)
            ' The overload taking a message shows that text in the note box with Guardar hidden.
            Funciones.Nota_(field, "Capture el cliente")
        End Using
        Assert.Equal({"", "Cliente moroso", "Capture el cliente|False"}, seen)
        Assert.Equal("1|Cliente al corriente", Db("SIST", "SELECT COUNT(*), MAX(Texto) FROM Notas WHERE IdUsuario = @U AND Forma = @F AND Control = @C AND Indice = @I",
                                                  "@U", 77, "@F", "frmFactura", "@C", "txtCliente", "@I", "2"))
    End Sub

    <Fact>
    Public Sub AyudaF1ReadsTheControlsHelpFileOrSaysThereIsNone()
        ' A unique temporary folder keeps this help file from mixing with other runs.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ayuda-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Ayuda"))
        ' The help file is named form name, "_", control name, ".txt", inside an Ayuda subfolder.
        File.WriteAllText(Path.Combine(folder, "Ayuda", "frmFactura_txtCliente.txt"), "Clave del cliente, F4 para buscarla.")
        ' ayudaF1_ builds its folder from this global path.
        [GLOBAL].CONFIG.PATH_STRING = folder
        Dim seen As New List(Of String)
        Using host As New Form With {.Name = "frmFactura"}
            Dim field As New TextBox With {.Name = "txtCliente"}
            host.Controls.Add(field)
            ' The one-argument call finds the file. The overload with a user and index "3" shows
            ' the no-help text for the same folder.
            For Each open As Action In {Sub() Funciones.ayudaF1_(field), Sub() Funciones.ayudaF1_(field, New CLS_USUARIO, "3")}
                Drive(Of AyudaF1)(Sub(f)
                                      seen.Add(C(Of TextBox)(f, "txtAyuda").Text)
                                  End Sub)
                open()
            Next
        End Using
        Directory.Delete(folder, True)
        Assert.Equal({"Clave del cliente, F4 para buscarla.", "No hay ayuda para este campo."}, seen)
    End Sub

    <Fact>
    Public Sub AgendaSearchesAddsChangesAndDeletesContacts()
        Dim insert As String = "INSERT INTO Agenda (Nombre, Empresa, Telefono, Email, Direccion) VALUES (@N, @E, @T, @M, @D)"
        Db("SIST", insert, "@N", "Luis Mora", "@E", "Papelera Mora", "@T", "555-0100", "@M", "luis@mora.mx", "@D", "Centro 1")
        Db("SIST", insert, "@N", "Marta Sol", "@E", "Sol y Mar", "@T", "555-0200", "@M", "marta@sol.mx", "@D", "Playa 2")
        Dim found As New List(Of String)
        Drive(Of Agenda)(Sub(f)
                             Dim list As ListView = C(Of ListView)(f, "lvContactos")
                             ' The lowercase "mora" still matches "Luis Mora", and "Marta Sol" is
                             ' filtered out.
                             Put(f, "txtBuscar", "mora") : Click(f, "btnBuscar")
                             found.AddRange(list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                             list.Items(0).Selected = True
                             ' Changing only the phone keeps the other fields, so Empresa is
                             ' unchanged.
                             Put(f, "txtTelefono", "555-0101") : Click(f, "btnGuardar")
                             Click(f, "btnNuevo") : Put(f, "txtNombre", "Nora Paz") : Click(f, "btnGuardar")
                             ' The list is searched again so the contact to delete is at index 0.
                             Put(f, "txtBuscar", "Marta Sol") : Click(f, "btnBuscar")
                             list.Items(0).Selected = True : Click(f, "btnEliminar")
                         End Sub)
        ' Agenda_ takes no user; the action above runs once the dialog is shown.
        Funciones.Agenda_()
        Assert.Equal({"Luis Mora"}, found)
        Assert.Equal("555-0101|Papelera Mora", Db("SIST", "SELECT Telefono, Empresa FROM Agenda WHERE Nombre = @N", "@N", "Luis Mora"))
        Assert.NotNull(Db("SIST", "SELECT IdContacto FROM Agenda WHERE Nombre = @N", "@N", "Nora Paz"))
        Assert.Null(Db("SIST", "SELECT IdContacto FROM Agenda WHERE Nombre = @N", "@N", "Marta Sol"))
    End Sub
End Class
