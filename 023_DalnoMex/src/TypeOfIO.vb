Public Enum TypeOfIO As Byte
    Input = 0
    Output = 1
    ''' <summary>
    ''' NONE is not given a value, so it takes 2, after Output.
    ''' </summary>
    NONE
    Input_Device = Input
End Enum
