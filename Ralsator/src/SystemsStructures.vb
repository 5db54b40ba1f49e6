' Declares value-only structures for cool pad, attic pressure, control mode, humidity treatment,
' light status, minimum/maximum levels, minimum ventilation timer, pressure and relay layout
' settings; none of them has methods.
Imports DalnoMex

#Region "Declarations"

Friend Structure CoolPad_Struct
    Dim Day As Short
    Dim start As Short
    Dim P_End As Short
    Dim To_Hum As Short     'From cooling or Humidity offset
    Dim P_On As Short
    Dim Off As Short
    Dim From_Temp As Single
End Structure
Friend Structure AtticPressure_Struct
    Dim LowTarget As Single
    Dim HighTarget As Single
End Structure
Friend Structure ControlMode_Struct
    Dim House_Mode As Byte
    Dim Temp_Curve As Byte
    Dim Min_Vent As Byte
    Dim Ntrl_Vent As Byte
    Dim Tunnel As Byte
    Dim Min_Max As Byte
    Dim Empty_House As Byte
End Structure
Friend Structure HumidityTreatment_Struct
    Dim Day As Short
    Dim Target As Short
    Dim Duration As Short
    Dim _On As Short
End Structure
Friend Structure LightStatus_Struct
    Dim I_Old As Single
    Dim I_New As Single
    Dim I_Now As Single
End Structure
Friend Structure MinMaxLevelByTime_Struct
    Dim min As Byte
    Dim max As Byte
    Dim From As Short
End Structure
''' <summary>
''' dummy is a spare byte that rounds the four Byte fields after the Short Day up to four bytes.
''' </summary>
Friend Structure MinMaxLevelDay_Struct
    Dim Day As Short
    Dim cold_min As Byte
    Dim min As Byte
    Dim max As Byte
    Dim dummy As Byte
End Structure
Friend Structure MinMaxLevelWeight_Struct
    Dim min As Byte
    Dim max As Byte
    Dim Day As Short
    Dim MinAirPerKgCold As Single
    Dim MinAirPerKgWarm As Single
End Structure
''' <summary>
''' Curtain_Min and Curtain_Max are bytes (0 to 255), while the timer values are Short.
''' </summary>
Friend Structure MinimumVentTimer_Struct
    Dim Day As Short
    Dim _On As Short
    Dim Off As Short
    Dim Curtain_Min As Byte
    Dim Curtain_Max As Byte
End Structure
Friend Structure PressureStandard_Struct
    Dim Low_Set As Single
    Dim High_Set As Single
    Dim Low_Alarm As Single
    Dim High_Alarm As Single
End Structure
Friend Structure RelayLayout_Struct
    Dim Func As Byte
    Dim Mode As Byte
End Structure
''' <summary>
''' Has the same fields as RelayLayout_Struct but typed as Short, so Func and Mode can hold values
''' above the Byte limit of 255.
''' </summary>
Friend Structure RelayLayout_Struct_Ver8
    Dim Func As Short
    Dim Mode As Short
End Structure

#End Region
