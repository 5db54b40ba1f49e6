Public Enum SignatureType
    System
    Program
    ''' <summary>
    ''' Numbering restarts here, so MasterDB equals System (0) and TableDB equals Program (1).
    ''' </summary>
    MasterDB = 0
    TableDB
    DeviceMap
    NONE
End Enum
