' Keeps the connection settings for a system database, a Password database, an Estuder database
' and a license database, and turns them into SQL Server connection strings. Each setter of a
' login part rebuilds the affected strings at once, and LoadObjectProperties lets a blank Password
' or Estuder login copy the main login. The values are stored in an XML file: each attribute value
' is encrypted with CLS_Encryption.Encrypt, and Read and Save wrap the whole text again with
' AES256_Encrypt. The constructors only fix the file name and the defaults, so Read must run
' before Save, because Save only updates nodes that already exist in the in-memory tree.
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Xml
Imports System.Security.Cryptography
Imports System.IO
Imports System

Namespace BusinessLayer
Public Class CLS_Config99
    ''' <summary>
    ''' Field initializers run each time an instance is built, so every New decrypts these constants
    ''' again, and an exception from AES256_Decrypt surfaces from the constructor. CONN_STRING_SIST
    ''' and CONN_STRING_BOOK are decrypted from the same ciphertext, so they always hold the same
    ''' text.
    ''' </summary>
    Public CONN_STRING_SIST As String = CLS_Encryption.AES256_Decrypt("yj0t49NNM86BhxhF5K6hm59pVcP0n09eSW8OUiVBHOE=")
    Public CONN_STRING_PASS As String = String.Empty
    Public CONN_STRING_BOOK As String = CLS_Encryption.AES256_Decrypt("yj0t49NNM86BhxhF5K6hm59pVcP0n09eSW8OUiVBHOE=")
    ''' <summary>
    ''' This text is independent of the _License* parts and LicenseConnectionString below; changing
    ''' those parts never changes this field.
    ''' </summary>
    Public CONN_STRING_LICENSE As String = CLS_Encryption.AES256_Decrypt("yj0t49NNM81NcqfQ8P4am17mJiJ6v10rGM9GExMZPVNDTjJAFVHj05zTMsDGqnF5Ws/a/Vrg+vefufDsxHM7ilvJ2kEjyeQ92dcgWBJdWrMqtSvlBknRtx+txi4nHEDaWAoz4sjEPp5z5Yr3gnxd0XyJUCZIX/GbhL58HuHmXSUKxwhT3w0RyStCNB/iqmLB9qw/YbF0wObcDk==")
    Public CONN_STRING_CFD As String = CLS_Encryption.AES256_Decrypt("yj0t49NNM86BhxhF5K6hm59pVcP0n09eSW8OUiVBHOE8t/ucW8dwQvFWFv6bXP/l")
    ''' <summary>
    ''' Captured once at construction, so a later change of the process current directory does not
    ''' reach this field.
    ''' </summary>
    Public PATH_STRING As String = Environment.CurrentDirectory
    Public CLAVE_SISTEMA As String = String.Empty
    'Save XML
    Dim _XMLDocument As New XmlDocument
    ''' <summary>
    ''' Full path of the config file, set by the constructors and used by every read and write;
    ''' changing ConfigFileName after Read makes Save write the loaded tree to the new path.
    ''' </summary>
    Dim _ConfigFileName As String

    ''' <summary>
    ''' Main login parts; a change to any of them reaches the Password and Estuder logins through
    ''' the fallback in LoadObjectProperties.
    ''' </summary>
    Private _Server As String
    Private _Username As String
    Private _Password As String
    Private _ServerPassword As String
    Private _UsernamePassword As String
    Private _PasswordPassword As String
    Private _ServerEstuder As String
    Private _UsernameEstuder As String
    Private _PasswordEstuder As String
    Private _DbSistem As String
    Private _DbPass As String
    Private _DbEstuder As String
    ''' <summary>
    ''' Cached connection strings, rebuilt by the setters and by LoadObjectProperties rather than
    ''' built on each read.
    ''' </summary>
    Private _SystemConnectionString As String
    Private _EstuderConnectionString As String
    Private _PassConnectionString As String
    ''' <summary>
    ''' License login parts; Initialize fills them with decrypted defaults, and a load replaces them
    ''' with the file's values.
    ''' </summary>
    Private _LicenseServer As String
    Private _LicenseUsername As String
    Private _LicensePassword As String
    Private _DbLicense As String
    Private _LicenseCode As String
    Private _ProjectCode As String
    Private _ProjectName As String
    Private _LicenseObjectId As String
    Private _LicenseSerial As String
    Private _LicenseConnectionString As String
    ' True while the Password or Estuder login is the copy that the fallback took from the main
    ' login, so that it keeps following the main login until it is set on its own.
    Private _PasswordFollowsMain As Boolean
    Private _EstuderFollowsMain As Boolean

    ''' <summary>
    ''' Does not read the file; with a current directory of C:\App the path becomes
    ''' C:\App\SystemConfig.xml.
    ''' </summary>
    Public Sub New()
        _ConfigFileName = Environment.CurrentDirectory + "\SystemConfig.xml"
        Initialize()
    End Sub

    ''' <summary>
    ''' SystemName "Ventas" gives StartupPath + "\Config\Ventas_config.xml"; File.WriteAllText does
    ''' not create directories, so the Config folder must exist before Read can create the file.
    ''' </summary>
    Public Sub New(ByVal SystemName As String)
        _ConfigFileName = System.Windows.Forms.Application.StartupPath + "\Config\" + SystemName + "_config.xml"
        Initialize()
    End Sub

    ''' <summary>
    ''' The text returned by mod_path_ is joined to the name directly, with no separator added here.
    ''' </summary>
    Public Sub New(ByVal SystemName As String, ByVal Path As String)
        Path = mod_path_(Path)
        _ConfigFileName = Path + SystemName + "_config.xml"
        Initialize()
    End Sub

    ''' <summary>
    ''' Each set rebuilds all three connection strings, so setting Server, Username and Password one
    ''' after another briefly builds strings from partial values; the last set leaves them
    ''' consistent.
    ''' </summary>
    Property Server As String
        Get
            Return _Server
        End Get
        Set(value As String)
            _Server = value
            LoadObjectProperties()
        End Set
    End Property

    Property Username As String
        Get
            Return _Username
        End Get
        Set(value As String)
            _Username = value
            LoadObjectProperties()
        End Set
    End Property

    Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
            LoadObjectProperties()
        End Set
    End Property

    ''' <summary>
    ''' Clearing the follow flag before the rebuild keeps a non-blank value that was set here;
    ''' setting a blank value makes LoadObjectProperties copy the main server, user and password
    ''' again.
    ''' </summary>
    Property ServerPassword As String
        Get
            Return _ServerPassword
        End Get
        Set(value As String)
            _ServerPassword = value
            _PasswordFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    Property UsernamePassword As String
        Get
            Return _UsernamePassword
        End Get
        Set(value As String)
            _UsernamePassword = value
            _PasswordFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    Property PasswordPassword As String
        Get
            Return _PasswordPassword
        End Get
        Set(value As String)
            _PasswordPassword = value
            _PasswordFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the Password login: an explicit set stops the Estuder login from following the
    ''' main login, unless the Estuder server is left blank.
    ''' </summary>
    Property ServerEstuder As String
        Get
            Return _ServerEstuder
        End Get
        Set(value As String)
            _ServerEstuder = value
            _EstuderFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    Property UsernameEstuder As String
        Get
            Return _UsernameEstuder
        End Get
        Set(value As String)
            _UsernameEstuder = value
            _EstuderFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    Property PasswordEstuder As String
        Get
            Return _PasswordEstuder
        End Get
        Set(value As String)
            _PasswordEstuder = value
            _EstuderFollowsMain = False
            LoadObjectProperties()
        End Set
    End Property

    ''' <summary>
    ''' Only the system string is rebuilt here, without the fallback; Server " SRV1 ", Username
    ''' "sa", Password "x" and value "MAIN" give "Server=SRV1;uid=sa;pwd=x;database=MAIN;Connect
    ''' Timeout=500".
    ''' </summary>
    Property DbSystem As String
        Get
            Return _DbSistem
        End Get
        Set(value As String)
            _DbSistem = value

            ' Only the user name picks the form: an empty user gives integrated security even when
            ' a password is set. A user of spaces passes IsNullOrEmpty and becomes an empty uid
            ' after Trim.
            If Not String.IsNullOrEmpty(_Username) Then
                _SystemConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _Server.Trim, _Username.Trim, _Password.Trim, _DbSistem.Trim)
            Else
                ' The placeholders are swapped on purpose, {1} being the server and {0} the
                ' database, so this gives "Server=SRV1;Integrated
                ' Security=SSPI;AttachDBFilename="";database=MAIN;Connect Timeout=500".
                _SystemConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbSistem.Trim, _Server.Trim)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the Password login as the fallback has already resolved it; the fallback itself is not
    ''' run here.
    ''' </summary>
    Property DbPass As String
        Get
            Return _DbPass
        End Get
        Set(value As String)
            _DbPass = value

            ' Keyed on UsernamePassword, which may be a copy of the main user taken by
            ' LoadObjectProperties.
            If Not String.IsNullOrEmpty(_UsernamePassword) Then
                _PassConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _ServerPassword.Trim, _UsernamePassword.Trim, _PasswordPassword.Trim, _DbPass.Trim)
            Else
                _PassConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbPass.Trim, _ServerPassword.Trim)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like DbPass, this uses the Estuder login as already resolved and rebuilds only the Estuder
    ''' string.
    ''' </summary>
    Property DbEstuder As String
        Get
            Return _DbEstuder
        End Get
        Set(value As String)
            _DbEstuder = value


            If Not String.IsNullOrEmpty(_UsernameEstuder) Then
                _EstuderConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _ServerEstuder.Trim, _UsernameEstuder.Trim, _PasswordEstuder.Trim, _DbEstuder.Trim)
            Else
                _EstuderConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbEstuder.Trim, _ServerEstuder.Trim)
            End If
        End Set
    End Property


    ''' <summary>
    ''' License and project values only feed the XML file through SaveXMLTree and LoadXMLSchema; no
    ''' connection string depends on them.
    ''' </summary>
    Property LicenseCode As String
        Get
            Return _LicenseCode
        End Get
        Set(value As String)
            _LicenseCode = value
        End Set
    End Property

    Property ProjectCode As String
        Get
            Return _ProjectCode
        End Get
        Set(value As String)
            _ProjectCode = value
        End Set
    End Property

    Property ProjectName As String
        Get
            Return _ProjectName
        End Get
        Set(value As String)
            _ProjectName = value
        End Set
    End Property

    Property LicenseObjectId As String
        Get
            Return _LicenseObjectId
        End Get
        Set(value As String)
            _LicenseObjectId = value
        End Set
    End Property

    Property LicenseSerial As String
        Get
            Return _LicenseSerial
        End Get
        Set(value As String)
            _LicenseSerial = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, but the next change of Server, Username, Password or DbSystem rebuilds it
    ''' and overwrites it.
    ''' </summary>
    Property SystemConnectionString As String
        Get
            Return _SystemConnectionString
        End Get
        Set(value As String)
            _SystemConnectionString = value
        End Set
    End Property

    Property PassConnectionString As String
        Get
            Return _PassConnectionString
        End Get
        Set(value As String)
            _PassConnectionString = value
        End Set
    End Property

    Property EstuderConnectionString As String
        Get
            Return _EstuderConnectionString
        End Get
        Set(value As String)
            _EstuderConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Each license setter rebuilds the full string from all four parts, always in uid/pwd form and
    ''' without Connect Timeout, e.g. "Server=LS;uid=u;pwd=p;database=LIC".
    ''' </summary>
    Property LicenseServer As String
        Get
            Return _LicenseServer
        End Get
        Set(value As String)
            _LicenseServer = value
            _LicenseConnectionString = "Server=" + _LicenseServer.Trim + ";uid=" + _LicenseUsername.Trim + ";pwd=" + _LicensePassword.Trim + ";database=" + _DbLicense.Trim
        End Set
    End Property

    Property LicenseUsername As String
        Get
            Return _LicenseUsername
        End Get
        Set(value As String)
            _LicenseUsername = value
            _LicenseConnectionString = "Server=" + _LicenseServer.Trim + ";uid=" + _LicenseUsername.Trim + ";pwd=" + _LicensePassword.Trim + ";database=" + _DbLicense.Trim
        End Set
    End Property

    Property LicensePassword As String
        Get
            Return _LicensePassword
        End Get
        Set(value As String)
            _LicensePassword = value
            _LicenseConnectionString = "Server=" + _LicenseServer.Trim + ";uid=" + _LicenseUsername.Trim + ";pwd=" + _LicensePassword.Trim + ";database=" + _DbLicense.Trim
        End Set
    End Property

    Property DbLicense As String
        Get
            Return _DbLicense
        End Get
        Set(value As String)
            _DbLicense = value
            _LicenseConnectionString = "Server=" + _LicenseServer.Trim + ";uid=" + _LicenseUsername.Trim + ";pwd=" + _LicensePassword.Trim + ";database=" + _DbLicense.Trim
        End Set
    End Property

    ''' <summary>
    ''' Stays empty after Initialize, even though the parts hold defaults, until a license setter
    ''' runs or the file is loaded.
    ''' </summary>
    ReadOnly Property LicenseConnectionString As String
        Get
            Return _LicenseConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Read only by Read, Save, InitializeDb and SaveDb when they open or write the file.
    ''' </summary>
    Property ConfigFileName As String
        Get
            Return _ConfigFileName
        End Get
        Set(ByVal Value As String)
            _ConfigFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Everything starts empty except the license login, so all four connection strings are empty
    ''' until a setter runs or Read loads a file.
    ''' </summary>
    Private Sub Initialize()
        _Server = String.Empty
        _Username = String.Empty
        _Password = String.Empty
        _ServerPassword = String.Empty
        _UsernamePassword = String.Empty
        _PasswordPassword = String.Empty
        _ServerEstuder = String.Empty
        _UsernameEstuder = String.Empty
        _PasswordEstuder = String.Empty
        _DbSistem = String.Empty
        _DbPass = String.Empty
        _DbEstuder = String.Empty
        _SystemConnectionString = String.Empty
        _EstuderConnectionString = String.Empty
        _PassConnectionString = String.Empty
        ' The defaults are decrypted from fixed ciphertexts on every construction.
        _LicenseServer = CLS_Encryption.AES256_Decrypt("K53U15b2gspwCEEjlEFEGA==")
        _LicenseUsername = CLS_Encryption.AES256_Decrypt("CZNQsMCR9rjSJ8IM0upt5Q==")
        _LicensePassword = CLS_Encryption.AES256_Decrypt("Hst2nfvUb8xrQCF4Zi7Hfw==")
        _DbLicense = CLS_Encryption.AES256_Decrypt("EOxOblBxZ07aLAuAlj7t5g==")
        ' Set after the parts, so it stays empty here rather than being built from the defaults.
        _LicenseConnectionString = String.Empty
        _LicenseCode = String.Empty
        _ProjectCode = String.Empty
        _ProjectName = String.Empty
        _LicenseObjectId = String.Empty
        _LicenseSerial = String.Empty
    End Sub

    ''' <summary>
    ''' Order matters: each fallback copy must run before the string that reads it, and the system
    ''' string uses only the main login, so it can come first.
    ''' </summary>
    Private Sub LoadObjectProperties()
        If Not String.IsNullOrEmpty(_Username) Then
            _SystemConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _Server.Trim, _Username.Trim, _Password.Trim, _DbSistem.Trim)
        Else
            _SystemConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbSistem.Trim, _Server.Trim)
        End If

        ' A blank Password-database server takes the main server's values, and keeps taking them
        ' on every later change of the main login until the Password login is set on its own.
        If String.IsNullOrWhiteSpace(_ServerPassword) OrElse _PasswordFollowsMain Then
            _PasswordFollowsMain = True
            ' Whitespace-only main values are copied as empty, others trimmed: Server " SRV1 "
            ' becomes "SRV1", and an empty main user leaves the Password database on integrated
            ' security too.
            _ServerPassword = If(String.IsNullOrWhiteSpace(_Server), String.Empty, _Server.Trim)
            _UsernamePassword = If(String.IsNullOrWhiteSpace(_Username), String.Empty, _Username.Trim)
            _PasswordPassword = If(String.IsNullOrWhiteSpace(_Password), String.Empty, _Password.Trim)
        End If

        ' Checked after the fallback, so a copied main user gives the uid/pwd form here as well.
        If Not String.IsNullOrEmpty(_UsernamePassword) Then
            _PassConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _ServerPassword.Trim, _UsernamePassword.Trim, _PasswordPassword.Trim, _DbPass.Trim)
        Else
            _PassConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbPass.Trim, _ServerPassword.Trim)
        End If

        ' The Estuder database follows the main server in the same way as the Password database
        ' above.
        If String.IsNullOrWhiteSpace(_ServerEstuder) OrElse _EstuderFollowsMain Then
            _EstuderFollowsMain = True
            _ServerEstuder = If(String.IsNullOrWhiteSpace(_Server), String.Empty, _Server.Trim)
            _UsernameEstuder = If(String.IsNullOrWhiteSpace(_Username), String.Empty, _Username.Trim)
            _PasswordEstuder = If(String.IsNullOrWhiteSpace(_Password), String.Empty, _Password.Trim)
        End If

        If Not String.IsNullOrEmpty(_UsernameEstuder) Then
            _EstuderConnectionString = String.Format("Server=" + "{0}" + ";uid=" + "{1}" + ";pwd=" + "{2}" + ";database=" + "{3}" + ";Connect Timeout=500", _ServerEstuder.Trim, _UsernameEstuder.Trim, _PasswordEstuder.Trim, _DbEstuder.Trim)
        Else
            _EstuderConnectionString = String.Format("Server=" + "{1}" + ";Integrated Security=SSPI;AttachDBFilename=" + """""" + ";database=" + "{0}" + ";Connect Timeout=500", _DbEstuder.Trim, _ServerEstuder.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Loads the file with XmlDocument.Load and so expects plain XML, and a new file is saved
    ''' without the outer encryption that Read and Save apply.
    ''' </summary>
    Private Sub InitializeDb()
        If File.Exists(_ConfigFileName) Then
            'Save file XMLDocument if exists before.
            _XMLDocument.Load(_ConfigFileName)
            LoadDbObjectFromXMLTree()
        Else
            'First time, generate XML document tree
            LoadXMLSchema()
            _XMLDocument.Save(_ConfigFileName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the tree in plain XML, the counterpart of InitializeDb rather than of Read.
    ''' </summary>
    Private Sub SaveDb()
        SaveXMLTree()
        _XMLDocument.Save(_ConfigFileName)
    End Sub

    ''' <summary>
    ''' Loads the file into the tree and the fields, or creates the file when it is missing; call it
    ''' before Save.
    ''' </summary>
    Public Sub Read()

        If File.Exists(_ConfigFileName) Then
            'Save file XMLDocument if exists before.
            Dim FileXml As String = File.ReadAllText(_ConfigFileName)
            ' Text that IsBase64String accepts is decrypted as a whole; any other text is taken as
            ' plain XML.
            If IsBase64String(FileXml) Then
                FileXml = CLS_Encryption.AES256_Decrypt(FileXml)
            Else
                ' A plain file is rewritten encrypted at once, while FileXml stays plain for the
                ' parsing below, so the next Read takes the decrypt branch.
                Dim encVal As String = CLS_Encryption.AES256_Encrypt(FileXml)
                File.WriteAllText(_ConfigFileName, encVal)
            End If
            ' Replaces the whole tree; malformed text makes LoadXml throw an XmlException, and the
            ' fields are left untouched.
            _XMLDocument.LoadXml(FileXml)
            LoadDbObjectFromXMLTree()
        Else
            'First time, generate XML document tree
            LoadXMLSchema()
            ' The new file holds the current field values, which right after construction are
            ' empty apart from the license defaults; the fields and connection strings are not
            ' reloaded.
            Dim FileXml As String = _XMLDocument.InnerXml
            FileXml = CLS_Encryption.AES256_Encrypt(FileXml)
            File.WriteAllText(_ConfigFileName, FileXml)
        End If
    End Sub

    ''' <summary>
    ''' Relies on the tree from Read or LoadXMLSchema, because SaveXMLTree only updates nodes that
    ''' exist; a node missing from a loaded file is not added.
    ''' </summary>
    Public Sub Save()
        'Save File with XMLDocument
        SaveXMLTree()
        Dim XmlValue As String = _XMLDocument.InnerXml
        XmlValue = CLS_Encryption.AES256_Encrypt(XmlValue)
        File.WriteAllText(_ConfigFileName, XmlValue)
    End Sub

    ''' <summary>
    ''' Builds a fresh tree from the fields and replaces _XMLDocument without writing the file.
    ''' Element names repeat between the two groups, so every lookup includes the parent path.
    ''' </summary>
    Public Sub LoadXMLSchema()
        Dim XMLstring As New System.Text.StringBuilder("")
        'Start of the services
        XMLstring.Append("<configSystemSettings>")

        'Start of the Servery
        XMLstring.Append("<xmlConfig>")
        'Start of the Server System_Parameter
        XMLstring.Append("<xmlSystem_Parameter>")
        'Start of the Server Company
        XMLstring.Append("<!--Server Company-->")
        XMLstring.Append("<!--System Parameters-->")
        ' Each value sits only in a value attribute, which the [@value] filter in LoadXMLTreeValue
        ' and setXMLTreeValue requires.
        XMLstring.AppendFormat("<xmlSystemServer value=" + """" + encrypt(_Server) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlSystemServerUser value=" + """" + encrypt(_Username) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlSystemServerPPassword value=" + """" + encrypt(_Password) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlPasswordServer value=" + """" + encrypt(_ServerPassword) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlPasswordServerUser value=" + """" + encrypt(_UsernamePassword) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlPasswordServerPwd value=" + """" + encrypt(_PasswordPassword) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlEstuderServer value=" + """" + encrypt(_ServerEstuder) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlEstuderServerUser value=" + """" + encrypt(_UsernameEstuder) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlEstuderServerPwd value=" + """" + encrypt(_PasswordEstuder) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlSystemsDb value=" + """" + encrypt(_DbSistem) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlPasswordDb value=" + """" + encrypt(_DbPass) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlEstuderDb value=" + """" + encrypt(_DbEstuder) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlLicenseCode value=" + """" + encrypt(_LicenseCode) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlProjectCode value=" + """" + encrypt(_ProjectCode) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlProjectName value=" + """" + encrypt(_ProjectName) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlLicenseObjectId value=" + """" + encrypt(_LicenseObjectId) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlLicenseSerial value=" + """" + encrypt(_LicenseSerial) + """" + "/>{0}", vbCrLf)

        'End of the Server System_Parameter
        XMLstring.Append("</xmlSystem_Parameter></xmlConfig>")
        'Start of the mConfig
        XMLstring.Append("<xmlmConfig>")
        'Start of the cfgMain
        XMLstring.AppendFormat("<xmlSystemServer value=" + """" + encrypt(_LicenseServer) + """" + "/>{0}", vbCrLf)
        ' Same element names as the system group, holding the license login under
        ' configSystemSettings/xmlmConfig.
        XMLstring.AppendFormat("<xmlSystemServerUser value=" + """" + encrypt(_LicenseUsername) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlSystemServerPPassword value=" + """" + encrypt(_LicensePassword) + """" + "/>{0}", vbCrLf)
        XMLstring.AppendFormat("<xmlDatabaseLicense value=" + """" + encrypt(_DbLicense) + """" + "/>{0}", vbCrLf)
        'End of the mConfig
        XMLstring.Append("</xmlmConfig>")

        'End of the the services
        XMLstring.Append("</configSystemSettings>")
        ' LoadXml replaces any tree loaded earlier, so values read but not yet copied to the
        ' fields are discarded.
        _XMLDocument.LoadXml(XMLstring.ToString())
    End Sub

    Private Function LoadXMLTreeValue(ByVal parentNode As String, ByVal NodeName As String, ByVal defaultValue As String) As String
        Dim NodeValue As String

        Dim xmlNode As XmlNode = _XMLDocument.SelectSingleNode(parentNode + "/" + NodeName + "[@value]")
        If Not xmlNode Is Nothing Then

            ' This is still the per-value encrypted text; callers pass it through decrypt.
            NodeValue = xmlNode.Attributes("value").InnerText
        Else

            NodeValue = defaultValue
        End If
        Return NodeValue
    End Function
    ''' <summary>
    ''' Does nothing when the node or its value attribute is missing, so writes to absent nodes are
    ''' dropped silently.
    ''' </summary>
    Private Sub setXMLTreeValue(ByVal parentNode As String, ByVal NodeName As String, ByVal value As String)
        Dim xmlNode As XmlNode = _XMLDocument.SelectSingleNode(parentNode + "/" + NodeName + "[@value]")
        If Not xmlNode Is Nothing Then
            xmlNode.Attributes("value").InnerText = value

        End If
    End Sub

    ''' <summary>
    ''' CType throws InvalidCastException if the helper returns an object that is not a
    ''' CLS_Config99.
    ''' </summary>
    Public Function Copy() As CLS_Config99
        Return CType(CLS_Reflection.CopyPropertyValues(Me), CLS_Config99)
    End Function

    ''' <summary>
    ''' Writes each field, encrypted, to the same paths that LoadDbObjectFromXMLTree reads; a new
    ''' setting must be added here, there and in LoadXMLSchema.
    ''' </summary>
    Private Sub SaveXMLTree()

        '-------------xmlSystem_Parameter-----------------------------
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServer", encrypt(_Server))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServerUser", encrypt(_Username))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServerPPassword", encrypt(_Password))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServer", encrypt(_ServerPassword))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServerUser", encrypt(_UsernamePassword))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServerPwd", encrypt(_PasswordPassword))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServer", encrypt(_ServerEstuder))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServerUser", encrypt(_UsernameEstuder))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServerPwd", encrypt(_PasswordEstuder))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemsDb", encrypt(_DbSistem))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordDb", encrypt(_DbPass))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderDb", encrypt(_DbEstuder))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseCode", encrypt(_LicenseCode))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlProjectCode", encrypt(_ProjectCode))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlProjectName", encrypt(_ProjectName))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseObjectId", encrypt(_LicenseObjectId))
        setXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseSerial", encrypt(_LicenseSerial))


        '-------------xmlmConfig---------------------
        setXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServer", encrypt(_LicenseServer))
        ' License group, kept apart from the system group by the configSystemSettings/xmlmConfig
        ' parent.
        setXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServerUser", encrypt(_LicenseUsername))
        setXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServerPPassword", encrypt(_LicensePassword))
        setXMLTreeValue("configSystemSettings/xmlmConfig", "xmlDatabaseLicense", encrypt(_DbLicense))

    End Sub
    ''' <summary>
    ''' Fields are assigned directly, which bypasses the setters, so the connection strings are
    ''' rebuilt explicitly below; a node that is missing yields decrypt's result for the empty
    ''' default.
    ''' </summary>
    Private Sub LoadDbObjectFromXMLTree()

        '---------xmlSystem_Parameter----------
        Dim strValue As String = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServer", String.Empty)
        strValue = decrypt(strValue)
        _Server = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServerUser", String.Empty)
        strValue = decrypt(strValue)
        _Username = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemServerPPassword", String.Empty)
        strValue = decrypt(strValue)
        _Password = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServer", String.Empty)
        strValue = decrypt(strValue)
        _ServerPassword = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServerUser", String.Empty)
        strValue = decrypt(strValue)
        _UsernamePassword = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordServerPwd", String.Empty)
        strValue = decrypt(strValue)
        _PasswordPassword = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServer", String.Empty)
        strValue = decrypt(strValue)
        _ServerEstuder = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServerUser", String.Empty)
        strValue = decrypt(strValue)
        _UsernameEstuder = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderServerPwd", String.Empty)
        strValue = decrypt(strValue)
        _PasswordEstuder = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlSystemsDb", String.Empty)
        strValue = decrypt(strValue)
        _DbSistem = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlPasswordDb", String.Empty)
        strValue = decrypt(strValue)
        _DbPass = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlEstuderDb", String.Empty)
        strValue = decrypt(strValue)
        _DbEstuder = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseCode", String.Empty)
        strValue = decrypt(strValue)
        _LicenseCode = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlProjectCode", String.Empty)
        strValue = decrypt(strValue)
        _ProjectCode = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlProjectName", String.Empty)
        strValue = decrypt(strValue)
        _ProjectName = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseObjectId", String.Empty)
        strValue = decrypt(strValue)
        _LicenseObjectId = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlConfig/xmlSystem_Parameter", "xmlLicenseSerial", String.Empty)
        strValue = decrypt(strValue)
        _LicenseSerial = strValue

        ' Resetting the flags lets a saved non-blank Password or Estuder server count as set on
        ' its own, while a blank one follows the main login again in LoadObjectProperties.
        _PasswordFollowsMain = False
        _EstuderFollowsMain = False
        ' LoadObjectProperties does not read the license parts, so running it before the license
        ' group loads has no effect on them.
        LoadObjectProperties()

        '---------xmlmConfig----------
        strValue = LoadXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServer", String.Empty)
        strValue = decrypt(strValue)
        _LicenseServer = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServerUser", String.Empty)
        strValue = decrypt(strValue)
        _LicenseUsername = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlmConfig", "xmlSystemServerPPassword", String.Empty)
        strValue = decrypt(strValue)
        _LicensePassword = strValue
        strValue = LoadXMLTreeValue("configSystemSettings/xmlmConfig", "xmlDatabaseLicense", String.Empty)
        strValue = decrypt(strValue)
        _DbLicense = strValue

        ' Built once here, because the direct field writes above skip the license setters that
        ' normally rebuild it.
        _LicenseConnectionString = "Server=" + _LicenseServer.Trim + ";uid=" + _LicenseUsername.Trim + ";pwd=" + _LicensePassword.Trim + ";database=" + _DbLicense.Trim

    End Sub
    ''' <summary>
    ''' Per-value layer, separate from the AES256 layer that Read and Save apply to the whole file.
    ''' </summary>
    Private Function encrypt(ByVal value As String) As String
        Return CLS_Encryption.Encrypt(value)
    End Function

    ''' <summary>
    ''' Any exception gives an empty value, so a corrupt value loads as blank instead of stopping
    ''' Read; a blank Password or Estuder server then follows the main login.
    ''' </summary>
    Private Function decrypt(ByVal value As String) As String
        Try
            Return CLS_Encryption.Decrypt(value)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Checks the system, Password and Estuder strings in that order and stops at the first
    ''' failure. It returns True or throws, never False, and does not check the license string.
    ''' </summary>
    Public Function VerifyConnectionToDatabases() As Boolean
        Try
            If Not SqlHelper.VerifyDatabaseConnection(SystemConnectionString) Then
                ' Caught by this method's own Catch and rethrown, so the caller sees "No se puede
                ' conectar con el servidor : <<No se puede conectar con la Base de Datos del
                ' Sistema>>.".
                Throw New Exception("No se puede conectar con la Base de Datos del Sistema")
            ElseIf Not SqlHelper.VerifyDatabaseConnection(PassConnectionString) Then
                Throw New Exception("No se puede conectar con la Base de Datos de los Passwords")
            ElseIf Not SqlHelper.VerifyDatabaseConnection(EstuderConnectionString) Then
                Throw New Exception("No se puede conectar con la Base de Datos del Estuder")
            Else
                Return True
            End If
        Catch ex As Exception
            Dim msg As String
            msg = String.Format("No se puede conectar con el servidor : <<{0}>>.", ex.Message)
            ' The text is written to the console before the rethrow; the new exception carries
            ' only that text, not the caught exception as its InnerException.
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
