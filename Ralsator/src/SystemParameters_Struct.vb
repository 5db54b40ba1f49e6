' Groups the system parameter sub-structures in sequential memory layout. init picks the concrete
' static-pressure and curtains structures from the table version. It must run before Pressure or
' Curtains is used, since both are declared As Object and stay Nothing until then.
Imports System.Runtime.InteropServices
Imports DalnoMex

<StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> Public Structure SystemParameters_Struct
    Dim Temp_Curve As Sys_TempCurve_Struct '280480
    Dim Rad_Heat As Sys_RadiantHeaters_Struct
    Dim Vent_Level As Sys_VentLevels_Struct
    Dim Stir_Fan As Sys_StirFan_Struct
    ''' <summary>
    ''' Holds one of three static-pressure structure types, chosen by init.
    ''' </summary>
    Dim Pressure As Object ' Sys_StaticPressure_Struct
    Dim Cool_Pad As Sys_CoolPad_Struct
    Dim Foggers As Sys_Foggers_Struct
    Dim Humidity As Sys_Humidity_struct
    Dim Min_Max_Level As Sys_MinMaxLevel_Struct
    Dim Curtains As Object
    Dim Light As Sys_Light_Struct
    Dim ActiveSilo As Byte
    Dim Emergency As Sys_EmergencySet_Struct

    Dim AlarmMode As Byte
    Dim Min_Vent As Sys_MinVent_Struct
    Public Sub init(ByVal ver As TableVersion)
        Curtains = New Sys_CurtainsSetup_Struct '280480
        ' Example: version 8 skips this branch and gets Ver3 pressure with the base curtains;
        ' version 12 gets Ver5 pressure, and the base curtains are replaced with Ver7.
        If ver < 7 Then
            Pressure = New Sys_StaticPressure_Struct     ' ver4l
        ElseIf ver < 11 Then
            Pressure = New Sys_StaticPressure_Struct_Ver3 'ver6.5a
        ElseIf ver >= 11 Then
            Pressure = New Sys_StaticPressure_Struct_Ver5     ' ver9m
            Curtains = New Sys_CurtainsSetup_Struct_Ver7    '280480
        End If
    End Sub

End Structure
