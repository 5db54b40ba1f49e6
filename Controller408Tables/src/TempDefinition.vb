''' <summary>
''' Extends the inherited temperature definition table to 145 elements and adds sensor groups
''' numbered from 268 upward. GetSensorGroup names any sensor value through the local enum, but
''' hands values below 267 to the base class.
''' </summary>
Public Class TempDefinition
    Inherits Controller_406_Tables.TempDefinition


    Public Sub New()
        m_intNumberOfElementInTempDefinition = 145
    End Sub

    Protected Overrides Function GetSensorGroup(sensor As Short, Optional ByRef sensor_num As String = "") As String
        Dim group As String
        ' Values that are not enum members, such as 267, convert to their digits as text.
        group = CType(sensor, Temp_Sensors_Groups).ToString
        If sensor < 267 Then
            group = MyBase.GetSensorGroup(sensor, sensor_num)
        End If
        Return group
    End Function

    'Temp Device Logic
    Protected Enum Temp_Sensors_Groups
        None
        Heaters
        Rad_Heaters
        Tunnels
        Exh_Fan
        Stir_Fan
        Cool
        Cool_Pad
        Foggers
        Curtains
        Ext_Sys
        Tunnel_Curtain
        ''' <summary>
        ''' Members after EGG_ROOM continue from 268, so ATTIC is 269 and TUNNEL_SETTING is 275.
        ''' </summary>
        EGG_ROOM = 268
        ATTIC
        OUTSIDE
        Third_BROOD
        Second_BROOD
        First_BROOD
        FULL_HOUSE
        NATURAL
        TUNNEL_SETTING
    End Enum

End Class
