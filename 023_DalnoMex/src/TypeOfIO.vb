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
    ''' Inputs and outputs together (025 asks a device group's size over both).
    ''' </summary>
    Both = 3
End Enum
