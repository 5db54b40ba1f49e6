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
    ' Names of the Platinum Pro configurator (PlatinumPro/CyroTix).
    ControllerSystem = System
    ControllerProgramConfig = Program
    IoMap = DeviceMap
    ' The controller's signature table gives these three in the order system, program, IO map.
    Cooling = System
    Curve = Program
    Configuration = DeviceMap
End Enum
