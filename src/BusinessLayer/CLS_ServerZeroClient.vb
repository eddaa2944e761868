Namespace BusinessLayer
	''' <summary>
	''' La clases CLS_ServerZeroClient tiene por objetivo proporcionar una conexión a través del hostname y
	''' puerto del servidor
	''' Para poder usar esta clase debe crear un objeto con los datos de identificación, procesar los eventos que
	''' proporciona, mandar solicitudes y resolver las solicitudes.
	''' </summary>
	''' <remarks>
	''' </remarks>
	Public Class CLS_ServerZeroClient
#Region "Eventos"
		Public Delegate Sub ServerConnectionHandler(e As ConnectionStatus)
		Public Delegate Sub ServerMonitoringHandler(e As MonitoringStatus)
		Public Delegate Sub ServerZeroRequestHandler(sender As CLS_ServerZeroClient, e As Request)
		Public Delegate Sub ServerZeroResponseHandler(sender As CLS_ServerZeroClient, e As Response)
		Public Delegate Sub StatusChangeHandler(Status As eStatus)

		''' <summary>
		''' Evento ejecutado cuando se recibe una solicitud
		''' </summary>
		''' <param name="e"></param>
		Public Event OnResquest As ServerZeroRequestHandler
		''' <summary>
		''' Evento ejecutado cuando se recibe una respuesta
		''' </summary>
		''' <param name="e"></param>
		Public Event OnResponse As ServerZeroResponseHandler
		Public Event OnServerZeroConnection As ServerConnectionHandler
		Public Event OnMonitoring As ServerMonitoringHandler
		Public Event OnStatusChange As StatusChangeHandler

#End Region


#Region "Propiedades"
		''' <summary>
		''' Proporciona los datos de identificación del cliente. Identificador, Modulo aplicativo y Nombre
		''' </summary>
		''' <returns></returns>
		Public ReadOnly Property ClientInfo As Client_Info
			Get
				Return _clientInfo
			End Get
		End Property
		Public ReadOnly Property Connecting As Boolean
			Get
				Return _client.Connecting
			End Get
		End Property

#End Region

#Region "Definiciones"

		Private ReadOnly _client As New LORVAVEX.EVRERA.TcpSocket.CLS_Client
		Private ReadOnly _clientInfo As Client_Info

		''' <summary>
		''' Crea un nuevo objeto ServerZero
		''' </summary>
		''' <param name="ClientInfo">Informacion del cliente, Id, Module y Name son obligatorios para crear la nueva instancia</param>
		Public Sub New(ClientInfo As Client_Info)
			' Id, Module and Name are checked here because they make up the registration sent to
			' the server on connect.
			If ClientInfo Is Nothing Then Throw New Exception("La información del cliente no puede ser NULO")
			If String.IsNullOrEmpty(ClientInfo.Id) Then Throw New Exception("El identificador de la aplicación es requerido para registrar el cliente")
			If String.IsNullOrEmpty(ClientInfo.Module) Then Throw New Exception("El identificador del módulo es requerido para registrar el cliente")
			If String.IsNullOrEmpty(ClientInfo.Name) Then Throw New Exception("El nombre de la aplicación es requerido para registrar el cliente")

			Me._clientInfo = ClientInfo

			' The handlers are attached once per instance. Connect and Disconnect reuse the same
			' socket client.
			AddHandler _client.OnServerConnection, AddressOf ClientServerConnection
			AddHandler _client.OnReceive, AddressOf ClientReceive
		End Sub

#End Region


