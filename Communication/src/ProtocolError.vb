#Region "Protocol Definitions"
''' <summary>
''' Values must match the codes the controller sends; an unlisted code still converts to this type
''' without error, so handlers need a default case.
''' </summary>
Public Enum ProtocolError
    NackNoError = &H0 'no error occured
    NoError = NackNoError
    None = NackNoError
    NackShiftOut = &HE 'Variable status does not allow for requested activation
    NackUnknown = &H70 'Unknown error.  Advanced remedy may be required
    NackAdd = &H74 'Variable address is invalid
    NackRange = &H75 'Byte offset to bit address is out of range
    NackBOF = &H76 'Bit doesn't exist (no such status bit)
    NackTimeout = &H77 'Hardware timeout
    NackID = &H78 'Unsupported status or variable ID
    NackHardware = &H79 'Hardware error
    NackReadOnly = &H7A 'Attempt to write to a read-only variable
    NackPassword = &H7B 'Password protection is enabled
    NackVersion = &H7C 'Version error on data being sent
    NackBlock = &H7D 'Block does not exist
    NackHeader = &H7E 'Variable type does not match
    NackBusy = &H7F 'Embedded device unable to respond (controller busy)
    NackIllegalReq = &H73
    NackChecksum = &H80
End Enum
#End Region
