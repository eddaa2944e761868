Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.BusinessLayer


Namespace Classes

''' <summary>
''' Holds one license together with its client, project, payment and library fields. Instance
''' methods load it from the license server by serial or id (GetInfo), or read and write a single
''' local license row through ConnectionString with every value passed through EncryptValue
''' (ReadLicInfo, SaveLicInfo). Shared methods validate, suspend, insert and replicate licenses on
''' the server and copy server rows into each linked project database. Every shared method that
''' takes CONFIG picks the license server connection string the same way before it runs.
''' </summary>
Public Class CLS_LIC_LOCAL

    ''' <summary>
    ''' One connection object shared by every instance and every shared method. OpenDBConnection
    ''' rewrites its ConnectionString, then opens and closes it, so whichever call ran last decides
    ''' which server the next SqlDataAdapter.Fill reaches. Fill opens and closes a closed connection
    ''' by itself, which is why the code never keeps SQLconn open.
    ''' </summary>
    Private Shared SQLconn As New SqlConnection
    ''' <summary>
    ''' Decrypted once, when the class is first used. It is the fallback server connection string
    ''' chosen whenever any one of the four license settings in CONFIG is blank.
    ''' </summary>
    Private Shared licenseServerConnstring As String = CLS_Encryption.AES256_Decrypt(p.a(-863830755))


