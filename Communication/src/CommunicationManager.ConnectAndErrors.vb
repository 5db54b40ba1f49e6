' Connect passes the stored connection settings to the transporter and returns its result, or
' False when no transporter exists. Both SetError overloads end in the second one. It makes the
' given error info the current communication error, stamps it with the module, function and
' connection type, and writes its code and description to the logger.
Partial Public Class CommunicationManager

    'Open the connection of the created transporter; its result arrives through the ConnectionProcessComplete actions
    Public Function Connect(Optional ByVal _PhoneNumber As String = "") As Boolean
        If m_objTransporter Is Nothing Then
            Return False
        End If
        Return m_objTransporter.Connect(m_intWaitTimeForEstablishConnection, m_strRequestedPort, m_intRequestedPortBaudRate, m_enumTransporterHandshake, _PhoneNumber,
                                        m_strIChipSerialNumber, m_strTCPClientReceiveBufferSize, m_strInternetAccountName, m_strInternetAccountPassword,
                                        m_strServerURL, m_intServerAccessPortNumber)
    End Function

    'Keep the error in the communication error info and write it to the log
    Private Sub SetError(ByVal _ModuleName As String, ByVal _FunctionName As String, ByVal _ErrorCode As CommunicationErrorCodes, ByVal _ErrorDescription As String)
        Dim objErrorInfo As New CommunicarionErrorInfo(_ModuleName)
        objErrorInfo.ErrorCode = _ErrorCode
        objErrorInfo.ErrorDescription = _ErrorDescription
        SetError(_ModuleName, _FunctionName, objErrorInfo, _ErrorDescription)
    End Sub

    Private Sub SetError(ByVal _ModuleName As String, ByVal _FunctionName As String, ByVal _ErrorInfo As CommunicarionErrorInfo, ByVal _ErrorDescription As String)
        m_objCommunicationError = _ErrorInfo
        m_objCommunicationError.ModuleName = _ModuleName
        m_objCommunicationError.FunctionName = _FunctionName
        m_objCommunicationError.ConnectionType = m_enumTransporter
        ' An empty description keeps the text already in the error info. The first overload has
        ' already put that same text there.
        If _ErrorDescription <> "" Then m_objCommunicationError.ErrorDescription = _ErrorDescription
        ' The log line is built from the stored error, so it shows the code followed by the final
        ' description.
        m_objLogger.WriteErrorToLog(_ModuleName, _FunctionName, 0, 0, m_objCommunicationError.ErrorCode.ToString & " " & m_objCommunicationError.ErrorDescription, 0)
    End Sub

End Class
