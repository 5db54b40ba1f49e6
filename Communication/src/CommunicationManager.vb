Imports DalnoMex
Imports Communication.CyroTixProtocol
Imports System.Net.Sockets
Imports System.Net
Partial Public Class CommunicationManager

#Region "Delegates"
    Public Delegate Sub RequestToDisconnectEventHandler()
#End Region

#Region "Events"
    Public Event RequestToDisconnect As RequestToDisconnectEventHandler
#End Region


#Region "Structures"
    Private Structure ConsumersEventsHandlers
        Dim EventRequested As CommunicationEvents
        Dim EventsHandler As System.Action(Of Boolean)
    End Structure

    ''' <summary>
    ''' Pairs a callback with the event it listens for, so it can be registered once the transporter
    ''' exists.
    ''' </summary>
    Private Structure CommunicationAction
        Dim EventAction As System.Action(Of Boolean)
        Dim CommincationEvent As CommunicationEvents
    End Structure
#End Region

#Region "Class Memebers"
    Public m_strLoggerPath As String = My.Application.Info.DirectoryPath
    Private m_objLogger As Logger
    Private m_objConsumersEventsHandlers As List(Of ConsumersEventsHandlers) = New List(Of ConsumersEventsHandlers)
    Private m_objExternalEventManager As clsEventsManager
    Private m_objCommunicationError As CommunicarionErrorInfo
    Private m_listObjActions As List(Of CommunicationAction) = New List(Of CommunicationAction)
    Private m_boolDemoMode As Boolean
    Private m_enumRequestedProtocol As Protocols
    ''' <summary>
    ''' This block size is passed to both the protocol and the message assembly.
    ''' </summary>
    Private m_intProtocolBlockSize As Integer = 255
    Private m_objProtocol As Object = Nothing
    Private WithEvents m_objTransporter As ITransport
    Private m_objTansporterFactory As TransporterFactory
    Private m_intTransporterBaudrate As Integer = 9600
    Private m_enumTransporterHandshake As System.IO.Ports.Handshake = IO.Ports.Handshake.None
    Private m_enumTransporter As TransportersType = TransportersType.None
    Private m_intTransporterDelayTime As Integer = 3500
    Private m_intConnectionStatus As BaseTransport.Connection_Status = BaseTransport.Connection_Status.DISCONNECTED
    ''' <summary>
    ''' 90000 ms is 90 seconds; this wait time is passed only to the internet transporter.
    ''' </summary>
    Private m_intWaitTimeForEstablishConnection As Integer = 90000 'ms
    Private m_strPortInUse As String = ""
    Private m_intPortInUseBaudRate As Integer = 0
    Private m_strRequestedPort As String = ""
    Private m_intRequestedPortBaudRate As Integer = 0
    Private m_strIChipSerialNumber As String
    Private m_strTCPClientReceiveBufferSize As Integer
    Private m_strInternetAccountName As String
    Private m_strInternetAccountPassword As String
    Private m_strServerURL As String
    ''' <summary>
    ''' Indexed by the integer value of TransportersType, so it holds six entries for type values 0
    ''' to 5. A type value outside that range throws IndexOutOfRangeException in the property, the
    ''' constructor and CreateProtocol.
    ''' </summary>
    Private m_arrayIntDefaultTransporterDelayTime() As Integer = {0, 0, 3500, 3500, 0, 0}
    Private m_boolInitObject As Boolean = True
    Private m_intServerAccessPortNumber As Integer

    'Messages assembly class memeber, manage the communication activities in both directions:
    '1) Host initiate a communication - the user send a request and an be sure he will get an answer
    '2) A message is received in the port from the controller and the user will be notify about it.
    '   The message assembly will be use as well to assembly old messages that the host request in the past
    Private m_objMessageAssembly As MessageAssembly
#End Region

#Region "Properties"
    Public ReadOnly Property CommunicationError() As CommunicarionErrorInfo
        Get
            Return m_objCommunicationError
        End Get
    End Property
    ''' <summary>
    ''' Exposed as Object, so callers must cast it to use MessageAssembly members.
    ''' </summary>
    Public ReadOnly Property MessageAssembly() As Object
        Get
            Return m_objMessageAssembly
        End Get
    End Property
    Public WriteOnly Property SetDemoMode() As Boolean
        Set(value As Boolean)
            m_boolDemoMode = value
        End Set
    End Property
    Public Property ProtocolBlockSize() As Integer
        Get
            Return m_intProtocolBlockSize
        End Get
        Set(value As Integer)
            m_intProtocolBlockSize = value
        End Set
    End Property
    Public Property ConnectionType() As TransportersType
        Get
            Return m_enumTransporter
        End Get
        Set(ByVal value As TransportersType)
            m_enumTransporter = value
        End Set
    End Property
    Public ReadOnly Property PortStatus(Optional ByVal PortName As String = "") As Integer
        Get
            ' Returns 1 when no transporter exists; otherwise the transporter decides the status.
            If m_objTransporter Is Nothing Then
                Return 1
            End If
            Return m_objTransporter.PortStatus(PortName)
        End Get
    End Property
    Public ReadOnly Property PortInUse() As String
        Get
            Return m_strPortInUse
        End Get
    End Property
    Public ReadOnly Property PortInUseBaudRate() As Integer
        Get
            Return m_intPortInUseBaudRate
        End Get
    End Property
    'This baud rate will be use to create the transporter and afterwards to open the port
    'The user can change the default value in case any of his device is working in different speed
    Public Property TransporterBaudrate() As Integer
        Get
            Return m_intTransporterBaudrate
        End Get
        Set(value As Integer)
            m_intTransporterBaudrate = value
        End Set
    End Property
    'This property will define different delay time per different transporer type
    Public Property TransporterDelayTime(ByVal TransporterDeviceType As TransportersType) As Integer
        Get
            Return m_arrayIntDefaultTransporterDelayTime(TransporterDeviceType)
        End Get
        Set(value As Integer)
            m_arrayIntDefaultTransporterDelayTime(TransporterDeviceType) = value
        End Set
    End Property
    Public Property TransporterHandshake() As System.IO.Ports.Handshake
        Get
            Return m_enumTransporterHandshake
        End Get
        Set(value As System.IO.Ports.Handshake)
            m_enumTransporterHandshake = value
        End Set
    End Property
    ''' <summary>
    ''' ConnectionComplete also writes this status, so a value set here can be overwritten by the
    ''' next connection result.
    ''' </summary>
    Public Property ConnectionStatus() As Integer
        Get
            Return m_intConnectionStatus
        End Get
        Set(value As Integer)
            m_intConnectionStatus = value
        End Set
    End Property

