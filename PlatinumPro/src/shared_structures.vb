' Declares fixed byte layouts for controller records. Sequential layout with Pack:=1 places each
' field right after the previous one with no padding, so field order and sizes alone set every
' offset. Explicit dummy bytes keep later Short fields on even offsets.
#Region " Imports "
Imports System.Runtime.InteropServices
#End Region
<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Structure Serial_Struct
    Dim Baud_Rate As Byte
    Dim Identity As Byte
End Structure

''' <summary>
''' Fans_Delay at 0 and Dummy at 1 put the four Shorts at 2, 4, 6 and 8 and the Singles at 10 and
''' 14, for 18 bytes in all.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1)> _
     Public Structure Sys_EmergencySet_Struct
    Dim Fans_Delay As Byte
    Dim Dummy As Byte ' Fix for Alignment Word
    Dim MV_Day_1_On As Short
    Dim MV_Day_1_Off As Short
    Dim MV_Day_50_On As Short
    Dim MV_Day_50_Off As Short
    Dim Backup_Low_Diff As Single
    Dim Back_High_Diff As Single
End Structure

#Region " System Menu "
''' <summary>
''' Four bytes put adjust_time at offset 4, for 6 bytes in all.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Public Structure Sys_FeedersAndDrinkers_Struct
    Dim feed_of_line As Byte
    Dim feeder_time As Byte
    Dim drinker_time As Byte
    Dim feed_line_time As Byte
    Dim adjust_time As Short
End Structure

<StructLayout(LayoutKind.Sequential, Pack:=1)> Structure ExtraSystems_Struct
    Dim Start_Time As Short
    Dim End_time As Short
    Dim From_Hum As Short
    Dim To_Hum As Short
    Dim On_Sec As Short
    Dim Off_Sec As Short
    Dim From_Temp As Single
    Dim To_Temp As Single
End Structure

''' <summary>
''' The Short day sits at 0, feeder at 2 and dummy at 3, so drinker and feed_line fall at 4 and 6,
''' for 8 bytes in all.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1)> Structure FeederAndDrinkers_Struct
    Dim day As Short
    Dim feeder As Byte
    Dim dummy As Byte
    Dim drinker As Short
    Dim feed_line As Short
End Structure
''' <summary>
''' Day at 0, the three level bytes at 2 to 4 and dummy at 5 make a 6-byte record.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Friend Structure MinMaxLevelDay_Struct
    Dim Day As Short
    Dim cold_min As Byte
    Dim min As Byte
    Dim max As Byte
    Dim dummy As Byte ' Fix for Alignment Work
End Structure

<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Friend Structure Tunnel_Struct
    Dim LowTarget As Single
    Dim HighTarget As Single
    Dim LowAlarm As Single
    Dim HighAlarm As Single
End Structure

<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Friend Structure Attic_Struct
    Dim LowTarget As Single
    Dim HighTarget As Single
End Structure

''' <summary>
''' Six Shorts fill 12 bytes, so From_Temp sits at offset 12 and the record is 16 bytes.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Friend Structure CoolPad_Struct
    Dim Day As Short
    Dim start As Short
    Dim P_End As Short
    Dim To_Hum As Short
    Dim P_On As Short
    Dim Off As Short
    Dim From_Temp As Single
End Structure

<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Friend Structure MinimumVentTimer_Struct
    Dim Day As Short
    Dim Onn As Short
    Dim Off As Short
    Dim curtains_min As Byte
    Dim curtains_max As Byte
End Structure

<StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
Structure MinMaxLevelByTime_Struct
    Dim min As Byte
    Dim max As Byte
    Dim From As Short
End Structure
#End Region
