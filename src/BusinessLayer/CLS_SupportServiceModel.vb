Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Text
Imports System.Xml.Linq

Namespace BusinessLayer

#Region "SOCKETS"

    Public Class CLS_Sockets


        '************************************************************************************************************
        Public Shared Function SimpleMessage(ByVal server As String, ByVal Port As Integer, ByVal Message As String) As String


            Dim ResultString As String = String.Empty
            Try
                ' Create a TcpClient. 
                ' Note, for this client to work you need to have a TcpServer  
                ' connected to the same address as specified by the server, port 
                ' combination.

                Using client As New TcpClient(server, Port)
                    ' ASCII turns each non-ASCII character into '?', both when sending and when
                    ' decoding the reply.
                    Dim data As [Byte]() = System.Text.Encoding.ASCII.GetBytes(Message)

                    Dim stream As NetworkStream = client.GetStream()

                    ' Send the message to the connected TcpServer.
                    stream.Write(data, 0, data.Length)

                    Console.WriteLine("Sent: {0}", Message)

                    ' Receive the TcpServer.response.

                    ' Buffer to store the response bytes.
                    data = New [Byte](256) {}

                    ' String to store the response ASCII representation.
                    Dim responseData As String = String.Empty

                    ' Read the first batch of the TcpServer response bytes.
                    Dim bytes As Int32 = stream.Read(data, 0, data.Length)
                    ' A single Read returns whatever has arrived, at most 257 bytes, because New
                    ' Byte(256) gives an upper bound of 256. Longer replies are cut off. A server
                    ' that closes without replying gives an empty string.
                    responseData = System.Text.Encoding.ASCII.GetString(data, 0, bytes)
                    Console.WriteLine("Received: {0}", responseData)

                    ' Close everything.
                    stream.Close()
                    client.Close()
                    ResultString = responseData

                End Using
            Catch e As ArgumentNullException
                ' Raised when server or Message is Nothing, and kept as the inner exception.
                Throw New Exception("ArgumentNullException: ", e)
            Catch e As SocketException
                Console.WriteLine("SocketException: {0}", e)
                ' The rethrown Exception carries only the message text, so callers cannot catch
                ' SocketException by type.
                Throw New Exception(e.Message)
            End Try

            Return ResultString

        End Function
        '************************************************************************************************************
        Public Shared Function SimpleMessage(ByVal server As String, ByVal Port As Integer, ByVal TimeOut As Integer, ByVal Message As String) As String


            Dim ResultString As String = String.Empty
            Try
                ' Create a TcpClient. 
                ' Note, for this client to work you need to have a TcpServer  
                ' connected to the same address as specified by the server, port 
                ' combination.
                ' TimeOut specified in miliseconds


                Using client As New TcpClient(server, Port)
                    Dim data As [Byte]() = System.Text.Encoding.ASCII.GetBytes(Message)

                    Dim stream As NetworkStream = client.GetStream()

                    ' Send the message to the connected TcpServer.
                    stream.Write(data, 0, data.Length)

                    Console.WriteLine("Sent: {0}", Message)

                    ' Receive the TcpServer.response.

                    ' Buffer to store the response bytes.
                    data = New [Byte](256) {}

                    ' String to store the response ASCII representation.
                    Dim responseData As String = String.Empty

                    ' Read the first batch of the TcpServer response bytes.
                    client.ReceiveTimeout = TimeOut
                    ' The timeout is set before this Read, so a silent server raises IOException
                    ' after TimeOut milliseconds. That exception is not caught here.
                    Dim bytes As Int32 = stream.Read(data, 0, data.Length)
                    responseData = System.Text.Encoding.ASCII.GetString(data, 0, bytes)
                    Console.WriteLine("Received: {0}", responseData)


                    ' Close everything.
                    stream.Close()
                    client.Close()
                    ResultString = responseData

                End Using
            Catch e As ArgumentNullException
                Throw New Exception("ArgumentNullException: ", e)
            Catch e As SocketException
                Console.WriteLine("SocketException: {0}", e)
                Throw New Exception(e.Message)
            End Try

            Return ResultString

        End Function
        '************************************************************************************************************
        Public Shared Function MultipleMessage(ByVal server As String, ByVal Port As Integer, ByVal TimeOut As Integer, ByVal Message As String) As String


            Dim ResultString As String = String.Empty
            Try
                ' Create a TcpClient. 
                ' Note, for this client to work you need to have a TcpServer  
                ' connected to the same address as specified by the server, port 
                ' combination.
                ' TimeOut specified in miliseconds


                Using client As New TcpClient(server, Port)
                    Dim data As [Byte]() = System.Text.Encoding.ASCII.GetBytes(Message)

                    Dim stream As NetworkStream = client.GetStream()

                    ' Send the message to the connected TcpServer.
                    stream.Write(data, 0, data.Length)

                    Console.WriteLine("Sent: {0}", Message)

                    ' Receive the TcpServer.response.

                    ' Buffer to store the response bytes.
                    data = New [Byte](256) {}

                    ' String to store the response ASCII representation.
                    Dim responseData As String = String.Empty

                    ' Read the first batch of the TcpServer response bytes.

                    client.ReceiveTimeout = TimeOut

                    Dim completeResponseData As String = String.Empty
                    Dim bytes As Integer



                    Do
                        bytes = stream.Read(data, 0, data.Length)
                        responseData = System.Text.Encoding.ASCII.GetString(data, 0, bytes)
                        completeResponseData &= responseData

                    Loop While bytes > 0 AndAlso responseData.Substring(responseData.Length - 1, 1) <> ControlChars.Cr


                    Console.WriteLine("Received: {0}", completeResponseData)


                    ' Close everything.
                    stream.Close()
                    client.Close()
                    ResultString = completeResponseData

                End Using
            Catch e As ArgumentNullException
                Throw New Exception("ArgumentNullException: ", e)
            Catch e As SocketException
                Console.WriteLine("SocketException: {0}", e)
                Throw New Exception(e.Message)
            End Try

            Return ResultString

        End Function


    End Class
