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
    ''' <summary>
    ''' No slot of its own: cSignature appends the signature after the ones read before.
    ''' </summary>
    Last = NONE
    ' Names of the Platinum Pro configurator (017/025).
    ControllerSystem = System
    ControllerProgramConfig = Program
    IoMap = DeviceMap
    Curve = 4
    Cooling = 5
    Configuration = 6
End Enum