#Region "Properties"

    Property IdLicencia As String
    Property IdCliente As String
    Property TipoCliente As String
    Property IdProyecto As String
    Property NombreProyecto As String
    Property FechaCaducidad As Date
    Property CreationDate As Date
    Property MaxProyectos As String
    ''' <summary>
    ''' Every constructor first runs this initializer, but the parameterless constructor then
    ''' overwrites MaxUsuarios.
    ''' </summary>
    Property MaxUsuarios As String = p.a(-863845103)
    Property EstatusLicencia As String
    Property FechaUltimaVerificacion As Date
    Property TipoLicencia As String
    Property ObjectId As String
    Property ConnectionString As String
    Property ConnectionStringLicServer As String
    Property LicenciaNueva As String
    Property CodigoSeguridad As String
    Property Email As String
    Property PreguntaSecreta As String
    Property RespuestaSecreta As String
    ''' <summary>
    ''' Stays 0 unless the last query in GetInfo returns a row.
    ''' </summary>
    Property NumProyectos As Integer = 0
    Property isLibrary As String
    Property comment As String
    Property LibraryName As String

    ''' <summary>
    ''' Backing store for SponsorCode. The text property is stored as an Integer here, so only
    ''' numeric text survives.
    ''' </summary>
    Private _sponsorCode As Integer = 0
    ''' <summary>
    ''' The setter goes through CInt, so "007" is read back as "7", and text such as "ABC" throws
    ''' InvalidCastException. GetInfo relies on that exception reaching its Catch block.
    ''' </summary>
    Property SponsorCode As String
        Get
            Return CStr(_sponsorCode)
        End Get
        Set(value As String)
            _sponsorCode = CInt(value)
        End Set
    End Property

    Property ClientCode As String
    Property ClientName As String
    Property ClientAddress As String
    Property ClientPhone As String
    Property ClientEmail As String
    Property ClientComment As String
    Property ClientId As String
    Property SerieLicencia As String
    Property PaymentAmount As Double = 0
    Property PaymentDate As Date
    Property PaymentComment As String
    Property MasterLicense As String

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Gives every string field a defined value so later Trim and concatenation calls do not meet
    ''' Nothing. ClientCode, ClientName and ClientEmail are not set here, so isValidForInsert needs
    ''' them assigned before it calls Trim on them.
    ''' </summary>
    Sub New()
        IdLicencia = String.Empty
        IdCliente = String.Empty
        TipoCliente = String.Empty
        IdProyecto = String.Empty
        NombreProyecto = String.Empty
        Me.FechaCaducidad = Now
        Me.MaxProyectos = p.a(-863830936)
        Me.MaxUsuarios = p.a(-863830936)
        Me.EstatusLicencia = p.a(-863830936)
        Me.FechaUltimaVerificacion = Now
        Me.TipoLicencia = p.a(-863830936)
        Me.ObjectId = String.Empty
        Me.ConnectionString = String.Empty
        Me.ConnectionStringLicServer = String.Empty
        Me.LicenciaNueva = String.Empty
        Me.CodigoSeguridad = String.Empty
        Me.Email = String.Empty
        Me.PreguntaSecreta = String.Empty
        Me.RespuestaSecreta = String.Empty
        NumProyectos = 0
        isLibrary = String.Empty
        comment = p.a(-863837948)
        LibraryName = String.Empty
        ' The Integer 0 is converted to "0" for the String setter, which converts it back to 0.
        SponsorCode = 0
        CreationDate = Now
        MasterLicense = p.a(-863830936)
    End Sub

    ''' <summary>
    ''' Loads the license with the given serial, and also the project when IdProject is above 0. On
    ''' failure IdLicencia becomes "-1", which callers check.
    ''' </summary>
    Sub New(ConnectionStringLicServer As String, SerialLicense As String, IdProject As String)
        GetInfo(ConnectionStringLicServer, SerialLicense, IdProject)

    End Sub

    ''' <summary>
    ''' Resolves the serial from the numeric license id, then reuses GetInfo with project 0. Because
    ''' CDbl("0") is not greater than 0, the project lookup is skipped.
    ''' </summary>
    Sub New(ConnectionStringLicServer As String, LicenseId As Integer)

        'selecciona el serial de la licencia que se pasó por parámetro y carga la línea
        Dim _CMD As SqlCommand
        Dim dt As New DataTable

        Try

            ' The id is spliced into the command text, so the query matches on the number's text
            ' form.
            Dim strSQL As String = p.a(-863845096) & LicenseId & p.a(-863844272)
            ' The returned Boolean is ignored. If the server cannot be reached, Fill below throws,
            ' and the Catch block marks the license "-1".
            OpenDBConnection(ConnectionStringLicServer)
            _CMD = New SqlCommand
            _CMD.Connection = SQLconn
            _CMD.CommandTimeout = 999
            _CMD.CommandText = strSQL
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)
            If dt.Rows.Count > 0 Then
                ' This column holds the serial that the other constructor receives directly.
                GetInfo(ConnectionStringLicServer, dt.Rows(0)(p.a(-863844662)), 0)
            Else
                ' IdLicencia is a String, so the -1 is stored as the text "-1". That is the
                ' not-found marker used across this class.
                IdLicencia = -1
            End If
        Catch ex As Exception
            IdLicencia = -1
            MessageBox.Show(p.a(-863844647) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Read functions"

    ''' <summary>
    ''' obtiene toda la información del almacenamiento especificado, 
    ''' incluyendo información de cliente y proyecto si se pasa como parámetro 
    ''' el IdProyecto del proyecto a buscar
    ''' en la misma base de datos se almacena la info de la librería y la informacion de inicio
    ''' </summary>
    ''' <param name="SerialLicense">el serial de la licencia a buscar</param>
    ''' <param name="IdProject">el IdProyecto del proyecto a buscar</param>
    Private Sub GetInfo(ConnectionStringLicServer As String, SerialLicense As String, IdProject As String)

        Dim _CMD As SqlCommand
        Dim dtLic As New DataTable
        Dim dtClient As New DataTable
        Dim dtProj As New DataTable
        Dim dt_ As New DataTable

        ' Runs up to four queries in order over the shared connection: the license row by serial,
        ' the client row by the license's IdCliente, the project row only when IdProject is above
        ' 0, and a row by IdLicencia that supplies NumProyectos. Each later query depends on a
        ' value loaded by an earlier one, so this order must be kept.
        Try
            Dim strSQL As String = p.a(-863844615) & SerialLicense & p.a(-863844697)

            'obtiene los datos de la licencia
            OpenDBConnection(ConnectionStringLicServer)
            _CMD = New SqlCommand
            _CMD.Connection = SQLconn
            _CMD.CommandTimeout = 999
            _CMD.CommandText = strSQL
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dtLic)

            ' No license row means none of the follow-up queries run. The object keeps its
            ' initializer values, with IdLicencia set to "-1".
            If dtLic.Rows.Count <= 0 Then
                Me.IdLicencia = -1
                Return
            Else
                ' Columns assigned directly rely on late-bound conversion, so a DBNull in one of
                ' them, such as the expiration date, throws and sends control to the Catch block.
                ' Columns read through ToString.Trim turn DBNull into an empty string instead.
                Me.IdLicencia = dtLic.Rows(0)(p.a(-863842660))
                Me.IdCliente = dtLic.Rows(0)(p.a(-863844689))
                Me.FechaCaducidad = dtLic.Rows(0)(p.a(-863844674))
                Me.MaxProyectos = dtLic.Rows(0)(p.a(-863844782))
                Me.MaxUsuarios = dtLic.Rows(0)(p.a(-863844762))
                Me.EstatusLicencia = dtLic.Rows(0)(p.a(-863844741))
                Me.FechaUltimaVerificacion = dtLic.Rows(0)(p.a(-863844855))
                Me.TipoLicencia = dtLic.Rows(0)(p.a(-863844834))
                Me.ObjectId = dtLic.Rows(0)(p.a(-863844821))
                Me.LicenciaNueva = dtLic.Rows(0)(p.a(-863844810)).ToString.Trim
                Me.CodigoSeguridad = dtLic.Rows(0)(p.a(-863844412)).ToString.Trim
                Me.Email = dtLic.Rows(0)(p.a(-863844398)).ToString.Trim
                Me.PreguntaSecreta = dtLic.Rows(0)(p.a(-863844386)).ToString.Trim
                Me.RespuestaSecreta = dtLic.Rows(0)(p.a(-863844369)).ToString.Trim
                Me.isLibrary = dtLic.Rows(0)(p.a(-863844356)).ToString.Trim
                Me.CreationDate = dtLic.Rows(0)(p.a(-863844464))
                Me.MasterLicense = dtLic.Rows(0)(p.a(-863844447))

                'obtiene los datos del cliente
                strSQL = p.a(-863844433) & IdCliente
                _CMD = New SqlCommand
                _CMD.Connection = SQLconn
                _CMD.CommandTimeout = 999
                _CMD.CommandText = strSQL
                Dim _DR1 As New SqlDataAdapter(_CMD)
                _DR1.Fill(dtClient)
                If dtClient.Rows.Count > 0 Then
                    Me.TipoCliente = dtClient.Rows(0)(p.a(-863844485))
                    Me.ClientName = dtClient.Rows(0)(p.a(-863844596))
                    ' A blank sponsor column becomes 0. A non-numeric one makes the SponsorCode
                    ' setter throw.
                    If dtClient.Rows(0)(p.a(-863844581)).ToString.Trim.Length > 0 Then
                        Me.SponsorCode = dtClient.Rows(0)(p.a(-863844581)).ToString.Trim
                    Else
                        Me.SponsorCode = 0
                    End If

                Else
                    Me.TipoCliente = p.a(-863844565)
                End If
                ' Reset before the project lookup, so IdProyecto holds this value unless a
                ' matching project row is found.
                Me.IdProyecto = p.a(-863844565)

                ' CDbl accepts numeric text. "0" skips the lookup and "12" runs it. An empty or
                ' non-numeric IdProject throws here, which marks the license "-1" even though its
                ' fields were already filled.
                If CDbl(IdProject) > 0 Then
                    strSQL = p.a(-863844558) & IdProject
                    _CMD = New SqlCommand
                    _CMD.Connection = SQLconn
                    _CMD.CommandTimeout = 999
                    _CMD.CommandText = strSQL
                    Dim _DR2 As New SqlDataAdapter(_CMD)
                    _DR2.Fill(dtProj)
                    If dtProj.Rows.Count > 0 Then
                        Me.IdProyecto = IdProject
                        Me.NombreProyecto = dtProj.Rows(0)(p.a(-863846157))
                    Else
                        Me.IdProyecto = p.a(-863844565)
                    End If
                End If

                ' Keyed by the IdLicencia just read from the license row, not by the serial passed
                ' in.
                strSQL = p.a(-863846268) & Me.IdLicencia

                _CMD = New SqlCommand
                _CMD.Connection = SQLconn
                _CMD.CommandTimeout = 999
                _CMD.CommandText = strSQL
                Dim _DR3 As New SqlDataAdapter(_CMD)
                _DR3.Fill(dt_)
                If dt_.Rows.Count > 0 Then
                    NumProyectos = dt_.Rows(0)(p.a(-863846324))
                End If

            End If

        Catch ex As Exception
            ' Fields assigned before the failure keep their loaded values. Only IdLicencia signals
            ' the error.
            Me.IdLicencia = -1
            MessageBox.Show(p.a(-863846309) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the local license row. Each value is encrypted, and each date is formatted by
    ''' EncryptDate and then encrypted, so ReadLicInfo can reverse both steps. The value order here
    ''' must match the column order in the text that opens the statement. SaveLicInfo calls this
    ''' only when the local table has no rows.
    ''' </summary>
    Private Function CreateLicTable_LEGACY() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(p.a(-863846396) &
                     EncryptValue(IdLicencia) & p.a(-863842081) &
                      EncryptValue(Me.IdCliente) & p.a(-863842081) &
                       EncryptValue(Me.TipoCliente) & p.a(-863842081) &
                       EncryptValue(Me.IdProyecto) & p.a(-863842081) &
                       EncryptValue(Me.NombreProyecto) & p.a(-863842081) &
                       EncryptValue(EncryptDate(Me.FechaCaducidad)) & p.a(-863842081) &
                     EncryptValue(Me.MaxProyectos) & p.a(-863842081) &
                     EncryptValue(Me.MaxUsuarios) & p.a(-863842081) &
                     EncryptValue(Me.EstatusLicencia) & p.a(-863842081) &
                     EncryptValue(EncryptDate(Me.FechaUltimaVerificacion)) & p.a(-863842081) &
                     EncryptValue(Me.TipoLicencia) & p.a(-863842081) &
                     EncryptValue(Me.ObjectId) & p.a(-863842081) &
                     EncryptValue(Me.isLibrary) & p.a(-863845993),
                     Me.ConnectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863845983) & ex.Message)
            Return False
        End Try
    End Function

    Private Function UpdateLicTable() As Boolean
        Try
            EncryptDate(FechaCaducidad)
            EncryptDate(FechaUltimaVerificacion)
            ' Rewrites the same thirteen fields as the insert, each encrypted the same way,
            ' against the database in ConnectionString. ReadLicInfo later decrypts them.
            SqlHelper.ExecuteNonQuery(
                                      p.a(-863845961) & EncryptValue(IdLicencia) & p.a(-863846054) &
                                      EncryptValue(IdCliente) & p.a(-863846033) &
                                      EncryptValue(TipoCliente) & p.a(-863846144) &
                                      EncryptValue(IdProyecto) & p.a(-863846123) &
                                      EncryptValue(NombreProyecto) & p.a(-863846106) &
                                      EncryptValue(EncryptDate(FechaCaducidad)) & p.a(-863846085) &
                                      EncryptValue(MaxProyectos) & p.a(-863845684) &
                                      EncryptValue(MaxUsuarios) & p.a(-863845663) &
                                      EncryptValue(EstatusLicencia) & p.a(-863845646) &
                                      EncryptValue(EncryptDate(FechaUltimaVerificacion)) & p.a(-863845753) &
                                      EncryptValue(TipoLicencia) & p.a(-863845736) &
                                      EncryptValue(ObjectId) & p.a(-863845715) &
                                      EncryptValue(isLibrary) & p.a(-863845698),
                                      ConnectionString)
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863845816) & ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

