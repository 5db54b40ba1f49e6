Option Explicit On
Imports SolnoLio
''' <summary>
''' Shared hardware limits and sizes for the controller tables.
''' </summary>
Public Module modConsts
    Public Const MAX_DAY As Short = 501
    Public Const MAX_DAY_NEW As Short = 360

    Public Const MAX_DAY_VER11 As Short = 299

    'Relay layout depends on the HW controller version
    Public Const RELAY_LAYOUT As Integer = 28 ' Version 1 to 3


    'Version 4 the heater indexes changed
    Public Const RELAY_LAYOUT_HP As Integer = 32 'version 4 and up

    'Base numbers for A_D conversion used to set the next format percent values RH_sp_OptOff*
    Public Const AD_HUM As Double = 2.55
    Public Const A_D_multiplier As Double = 5.1 'version 2.1

    Public Const TOTAL_STIR_FAN As Short = 15
    Public Const SENSORS_NUM As Short = 18
    Public Const SENSORS_NUM_VER4 As Short = 19
    Public Const TOTAL_HEATERS As Short = 6
    Public Const TOTAL_RAD_HEATERS As Short = 8
    Public Const TOTAL_CURTAINS As Short = 4
    Public Const TOTAL_LIGHT As Short = 1
    Public Const MAX_SCREEN_ROW As Short = 23
    Public Const TOTAL_EXT_SYS As Short = 4
    Public Const ALARM_TYPE As Short = 121
    Public Const CURVE_SIZE As Short = 30

    ''' <summary>
    ''' Minor version 13 and up uses NewLast100Weights alone. Earlier versions use Last_100_Weights
    ''' and also append a WeightPointer table to RelatedTables, so the caller must pass a list.
    ''' Example: minor version 12 returns Last_100_Weights and adds one entry.
    ''' </summary>
    Public Function Last100WeightsFactory( _
            ByVal ControllerVersionMinor As Short, _
            ByRef RelatedTables As List(Of Object)) As cAC2000Table
        If ControllerVersionMinor >= 13 Then
            Return New NewLast100Weights
        Else
            RelatedTables.Add(New WeightPointer)
            Return New Last_100_Weights
        End If
    End Function

End Module
