' Finds one device by serial number in an account's device list and turns its record into an IP
' address and port to connect to. GetIChipData stores its inputs and has cInternetConnection fetch
' the list. ParseIChipData then walks the records and picks a listed LTCP address; when the
' device's own IP is public, it uses that IP with port 5000 instead. Results pass from
' ParseIChipData to GetIChipData through m_IPAddress and m_intPortNumber, and failures through
' m_objError, which ErrorInfo exposes.
Imports IPNetworkType = System.Net
Imports System.Net

Public Class clsIchip

#Region "Data Member"
    Private m_objIChipConnector As New cInternetConnection

    Private m_strIChipSerialNumber As String
    Private m_strAccountName As String
    Private m_strAccountPassword As String
    Private m_strServerURL As String

    Private m_strFarmName As String

    Private m_IPAddress As System.Net.IPAddress = Nothing
    Private m_intPortNumber As Integer

    Private m_objError As CommunicarionErrorInfo
    Private m_objIChipData As ChipData 'to keep the last found one 
#End Region

#Region "Properties"
    Public ReadOnly Property ErrorInfo() As CommunicarionErrorInfo
        Get
            Return m_objError
        End Get
    End Property
#End Region

    Private Enum IP_NETWORK_TYPE
        PUBLIC_NET
        PRIVATE_NET
    End Enum

#Region "Methods"


    ''' <summary>
    ''' Stops at the first record whose serial number contains the requested one, ignoring case. A
    ''' partial serial such as "12" therefore matches "AB1234", and later records are never checked,
    ''' even when the first match is offline.
    ''' </summary>
    Private Function ParseIChipData() As Boolean
        Dim IpNetwork As IP_NETWORK_TYPE = IP_NETWORK_TYPE.PRIVATE_NET
        Dim strIPPort() As String

        Dim intIP As Long

        For intIndex As Integer = 0 To m_objIChipConnector.Count - 1

            m_objIChipData = m_objIChipConnector.Item(intIndex)

            If m_objIChipData.SerialNumber.ToLower.Contains(m_strIChipSerialNumber.ToLower) Then

                If m_objIChipData.ONLINE = True And m_objIChipData.SNETConnected = False Then

                    ' IPAddress.Address packs the first octet into the lowest byte, which is the
                    ' layout CheckIPNetworkType reads.
                    intIP = System.Net.IPAddress.Parse(m_objIChipData.IP).Address

                    IpNetwork = CheckIPNetworkType(intIP)
                    strIPPort = New String() {"", ""}

                    If ValidIP(m_objIChipData.LTCP1Address) Then
                        strIPPort = m_objIChipData.LTCP1Address.Split(":")
                    ElseIf ValidIP(m_objIChipData.LTCP2Address) Then
                        strIPPort = m_objIChipData.LTCP2Address.Split(":")
                    Else
                        SetError("ParseIChipData", CommunicationErrorCodes.CE_InternetDeviceIPEmpty)
                        Return False
                    End If

                    If IpNetwork = IP_NETWORK_TYPE.PUBLIC_NET Then

                        strIPPort(0) = m_objIChipData.IP


                        strIPPort(1) = 5000

                    End If


                    'store the data for return
                    m_IPAddress = System.Net.IPAddress.Parse(strIPPort(0))
                    m_intPortNumber = strIPPort(1)

                    Return True
                Else 'Ichip is off line or SNET connected
                    ' The offline code is written first and then replaced by the SNET code when
                    ' the device is online, so an online SNET-connected device reports
                    ' SNETConnected and an offline one reports Offline.
                    SetError("ParseIChipData", CommunicationErrorCodes.CE_InternetDeviceOffline)
                    If m_objIChipData.ONLINE Then
                        SetError("ParseIChipData", CommunicationErrorCodes.CE_InternetSNETConnected)
                    End If
                    Return False
                End If

            End If
        Next

        ' Reached when no serial number matched, including when the list is empty.
        SetError("ParseIChipData", CommunicationErrorCodes.CE_InternetDeviceNotFound)

        Return False

    End Function

    Private Function CheckIPNetworkType(ByVal IPAddress As Long) As IP_NETWORK_TYPE
        Dim lngFirst As Long = IPAddress And &HFFL
        Dim lngSecond As Long = (IPAddress >> 8) And &HFFL
        If lngFirst = 10L OrElse
            (lngFirst = 172L AndAlso lngSecond >= 16L AndAlso lngSecond <= 31L) OrElse
            (lngFirst = 192L AndAlso lngSecond = 168L) OrElse
            lngFirst = 127L OrElse
            (lngFirst = 169L AndAlso lngSecond = 254L) Then

            Return IP_NETWORK_TYPE.PRIVATE_NET
        Else
            Return IP_NETWORK_TYPE.PUBLIC_NET
        End If

    End Function

    ''' <summary>
    ''' VB string comparison treats Nothing like "", so a missing address is rejected as well as an
    ''' empty one or one containing 0.0.0.0.
    ''' </summary>
    Private Function ValidIP(ByVal IP As String) As Boolean
        If IP <> "" AndAlso Not IP.Contains("0.0.0.0") Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub SetError(ByVal FunctionName As String, ByVal ErrorCode As CommunicationErrorCodes, Optional ByVal ErrorDescription As String = "")
        m_objError.ErrorCode = ErrorCode
        m_objError.FunctionName = FunctionName
    End Sub
#End Region

#Region "Class Interface"
    ''' <summary>
    ''' Returns True and fills both ByRef outputs only on success; on failure the outputs keep the
    ''' caller's values, and ErrorInfo holds the error code along with the account, password, serial
    ''' and connection type.
    ''' </summary>
    Public Function GetIChipData(ByVal _strIChipSerialNumber As String, ByVal _strAccountName As String, ByVal _strAccountPassword As String, _
                                 ByVal _strServerURL As String, ByRef _IPAddress As System.Net.IPAddress, ByRef _PortNumber As Integer) As Boolean
        m_strIChipSerialNumber = _strIChipSerialNumber
        m_strAccountName = _strAccountName
        m_strAccountPassword = _strAccountPassword
        m_strServerURL = _strServerURL

        m_objError.ConnectionType = TransportersType.Internet
        m_objError.Account = m_strAccountName
        m_objError.PWD = m_strAccountPassword
        m_objError.InternetDeviceSN = m_strIChipSerialNumber
        'This function retreiving the data of all i chip devices and parsing them to find the iChip for the user connection
        ' Iterate throw all iClip devices to find the needed one by IChipSerial Number

        Dim GetIChipDataResult As Boolean = False

        If m_objIChipConnector.GetAll(_strAccountName, _strAccountPassword, _strServerURL) Then

            If ParseIChipData() Then
                _IPAddress = m_IPAddress
                _PortNumber = m_intPortNumber
                GetIChipDataResult = True
            End If
        Else 'internet connector error
            ' Takes over the connector's error record and sets the context fields on it again,
            ' since the connector fills in only the URL, function, code and description.
            m_objError = m_objIChipConnector.ErrorInfo
            m_objError.ConnectionType = TransportersType.Internet
            m_objError.Account = m_strAccountName
            m_objError.PWD = m_strAccountPassword
            m_objError.InternetDeviceSN = m_strIChipSerialNumber
        End If

        Return GetIChipDataResult

    End Function

#End Region

   
End Class
