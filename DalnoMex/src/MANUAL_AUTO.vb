''' <summary>
''' Byte mode flag, with AUTO 0 and MANUAL 1.
''' </summary>
Public Enum MANUAL_AUTO As Byte
    AUTO = 0
    MANUAL = 1
End Enum