#Region "Métodos"

		''' <summary>
		''' Realiza la conexión a Server Zero
		''' </summary>
		''' <param name="HostName">Servidor de Server Zero</param>
		''' <param name="Port">Puerto para conectarse a Server Zero, default 3578</param>
		''' <param name="ReconnectionTime">Tiempo en milisegundos de reintento de conexión, default 1000 = 1 segundo</param>
		''' <remarks></remarks>
		Public Sub Connect(HostName As String, Port As Integer, Optional ReconnectionTime As Integer = 1000)
			' Connect always reports DESCONECTADO first. CONECTADO is only raised later, from the
			' connection event.
			ChangeStatus(eStatus.DESCONECTADO)
			If _client IsNot Nothing Then
				_client.Connect(HostName, Port, ReconnectionTime)
			End If
		End Sub

		''' <summary>
		''' Finaliza la conexión a Server Zero
		''' </summary>
		''' <remarks></remarks>
		Public Sub Disconnect()
			If _client IsNot Nothing Then
				_client.Disconnect()
			End If
			' The status is raised after the socket client is told to disconnect.
			ChangeStatus(eStatus.DESCONECTADO)
		End Sub

		''' <summary>
		''' Manda una solicitud a Server Zero
		''' </summary>
		''' <param name="request">Solicitud de ejecucion de proceso o revision de estatus</param>
		Public Sub SendRequest(request As Request)
			If request Is Nothing Then Throw New Exception("La solicitud no puede ser NULO")

			' The request is serialized twice: first to a JSON string stored in Data, then inside
			' the envelope. ClientReceive undoes this in reverse order, reading the envelope first
			' and then Data as the concrete type.
			_client.Send(CLS_Json.SerializeObject(New MessageType With {.Type = eMessageType.REQUEST, .Data = CLS_Json.SerializeObject(request)}))
		End Sub

		''' <summary>
		''' Manda una respesta a una solicitud a Server Zero
		''' </summary>
		''' <param name="response">Respuesta de una solicitud de proceso o estatus</param>
		Public Sub SendResponse(response As Response)
			If response Is Nothing Then Throw New Exception("La respuesta no puede ser NULO")

			' Same two-level envelope as SendRequest, tagged RESPONSE so the receiver deserializes
			' Data as a Response.
			_client.Send(CLS_Json.SerializeObject(New MessageType With {.Type = eMessageType.RESPONSE, .Data = CLS_Json.SerializeObject(response)}))
		End Sub

		Private Sub ChangeStatus(Status As eStatus)
			RaiseEvent OnStatusChange(Status)
		End Sub

		Private Sub ClientServerConnection(sender As LORVAVEX.EVRERA.TcpSocket.CLS_Client, e As LORVAVEX.EVRERA.TcpSocket.CLS_Client.ServerConnectionEventArgs)
			Try
				' This runs each time the socket client reports a connection change, so the
				' registration is sent again on every successful connection, not only the first
				' one.
				If e.IsConnected Then
					'#Mandar registro de la aplicación
					ChangeStatus(eStatus.CONECTADO)
					Dim msgReg As New MessageType
					msgReg.Type = eMessageType.REGISTER_APPLICATION
					' ClientInfo is held by reference, so edits made to it after construction are
					' sent here without going through the constructor checks again.
					msgReg.Data = CLS_Json.SerializeObject(ClientInfo)
					_client.Send(CLS_Json.SerializeObject(msgReg))
				Else
					ChangeStatus(eStatus.ERROR_DE_CONEXION)
				End If
				' If sending the registration throws, the catch skips this event, and subscribers
				' see the status change without the connection event.
				RaiseEvent OnServerZeroConnection(New ConnectionStatus With {.IsConnected = e.IsConnected, .MessageResult = e.Message})
			Catch ex As Exception
				' Errors are written to the console and not rethrown. This also covers exceptions
				' thrown by subscribers of OnStatusChange.
				Console.WriteLine($"ServerZero Connection (Sucedio un error, y no ha sido contenido) {ex.Message}")
			End Try
		End Sub

		Private Sub ClientReceive(sender As LORVAVEX.EVRERA.TcpSocket.CLS_Client, data As String)
			Try
				' If the text is not a valid envelope, message is Nothing and reading Type throws.
				' The catch below then drops that message.
				Dim message = TryCast(CLS_Json.DeserializeObject(data, GetType(MessageType)), MessageType)

				' Type values not listed here, and REGISTER_APPLICATION, are ignored without
				' raising any event.
				Select Case message.Type
					Case eMessageType.REQUEST
						Dim request = TryCast(CLS_Json.DeserializeObject(message.Data, GetType(Request)), Request)
						' A Data payload that deserializes to Nothing is dropped without notice.
						If request IsNot Nothing Then RaiseEvent OnResquest(Me, request)
					Case eMessageType.RESPONSE
						Dim response = TryCast(CLS_Json.DeserializeObject(message.Data, GetType(Response)), Response)
						If response IsNot Nothing Then RaiseEvent OnResponse(Me, response)
					Case eMessageType.MONITORING_STATUS
						Dim monitoring = TryCast(CLS_Json.DeserializeObject(message.Data, GetType(MonitoringStatus)), MonitoringStatus)
						If monitoring IsNot Nothing Then
							' The status is raised before OnMonitoring. A monitoring value of
							' False moves the status back to CONECTADO.
							ChangeStatus(If(monitoring.IsMonitoring, eStatus.MONITOREANDO, eStatus.CONECTADO))
							RaiseEvent OnMonitoring(monitoring)
						End If
					Case eMessageType.REGISTER_APPLICATION
				End Select
			Catch ex As Exception
				Console.WriteLine($"ServerZero Receive (Sucedio un error, y no ha sido contenido) {ex.Message}")
			End Try
		End Sub
#End Region

#Region "Clases"

		Public Class Client_Info
			Public Sub New()
				' New clients are monitorable unless the caller sets this to False.
				Monitorable = True
			End Sub

			Public Property Id As String
			Public Property [Module] As String
			Public Property Name As String
			Public Property Description As String
			Public Property [Alias] As String
			Public Property Monitorable As Boolean
		End Class

		Public Class ConnectionInfo
			Public Sub New()
				Enabled = False
				HostName = "server.example"
				Port = 3578
			End Sub

			Public Property Enabled As Boolean
			Public Property HostName As String
			Public Property Port As Integer
		End Class

		Public Class ConnectionStatus
			Public Property IsConnected As Boolean
			Public Property MessageResult As String
		End Class

		Public Class MessageType
			Public Property [Type] As eMessageType
			Public Property Key As String
			Public Property Data As String
		End Class

		Public Class MonitoringStatus
			Public Property IsMonitoring As Boolean
		End Class

		Public Class Request
			Private _requestDate As DateTime

			Public Sub New()
				' Each request gets a new GUID. A Response refers to it through RequestId.
				Id = Guid.NewGuid().ToString()
				_requestDate = DateTime.UtcNow
			End Sub

			Public Property Id As String
			Public Property ResquestType As eRequestType
			Public Property Description As String
			Public Property Data As String
			Public Property RequestDate As DateTime
				Get
					Return DateTime.SpecifyKind(_requestDate, DateTimeKind.Utc)
				End Get
				Set(value As DateTime)
					_requestDate = DateTime.SpecifyKind(value, DateTimeKind.Utc)
				End Set
			End Property
		End Class

		Public Class Response
			Private _responseDate As DateTime

			Public Sub New()
				Id = Guid.NewGuid().ToString()
				_responseDate = DateTime.UtcNow
			End Sub

			''' <summary>
			''' Pass the Id of the Request being answered. The response still gets its own new Id.
			''' </summary>
			Public Sub New(RequestId As String)
				Id = Guid.NewGuid().ToString()
				_responseDate = DateTime.UtcNow
				Me.RequestId = RequestId
			End Sub

			Public Property Id As String
			Public Property RequestId As String
			Public Property OK As Boolean
			Public Property Description As String
			Public Property Data As String
			Public Property ResponseDate As DateTime
				Get
					Return DateTime.SpecifyKind(_responseDate, DateTimeKind.Utc)
				End Get
				Set(value As DateTime)
					_responseDate = DateTime.SpecifyKind(value, DateTimeKind.Utc)
				End Set
			End Property
		End Class

#End Region

#Region "Enumeraciones"

		Public Enum eMessageType As Integer
			REQUEST = 0
			RESPONSE = 1
			REGISTER_APPLICATION = 2
			MONITORING_STATUS = 3
		End Enum

		Public Enum eRequestType As Integer
			ESTATUS = 0
			INICIAR_PROCESO = 1
			DETENER_PROCESO = 2
			CERRARSE = 3
			GUARDAR_EN_BITACORA = 4
			PROCESAR_VARIABLE = 5
		End Enum

		Public Enum eStatus As Integer
			DESCONECTADO = 0
			CONECTADO = 1
			MONITOREANDO = 3
			ERROR_DE_CONEXION = 4
		End Enum

#End Region

	End Class

End Namespace
