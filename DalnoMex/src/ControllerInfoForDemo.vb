''' <summary>
''' Bundles controller info with vent mode, scale mode, protocol version and byte order; the full
''' constructor fills them, the empty one leaves defaults.
''' </summary>
Public Class ControllerInfoForDemo
    ''' <summary>
    ''' Created with the object, so even the empty constructor leaves a usable ControllerInfo.
    ''' </summary>
    Public ControllerData As New ControllerInfo
    Public VentMode As String
    Public ScaleMode As String
    Public IsBigEndian As Boolean
    Public ProtocolVersion As Integer

    ''' <summary>
    ''' Neither constructor sets these, so they stay zero until assigned.
    ''' </summary>
    Public communication_major_version As Byte
    Public communication_minor_version As Byte
    Public communication_revision_version As Byte

    Sub New(ByVal ControllerInfo As ControllerInfo, ByVal fVentMode As String, ByVal fScaleMode As String, ByVal fProtocolVersion As Integer, ByVal fIsBigEndian As Boolean)
        ' The field's own instance receives the data; its reference is never replaced by the
        ' caller's.
        ControllerData.copy_exist_set(ControllerInfo)
        Me.VentMode = fVentMode
        Me.ScaleMode = fScaleMode
        Me.IsBigEndian = fIsBigEndian
        Me.ProtocolVersion = fProtocolVersion
    End Sub

    Sub New()
        'do nothing
    End Sub

End Class