#End Region


#Region "Public Methods"
    'This function init different members which might be change by the user in runtime before estabilishing the connection
    Private Sub InitTransporterRelatedMembers(ByVal _WaitTimeForEstablishConnection As Integer, _
                                              ByVal _PortName As String, ByVal _BaudRate As Integer, _
                                              ByVal _HandShake As IO.Ports.Handshake, _
                                              ByVal _IChipSerialNumber As String, _
                                              ByVal _TCPClientReceiveBufferSize As Integer, _
                                              ByVal _InternetAccountName As String, _
                                              ByVal _InternetAccountPassword As String, _
                                              ByVal _ServerURL As String)
        ' The same baud rate is stored both as the transporter rate and as the requested port
        ' rate.
        m_intTransporterBaudrate = _BaudRate
        m_enumTransporterHandshake = _HandShake
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection
        m_strRequestedPort = _PortName
        ' The requested port values are used to create the transporter and protocol. PortInUse and
        ' PortInUseBaudRate are separate and are cleared on disconnect.
        m_intRequestedPortBaudRate = _BaudRate
        m_strIChipSerialNumber = _IChipSerialNumber
        m_strTCPClientReceiveBufferSize = _TCPClientReceiveBufferSize
        m_strInternetAccountName = _InternetAccountName
        m_strInternetAccountPassword = _InternetAccountPassword
        m_strServerURL = _ServerURL

    End Sub
    'Overload - This function init different members which might be change by the user in runtime before estabilishing the connection, with the _ServerAccessPortNumber
    Private Sub InitTransporterRelatedMembers(ByVal _WaitTimeForEstablishConnection As Integer, _
                                          ByVal _PortName As String, ByVal _BaudRate As Integer, _
                                          ByVal _HandShake As IO.Ports.Handshake, _
                                          ByVal _IChipSerialNumber As String, _
                                          ByVal _TCPClientReceiveBufferSize As Integer, _
                                          ByVal _InternetAccountName As String, _
                                          ByVal _InternetAccountPassword As String, _
                                          ByVal _ServerURL As String, ByVal _ServerAccessPortNumber As Integer)
        m_intTransporterBaudrate = _BaudRate
        m_enumTransporterHandshake = _HandShake
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection
        m_strRequestedPort = _PortName
        m_intRequestedPortBaudRate = _BaudRate
        m_strIChipSerialNumber = _IChipSerialNumber
        m_strTCPClientReceiveBufferSize = _TCPClientReceiveBufferSize
        m_strInternetAccountName = _InternetAccountName
        m_strInternetAccountPassword = _InternetAccountPassword
        m_strServerURL = _ServerURL
        m_intServerAccessPortNumber = _ServerAccessPortNumber
    End Sub
    Private Sub AddCommunicationAction(ByVal _Action As System.Action(Of Boolean), _Event As CommunicationEvents)
        Dim Action As CommunicationAction = New CommunicationAction
        Action.CommincationEvent = _Event
        Action.EventAction = _Action
        ' CommunicationAction is a Structure, so Add stores a copy. Setting Action to Nothing
        ' afterwards does not change the entry in the list.
        m_listObjActions.Add(Action)
        Action = Nothing
    End Sub
    'This class main function will be use to init all communication relevant members
    Private Sub EstablishCommunicationComponents()

        'First create the transporter and open the port
        CreateTransportDevice(m_strRequestedPort, m_intRequestedPortBaudRate, _
                             m_enumTransporterHandshake, m_strIChipSerialNumber, _
                             m_strTCPClientReceiveBufferSize, m_strInternetAccountName, _
                             m_strInternetAccountPassword, m_strServerURL, m_intServerAccessPortNumber)

        'Exit sub if error during establish connection - do not continue with creating other relevant communication members (Like protocol)
        If ErrorOnEstablishingConnection() = True Then
            Exit Sub
        End If
        'Register the default client events handlers and if needed add the user custom events handlers
        If NoErrorOccur() Then
            ' Called without an action, this registers every stored action with the transporter.
            ' It must run after the transporter exists and after the constructor has added all the
            ' actions.
            RegisterClientCommunicationEventsHandlers(, CommunicationEvents.ConnectionProcessComplete)
            'The modem is dialed later through Connect with the farm's phone number
            If m_enumTransporter <> TransportersType.Modem Then Connect()
        End If

        'Create the requested protocol
        If NoErrorOccur() Then
            ' The protocol receives the transporter and its delay time, so it must be created
            ' after CreateTransportDevice.
            CreateProtocol(m_enumRequestedProtocol, m_objLogger.m_strLoggerPath, m_intProtocolBlockSize, _
                           m_strRequestedPort, m_intRequestedPortBaudRate)
        End If
        If NoErrorOccur() Then
            m_objMessageAssembly = New MessageAssembly(m_objProtocol, m_intProtocolBlockSize, m_objExternalEventManager, m_boolDemoMode)
        End If
        If NoErrorOccur() Then
            ' When the message assembly stops reading and writing, the physical port is
            ' disconnected.
            AddHandler m_objMessageAssembly.ReadWritePrecessStoped, AddressOf DisconnectConnection
        End If
    End Sub
    'This class function will be use to create the physic transporter class which wiil handle the Rx / Tx in the relevant port
    Private Sub CreateTransportDevice(ByVal _PortName As String, _
                                     ByVal _BaudRate As Integer, _
                                      ByVal _HandShake As IO.Ports.Handshake, _
                                      ByVal _IChipSerialNumber As String, _
                                      ByVal _TCPClientReceiveBufferSize As Integer, _
                                      ByVal _InternetAccountName As String, _
                                      ByVal _InternetAccountPassword As String, _
                                      ByVal _ServerURL As String, ByVal _ServerAccessPortNumber As Integer)
        Try
            ' A type with no Case, such as None, leaves the transporter as Nothing without setting
            ' an error. The registration step that follows then reports CE_General.
            Select Case m_enumTransporter
                Case TransportersType.Internet
                    CreateInternetTransporter(_IChipSerialNumber, _InternetAccountName, _InternetAccountPassword, _
                                              _ServerURL, _TCPClientReceiveBufferSize, m_intWaitTimeForEstablishConnection, _
                                              _ServerAccessPortNumber)
                Case TransportersType.Modem
                    CreateModemTransporter(_PortName, _BaudRate, _HandShake)
                Case TransportersType.Serial
                    CreateSerialTransporter(_PortName, _BaudRate)
            End Select
        Catch ex As Exception
            SetError("CommunicationManager", "CreateTransportDevice", CommunicationErrorCodes.CE_CreatingTransporter, ex.ToString)
        End Try
    End Sub
    'This class function will be use to create the protocol class which will handle the high level communication part
    'This will appear only on first lunch, and later only if the user would like to change the low level protocol. during runtime
    Private Sub CreateProtocol(ByVal _Protocol As Protocols, _
                               ByVal _LoggerPath As String, _
                               ByVal _ProtocolBlockSize As Integer, _
                               ByVal _PortName As String, _
                               ByVal _BaudRate As Integer)
        Try

            ' Any protocol value other than CyroTixProtocol leaves m_objProtocol as Nothing and
            ' sets no error.
            Select Case _Protocol

                Case Protocols.CyroTixProtocol
                    ' The delay passed in is the entry for the current transporter type, which the
                    ' constructor may have overridden.
                    m_objProtocol = New clsRNP(_ProtocolBlockSize, m_objTransporter, m_arrayIntDefaultTransporterDelayTime(m_enumTransporter), _
                                               m_enumTransporter.ToString, _PortName, _BaudRate, _LoggerPath, True)
            End Select
        Catch ex As Exception
            SetError("CreateProtocol", "CreateProtocol", CommunicationErrorCodes.CE_CreatingProtocol, ex.ToString)
        End Try
    End Sub
    'Return True if no communication error occured
    Private Function NoErrorOccur() As Boolean
        ' CE_None is the only code treated as success.
        If m_objCommunicationError.ErrorCode = CommunicationErrorCodes.CE_None Then
            Return True
        End If
        Return False
    End Function
    'Return True if communication error occure
    Private Function ErrorOnEstablishingConnection() As Boolean
        Return Not (NoErrorOccur)
    End Function
    'Handle the disconnection of the physical port
    Private Sub DisconnectConnection()
        If m_objTransporter Is Nothing Then
            Exit Sub
        End If
        ' This does nothing when no transporter was created.
        m_objTransporter.Disconnect()
    End Sub
    'This event marked as shutdown event and will get invoke whenever the physic port is disconnecting.
    'the function checked the event results and update live information based on the disconnect results
    Private Sub DisconnectionComplete(ByVal DisconnectSucceed As Boolean)
        ' Only a successful disconnect clears the port in use; after a failure, the previous port
        ' name and baud rate remain.
        If DisconnectSucceed = True Then
            m_strPortInUse = ""
            m_intPortInUseBaudRate = 0
        End If
    End Sub
    'This event will get invoke only when the connection of the physic communication port has failed or succed
    'if there is an error during the connection, this function will convert the transport error to comminication manager error
    Private Sub ConnectionComplete(ByVal ConnectSucceed As Boolean)
        ' A failed connection resets the status and converts the transport error code into a
        ' communication error code.
        If Not ConnectSucceed Then
            m_intConnectionStatus = BaseTransport.Connection_Status.DISCONNECTED
            m_objCommunicationError.ErrorCode = SetTransporterError()
        Else
            'Close the remote port in the server in case of Internet connection
            If m_enumTransporter = TransportersType.Internet Then
                ' On the internet transport, this sends the close request through the newly
                ' connected transporter before the status is set to CONNECTED.
                CloseRemotePortOnServer()
            End If
            m_intConnectionStatus = BaseTransport.Connection_Status.CONNECTED
        End If

    End Sub
    'This function will get invoke whenever transport error has occured, and it will be used to convert transport error code to comminication error code
    Private Function SetTransporterError() As CommunicationErrorCodes
        ' The transport error enumeration and CommunicationErrorCodes are aligned with a fixed
        ' offset of 12, so a transport error code 3 becomes communication error 15. Adding or
        ' reordering values in either enumeration changes this mapping.
        Return CType(m_objTransporter.ErrorCode + CommunicationErrorCodes.CE_TRANSPORTER_ERROR_CODES_START, CommunicationErrorCodes)
    End Function
    'Create and init all members which ned to be avilable to create internet transporter object
    Private Sub CreateInternetTransporter(ByVal _IChipSerialNumber As String, _
                               ByVal _InternetAccountName As String, _
                               ByVal _InternetAccountPassword As String, _
                               ByVal _ServerURL As String, _
                               ByVal _TCPClientReceiveBufferSize As Integer, _
                               ByVal _WaitTimeForEstablishConnection As Integer, ByVal _ServerAccessPortNumber As Integer)
        Dim boolResults As Boolean
        Dim intClientID As Integer
        Dim objIcip As clsIchip
        Dim objServerIPAddress As Net.IPAddress = Nothing
        Try
            objIcip = New clsIchip

            'If the user had supply the port number this will override the reading from the internet (web site)
            If _ServerAccessPortNumber > 0 Then
                ' Parse accepts only a literal IP address here. A host name throws
                ' FormatException, which the Catch below turns into CE_CreatingIntenetDevice.
                objServerIPAddress = Net.IPAddress.Parse(_ServerURL)
            End If

            'Get the ID of the server port (The number which will identify the specific low port in the server to which this class will listen)
            intClientID = _ServerAccessPortNumber
            boolResults = False
            ' The constructor default of -1 means no port was supplied, so the server address and
            ' client ID are fetched through the IChip lookup. A value of 0 skips both the address
            ' parse and the lookup, so CreateInternet receives a Nothing address and client ID 0.
            If intClientID < 0 Then
                ' Nothing compares equal to "" in Visual Basic, so a missing value is rejected the
                ' same way as an empty one. All three values are required for the lookup.
                If _IChipSerialNumber = "" Or _InternetAccountName = "" Or _InternetAccountPassword = "" Then
                    SetError("CommunicationManager", "CreateInternetTransporter", CommunicationErrorCodes.CE_InternetIncorrectConnectionParams, "")
                    Exit Sub
                Else

                    ' Only the password is masked in this log line; the serial number, account
                    ' name and server URL are written as given.
                    m_objLogger.WriteInfoToLog("CommunicationFactory", "CreateInternetTransporter", 0, 0, "Get IP Address and port number from the server (I Chip ID:" & _IChipSerialNumber & _
                                               ", Account name:" & _InternetAccountName & ", account PWD: " & "****" & ", server URL:" & _
                                               _ServerURL & ")", 0)

                    boolResults = objIcip.GetIChipData(_IChipSerialNumber, _InternetAccountName, _InternetAccountPassword, _ServerURL, _
                                                        objServerIPAddress, intClientID)

                    If Not boolResults Then
                        SetError("CommunicationManager", "CreateInternetTransporter", objIcip.ErrorInfo, "")
                        Exit Sub
                    End If
                End If
            End If
            'Create the physic transport object
            m_objTransporter = m_objTansporterFactory.CreateInternet(_TCPClientReceiveBufferSize, _
                                                                 objServerIPAddress, intClientID, _WaitTimeForEstablishConnection, m_objLogger.m_strLoggerPath)

            ' A Nothing result sets the error code directly, without the source and detail text
            ' that SetError records.
            If m_objTransporter Is Nothing Then
                m_objCommunicationError.ErrorCode = CommunicationErrorCodes.CE_CreatingIntenetDevice
            End If
        Catch ex As Exception
            SetError("CommunicationManager", "CreateInternetTransporter", CommunicationErrorCodes.CE_CreatingIntenetDevice, ex.ToString)
        End Try
    End Sub
    'Close the port in the server if close port is missing
    Private Sub CloseRemotePortOnServer()
        ' The request is the text R_, then the IChip serial number, then _1 and CRLF, encoded as
        ' ASCII.
        Dim stringData As String = "R_" & m_strIChipSerialNumber & "_1" + Microsoft.VisualBasic.vbCrLf
        Dim Data As [Byte]() = System.Text.Encoding.ASCII.GetBytes(stringData)
        m_objTransporter.Send(Data)
    End Sub
    'Create and init all members needs to create the modem transpoter
    Private Sub CreateModemTransporter(ByVal _PortName As String, ByVal _BaudRate As Integer, _
                                       ByVal _HandShake As IO.Ports.Handshake)
        Try

            m_objTransporter = m_objTansporterFactory.CreateModem(_PortName, m_objLogger.m_strLoggerPath, _BaudRate, _HandShake)

            ' Make sure Modem object was created.
            If m_objTransporter Is Nothing Then
                SetError("CommunicationManager", "CreateModemTransporter", CommunicationErrorCodes.CE_CreatingModemDevice, "")
            End If
        Catch ex As Exception
            SetError("CommunicationManager", "CreateModemTransporter", CommunicationErrorCodes.CE_CreatingModemDevice, ex.ToString)
        End Try
    End Sub
    'Create and init all members needs to create the serial tarnsporter class
    Private Sub CreateSerialTransporter(ByVal _PortName As String, ByVal _BaudRate As Integer)
        Try

            m_objTransporter = m_objTansporterFactory.CreateSerial(_PortName, _BaudRate, m_objLogger.m_strLoggerPath)

            ' Make sure Serial object was created.
            If m_objTransporter Is Nothing Then
                SetError("CommunicationManager", "CreateSerialTransporter", CommunicationErrorCodes.CE_CreatingSerialDevice, "")
            End If
        Catch ex As Exception
            SetError("CommunicationManager", "CreateSerialTransporter", CommunicationErrorCodes.CE_CreatingSerialDevice, ex.ToString)
        End Try
    End Sub
    'Close Physic port
    Public Sub Disconnect()
        'Request from the protocol library to sudden disconnect all devices
        'This action need to be done only in case of electricity or unpredicted power change
        m_objExternalEventManager.Raise_Event(clsEventsManager.Events.ControllerDisconnectRequest, Nothing)
    End Sub
    'Close the commincation port only
    Public Sub CloseCommunicationPort()
        ' Closes only the port; the protocol and message assembly objects are kept.
        m_objTransporter.ClosePort()
    End Sub
    'Ping is one of the few commands which can be examine even if the controller is not connected to the host.
    'It is good for that only command as well as the events message
    Public Function Ping(ByVal _ControllerID As Integer, ByRef _ProtocolVersion As Integer, ByRef _ControlleType As Integer, ByRef BigEndian As Boolean) As Boolean
        Try
            ' m_objProtocol is typed Object, so this call is late-bound. If no protocol was
            ' created, the call throws, the error is logged, and the function returns False.
            Return m_objProtocol.ping(_ControllerID, _ProtocolVersion, _ControlleType, BigEndian)
        Catch ex As Exception
            m_objLogger.WriteErrorToLog("CommunicationFactory", "PingController", 0, 0, ex.ToString, 0)
            Return False
        End Try
    End Function
