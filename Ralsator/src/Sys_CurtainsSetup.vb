''' <summary>
''' Holds curtain setup values as public fields with no logic of their own. The Ver7 class below
''' repeats every field and shares no base type with this one, so values move between the two only
''' field by field.
''' </summary>
Public Class Sys_CurtainsSetup_Struct

    ''' <summary>
    ''' Byte fields accept 0 to 255; with Visual Basic's default overflow checking, assigning an
    ''' Integer such as 300 raises an OverflowException.
    ''' </summary>
    Public Step_Size As Byte
    Public Curtain_Step As Byte
    Public Stage_Delay As Byte
    Public CurtRelayLock As Byte
    Public Attic_To_Level As Byte
    Public Inlet2_Level As Byte
    Public Inlet2_Calib As Byte
    Public Attic_Stop_Fan As Byte
    Public Power_Up_Calib As Byte
    Public dummy As Byte
    ''' <summary>
    ''' Short fields accept -32768 to 32767 and can hold negatives, unlike the Byte fields above.
    ''' </summary>
    Public Attic_To_Day As Short
    Public Inlet2_Day As Short
    Public TR_Curt_Stop_Fan As Short
    Public Curt_Stop_Fan As Short
    Public TemperatureToDisableAttic As Single

End Class

Public Class Sys_CurtainsSetup_Struct_Ver7

    Public Step_Size As Byte
    Public Curtain_Step As Byte
    Public Stage_Delay As Byte
    Public CurtRelayLock As Byte
    Public Attic_To_Level As Byte
    Public Inlet2_Level As Byte
    Public Inlet2_Calib As Byte
    Public Attic_Stop_Fan As Byte
    Public Power_Up_Calib As Byte
    Public dummy As Byte
    Public Attic_To_Day As Short
    Public Inlet2_Day As Short
    Public TR_Curt_Stop_Fan As Short
    Public Curt_Stop_Fan As Short
    ''' <summary>
    ''' The Ver7 layout adds AtticFromTime and AtticToTime here, ahead of TemperatureToDisableAttic.
    ''' Every other field matches Sys_CurtainsSetup_Struct in name, type and order.
    ''' </summary>
    Public AtticFromTime As Short
    ''' <summary>
    ''' This field is also Short, with the same range as AtticFromTime.
    ''' </summary>
    Public AtticToTime As Short
    Public TemperatureToDisableAttic As Single

End Class
