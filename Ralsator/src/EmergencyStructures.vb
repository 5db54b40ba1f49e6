' Declares two settings layouts with no behavior: a per-day operation and difference record, and a
' system record of fan delay, day 1 and day 50 on/off values, and backup differences.
Imports DalnoMex

#Region "Declarations"
Public Structure EmergencySetting_Struct
    Dim Day As Short
    Dim Operation As Short
    Dim Diff As Single
End Structure
Public Structure Sys_EmergencySet_Struct
    Dim Fans_Delay As Byte
    Dim Dummy As Byte
    Dim MV_Day_1_On As Short
    Dim MV_Day_1_Off As Short
    Dim MV_Day_50_On As Short
    Dim MV_Day_50_Off As Short
    Dim Backup_Low_Diff As Single
    Dim Back_High_Diff As Single
End Structure
#End Region
