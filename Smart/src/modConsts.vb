Module modConsts
    Public Const TOTAL_RELAYS As Short = 8
    Public Const TOTAL_TEMP_SENSOR As Short = 3
    Public Const TOTAL_ANALOG_OUT As Short = 4

    Public Const SM_CUR_POS As Short = 2
    ''' <summary>
    ''' History shows raw 10000 and 10100 temperatures and -10 humidity as not defined.
    ''' </summary>
    Public Const SM_NONE As Short = 10000
    Public Const SM_FAIL As Short = 10100
    Public Const SM_HUM_FAIL As Short = -10

    Public Const SM_TOTAL_CURTAIN As Byte = 2
    Public Const SM_NUM_FANS As Short = 8
    Public Const SM_HIS_SIZE As Short = 75
    ''' <summary>
    ''' Main screen temperatures that show as dashes: no sensor, failed sensor.
    ''' </summary>
    Public Const INVALID_VAL As Short = SM_NONE
    Public Const HIGH_TEMP As Short = SM_FAIL
    ''' <summary>
    ''' Command of the history index table (HistoryIndex).
    ''' </summary>
    Public Const clsHistoryIndexesCommandID As Integer = 14
    ''' <summary>
    ''' Number of device groups the setup block holds: ReceiveOnce sets 11 for table version 1 and
    ''' 12 (every DevicesGroups value) for version 2.
    ''' </summary>
    Public TOTAL_DEVICES_GROUPS As Integer = 12

End Module

''' <summary>
''' Relay outputs whose minimum vent position a curtain keeps (index into Min_Vent_Pos_ForFan).
''' </summary>
Public Enum eRelayOutputs2
    _A
    _B
    C
    D
    E
    _F
    _G
End Enum

''' <summary>
''' Command of the sensor history table (HistorySensors), between the setup block (12) and the
''' history index (14).
''' </summary>
Public Enum VelvonoCommandsSpecialTables
    sm_His = 13
End Enum

''' <summary>
''' Curve of the cycle table (enumSmartCurve): 2, 4 and 8 rows.
''' </summary>
Public Enum C_SMART_ENUM
    SMART_INC_FAN_CURVE = enumSmartCurve.Curve_1
    SMART_INC_FILL_CURVE = enumSmartCurve.Curve_2
    SMART_INC_STIR_CURVE = enumSmartCurve.Curve_3
End Enum
