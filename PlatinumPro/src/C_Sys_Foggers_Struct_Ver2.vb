''' <summary>
''' Foggers set points of table version 2 (Sys_Foggers): the version 1 fields, the fogging
''' difference and the rotation flag, in the field order CopyDataVerVer2 sends.
''' </summary>
Public Structure Sys_Foggers_Struct_Ver2
    Dim Foog_Temp_Hyst As Single
    Dim Foog_Hum_Hyst As Single
    Dim Fogg_Diff As Single
    Dim FoggMinLevel As Byte
    Dim FoggMaxLevel As Byte
    Dim EnableRotation As Byte
End Structure
