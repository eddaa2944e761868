Imports System.Reflection
Imports System.IO

Namespace BusinessLayer
Public Class CLS_EntityObject
    ' Los nombres de los campos de la entidad que serán mapeados a los nombres de los campos de la tabla de SQL en Base de Datos
    ' existen solo los nombres de los campos que no sean iguales en la base de datos.
    ' Si el campo es igual, no se necesita mapear, pero se debe colocar de cualquiera forma en la base de datos
    ' EJEMPLO SI NECESITAN MAPEAR SE COLOCA
    ' Entidad.FieldMapping.Add("IdEntidad","ID_ENTIDAD")
    Public Property FieldMapping As Hashtable

    ''' <summary>
    ''' Properties with no matching column keep their current value. If Row is Nothing, no property
    ''' is set.
    ''' </summary>
    Public Sub FillEntityObject(ByRef EntityObject As Object, Row As DataRow)
        Try
            ' cargando todas las propiedades del objeto
            Dim ObjProperties() As PropertyInfo = EntityObject.GetType().GetProperties()

            For index As Integer = 0 To ObjProperties.Length - 1
                Dim ObjProperty As PropertyInfo

                ObjProperty = ObjProperties(index)

                ' tomando el valor de a propiedad a setear a partir del mapping
                Dim PropertyToSet As String = FindFieldMapped(ObjProperty.Name)

                ' Si no tiene nada = es decir No esta Mapeada
                If IsNothing(PropertyToSet) Then PropertyToSet = ObjProperty.Name

                ' Si se encuentra el field en la tabla
                If Row IsNot Nothing AndAlso Row.Table.Columns.Contains(PropertyToSet) Then

                    ' El tipo del valor a obtener desde la tabla o dataset.
                    Dim RowValueType As Type = ObjProperty.PropertyType

                    ' Casteando a los tipos especificos
                    ' como los TimeSpan y Color, etc
                    Select Case ObjProperty.PropertyType
                        ' Colors are stored as their ARGB Integer and TimeSpans as text, so these
                        ' are the column types read back. They must match the types GetEntityRow
                        ' writes.
                        Case GetType(System.Drawing.Color)
                            RowValueType = GetType(Integer)

                        Case GetType(TimeSpan)
                            RowValueType = GetType(String)
                    End Select

                    Dim value As Object = Row.Item(PropertyToSet)

                    ' Only string targets turn DBNull into an empty string. For any other type
                    ' DBNull goes to CTypeDynamic unchanged, and the conversion decides the
                    ' outcome.
                    If IsDBNull(value) Then
                        If RowValueType Is GetType(String) Then value = String.Empty
                    End If

                    ' casteando el tipo a la propiedad
                    Dim ValueCasted As Object = CTypeDynamic(value, RowValueType)


                    ' Si la propiedad es de los tipos numericos
                    Select Case ObjProperty.PropertyType
                        Case GetType(String) ' Si son espacios en blanco o vacios
                            If IsNothing(ValueCasted) OrElse IsDBNull(ValueCasted) OrElse String.IsNullOrEmpty(ValueCasted) Then ValueCasted = String.Empty

                        Case GetType(Boolean)
                            If IsNothing(ValueCasted) OrElse IsDBNull(ValueCasted) OrElse String.IsNullOrEmpty(ValueCasted) Then ValueCasted = False

                        Case GetType(System.Drawing.Color)
                            ' FromArgb gives an unnamed color, so a saved Color.Red (ToArgb
                            ' -65536) comes back equal by ToArgb but not by =.
                            ValueCasted = Drawing.Color.FromArgb(ValueCasted)

                        Case GetType(TimeSpan)
                            ' TimeSpan.Parse reads the same text ToString wrote, for example
                            ' "01:30:00" or "1.02:03:04" with days.
                            ValueCasted = TimeSpan.Parse(ValueCasted.ToString())
                    End Select

                    ' estros métodos son generales
                    ObjProperty.SetValue(EntityObject, ValueCasted, Nothing)

                End If

            Next

        Catch ex As Exception
            ' Any failure, including a bad conversion, is rethrown as a plain Exception with this
            ' prefix added to the message.
            Throw New Exception($"There was problems copying the entity object: {ex.Message}")
        End Try

    End Sub

    Public Function GetEntityRow(EntityObject As Object) As DataRow
        Try
            Dim RowResult As DataRow = New DataTable().NewRow

            ' cargando todas las propiedades del objeto
            For Each ObjProperty In EntityObject.GetType.GetProperties()
                ' el campo a setear en la tabla o dataset
                Dim PropertyToSet As String = FindFieldMapped(ObjProperty.Name)
                If IsNothing(PropertyToSet) Then PropertyToSet = ObjProperty.Name

                ' El tipo del valor a obtener desde la tabla o dataset.
                Dim RowValueType As Type = ObjProperty.PropertyType

                ' Casteando a los tipos especificos
                ' como los TimeSpan y Color, etc
                Select Case ObjProperty.PropertyType
                    Case GetType(System.Drawing.Color)
                        RowValueType = GetType(Integer)

                    Case GetType(TimeSpan)
                        RowValueType = GetType(String)
                End Select

                ' Si no existe la columna 
                ' generalmente sucede desde las clases
                If Not RowResult.Table.Columns.Contains(PropertyToSet) Then
                    ' Each call builds a fresh table. If two properties map to the same field
                    ' name, they share one column and the later property's value is the one kept.
                    RowResult.Table.Columns.Add(PropertyToSet, RowValueType)
                End If
                Dim value As Object = ObjProperty.GetValue(EntityObject, Nothing)

                ' Si la propiedad es de los tipos numericos
                Select Case ObjProperty.PropertyType
                    Case GetType(String) ' Si son espacios en blanco o vacios
                        ' A Nothing string is written as an empty string, so the column always
                        ' gets a value.
                        If IsNothing(value) OrElse IsDBNull(value) OrElse String.IsNullOrEmpty(value) Then value = String.Empty

                    Case GetType(System.Drawing.Color)
                        value = value.ToArgb()

                    Case GetType(TimeSpan)
                        value = value.ToString()
                End Select

                RowResult.Item(PropertyToSet) = value
            Next

            Return RowResult
        Catch ex As Exception
            Throw New Exception($"There was problems copying the entity object to the row: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' This returns Nothing when there is no map, the name is blank, the key is absent or the
    ''' mapped value is blank. Callers then use the property name itself.
    ''' </summary>
    Public Function FindFieldMapped(FieldName As String) As String
        Try
            If Not IsNothing(FieldMapping) AndAlso Not IsNothing(FieldName) AndAlso Not String.IsNullOrEmpty(FieldName.Trim) Then

                If FieldMapping.ContainsKey(FieldName) Then
                    ' A non-string map value goes through CType here. If it can't be converted,
                    ' the exception is wrapped.
                    Dim PropertyToSet As String = CType(FieldMapping.Item(FieldName), String)

                    If Not PropertyToSet Is Nothing AndAlso Not String.IsNullOrEmpty(PropertyToSet.Trim) Then
                        Return PropertyToSet

                    End If
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Throw New Exception($"There was problems finding the field mapped: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Administra todos los procesos de lectura y grabación de entidades de cualquier clase
    ''' que se use en la aplicación
    ''' </summary>
    Public Class EntityXml
        Private EntityObjectInstance As New CLS_EntityObject 'Instancia a letectura de entidades o objetos

        ''' <summary>
        ''' Path fijo donde se sacan las xml y se procesan los sql
        ''' </summary>
        ReadOnly Property FilePath As String

        ReadOnly Property FileName As String

        ReadOnly Property TableName As String

        ReadOnly Property DataSetName As String

        ReadOnly Property FullFileName As String

        ReadOnly Property EntityDataSet As DataSet

        ''' <summary>
        ''' Diccionario que se usa para mapear los campos de la base de datos
        ''' con el objeto.  
        ''' </summary>
        ''' <value>Mapper</value>
        ''' <returns>Hashtable</returns>
        Property FieldMapping As Hashtable
            Get
                Return EntityObjectInstance.FieldMapping
            End Get
            Set(value As Hashtable)
                EntityObjectInstance.FieldMapping = value
            End Set

        End Property

        ''' <summary>
        ''' With no arguments the file is data.xml in the current directory. The folder is created
        ''' during construction.
        ''' </summary>
        Sub New()

            ' Procesando archivos de Entradas por defecto.
            ProcessInputEntities()
        End Sub

        Sub New(FileName As String, FilePath As String, DataSetName As String, TableName As String)
            Me.FileName = FileName
            Me.FilePath = FilePath
            Me.TableName = TableName
            Me.DataSetName = DataSetName

            ' Procesando archivos de Entradas por defecto.
            ProcessInputEntities()
        End Sub

        Public Sub Load(ByRef EntityObject As Object)
            ' Administrando archivos de Entrada
            If Me.DataSetName Is Nothing OrElse String.IsNullOrEmpty(Me.DataSetName.Trim) Then _DataSetName = Me.FileName
            Dim ds = New DataSet(Me.DataSetName)

            Try

                ' If there is no file yet, the object's current values are saved as the initial
                ' file and the object is left unchanged.
                If Not ProcessInputEntities() Then

                    WriteToXml(EntityObject, ds)

                Else
                    ' Leyendo las entidades serializadas y compactadas desde y hacia el archivo XML
                    ds.ReadXml(FullFileName)

                    ' This is set after ReadXml and before the table lookup. A class named
                    ' Settings looks for table "Settings".
                    If Me.TableName Is Nothing OrElse String.IsNullOrEmpty(Me.TableName) Then _TableName = EntityObject.GetType.Name

                    'Copiando la entidad desde la informacion de la tabla
                    If Not ds Is Nothing Then

                        ' Only the first row of the table named TableName is copied into the
                        ' object. If the file lacks that table, or it has no rows, the current
                        ' object is written out in its place.
                        If ds.Tables.Count > 0 AndAlso ds.Tables.Contains(TableName) AndAlso ds.Tables(Me.TableName).Rows.Count > 0 Then
                            'si lo encuentra lo mapea por NAME de la propiedad
                            EntityObjectInstance.FillEntityObject(EntityObject, ds.Tables(Me.TableName).Rows.Item(0))
                        Else
                            'No se ha creado el archivo fisico data.xml
                            WriteToXml(EntityObject, ds)
                        End If

                    Else
                        ' Debe haber siempre un objeto DataSet cargado desde el archivo o creado; Es mas error muy grande
                        Throw New Exception("Dataset cannot be null")
                    End If
                End If

            Catch ex As Exception
                Throw New Exception($"There was problems loading the application settings: {ex.Message}")
            Finally
                ' This runs whether loading succeeded or failed. The previous DataSet is disposed,
                ' and EntityDataSet ends up holding this call's DataSet.
                If Not EntityDataSet Is Nothing Then
                    EntityDataSet.Dispose()
                End If
                _EntityDataSet = ds
                ds.Dispose()
            End Try

        End Sub

        Public Sub Save(EntityObject As Object)
            If Me.DataSetName Is Nothing OrElse String.IsNullOrEmpty(Me.DataSetName.Trim) Then _DataSetName = Me.FileName
            'Sumar es falta de memoria por no destruir los objetos creados, solo hasta que acaba el metodo
            Dim ds = New DataSet(Me.DataSetName)

            Try
                ' The return value is ignored, since WriteXml replaces the file whether or not it
                ' existed. This call only settles the path and makes the folder.
                ProcessInputEntities()
                Me.WriteToXml(EntityObject, ds)
            Catch ex As Exception
                Throw New Exception($"There was problems saving the application settings: {ex.Message}")
            Finally
                If Not EntityDataSet Is Nothing Then
                    EntityDataSet.Dispose()
                End If
                _EntityDataSet = ds
                ds.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' DsEntities must not already hold a table named TableName, or Tables.Add throws.
        ''' </summary>
        Private Sub WriteToXml(ByVal EntityObject As Object, ByRef DsEntities As DataSet)
            Try

                If Me.TableName Is Nothing OrElse String.IsNullOrEmpty(Me.TableName) Then _TableName = EntityObject.GetType.Name

                'rescatando el DataRow de la entidad
                Dim Row As DataRow = Me.EntityObjectInstance.GetEntityRow(EntityObject)

                ' cargando la tabla, sino se crea.
                Row.Table.TableName = Me.TableName
                ' NewRow returns a detached row, and it has to be added to its table before
                ' WriteXml will write it.
                Row.Table.Rows.Add(Row)
                DsEntities.Tables.Add(Row.Table)

                If Not File.Exists(FullFileName) Then
                    ' The stream from File.Create is closed at once so the handle is released
                    ' before WriteXml opens the same path.
                    File.Create(FullFileName).Close()
                End If

                ' Grabando el archivo xml con la fila agregada a la tabla
                DsEntities.WriteXml(FullFileName)
            Catch ex As Exception
                Throw New Exception($"There was problems saving the application settings: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Devuelve true si el archivo existe
        ''' </summary>
        Private Function ProcessInputEntities() As Boolean
            Try
                ' This follows the process working directory, which can differ from the
                ' executable's folder.
                If Me.FilePath Is Nothing OrElse String.IsNullOrEmpty(Me.FilePath) Then
                    _FilePath = Environment.CurrentDirectory
                End If

                If Me.FileName Is Nothing OrElse String.IsNullOrEmpty(Me.FileName) Then
                    _FileName = "data.xml"
                End If

                ' Any extension on FileName is replaced, so "settings.cfg" becomes "settings.xml"
                ' in FilePath.
                _FullFileName = IO.Path.Combine(Me.FilePath, $"{IO.Path.GetFileNameWithoutExtension(Me.FileName)}.xml")

                If Not Directory.Exists(Me.FilePath) Then Directory.CreateDirectory(Me.FilePath)

                Return File.Exists(FullFileName)
            Catch ex As Exception
                Throw New Exception($"Process for input entities failed: {ex.Message}")
            End Try
        End Function
    End Class
End Class

Public Class CLS_EventLog
    ''' <summary>
    ''' Every failure, including missing rights to create the source, returns False instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function WriteToEventLog(ByVal Entry As String, Optional ByVal AppName As String = "Minetra", Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal LogName As String = "Application") As Boolean

        Dim LogEvent As New EventLog

        'Creando el Evento si no Existe
        Try
            ' A source can belong to one log only. If AppName is already registered elsewhere, the
            ' entry goes to that log and not to LogName.
            If Not EventLog.SourceExists(AppName) Then EventLog.CreateEventSource(AppName, LogName)

            LogEvent.Source = AppName
            LogEvent.WriteEntry(Entry, EventType)
            Return True
        Catch
            Return False
        Finally
            LogEvent.Dispose()
        End Try

    End Function

    Public Shared Sub AppendToLogFile(Message As String)
        ' Files are named Logs.yyyyMMdd.log by local date, one per day, under the working
        ' directory. I/O errors here are not caught.
        Dim LogsDirectory As String = IO.Path.Combine(Environment.CurrentDirectory, "Logs")

        'Creando Directorio
        If Not IO.Directory.Exists(LogsDirectory) Then
            IO.Directory.CreateDirectory(LogsDirectory)
        End If

        ' Este texto se adiciona al archivo existente
        Dim FilePath As String = IO.Path.Combine(LogsDirectory, String.Format("{0}.{1}.log", IO.Path.GetFileName(LogsDirectory), Date.Now.ToString("yyyyMMdd")))


        ' Abre el archivo para escribir al final
        Dim w As IO.StreamWriter = If(IO.File.Exists(FilePath), IO.File.AppendText(FilePath), IO.File.CreateText(FilePath))
        ' Adiciona un texto al Log
        w.WriteLine(String.Format("{0} {1}", DateTime.Now.ToString(), Message))

        ' Actualiza el flujo subyacente.
        w.Flush()
        ' cerrando el flujo
        w.Close()

    End Sub
End Class

End Namespace
