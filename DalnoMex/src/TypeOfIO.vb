Public Enum TypeOfIO As Byte
    Input = 0
    Output = 1
    ''' <summary>
    ''' NONE is not given a value, so it takes 2, after Output.
    ''' </summary>
    NONE
    Input_Device = Input
    IO_Output = Output
    ''' <summary>
    ''' Inputs and outputs together (CyroTix asks a device group's size over both).
    ''' </summary>
    Both = 3
    ' Names the PlatinumPro tables use.
    RELAY = Output
    Hardware_Index = Output
    eOutput = Output
    Output_Device = Output
    DO_Type = Output
    eTypeRelayOut = Output
    TYPE_OUTPUT = Output
    AnalogOutput = Output
    ANALOG_OUTPUT = Output
    type_DigitalInput = Output
    EIO = Input
    kindAI = Input
    Group_EnumType = NONE
    DURATION_INPUT = NONE
    ' Names the PlatinumPro tables before M use, by the device list their group sits in.
    General = Input
    Inputs = Input
    DI_OR_AI = Input
    DO_OR_AO = Output
    [IN] = Input
    All = Output
    IO = Output
    DIGITAL_OUTPUT = Output
    Analog = Output
    WriteRead = Input
    Input_Output_Card = Output
    OUT = Output
    Outputs = Output
    ' Names of the Platinum Pro tables (PlatinumPro): a bank is no list, its group is looked up in its own list (Silo output, Auger input).
    FirstBank = 4
    SecondBank = FirstBank
    in_out = Input
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    IO_Input = Input
    Virtual = Output
End Enum
