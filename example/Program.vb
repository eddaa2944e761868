Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.Controls

''' <summary>
''' What an application does at its start: its settings, the licence check, the login and a main
''' window holding the toolbar. Arguments: the SQL Server ("127.0.0.1,14330"), then its user and
''' password, used when the settings file is written on the first run.
''' </summary>
Module Program
    Private Const SISTEMA As String = "EJEMPLO"

    Sub Main(ByVal args() As String)
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Dim config As New CLS_Config99(SISTEMA, folder)
        If Not File.Exists(config.ConfigFileName) Then
            config.Username = args(1)
            config.Password = args(2)
            config.Server = args(0)
            config.DbSystem = "BOOK"
            config.DbPass = "PASS"
            config.DbEstuder = "SIST"
            ' No licence server runs here: the settings point it at this machine, where nothing listens.
            config.LicenseUsername = args(1)
            config.LicensePassword = args(2)
            config.DbLicense = "LICENCIAS"
            config.LicenseServer = "127.0.0.1,14331"
            config.Read()
        End If
        [GLOBAL].CONFIG = config

        Dim licenseCode As String = String.Empty, objectId As String = String.Empty, master As Integer
        Dim code As Integer = CLS_LIC_LOCAL.LicenciaValida(config, SISTEMA, CInt(Val(config.LicenseSerial)), licenseCode, objectId, master)
        If code <> 0 Then
            MessageBox.Show("La licencia del sistema no es válida (código " & code & ").", SISTEMA, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Return
        End If

        Dim usuario As New CLS_USUARIO
        If Not Funciones.login_(usuario) Then Return
        Dim principal As New Form With {.Text = SISTEMA & " - " & usuario.Nombre, .Size = New Drawing.Size(640, 520)}
        principal.Controls.Add(New CTRL_TOOLHERRAMIENTAS(usuario, principal))
        Application.Run(principal)
    End Sub
End Module