#End Region

#Region "Save data"

    ''' <summary>
    ''' Chooses between update and insert by whether the local license table returns any row at all,
    ''' not by which license that row holds. A table that already has a row therefore gets updated
    ''' rather than given a second one. Returns whatever the chosen method returns, or False after
    ''' showing the error.
    ''' </summary>
    Public Function SaveLicInfo() As Boolean
        Dim _SQL As New CLS_DATA
        Dim _DS As New DataSet(p.a(-863845794))

        Try
            _SQL.SetConnection_(ConnectionString)
            _SQL.SetDataAdapter_(p.a(-863845783))
            _SQL.DataAdapter.Fill(_DS, p.a(-863845881))
            If _DS.Tables(p.a(-863845881)).Rows.Count > 0 Then
                Return UpdateLicTable()
            Else
                Return CreateLicTable_LEGACY()
            End If

        Catch ex As Exception
            MessageBox.Show(p.a(-863845868) & ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors are swallowed and reported only as False. Both replication loops ignore this result
    ''' and call SaveLicInfo either way.
    ''' </summary>
    Public Function CreateLicTable() As Boolean
        Try
            SqlHelper.ExecuteNonQuery(p.a(-863845828), ConnectionString)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "License validation"

    ''' <summary>
    ''' Finds the local row by encrypting ObjectId and matching the stored encrypted value. This
    ''' relies on EncryptValue producing the same text for the same input as it did when the row was
    ''' written. Returns True and fills the fields when a row is found. Otherwise sets IdLicencia to
    ''' "-1" and returns False.
    ''' </summary>
    Public Function ReadLicInfo(ObjectId As String) As Boolean
        Dim _SQL As New CLS_DATA
        Dim _DS As New DataSet(p.a(-863845794))

        Dim _id, dt As String

        Try
            _id = EncryptValue(ObjectId)

            _SQL.SetConnection_(ConnectionString)
            _SQL.SetDataAdapter_(p.a(-863847408) & _id & p.a(-863844697))
            _SQL.DataAdapter.Fill(_DS, p.a(-863845881))
            If _DS.Tables(p.a(-863845881)).Rows.Count > 0 Then

                Me.IdLicencia = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847362)))
                Me.IdCliente = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846964)))
                Me.TipoCliente = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846950)))
                Me.IdProyecto = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846936)))
                Me.NombreProyecto = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846922)))
                ' Dates are stored as encrypted formatted text, so they are decrypted first and
                ' then parsed back with the same pattern EncryptDate used. Text that does not fit
                ' the pattern throws FormatException, which reaches the Catch block.
                dt = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847036)))
                Me.FechaCaducidad = DecryptDate(dt)
                Me.MaxProyectos = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847022)))
                Me.MaxUsuarios = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847008)))
                Me.EstatusLicencia = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846994)))
                dt = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863846980)))
                Me.FechaUltimaVerificacion = DecryptDate(dt)
                Me.TipoLicencia = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847094)))
                Me.ObjectId = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847080)))
                ' ToString lets a DBNull reach DecryptValue as an empty string.
                Me.isLibrary = DecryptValue(_DS.Tables(p.a(-863845881)).Rows(0)(p.a(-863847066)).ToString)

                Return True
            Else
                IdLicencia = -1
                Return False
            End If

        Catch ex As Exception
            IdLicencia = -1
            MessageBox.Show(p.a(-863847052) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 while the expiration date is still ahead. After expiry, it grades by whole months
    ''' between now and the last verification: under 3 gives 1, under 6 gives 2, otherwise 3.
    ''' DateDiff counts calendar-month boundaries, so a check made on the 1st of a month after a
    ''' verification on the 31st of the previous month counts as 1. Math.Abs treats a verification
    ''' date in the future the same as one in the past.
    ''' </summary>
    Public Function ValidateLicInfo() As Integer
        Dim now_ As Date = Now

        If Me.FechaCaducidad > now_ Then
            Return 0
        Else
            If Math.Abs(DateDiff(DateInterval.Month, now_, Me.FechaUltimaVerificacion)) < 3 Then
                Return 1
            ElseIf Math.Abs(DateDiff(DateInterval.Month, now_, Me.FechaUltimaVerificacion)) < 6 Then
                Return 2
            Else
                Return 3
            End If
        End If
    End Function

#End Region

#Region "Encryption functions"

    Private Function EncryptValue(str As String) As String
        Dim _st As String = str
        Return BusinessLayer.CLS_Encryption.Encrypt(_st)
    End Function

    Private Function DecryptValue(str As String) As String
        Dim _st As String = str
        Return BusinessLayer.CLS_Encryption.Decrypt(_st)
    End Function

    ''' <summary>
    ''' Only formats the date with a fixed pattern. The encryption happens when callers pass the
    ''' result through EncryptValue.
    ''' </summary>
    Private Function EncryptDate(d As Date) As String
        Dim _st As Date = d
        Return Format(_st, p.a(-863847140))
    End Function

    Private Function DecryptDate(str As String) As Date
        Dim _st As String = str
        ' Uses the same pattern as EncryptDate, so a value written by EncryptDate parses back to
        ' the same date, limited to what the pattern keeps. CurrentCulture decides how
        ' culture-dependent parts of the pattern are read.
        Return Date.ParseExact(_st, p.a(-863847140), System.Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Formats with a pattern separate from EncryptDate's. InsertLic uses it for the expiration
    ''' date sent to the license server. No time zone conversion happens here.
    ''' </summary>
    Private Shared Function FechaUTC(d As Date) As String
        Dim dat As Date = d
        Return Format(dat, p.a(-863841912))
    End Function

#End Region

#Region "private methods"
    ''' <summary>
    ''' Points the shared SQLconn at DBConnString and proves it can be opened, leaving it closed for
    ''' later Fill calls. Any failure in setting, opening or closing returns False from the inner
    ''' handler without showing anything. Callers that need a message show their own.
    ''' </summary>
    Private Shared Function OpenDBConnection(DBConnString As String) As Boolean

        Try
            Try
                SQLconn.ConnectionString = DBConnString
                SQLconn.Open()
                SQLconn.Close()
            Catch ex As Exception
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(p.a(-863847117), p.a(-863846702), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return True

    End Function
#End Region

#Region "Shared methods"

    ''' <summary>
    ''' Valida que la licencia esté vigente en el servidor de licencias
    ''' </summary>
    ''' <param name="CONFIG">objeto de configuración</param>
    ''' <param name="gSistema">Clave del sistema</param>
    ''' <param name="Serial">serial de la licencia</param>
    ''' <param name="SecurityCode">código de seguridad</param>
    Public Shared Function LicenciaValida(ByRef CONFIG As CLS_Config99, gSistema As String, Serial As String, SecurityCode As String, ByRef licenseCode As String, ByRef LicenseObjectId As String, ByRef isMasterLicense As Integer) As Integer

        Dim _sql As String
        Dim _table As New DataTable
        Dim _command As SqlCommand

        ' Cleared first, so paths that return -1 or 3 leave licenseCode empty.
        licenseCode = String.Empty

        Try

            ' Reloads the settings and copies the system connection strings into both CONFIG and
            ' [GLOBAL].CONFIG, so code using either object sees the same values and system key
            ' after validation.
            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            ' Or evaluates all four checks, and a single blank setting is enough to use the
            ' built-in server string instead of the configured one.
            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
                Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            CONFIG.CLAVE_SISTEMA = gSistema

            [GLOBAL].CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            [GLOBAL].CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            [GLOBAL].CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            [GLOBAL].CONFIG.CLAVE_SISTEMA = gSistema
            [GLOBAL].CONFIG.DbPass = CONFIG.DbPass

            If Not OpenDBConnection(CONFIG.CONN_STRING_LICENSE) Then
                Return -1
            Else

                _sql = p.a(-863846682) & Serial & p.a(-863844697)

                _command = New SqlCommand
                _command.Connection = SQLconn
                _command.CommandTimeout = 999
                _command.CommandText = _sql

                Dim _DR1 As New SqlDataAdapter(_command)
                _DR1.Fill(_table)
                If _table.Rows.Count > 0 Then

                    licenseCode = _table.Rows(0)(p.a(-863842660))
                    LicenseObjectId = _table.Rows(0)(p.a(-863844821))
                    ' The column is converted to Integer, so a DBNull or non-numeric value throws
                    ' and the method returns -1.
                    isMasterLicense = _table.Rows(0)(p.a(-863844447))

                    If _table.Rows(0)(p.a(-863844741)) = p.a(-863830936) Then
                        If _table.Rows(0)(p.a(-863844810)).ToString.Trim <> p.a(-863830936) Then
                            Return 1
                        ElseIf _table.Rows(0)(p.a(-863844412)).ToString.Trim <> SecurityCode.Trim Then
                            Return 4
                        End If

                        Dim DatDateAux As Date

                        ' When the license type equals that same default value, the license lasts
                        ' 90 days from its creation date instead of using the stored expiration. A
                        ' license created 91 days ago therefore returns 2.
                        If _table.Rows(0)(p.a(-863844834)).ToString.Trim = p.a(-863830936) Then
                            Dim DatCreateDate As Date
                            DatCreateDate = _table.Rows(0)(p.a(-863844464))
                            DatDateAux = DateAdd(DateInterval.Day, 90, DatCreateDate)
                        Else
                            DatDateAux = _table.Rows(0)(p.a(-863844674))
                        End If


                        If DatDateAux < Now Then
                            Return 2
                        Else
                            Return 0 'la licencia es válida y está vigente
                        End If
                    Else
                        Return 5 'licencia inválida
                    End If
                Else
                    Return 3 'no se encontró la licencia
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(p.a(-863846762) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Valida que la licencia esté vigente en el servidor de licencias
    ''' </summary>
    ''' <param name="CONFIG">objeto de configuración</param>
    ''' <param name="gSistema">Clave del sistema</param>
    ''' <param name="SerialId"> Id de la licencia</param>
    ''' <param name="licenseCode">código de la licencia a validar al final </param>
    Public Shared Function LicenciaValida(ByRef CONFIG As CLS_Config99, gSistema As String, SerialId As Integer, ByRef licenseCode As String, ByRef LicenseObjectId As String, ByRef isMasterLicense As Integer) As Integer

        Dim _table As New DataTable
        Dim _command As SqlCommand

        Try
            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
                Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If


            CONFIG.CLAVE_SISTEMA = gSistema

            [GLOBAL].CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            [GLOBAL].CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            [GLOBAL].CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            [GLOBAL].CONFIG.CLAVE_SISTEMA = gSistema
            [GLOBAL].CONFIG.DbPass = CONFIG.DbPass

            If Not OpenDBConnection(CONFIG.CONN_STRING_LICENSE) Then
                ' Only this unreachable-server path sets licenseCode before returning -1. The
                ' id-not-found path at the end leaves it unchanged.
                licenseCode = p.a(-863844565)
                Return -1
            Else
                ' Repeats the reachability test that OpenDBConnection just passed, but this one
                ' shows a warning before returning -1.
                Try

                    SQLconn.ConnectionString = CONFIG.CONN_STRING_LICENSE
                    SQLconn.Open()
                    SQLconn.Close()

                Catch ex As Exception
                    MessageBox.Show(p.a(-863846845), p.a(-863846852), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return -1
                End Try


                Dim _SerialLicense As String
                Dim _SecurityCode As String

                Dim _sql As String = p.a(-863846453) & SerialId

                _command = New SqlCommand
                _command.Connection = SQLconn
                _command.CommandTimeout = 999
                _command.CommandText = _sql

                Dim _DR1 As New SqlDataAdapter(_command)
                _DR1.Fill(_table)
                If _table.Rows.Count > 0 Then

                    _SerialLicense = _table.Rows(0)(p.a(-863844662))
                    _SecurityCode = _table.Rows(0)(p.a(-863844412))

                    ' The security code comes from the server row itself. The serial overload
                    ' compares it against the row it finds by serial.
                    Return LicenciaValida(CONFIG, gSistema, _SerialLicense, _SecurityCode, licenseCode, LicenseObjectId, isMasterLicense)

                Else
                    Return -1
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(p.a(-863846762) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Applies the suspension to the license server, then pushes the server's current rows for that
    ''' license into every linked project database. Returns True whenever the update does not throw,
    ''' because ReplicateLicense handles its own errors.
    ''' </summary>
    Public Shared Function SuspendLicense(ByRef CONFIG As CLS_Config99, LicenseCode As String) As Boolean
        Try
            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
               Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            SqlHelper.ExecuteNonQuery(p.a(-863846412) & LicenseCode & p.a(-863844272), CONFIG.CONN_STRING_LICENSE)
            ReplicateLicense(LicenseCode, CONFIG.CONN_STRING_LICENSE)
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863846492) + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each server row tied to LicenseCode, builds a license object plus a connection string
    ''' from four row columns. It then tests that database with its own connection, creates the
    ''' local table, and saves the license there. A database that fails gets an information message
    ''' naming it, and the loop moves on. The function never assigns a return value, so callers
    ''' always get False.
    ''' </summary>
    Private Shared Function ReplicateLicense(LicenseCode As String, ConnectionStringLicServer As String) As Boolean
        'Replica los cambios hechos a una licencia a los servidores de licencia conectados, 
        'se usa cuando existe el mismo proyecto en varios servidores de base de datos
        'Use this method to replicate a license changes to all conected servers that hace thre same
        'IDprooject


        Dim LicenseObject As CLS_LIC_LOCAL
        Dim _CMD As SqlCommand
        Dim dt As New DataTable

        ' The result is ignored. If the server is unreachable, Fill throws and the outer Catch
        ' block shows the error.
        OpenDBConnection(ConnectionStringLicServer)

        Try

            Dim Init As Date = Now 'para medir el tiempo de ejecución
            Dim _strSQL As String = p.a(-863846468) & LicenseCode & p.a(-863844272)

            _CMD = New SqlCommand
            _CMD.Connection = SQLconn
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _strSQL


            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)
            Dim _totalLic As Integer = dt.Rows.Count

            ' The loop counts from 1, so each row is read at index _lic - 1. With no rows, the
            ' loop body never runs.
            For _lic As Integer = 1 To _totalLic
                LicenseObject = New CLS_LIC_LOCAL
                ' Taken from the argument rather than the row, unlike ReplicateLicenseChanges.
                LicenseObject.IdLicencia = LicenseCode
                LicenseObject.IdCliente = dt.Rows(_lic - 1)(p.a(-863847969))
                LicenseObject.TipoCliente = dt.Rows(_lic - 1)(p.a(-863847954))
                LicenseObject.IdProyecto = dt.Rows(_lic - 1)(p.a(-863848061))
                LicenseObject.NombreProyecto = dt.Rows(_lic - 1)(p.a(-863848054))
                LicenseObject.FechaCaducidad = dt.Rows(_lic - 1)(p.a(-863848031))
                LicenseObject.MaxProyectos = dt.Rows(_lic - 1)(p.a(-863848011))
                LicenseObject.MaxUsuarios = dt.Rows(_lic - 1)(p.a(-863848119))
                LicenseObject.EstatusLicencia = dt.Rows(_lic - 1)(p.a(-863848102))
                LicenseObject.FechaUltimaVerificacion = dt.Rows(_lic - 1)(p.a(-863848080))
                LicenseObject.TipoLicencia = dt.Rows(_lic - 1)(p.a(-863848183))
                LicenseObject.ObjectId = dt.Rows(_lic - 1)(p.a(-863848166))
                LicenseObject.isLibrary = dt.Rows(_lic - 1)(p.a(-863848151)).ToString.Trim

                ' Four row values are spliced between four fixed fragments. A row with an empty
                ' value still produces a string, and the test connection below rejects it if it
                ' cannot be opened.
                Dim ConnStr As String = p.a(-863830114) & dt.Rows(_lic - 1)(p.a(-863848131)) & p.a(-863830100) & dt.Rows(_lic - 1)(p.a(-863847736)) & p.a(-863830088) & dt.Rows(_lic - 1)(p.a(-863847724)) & p.a(-863830204) & dt.Rows(_lic - 1)(p.a(-863847711))

                Try
                    'verify if the database is accessible before write the license info
                    Dim oCn As New SqlClient.SqlConnection
                    oCn.ConnectionString = ConnStr
                    oCn.Open()
                    oCn.Close()

                    LicenseObject.ConnectionString = ConnStr
                    LicenseObject.CreateLicTable()
                    LicenseObject.SaveLicInfo()

                    LicenseObject = Nothing
                Catch ex As Exception
                    MessageBox.Show(p.a(-863847695) & dt.Rows(_lic - 1)(p.a(-863848131)).ToString, p.a(-863847780), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Next
            Dim Final As Date = Now 'para medir el tiempo de ejecución

        Catch ex As Exception
            MessageBox.Show(p.a(-863847761) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Same copy loop as ReplicateLicense, but rows are selected by project, and each row's own
    ''' license id is used. Every license row linked to ProjectId is therefore pushed to its
    ''' database. The result is always False, because no value is returned.
    ''' </summary>
    Public Shared Function ReplicateLicenseChanges(ProjectId As Integer, ConnectionStringLicServer As String) As Boolean
        'Replica los cambios hechos a una licencia a los servidores de licencia conectados, 
        'se usa cuando existe el mismo proyecto en varios servidores de base de datos
        'Use this method to replicate a license changes to all conected servers that hace thre same
        'IDprooject

        Dim LicenseObject As CLS_LIC_LOCAL
        Dim _CMD As SqlCommand
        Dim dt As New DataTable

        OpenDBConnection(ConnectionStringLicServer)

        Try

            Dim Init As Date = Now 'para medir el tiempo de ejecución
            Dim _strSQL As String = p.a(-863847837) & CStr(ProjectId) & p.a(-863844272)

            _CMD = New SqlCommand
            _CMD.Connection = SQLconn
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _strSQL


            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)
            Dim _totalLic As Integer = dt.Rows.Count

            For _lic As Integer = 1 To _totalLic
                LicenseObject = New CLS_LIC_LOCAL
                LicenseObject.IdLicencia = dt.Rows(_lic - 1)(p.a(-863849334))
                LicenseObject.IdCliente = dt.Rows(_lic - 1)(p.a(-863847969))
                LicenseObject.TipoCliente = dt.Rows(_lic - 1)(p.a(-863847954))
                LicenseObject.IdProyecto = dt.Rows(_lic - 1)(p.a(-863848061))
                LicenseObject.NombreProyecto = dt.Rows(_lic - 1)(p.a(-863848054))
                LicenseObject.FechaCaducidad = dt.Rows(_lic - 1)(p.a(-863848031))
                LicenseObject.MaxProyectos = dt.Rows(_lic - 1)(p.a(-863848011))
                LicenseObject.MaxUsuarios = dt.Rows(_lic - 1)(p.a(-863848119))
                LicenseObject.EstatusLicencia = dt.Rows(_lic - 1)(p.a(-863848102))
                LicenseObject.FechaUltimaVerificacion = dt.Rows(_lic - 1)(p.a(-863848080))
                LicenseObject.TipoLicencia = dt.Rows(_lic - 1)(p.a(-863848183))
                LicenseObject.ObjectId = dt.Rows(_lic - 1)(p.a(-863848166))
                LicenseObject.isLibrary = dt.Rows(_lic - 1)(p.a(-863848151)).ToString.Trim

                Dim ConnStr As String = p.a(-863830114) & dt.Rows(_lic - 1)(p.a(-863848131)) & p.a(-863830100) & dt.Rows(_lic - 1)(p.a(-863847736)) & p.a(-863830088) & dt.Rows(_lic - 1)(p.a(-863847724)) & p.a(-863830204) & dt.Rows(_lic - 1)(p.a(-863847711))

                Try
                    'verify if the database is accessible before write the license info
                    Dim oCn As New SqlClient.SqlConnection
                    oCn.ConnectionString = ConnStr
                    oCn.Open()
                    oCn.Close()

                    LicenseObject.ConnectionString = ConnStr
                    LicenseObject.CreateLicTable()
                    LicenseObject.SaveLicInfo()

                    LicenseObject = Nothing
                Catch ex As Exception
                    MessageBox.Show(p.a(-863847695) & dt.Rows(_lic - 1)(p.a(-863848131)).ToString, p.a(-863847780), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Next
            Dim Final As Date = Now 'para medir el tiempo de ejecución

        Catch ex As Exception
            MessageBox.Show(p.a(-863847761) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Writes the security code, email, secret question and answer of LicenseObject to its server
    ''' row by IdLicencia. Only the security code is trimmed, matching the trimmed comparison in the
    ''' serial overload of LicenciaValida.
    ''' </summary>
    Public Shared Function UpdateSecurityData(ByRef CONFIG As CLS_Config99, LicenseObject As CLS_LIC_LOCAL) As Boolean
        Try

            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
                Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            SqlHelper.ExecuteNonQuery(p.a(-863849318) &
                                     LicenseObject.CodigoSeguridad.Trim & p.a(-863849398) &
                                     LicenseObject.Email & p.a(-863849382) &
                                     LicenseObject.PreguntaSecreta & p.a(-863849361) &
                                     LicenseObject.RespuestaSecreta & p.a(-863849472) &
                                     LicenseObject.IdLicencia & p.a(-863844272), CONFIG.CONN_STRING_LICENSE)

            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863849454) + ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Create license"

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure returns False with one message in ans.
    ''' Expiration examples: 30 days ahead passes, 600 days ahead fails the 540-day limit, and 1 day
    ''' ago fails as past. ClientEmail is optional, because a blank email skips the pattern check.
    ''' </summary>
    Public Shared Function isValidForInsert(licInfo As CLS_LIC_LOCAL, ByRef ans As String) As Boolean
        Dim now_ As Date = Now
        ans = String.Empty

        ' licenseExistsOnServer returns True only when the serial is not yet on the server. It
        ' returns False when the serial exists or the query fails, and either case blocks the
        ' insert.
        If Not licenseExistsOnServer(licInfo) Then
            ans &= p.a(-863849425)
            Return False
        End If

        Dim _datediff As Long = DateDiff(DateInterval.Day, now_, licInfo.FechaCaducidad)
        If _datediff < 0 Then
            'expiration date must be higher than the current date
            ans &= p.a(-863849076)
            Return False
        ElseIf _datediff > 540 Then
            'expiration date must be less than 18 months from current date
            ans &= p.a(-863849133)
            Return False
        ElseIf licInfo.ClientCode.Trim.Length = 0 Then
            ans &= p.a(-863849185)
            Return False
        ElseIf licInfo.ClientName.Trim.Length = 0 Then
            ans &= p.a(-863848744)
            Return False
        ElseIf licInfo.ClientEmail.Trim.Length > 0 AndAlso Not isValidEmail(licInfo.ClientEmail.Trim) Then
            ans &= p.a(-863848823)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs two statements on the license server. The first inserts the client and returns a row
    ''' whose first value becomes masterLic. The second inserts the license row with the serial,
    ''' masterLic, the expiration formatted by FechaUTC, the limits and ObjectId. An empty result
    ''' from the first statement throws at Rows(0), so the method returns False.
    ''' </summary>
    Public Shared Function InsertLic(licInfo As CLS_LIC_LOCAL) As Boolean
        Dim _sql As String
        Dim masterLic As String
        Dim _cls_dat As New CLS_DATA(licInfo.ConnectionStringLicServer)
        Dim _DS_ As New DataSet(p.a(-863845794))

        Try
            _sql = p.a(-863848775) &
            licInfo.ClientCode & p.a(-863842081) &
            licInfo.ClientName & p.a(-863842081) &
            licInfo.ClientAddress & p.a(-863842081) &
            licInfo.ClientEmail & p.a(-863848900) &
            licInfo.ClientComment & p.a(-863848501) &
            licInfo.ClientId & p.a(-863848484) &
            licInfo.ClientPhone & p.a(-863848471)

            _cls_dat.SetDataAdapter_(p.a(-863848565))
            ' The adapter is created with one text and then given the client statement, so Fill
            ' runs the insert and collects the row it returns.
            _cls_dat.DataAdapter.SelectCommand.CommandText = _sql
            _cls_dat.DataAdapter.Fill(_DS_, p.a(-863848527))

            masterLic = _DS_.Tables(p.a(-863848527)).Rows(0)(p.a(-863842660))

            _sql = p.a(-863848514) & licInfo.SerieLicencia & p.a(-863842479) &
                        masterLic & p.a(-863850246) & FechaUTC(licInfo.FechaCaducidad) & p.a(-863842479) &
                        licInfo.MaxProyectos & p.a(-863842062) &
                        licInfo.MaxUsuarios & p.a(-863850353) &
                        licInfo.ObjectId & p.a(-863850332)

            ' Only -1 from SqlHelper is treated as failure. Any other result counts as success.
            If SqlHelper.ExecuteNonQuery(_sql, licInfo.ConnectionStringLicServer) = -1 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863850308) + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection rather than SQLconn, so it does not change the shared connection's
    ''' target.
    ''' </summary>
    Private Shared Function licenseExistsOnServer(ByVal licInfo As CLS_LIC_LOCAL) As Boolean
        Dim _sql As String
        Dim _CMD As SqlCommand
        Dim _con As SqlConnection
        Dim dt As New DataTable
        Try

            _sql = p.a(-863850494) & licInfo.SerieLicencia & p.a(-863841366)
            _con = New SqlConnection(licInfo.ConnectionStringLicServer)
            _con.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _con
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _sql
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)
            If dt.Rows.Count > 0 Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            MessageBox.Show(p.a(-863850445) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Match succeeds if any part of the text fits the pattern, unless the pattern itself is
    ''' anchored.
    ''' </summary>
    Private Shared Function isValidEmail(ByVal email As String) As Boolean
        If System.Text.RegularExpressions.Regex.Match(email, p.a(-863850008)).Success Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills ObjectCol starting at index 1, leaving index 0 as Nothing. Three rows give an array of
    ''' length 4. No rows set ObjectCol to Nothing, so callers need to check for Nothing and skip
    ''' index 0. Returns False only when an error occurs.
    ''' </summary>
    Public Shared Function GetLibraryLics(connString As String, ByRef ObjectCol As CLS_LIC_LOCAL()) As Boolean

        Dim _strSQL As String
        Dim _CMD As SqlCommand
        Dim _con As SqlConnection
        Dim dt As New DataTable

        Try

            _strSQL = p.a(-863850168)
            _con = New SqlConnection(connString)
            _con.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _con
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _strSQL
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)

            ReDim ObjectCol(0)

            If dt.Rows.Count = 0 Then
                ObjectCol = Nothing
            Else
                Dim _totalLic As Integer = dt.Rows.Count
                For _lic As Integer = 1 To _totalLic
                    ' ReDim Preserve grows the array one slot per row and keeps the entries
                    ' already created.
                    ReDim Preserve ObjectCol(_lic)
                    ObjectCol(_lic) = New CLS_LIC_LOCAL
                    ObjectCol(_lic).IdLicencia = dt.Rows(_lic - 1)(p.a(-863842660)).ToString.Trim
                    ObjectCol(_lic).comment = dt.Rows(_lic - 1)(p.a(-863850183)).ToString.Trim
                    ObjectCol(_lic).LibraryName = dt.Rows(_lic - 1)(p.a(-863849784)).ToString.Trim
                    ObjectCol(_lic).ObjectId = dt.Rows(_lic - 1)(p.a(-863844821)).ToString.Trim
                    ObjectCol(_lic).SerieLicencia = dt.Rows(_lic - 1)(p.a(-863844662)).ToString.Trim
                Next
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863849765) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same shape and index-0 rule as the other overload, with rows filtered by libCategory spliced
    ''' into the query.
    ''' </summary>
    Public Shared Function GetLibraryLics(connString As String, ByRef ObjectCol As CLS_LIC_LOCAL(), libCategory As Integer) As Boolean

        Dim _strSQL As String
        Dim _CMD As SqlCommand
        Dim _con As SqlConnection
        Dim dt As New DataTable

        Try

            _strSQL = p.a(-863849838) & CStr(libCategory) & p.a(-863849533)
            _con = New SqlConnection(connString)
            _con.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _con
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _strSQL
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)

            ReDim ObjectCol(0)

            If dt.Rows.Count = 0 Then
                ObjectCol = Nothing
            Else
                Dim _totalLic As Integer = dt.Rows.Count
                For _lic As Integer = 1 To _totalLic
                    ReDim Preserve ObjectCol(_lic)
                    ObjectCol(_lic) = New CLS_LIC_LOCAL
                    ObjectCol(_lic).IdLicencia = dt.Rows(_lic - 1)(p.a(-863842660)).ToString.Trim
                    ObjectCol(_lic).comment = dt.Rows(_lic - 1)(p.a(-863850183)).ToString.Trim
                    ObjectCol(_lic).LibraryName = dt.Rows(_lic - 1)(p.a(-863849784)).ToString.Trim
                    ObjectCol(_lic).ObjectId = dt.Rows(_lic - 1)(p.a(-863844821)).ToString.Trim
                    ObjectCol(_lic).SerieLicencia = dt.Rows(_lic - 1)(p.a(-863844662)).ToString.Trim
                Next
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863849765) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the filled table, or Nothing after showing the error, so callers need to check for
    ''' Nothing.
    ''' </summary>
    Public Shared Function getAllLicense(ConnectionStringLicServer As String) As DataTable
        Dim _strSQL As String
        Dim _CMD As SqlCommand
        Dim _con As SqlConnection
        Dim dt As New DataTable

        Try

            _strSQL = p.a(-863849505)
            _con = New SqlConnection(ConnectionStringLicServer)
            _con.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _con
            _CMD.CommandTimeout = 999
            _CMD.CommandText = _strSQL
            Dim _DR As New SqlDataAdapter(_CMD)
            _DR.Fill(dt)

            getAllLicense = dt

        Catch ex As Exception
            MessageBox.Show(p.a(-863849588) + ex.Message, p.a(-863836065), MessageBoxButtons.OK, MessageBoxIcon.Error)
            getAllLicense = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Updates the expiration date, maximum projects and maximum users of the license, and records
    ''' the payment only if that update reports 0. Returns True only when both statements report 0.
    ''' PaymentDate is concatenated with VB's default date-to-text conversion, while the expiration
    ''' uses an explicit format pattern.
    ''' </summary>
    Public Shared Function InsertPaymentInfo(ByRef CONFIG As CLS_Config99, LicenseObject As CLS_LIC_LOCAL) As Boolean
        Try

            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
                Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            If SqlHelper.ExecuteNonQuery(p.a(-863849660) &
                                         Format(LicenseObject.FechaCaducidad, p.a(-863833883)) & p.a(-863849607) &
                                         LicenseObject.MaxProyectos & p.a(-863849714) &
                                         LicenseObject.MaxUsuarios & p.a(-863849691) &
                                         LicenseObject.IdLicencia & p.a(-863844272), CONFIG.CONN_STRING_LICENSE) = 0 Then

                If SqlHelper.ExecuteNonQuery(p.a(-863849676) & LicenseObject.IdLicencia & p.a(-863842062) &
                                             LicenseObject.PaymentAmount & p.a(-863851376) &
                                             LicenseObject.PaymentDate & p.a(-863842081) &
                                             LicenseObject.PaymentComment & p.a(-863845993), CONFIG.CONN_STRING_LICENSE) = 0 Then

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(p.a(-863851355) + ex.Message)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Updates the project row by ProjectId with price, category and description, then updates name
    ''' and description on the license row through UpdateLibraryData. The second call's result is
    ''' ignored, so True means only that the first update did not throw.
    ''' </summary>
    Public Shared Function UpdateLibraryInfo(ByRef CONFIG As CLS_Config99, ProjectId As String, LibCategory As String, ProjectDescription As String, LibPrice As String, LicenseId As String, LibName As String, LibDescription As String) As Boolean
        'Actualiza la Info de la librería. El precio de la librería es la fila 0 en la tabla Código de la licencia, 
        'los otros parámetros se almacenan en la línea del serial que está relacionado con el proyecto
        Try

            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
               Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            SqlHelper.ExecuteNonQuery(p.a(-863851329) & LibPrice & p.a(-863851412) &
            LibCategory & p.a(-863851515) &
            ProjectDescription & p.a(-863849472) &
            ProjectId & p.a(-863844272), CONFIG.CONN_STRING_LICENSE)

            UpdateLibraryData(CONFIG, LicenseId, LibName, LibDescription)

            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863851496) + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reloads CONFIG and chooses the license server string again, so it can also be called on its
    ''' own. LicenseId is appended at the very end of the statement, with no closing fragment after
    ''' it.
    ''' </summary>
    Public Shared Function UpdateLibraryData(ByRef CONFIG As CLS_Config99, LicenseId As String, LibName As String, LibDescription As String) As Boolean
        'Actualiza la Info de la librería. El precio de la librería es la fila 0 en la tabla Código de la licencia, 
        'los otros parámetros se almacenan en la línea del serial que está relacionado con el proyecto
        Try

            CONFIG.Read()

            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

            If Trim(CONFIG.LicenseServer) = String.Empty Or Trim(CONFIG.LicenseUsername) = String.Empty Or
               Trim(CONFIG.LicensePassword) = String.Empty Or Trim(CONFIG.DbLicense) = String.Empty Then
                CONFIG.CONN_STRING_LICENSE = licenseServerConnstring
            Else
                CONFIG.CONN_STRING_LICENSE = CONFIG.LicenseConnectionString
            End If

            SqlHelper.ExecuteNonQuery(p.a(-863851046) & LibName & p.a(-863851515) & LibDescription & p.a(-863849472) & LicenseId, CONFIG.CONN_STRING_LICENSE)

            Return True
        Catch ex As Exception
            MessageBox.Show(p.a(-863851116) + ex.Message)
            Return False
        End Try


    End Function

End Class

End Namespace