#End Region

#Region "Add Action Area"
    'Allow the protocol library to register the action which it is interested to listen to
    Public Sub RegisterClientCommunicationEventsHandlers(Optional ByVal RequestedAction As System.Action(Of Boolean) = Nothing, _
                                                         Optional ByVal RequestEvent As CommunicationEvents = CommunicationEvents.ConnectionProcessComplete)
        Try
            If IsNothing(RequestedAction) Then
                ' Stored actions are registered in the order they were added.
                For Each myact As CommunicationAction In m_listObjActions
                    m_objTransporter.TransportEventsRegisterRequest(myact.EventAction, myact.CommincationEvent)
                Next
            Else
                m_objTransporter.TransportEventsRegisterRequest(RequestedAction, RequestEvent)
            End If
        Catch ex As Exception
            SetError("CommunicationManager", "RegisterClientCommunicationEventsHandlers", CommunicationErrorCodes.CE_General, ex.ToString)
        End Try
    End Sub
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal _Protocol As Protocols, _
                   ByVal _TransporterType As TransportersType, ByVal _TransporterDelayTime As Integer, _
                   ByVal _ConnectionComplete As System.Action(Of Boolean), _
                   ByVal _ConnectionShutdown As System.Action(Of Boolean), _
                   ByVal _DisconnectionComplete As System.Action(Of Boolean), _
                   ByVal _objExternalEventManager As clsEventsManager, ByVal _LoggerPath As String, _
                   ByRef CommunicationErrorCode As CommunicationErrorCodes, _
                   Optional ByVal _LoggerObject As Object = Nothing, Optional ByVal _ProtocolBlockSize As Integer = 255, _
                    Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, _
                    Optional ByVal _PortName As String = "COM1", Optional ByVal _BaudRate As Integer = 9600, _
                    Optional ByVal _HandShake As IO.Ports.Handshake = IO.Ports.Handshake.None, Optional ByVal _IChipSerialNumber As String = "", _
                    Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, Optional ByVal _InternetAccountName As String = "", Optional ByVal _InternetAccountPassword As String = "", Optional ByVal _ServerURL As String = "", Optional ByVal _ServerAccessPortNumber As Integer = -1)


        m_enumRequestedProtocol = _Protocol

        'Create the communication transport and protocol class object based on the relevant parameters
        'Listen to the transport events and define default register for the controller
        'establish the transpoter, variables are less relavant for now
        m_objTansporterFactory = New TransporterFactory
        m_objLogger = New Logger
        m_objLogger.LoggerPath() = _LoggerPath
        m_enumTransporter = _TransporterType
        m_objExternalEventManager = _objExternalEventManager
        m_intProtocolBlockSize = _ProtocolBlockSize
        ' Only the entry for the selected transporter type is replaced; the other types keep their
        ' defaults.
        m_arrayIntDefaultTransporterDelayTime(m_enumTransporter) = _TransporterDelayTime
        InitTransporterRelatedMembers(_WaitTimeForEstablishConnection, _PortName, _BaudRate, _
                                      _HandShake, _IChipSerialNumber, _
                                      _TCPClientReceiveBufferSize, _InternetAccountName, _
                                      _InternetAccountPassword, _ServerURL, _ServerAccessPortNumber)

        'Add to the list of action the user asked and this class need to be register too.
        'these action will get raise on an event basi meaning only if the specific event is raise the action will be triggered
        AddCommunicationAction(AddressOf ConnectionComplete, CommunicationEvents.ConnectionProcessComplete)
        AddCommunicationAction(_ConnectionComplete, CommunicationEvents.ConnectionProcessComplete)

        AddCommunicationAction(AddressOf DisconnectionComplete, CommunicationEvents.DisonnectionProcessComplete)
        AddCommunicationAction(_DisconnectionComplete, CommunicationEvents.DisonnectionProcessComplete)

        AddCommunicationAction(_ConnectionShutdown, CommunicationEvents.CennectionShutDown)

        EstablishCommunicationComponents()
        ' Creation errors are caught and stored rather than thrown, so this ByRef parameter is how
        ' the caller learns whether construction succeeded.
        CommunicationErrorCode = m_objCommunicationError.ErrorCode
        ' Marks the end of construction.
        m_boolInitObject = False
    End Sub
#End Region

End Class
