''' <summary>
''' Holds the enums that describe a connection from outside the transport layer: error codes,
''' status, consumer events, transport kinds and protocols. They take their values from declaration
''' order, so inserting a member renumbers all the members after it.
''' </summary>
Public Enum CommunicationErrorCodes
    CE_None = 0
    CE_CreatingTransporter '= 1
    CE_CreatingProtocol
    CE_CreatingFTP
    CE_ConnectionFailed
    CE_ConnectionAbort
    CE_ConnectionHangedup
    CE_General '= 7
    CE_CreatingIntenetDevice
    CE_ReceivingIChipData
    CE_CreatingModemDevice
    CE_CreatingSerialDevice
    'Transporters Error Codes::::
    CE_TRANSPORTER_ERROR_CODES_START
    ''' <summary>
    ''' From here to CE_ConnectionAbortedByUser, the members follow TransporterErrorsCodes in order.
    ''' Each CE value equals CE_TRANSPORTER_ERROR_CODES_START (12) plus the matching TE value; for
    ''' example, TE_ModemConnectionFailedDueToBusy is 5, and 12 + 5 = 17, which is
    ''' CE_ModemConnectionFailedDueToBusy.
    ''' </summary>
    CE_ComPortNotExist
    CE_ComPortAlreadyOpen
    CE_ModemFailedToInit
    CE_ModemConnectionFailedDueToNoCarriar
    CE_ModemConnectionFailedDueToBusy
    CE_ModemConnectionFailedDueToNoDialTone
    CE_ModemConnectionFailedDueToNoAnswer
    CE_ModemConnectionFailedDueToTimeout
    CE_ModemHungupFailed
    CE_ModemGeneralError
    CE_InternetTimeOut
    CE_InternetSocketClose
    CE_InvalidConnectionSetupParameters
    CE_ConnectionAbortedByUser
    CE_InternetDeviceOffline
    CE_InternetDeviceIPEmpty
    CE_InternetSNETConnected
    CE_InternetDeviceNotFound
    CE_InternetIncorrectConnectionParams
    CE_InternetFaildToConnectToServer
    CE_InternetFaildToGetAccountInfo
    CE_InternetAccountAccessError
    CE_InternetGeneralError
    CE_InternetErrorParsingIChipData
End Enum

Public Enum CommunicationStatus
    Connecting
    Connected
    Receiving
    Tansmiting
    Disconnecting
    Disconnected
    Idle
End Enum

''' <summary>
''' Values 0 to 3 match BaseTransport's TransportEvents. InvalidConnectionSetup, at 4, has no
''' counterpart there.
''' </summary>
Public Enum CommunicationEvents
    ConnectionProcessComplete
    DisonnectionProcessComplete
    RequestToDisconnectCommunication
    CennectionShutDown
    InvalidConnectionSetup
End Enum

Public Enum TransportersType
    None
    Serial
    Modem
    Internet
    Demo
    OffLine
    ''' <summary>
    ''' ChipType and ModemType are aliases equal to Internet (3) and Modem (2). IPType is 6.
    ''' </summary>
    ChipType = Internet
    ModemType = Modem
    ''' <summary>
    ''' Connection type of a farm reached at its own address and port (neither chip serial nor
    ''' phone); CommunicationManager connects it as Internet with that address and port.
    ''' </summary>
    IPType = OffLine + 1
End Enum

Public Enum Protocols
    CyroTixProtocol
End Enum
