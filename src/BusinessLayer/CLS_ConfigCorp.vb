' Keeps a set of database and license settings in an in-memory XML document, stores that document
' in a file whose whole text is AES256-encrypted, and turns the settings into SQL Server
' connection strings. A constructor fixes the file path and blanks every property. Read then loads
' the file, or creates it from the blank values, decrypts each attribute into its property and
' fills the CONN_STRING fields. Save writes the properties back into existing nodes and
' re-encrypts the file, so Read or LoadXMLSchema must fill mvarsetup first or nothing is written
' into it. Each attribute value is also encrypted on its own with CLS_Encryption.Encrypt, inside
' the file-level encryption.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace BusinessLayer

Public Class CLS_ConfigCorp

    ''' <summary>
    ''' The CONN_STRING fields with initializers are assigned only at the end of SetProperties, so
    ''' they stay empty until Read loads an existing file.
    ''' </summary>
    Public CONN_STRING_SIST As String = String.Empty
    Public CONN_STRING_PASS As String = String.Empty
    Public CONN_STRING_BOOK As String = String.Empty
    Public CONN_STRING_CONSOFT As String = String.Empty
    Public CONN_STRING_LICENSE As String
    Public CONN_STRING_CFD As String
    ''' <summary>
    ''' Captured from the process working directory when the instance is created; no member here
    ''' changes it or uses it to build ConfigFileName.
    ''' </summary>
    Public PATH_STRING As String = Environment.CurrentDirectory
    Public CLAVE_SISTEMA As String = String.Empty

    Public Sub New()
        ' Resolved against the working directory, which can differ from the executable's folder,
        ' unlike the SystemName overload below.
        ConfigFileName = System.IO.Path.Combine(Environment.CurrentDirectory, "config_corp.xml")
        Init()
    End Sub

    Public Sub New(SystemName As String)
        ' Uses the Windows Forms Application.StartupPath, the executable's folder; for example,
        ' SystemName "abc" gives "<startup folder>\abc_config_corp.xml".
        ConfigFileName = System.IO.Path.Combine(Application.StartupPath, SystemName + "_config_corp.xml")
        Init()
    End Sub

    Public Sub New(SystemName As String, Path As String)
        ' Same naming as above, but under a caller-given folder; Path.Combine ignores that folder
        ' if the second part is rooted.
        ConfigFileName = System.IO.Path.Combine(Path, SystemName + "_config_corp.xml")
        Init()
    End Sub

    ''' <summary>
    ''' Shared working copy that Read, LoadXMLSchema, SaveProperties and SetProperties all act on;
    ''' it stays empty until one of them loads content.
    ''' </summary>
    Private mvarsetup As New XmlDocument

    Public Property ConfigFileName As String

    Public Property Server As String
    Public Property Username As String
    Public Property Password As String
    Public Property DbSystem As String

    Public Property ServerPassword As String
    Public Property UsernamePassword As String
    Public Property PasswordPassword As String
    Public Property DbPass As String

    Public Property ServerEstuder As String
    Public Property UsernameEstuder As String
    Public Property PasswordEstuder As String
    Public Property DbEstuder As String

    Public Property LicenseServer As String
    Public Property LicenseUsername As String
    Public Property LicensePassword As String
    Public Property DbLicense As String

    Public Property DbConsoftServer As String
    Public Property DbConsoftUser As String
    Public Property DbConsoftPassword As String
    Public Property DbConsoftDataBase As String

    Public Property LicenseCode As String
    Public Property ProjectCode As String
    Public Property ProjectName As String
    Public Property LicenseObjectId As String
    Public Property LicenseSerial As String

    ''' <summary>
    ''' Every property starts as an empty string, so the Trim calls in the connection-string
    ''' properties and the Encrypt calls in LoadXMLSchema do not meet Nothing on a fresh instance.
    ''' </summary>
    Private Sub Init()
        Server = String.Empty
        Username = String.Empty
        Password = String.Empty
        DbSystem = String.Empty

        ServerPassword = String.Empty
        UsernamePassword = String.Empty
        PasswordPassword = String.Empty
        DbPass = String.Empty

        ServerEstuder = String.Empty
        UsernameEstuder = String.Empty
        PasswordEstuder = String.Empty
        DbEstuder = String.Empty

        DbConsoftServer = String.Empty
        DbConsoftUser = String.Empty
        DbConsoftPassword = String.Empty
        DbConsoftDataBase = String.Empty

        LicenseServer = String.Empty
        LicenseUsername = String.Empty
        LicensePassword = String.Empty
        DbLicense = String.Empty
        LicenseCode = String.Empty
        ProjectCode = String.Empty
        ProjectName = String.Empty
        LicenseObjectId = String.Empty
        LicenseSerial = String.Empty
    End Sub

    ''' <summary>
    ''' Loads and writes the file as plain XML through XmlDocument, with none of the whole-file
    ''' encryption that Read applies.
    ''' </summary>
    Private Sub TryRead()
        If System.IO.File.Exists(ConfigFileName) Then
            mvarsetup.Load(ConfigFileName)
            SetProperties()

        Else
            LoadXMLSchema()
            mvarsetup.Save(ConfigFileName)

        End If
    End Sub

    ''' <summary>
    ''' Same order as Save (copy properties into nodes, then write), but saved as plain XML, not
    ''' encrypted text.
    ''' </summary>
    Private Sub TryWrite()
        SaveProperties()
        mvarsetup.Save(ConfigFileName)
    End Sub

    ''' <summary>
    ''' Detects the file's state by whether its text is Base64. Base64 text is treated as encrypted
    ''' and decrypted before loading. Any other text is taken as plain XML, loaded as is, and
    ''' rewritten encrypted so the next Read takes the first branch.
    ''' </summary>
    Public Sub Read()
        If System.IO.File.Exists(ConfigFileName) Then
            Dim Content As String = System.IO.File.ReadAllText(ConfigFileName)
            Dim isBase64 As Boolean = Funciones.IsBase64String(Content)
            If isBase64 Then
                Content = CLS_Encryption.AES256_Decrypt(Content)
            Else
                Dim encryptedContent As String = CLS_Encryption.AES256_Encrypt(Content)
                System.IO.File.WriteAllText(ConfigFileName, encryptedContent)
            End If
            ' LoadXml replaces the whole document; if the text is not well-formed XML it throws
            ' before SetProperties, so the properties keep their previous values.
            mvarsetup.LoadXml(Content)
            SetProperties()
        Else
            ' With no file, a template is built from the current property values and written
            ' encrypted; SetProperties is not called, because the properties already hold those
            ' values.
            LoadXMLSchema()

            Dim Content As String = mvarsetup.InnerXml
            Content = CLS_Encryption.AES256_Encrypt(Content)
            System.IO.File.WriteAllText(ConfigFileName, Content)
        End If
    End Sub

    Public Sub Save()
        ' SaveProperties updates only nodes that already exist, so this must follow a Read or
        ' LoadXMLSchema on the same instance.
        SaveProperties()

        Dim Content As String = mvarsetup.InnerXml
        Dim encryptedContent As String = CLS_Encryption.AES256_Encrypt(Content)
        System.IO.File.WriteAllText(ConfigFileName, encryptedContent)
    End Sub

    ''' <summary>
    ''' Rebuilds mvarsetup from scratch using the current property values, each passed through
    ''' EncryptValue. This replaces anything loaded before.
    ''' </summary>
    Public Sub LoadXMLSchema()
        ' Element names here must match the keys used by SaveProperties and SetProperties; a key
        ' missing here is skipped on save and read back as an empty string. License code and
        ' project values sit under system/database, not under license.
        Dim sb As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sb.Append("<setup>")
        sb.Append("<system>")
        sb.Append("<database>")
        sb.AppendFormat("<server value=""{0}"" />", EncryptValue(Server))
        sb.AppendFormat("<username value=""{0}"" />", EncryptValue(Username))
        sb.AppendFormat("<password value=""{0}"" />", EncryptValue(Password))
        sb.AppendFormat("<serverpassword value=""{0}"" />", EncryptValue(ServerPassword))
        sb.AppendFormat("<usernamepassword value=""{0}"" />", EncryptValue(UsernamePassword))
        sb.AppendFormat("<passwordpassword value=""{0}"" />", EncryptValue(PasswordPassword))
        sb.AppendFormat("<serverestuder value=""{0}"" />", EncryptValue(ServerEstuder))
        sb.AppendFormat("<usernameestuder value=""{0}"" />", EncryptValue(UsernameEstuder))
        sb.AppendFormat("<passwordestuder value=""{0}"" />", EncryptValue(PasswordEstuder))
        sb.AppendFormat("<dbsystem value=""{0}"" />", EncryptValue(DbSystem))
        sb.AppendFormat("<dbpass value=""{0}"" />", EncryptValue(DbPass))
        sb.AppendFormat("<dbestuder value=""{0}"" />", EncryptValue(DbEstuder))
        sb.AppendFormat("<licensecode value=""{0}"" />", EncryptValue(LicenseCode))
        sb.AppendFormat("<projectcode value=""{0}"" />", EncryptValue(ProjectCode))
        sb.AppendFormat("<projectname value=""{0}"" />", EncryptValue(ProjectName))
        sb.AppendFormat("<licenseobjectid value=""{0}"" />", EncryptValue(LicenseObjectId))
        sb.AppendFormat("<licenseserial value=""{0}"" />", EncryptValue(LicenseSerial))
        sb.AppendFormat("<dbconsoftserver value=""{0}"" />", EncryptValue(DbConsoftServer))
        sb.AppendFormat("<dbconsoftuser value=""{0}"" />", EncryptValue(DbConsoftUser))
        sb.AppendFormat("<dbconsoftpassword value=""{0}"" />", EncryptValue(DbConsoftPassword))
        sb.AppendFormat("<dbconsoftdatabase value=""{0}"" />", EncryptValue(DbConsoftDataBase))
        sb.Append("</database>")
        sb.Append("</system>")
        sb.Append("<license>")
        sb.AppendFormat("<server value=""{0}"" />", EncryptValue(LicenseServer))
        sb.AppendFormat("<username value=""{0}"" />", EncryptValue(LicenseUsername))
        sb.AppendFormat("<password value=""{0}"" />", EncryptValue(LicensePassword))
        sb.AppendFormat("<database value=""{0}"" />", EncryptValue(DbLicense))
        sb.Append("</license>")
        sb.Append("</setup>")

        ' Cargar contenido Xml
        mvarsetup.LoadXml(sb.ToString)
    End Sub

    ''' <summary>
    ''' defaultValue is returned only when the node is absent. A present but undecryptable value is
    ''' handled later by DecryptValue.
    ''' </summary>
    Private Function GetAttrValue(section As String, key As String, defaultValue As String) As String
        ' The query is the section path, the key and a value-attribute filter: "/setup/license"
        ' with "server" gives "/setup/license/server[@value]". It matches only an element that has
        ' a value attribute, and the first match wins. The same key "server" in the two sections
        ' is told apart only by the section path.
        Dim setupNode As XmlNode = mvarsetup.SelectSingleNode(section & "/" & key & "[@value]")
        If setupNode IsNot Nothing Then
            Return setupNode.Attributes("value").InnerText
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' A missing node makes this a silent no-op, so a document without an element drops that
    ''' property on Save with no error.
    ''' </summary>
    Private Sub SetAttrValue(section As String, key As String, value As String)
        Dim writerNode As XmlNode = mvarsetup.SelectSingleNode(section & "/" & key & "[@value]")
        If writerNode IsNot Nothing Then
            writerNode.Attributes("value").InnerText = value
        End If
    End Sub

    Public Function Copy() As CLS_ConfigCorp
        ' CType casts the returned object back, so anything that is not a CLS_ConfigCorp raises
        ' InvalidCastException here.
        Return CType(CLS_Reflection.CopyPropertyValues(Me), CLS_ConfigCorp)
    End Function

    Private Sub SaveProperties()
        ' Each value is encrypted again on every save, in the same section layout that
        ' LoadXMLSchema builds.
        SetAttrValue("/setup/system/database", "server", EncryptValue(Server))
        SetAttrValue("/setup/system/database", "username", EncryptValue(Username))
        SetAttrValue("/setup/system/database", "password", EncryptValue(Password))
        SetAttrValue("/setup/system/database", "dbsystem", EncryptValue(DbSystem))

        SetAttrValue("/setup/system/database", "serverpassword", EncryptValue(ServerPassword))
        SetAttrValue("/setup/system/database", "usernamepassword", EncryptValue(UsernamePassword))
        SetAttrValue("/setup/system/database", "passwordpassword", EncryptValue(PasswordPassword))
        SetAttrValue("/setup/system/database", "dbpass", EncryptValue(DbPass))

        SetAttrValue("/setup/system/database", "serverestuder", EncryptValue(ServerEstuder))
        SetAttrValue("/setup/system/database", "usernameestuder", EncryptValue(UsernameEstuder))
        SetAttrValue("/setup/system/database", "passwordestuder", EncryptValue(PasswordEstuder))
        SetAttrValue("/setup/system/database", "dbestuder", EncryptValue(DbEstuder))

        SetAttrValue("/setup/system/database", "dbconsoftserver", EncryptValue(DbConsoftServer))
        SetAttrValue("/setup/system/database", "dbconsoftuser", EncryptValue(DbConsoftUser))
        SetAttrValue("/setup/system/database", "dbconsoftpassword", EncryptValue(DbConsoftPassword))
        SetAttrValue("/setup/system/database", "dbconsoftdatabase", EncryptValue(DbConsoftDataBase))

        SetAttrValue("/setup/system/database", "licensecode", EncryptValue(LicenseCode))
        SetAttrValue("/setup/system/database", "projectcode", EncryptValue(ProjectCode))
        SetAttrValue("/setup/system/database", "projectname", EncryptValue(ProjectName))
        SetAttrValue("/setup/system/database", "licenseobjectid", EncryptValue(LicenseObjectId))
        SetAttrValue("/setup/system/database", "licenseserial", EncryptValue(LicenseSerial))

        ' The license section reuses the key names server, username, password and database; the
        ' section path alone keeps them apart from the system ones.
        SetAttrValue("/setup/license", "server", EncryptValue(LicenseServer))
        SetAttrValue("/setup/license", "username", EncryptValue(LicenseUsername))
        SetAttrValue("/setup/license", "password", EncryptValue(LicensePassword))
        SetAttrValue("/setup/license", "database", EncryptValue(DbLicense))
    End Sub

    ''' <summary>
    ''' Must run after mvarsetup holds a document. Each property is read, decrypted and assigned in
    ''' turn. An absent node gives an empty string, and DecryptValue turns any value it cannot
    ''' decrypt into an empty string, so no single bad attribute stops the others from loading.
    ''' </summary>
    Private Sub SetProperties()
        Dim value As String

        value = GetAttrValue("/setup/system/database", "server", String.Empty)
        value = DecryptValue(value)
        Server = value

        value = GetAttrValue("/setup/system/database", "username", String.Empty)
        value = DecryptValue(value)
        Username = value

        value = GetAttrValue("/setup/system/database", "password", String.Empty)
        value = DecryptValue(value)
        Password = value

        value = GetAttrValue("/setup/system/database", "dbsystem", String.Empty)
        value = DecryptValue(value)
        DbSystem = value

        ' Pass
        value = GetAttrValue("/setup/system/database", "serverpassword", String.Empty)
        value = DecryptValue(value)
        ServerPassword = value

        value = GetAttrValue("/setup/system/database", "usernamepassword", String.Empty)
        value = DecryptValue(value)
        UsernamePassword = value

        value = GetAttrValue("/setup/system/database", "passwordpassword", String.Empty)
        value = DecryptValue(value)
        PasswordPassword = value

        value = GetAttrValue("/setup/system/database", "dbpass", String.Empty)
        value = DecryptValue(value)
        DbPass = value

        ' Estuder
        value = GetAttrValue("/setup/system/database", "serverestuder", String.Empty)
        value = DecryptValue(value)
        ServerEstuder = value

        value = GetAttrValue("/setup/system/database", "usernameestuder", String.Empty)
        value = DecryptValue(value)
        UsernameEstuder = value

        value = GetAttrValue("/setup/system/database", "passwordestuder", String.Empty)
        value = DecryptValue(value)
        PasswordEstuder = value

        value = GetAttrValue("/setup/system/database", "dbestuder", String.Empty)
        value = DecryptValue(value)
        DbEstuder = value

        value = GetAttrValue("/setup/system/database", "licensecode", String.Empty)
        value = DecryptValue(value)
        LicenseCode = value

        value = GetAttrValue("/setup/system/database", "projectcode", String.Empty)
        value = DecryptValue(value)
        ProjectCode = value

        value = GetAttrValue("/setup/system/database", "projectname", String.Empty)
        value = DecryptValue(value)
        ProjectName = value

        value = GetAttrValue("/setup/system/database", "licenseobjectid", String.Empty)
        value = DecryptValue(value)
        LicenseObjectId = value

        value = GetAttrValue("/setup/system/database", "licenseserial", String.Empty)
        value = DecryptValue(value)
        LicenseSerial = value

        ' DbConsoft data
        value = GetAttrValue("/setup/system/database", "dbconsoftserver", String.Empty)
        value = DecryptValue(value)
        DbConsoftServer = value

        value = GetAttrValue("/setup/system/database", "dbconsoftuser", String.Empty)
        value = DecryptValue(value)
        DbConsoftUser = value

        value = GetAttrValue("/setup/system/database", "dbconsoftpassword", String.Empty)
        value = DecryptValue(value)
        DbConsoftPassword = value

        value = GetAttrValue("/setup/system/database", "dbconsoftdatabase", String.Empty)
        value = DecryptValue(value)
        DbConsoftDataBase = value

        value = GetAttrValue("/setup/license", "server", String.Empty)
        value = DecryptValue(value)
        LicenseServer = value

        value = GetAttrValue("/setup/license", "username", String.Empty)
        value = DecryptValue(value)
        LicenseUsername = value

        value = GetAttrValue("/setup/license", "password", String.Empty)
        value = DecryptValue(value)
        LicensePassword = value

        value = GetAttrValue("/setup/license", "database", String.Empty)
        value = DecryptValue(value)
        DbLicense = value

        ' These are snapshots: later property changes do not reach the CONN_STRING fields until
        ' the next Read of an existing file.
        CONN_STRING_SIST = SystemConnectionString
        CONN_STRING_PASS = PassConnectionString
        CONN_STRING_BOOK = EstuderConnectionString
        CONN_STRING_CONSOFT = DbConsoftConnectionString

    End Sub

    ''' <summary>
    ''' Errors from Encrypt propagate to the caller, unlike DecryptValue, which swallows them.
    ''' </summary>
    Private Function EncryptValue(value As String) As String
        Return CLS_Encryption.Encrypt(value)
    End Function

    Private Function DecryptValue(value As String) As String
        ' Any exception from Decrypt, such as corrupted or unencrypted text, is mapped to an empty
        ' string rather than failing the whole Read.
        Try
            Return CLS_Encryption.Decrypt(value)
        Catch
            Return String.Empty
        End Try
    End Function

    Private Shared Function getConnStr(server As String, user As String, password As String, database As String) As String
        ' The placeholders are out of argument order: {3} is the database. For example,
        ' ("srv","u","p","db") gives "Server=srv;Database=db;User Id=u;Password=p;".
        Return String.Format("Server={0};Database={3};User Id={1};Password={2};", server, user, password, database)
    End Function

    Private Shared Function getConnStr(server As String, database As String) As String
        ' Windows authentication form: ("srv","db") gives "Server=srv;Database=db;Integrated
        ' Security=SSPI;".
        Return String.Format("Server={0};Database={1};Integrated Security=SSPI;", server, database)
    End Function

    Public ReadOnly Property SystemConnectionString As String
        Get
            ' The test is on the untrimmed Username. An empty one selects integrated security and
            ' ignores Password. A username of only spaces counts as set and produces "User Id=;"
            ' after Trim.
            If Not String.IsNullOrEmpty(Username) Then
                Return getConnStr(Server.Trim, Username.Trim, Password.Trim, DbSystem.Trim)
            Else
                Return getConnStr(Server.Trim, DbSystem.Trim)
            End If
        End Get
    End Property
    Public ReadOnly Property PassConnectionString As String
        Get
            ' Same rule as SystemConnectionString, keyed on UsernamePassword: an empty value
            ' switches to integrated security.
            If Not String.IsNullOrEmpty(UsernamePassword) Then
                Return getConnStr(ServerPassword.Trim, UsernamePassword.Trim, PasswordPassword.Trim, DbPass.Trim)
            Else
                Return getConnStr(ServerPassword.Trim, DbPass.Trim)
            End If
        End Get
    End Property
    Public ReadOnly Property EstuderConnectionString As String
        Get
            ' Same rule, keyed on UsernameEstuder, using the Estuder server and DbEstuder.
            If Not String.IsNullOrEmpty(UsernameEstuder) Then
                Return getConnStr(ServerEstuder.Trim, UsernameEstuder.Trim, PasswordEstuder.Trim, DbEstuder.Trim)
            Else
                Return getConnStr(ServerEstuder.Trim, DbEstuder.Trim)
            End If
        End Get
    End Property

    Public ReadOnly Property DbConsoftConnectionString As String
        Get
            ' Same rule, keyed on DbConsoftUser; VerifyExistDbConsoft checks this string.
            If Not String.IsNullOrEmpty(DbConsoftUser) Then
                Return getConnStr(DbConsoftServer.Trim, DbConsoftUser.Trim, DbConsoftPassword.Trim, DbConsoftDataBase.Trim)
            Else
                Return getConnStr(DbConsoftServer.Trim, DbConsoftDataBase.Trim)
            End If
        End Get
    End Property


    Public ReadOnly Property LicenseConnectionString As String
        Get
            ' Always a SQL-login string, with no integrated-security fallback, so an empty
            ' LicenseUsername still yields "User Id=;".
            Return getConnStr(LicenseServer.Trim, LicenseUsername.Trim, LicensePassword.Trim, DbLicense.Trim)
        End Get
    End Property

    ''' <summary>
    ''' Checks the system, Pass and Estuder connections in that order and stops at the first
    ''' failure; the DbConsoft and license connections are not checked here. Every failure,
    ''' including exceptions raised inside VerifyDatabaseConnection, is wrapped in a new Exception
    ''' with a Spanish message, written to the console and thrown again, so the result is True or an
    ''' exception, never False.
    ''' </summary>
    Public Function VerifyConnectionToDatabases() As Boolean
        Try

            If Not DataAccess.SqlHelper.VerifyDatabaseConnection(SystemConnectionString) Then
                Throw New Exception("Imposible encontrar el server")
            End If

            If Not DataAccess.SqlHelper.VerifyDatabaseConnection(PassConnectionString) Then
                Throw New Exception("Imposible encontrar el server password")
            End If

            If Not DataAccess.SqlHelper.VerifyDatabaseConnection(EstuderConnectionString) Then
                Throw New Exception("Imposible encontrar el server book")
            End If

            Return True
        Catch ex As Exception
            Dim message As String = $"Se ha producido un error. Posibles causas: Aun no se han realizado los cruces de bases de datos, Su password de sql a expirado, Su bd de sql ha cambiado. Detalle del error en technical details... error: {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    Public Function VerifyExistDbConsoft() As Boolean
        ' The default timeout of 30 is passed straight to SqlHelper, whose units govern its
        ' meaning.
        Return VerifyExistDbConsoft(30)
    End Function

    Public Function VerifyExistDbConsoft(TimeOut As Integer) As Boolean
        ' Unlike VerifyConnectionToDatabases, this returns the helper's Boolean as is, without
        ' wrapping or logging.
        Return DataAccess.SqlHelper.VerifyDatabaseConnection(DbConsoftConnectionString, TimeOut)
    End Function


End Class

End Namespace
