' Builds the three concrete transports behind the ITransport interface, passing each argument
' straight to the matching constructor. Callers get back only the interface, so they can use
' Internet, Modem or Serial links interchangeably.
Imports System.Net
Imports System.IO.Ports
Public Class TransporterFactory

    Function CreateInternet(ByVal _TCPClientReceiveBufferSize As Integer,
                            ByVal _ServerIPAddress As System.Net.IPAddress,
                            ByVal _ServerAccessPortNumber As Integer,
                            ByVal _WaitTimeForEstablishConnection As Integer,
                            ByVal _LoggerPath As String) As ITransport
        Return New Internet(_TCPClientReceiveBufferSize, _ServerIPAddress, _ServerAccessPortNumber, _WaitTimeForEstablishConnection, _LoggerPath)
    End Function

    ''' <summary>
    ''' Unless told otherwise, a modem opens at 115200 baud with no handshake. That differs from
    ''' Connect's 9600 baud default.
    ''' </summary>
    Function CreateModem(ByVal _PortName As String,
                         ByVal _LoggerPath As String,
                         Optional ByVal _BaudRate As Integer = 115200,
                         Optional ByVal _HandShake As System.IO.Ports.Handshake = IO.Ports.Handshake.None) As ITransport
        Return New Modem(_PortName, _LoggerPath, _BaudRate, _HandShake)
    End Function

    Function CreateSerial(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String) As ITransport
        Return New Serial(_PortName, _BaudRate, _LoggerPath)
    End Function

End Class
