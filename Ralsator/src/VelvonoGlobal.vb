#Region "Global Declarations"
''' <summary>
''' Any function that takes one Object and returns an Object can be bound to this delegate, so
''' callers can pass a conversion around without knowing the concrete types.
''' </summary>
Public Delegate Function ValueConvertor(ByVal ValToConvert As Object) As Object
#Region "Public Structures"

#Region "Curve Temperature"
''' <summary>
''' Fields declared with Dim inside a structure are Public, so every member of these structures can
''' be read and written directly.
''' </summary>
Public Structure TempTimerSettings_Struct
    Dim Stage As Byte
    Dim Timer As Byte
    Dim P_On As Single
    Dim Off As Single
End Structure
Public Structure TempReminder_Struct
    Dim Day As Short
    Dim temp As Short
End Structure
''' <summary>
''' With no access modifier this structure defaults to Friend and is visible only inside its
''' assembly; the same holds for the timer, tunnel pressure and test version structures.
''' </summary>
Structure TemperatureCurve_Struct
    Dim Day As Short
    Dim Vent As Single
    Dim Heat As Single
    Dim Cool As Single
    Dim Lo_Alarm As Single
    Dim Hi_Alarm As Single
End Structure
Public Structure TempDefinition_Struct_ver7
    Dim device As Short
    Dim sensors As Integer
End Structure
Structure TimerSettings_Struct
    Dim P_On As Short
    Dim Off As Short
End Structure
''' <summary>
''' Under the default sequential layout the four leading Bytes fill exactly four bytes, so the three
''' Shorts that follow need no padding.
''' </summary>
Public Structure Sys_Light_Struct
    Dim Sunrise As Byte
    Dim Sunset As Byte
    Dim Increase_Addition As Byte 'Param(399)
    Dim Dummy As Byte
    Dim Increase_Day As Short
    Dim Increase_Cycle As Short 'minutes
    Dim Increase_Time As Short 'minutes
End Structure

Public Structure Sys_MinVent_Struct
    Dim Curtain As Byte
End Structure

Public Structure Sys_MinMaxLevel_Struct
    Dim Temp_Choice As Byte
    Dim dum As Byte
    Dim Soft_Diff As Single
End Structure

Public Structure Sys_RadiantHeaters_Struct
    Dim Ignition_Rad_Time As Byte
    Dim Dummy As Byte
    Dim Rad_Diff As Single
    Dim High_Rad_Diff As Single
End Structure

Public Structure Sys_StirFan_Struct
    Dim StirFlag As Byte
    Dim Dummy As Byte
    Dim Stir_Dev As Short
    Dim stir_Duration As Short
End Structure

Public Structure Sys_TempCurve_Struct
    Dim Min_Tun_Fan_On As Byte
    Dim Min_Heater As Byte
    Dim Temp_Comp_Percent As Byte
    Dim Dummy As Byte
    Dim Offset As Single
    Dim Reminder As Single
    Dim Target_Hyst As Single
    Dim Heater_Hyst As Single
    Dim Fast_Cool_respond As Single
    Dim Non_Brood_diff As Single
End Structure

''' <summary>
''' The four Bytes and four Shorts take twelve bytes, so both Singles fall on four-byte boundaries
''' under sequential layout.
''' </summary>
Public Structure Sys_VentLevels_Struct
    Dim Max_levels As Byte
    Dim First_Tunnel_Level As Byte
    Dim Max_Fan_To_Tunnel As Byte  'Feb05 Param(485)
    Dim Dummy As Byte
    Dim High_Level_Delay As Short
    Dim Low_Level_Delay As Short
    Dim Cycle_Time_Sec As Short
    Dim Tunnel_Exit_Delay As Short
    Dim Diff_To_Exit_Tunnel As Single
    Dim T_Out_To_Exit_Tunnel As Single  'Feb05 Param(502)
End Structure

#End Region '<-- End of Curve Temperature

#Region "System Pressure"

Structure TunnelPressure_Struct
    Dim LowTarget As Single
    Dim HighTarget As Single
    Dim LowAlarm As Single
    Dim HighAlarm As Single
End Structure

#End Region ' <-- End of System Pressure

#Region "Bin1 - Day and cycle related parameters"

Public Structure WeekOfFlock_Struct
    ''' <summary>
    ''' Each part is a Byte, so every value held here, the year in yy included, is limited to 0
    ''' through 255.
    ''' </summary>
    Dim dd As Byte : Dim MM As Byte : Dim yy As Byte : Dim Day_Of_Week As Byte
End Structure

#End Region ' Bin1 - Day and cycle related parameters

#End Region ' Public Structures

#Region "OLD STRCTURES"

Structure TestVersion_Struct
    Dim com As UInt32
    Dim software As UInt32
End Structure
''' <summary>
''' This differs from the structure above only in com being a 16-bit UInt16 instead of a 32-bit
''' UInt32.
''' </summary>
Structure TestVersion1_Struct
    Dim com As UInt16
    Dim software As UInt32
End Structure

#End Region ' OLD STRCTURES
#End Region ' Global Declarations