#End Region


#Region "SUPPORT CLS_SUPPORTSERVICEMODEL"
    Public Class CLS_SupportServiceModel

        Public Property EndpointAddress_ As EndpointAddress
        Public Property WSHttpBinding_ As WSHttpBinding

        Public Sub New(contract_name As String)
            ' This reads the config of the assembly that called the constructor, not the running
            ' executable. For example, C:\app\Lib.dll reads C:\app\Lib.dll.config.
            Me.SetAddressAndBinding(contract_name, [Assembly].GetCallingAssembly().Location & ".config")
        End Sub

        Public Sub New(contract_name As String, assembly_filename_config As String)
            Me.SetAddressAndBinding(contract_name, assembly_filename_config)
        End Sub

        Private Sub SetAddressAndBinding(ByVal contract_name As String, ByVal assembly_filename_config As System.String)
            ' Both properties stay Nothing when the file has no system.serviceModel or client
            ' section, or no endpoint matches. No error is raised in that case, so callers must
            ' check for Nothing.
            Me.EndpointAddress_ = Nothing
            Me.WSHttpBinding_ = Nothing

            If Not File.Exists(assembly_filename_config) Then
                Throw New FileNotFoundException(String.Format("ASSEMBLY FILE NOT FOUND {0}", assembly_filename_config))
            End If

            ' system.serviceModel must be a direct child of the root element. Malformed XML throws
            ' XmlException from Parse.
            Dim xmlRoot As XElement = XElement.Parse(System.IO.File.ReadAllText(assembly_filename_config, Encoding.UTF8)).Element("system.serviceModel")
            If (xmlRoot Is Nothing) Then Exit Sub

            Dim xmlServices As XElement = xmlRoot.Element("client")
            If (xmlServices Is Nothing) Then Exit Sub

            Dim xmlCollecion As List(Of XNode) = xmlServices.Nodes().ToList
            If (xmlCollecion.Count <= 0) Then Exit Sub

            For Each node As XNode In xmlCollecion    ' nodo (<endpoint>...</endpoint>)
                ' Comments and text nodes inside the client section are skipped.
                Dim xmlEndpoint As XElement = TryCast(node, XElement)
                If xmlEndpoint Is Nothing Then Continue For
                Try
                    ' The contract match ignores case, and the first matching endpoint wins. An
                    ' endpoint without a contract attribute throws here and is skipped by the
                    ' catch below.
                    If (xmlEndpoint.Attribute("contract").Value.Equals(contract_name, StringComparison.OrdinalIgnoreCase) = True) Then

                        ' establece el endpoit y el binding
                        Me.WSHttpBinding_ = Me.GetWSHttpBinding(Me.ReadAttributeValue(xmlEndpoint, "bindingConfiguration"))
                        ' The binding is assigned before the address. If the address cannot be
                        ' parsed, the catch below clears the binding again, and the search
                        ' continues with the next endpoint.
                        Me.EndpointAddress_ = Me.GetEndpointAddress(Me.ReadAttributeValue(xmlEndpoint, "address"))

                        Exit Sub
                    End If

                Catch ex As Exception
                    ' ignore all exceptions
                    Me.WSHttpBinding_ = Nothing
                End Try
            Next

        End Sub

        ' lee el valor de un atributo del elemento endpoint
        Private Function ReadAttributeValue(ByVal xml As XElement, ByVal attribute_name As String) As String
            Try
                Dim xmlAttribute As XAttribute = xml.Attribute(attribute_name)
                ' A missing attribute throws inside the Try. A blank one is normalised here. Both
                ' cases return an empty string.
                Return If(String.IsNullOrWhiteSpace(xmlAttribute.Value), String.Empty, xmlAttribute.Value)
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
        'crea el wshttpClient
        Private Function GetWSHttpBinding(ByVal binding_name As String) As WSHttpBinding
            Dim return_value As New WSHttpBinding
            With return_value
                .Name = binding_name
                ' TransportWithMessageCredential needs an https address and sends a user name and
                ' password in the message. Only the name is taken from bindingConfiguration; no
                ' other binding settings are read from the file.
                .Security.Mode = SecurityMode.TransportWithMessageCredential
                .Security.Transport.ClientCredentialType = HttpClientCredentialType.None
                .Security.Message.ClientCredentialType = System.ServiceModel.MessageCredentialType.UserName
            End With
            Return return_value
        End Function
        'crea la address del web service
        Private Function GetEndpointAddress(ByVal URI_ As String) As EndpointAddress
            ' An empty or relative address throws UriFormatException. The caller's catch then
            ' ignores it.
            Return New EndpointAddress(New Uri(URI_), New AddressHeader() {})
        End Function
    End Class
#End Region
End Namespace
