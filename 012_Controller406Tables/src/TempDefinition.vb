#Region " Temp Definition"
Public Class TempDefinition
    Inherits Controller_405_Tables.TempDefinition


    ''' <summary>
    ''' The values from 263 up are not device groups. GetSensorGroup casts an unmatched relay to
    ''' this enum, so its name becomes the language key suffix.
    ''' </summary>
    Private Enum Temp_Sensors_Groups
        None = 0
        Heaters = 1
        Rad_Heaters = 2
        Tunnels = 3
        Exh_Fan = 4
        Stir_Fan = 5
        Cool = 6
        Cool_Pad = 7
        Foggers = 8
        Curtains = 9
        Ext_Sys = 10
        Tunnel_Curtain = 11
        ATTIC = 263
        OUTSIDE = 264
        Third_BROOD = 265
        Second_BROOD = 266
        First_BROOD = 267
        FULL_HOUSE = 268
        NATURAL = 269
        TUNNEL_SETTING = 270
    End Enum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim row As Integer
        Dim temp As Short
        Dim val As Integer = 1
        Dim sensor_num As String = ""

        For row = 0 To Me.m_intTableTotalRows - 1
            ' The list ends at the first row whose device is 0 or less, and later rows are not
            ' filled.
            If Me.m_structTemperatureDefinition(row + 1).device > 0 Then

                ' The mask restarts at the first sensor bit on every row.
                val = 1

                For i = 1 To Me.NOF_SENSORS


                    ' Column i receives sensor i's flag, taken from the row's sensors bitmask
                    ' using the current mask val.
                    temp = (Me.m_structTemperatureDefinition(row + 1).sensors And val) / DalnoMex.Utilities.mul2(val)

                    dg_table.AddData(temp, row, i)
                Next
                ' Axis 5 curtain rows get their group label without a number suffix.
                If Me.m_structTemperatureDefinition(row + 1).device = modConsts.Relays.CURTAIN_OPEN_AXIS_5 _
                Or Me.m_structTemperatureDefinition(row + 1).device = modConsts.Relays.CURTAIN_CLOSE_AXIS_5 Then

                    dg_table(row, 0, -1) = Me.Language("Temp_def_" & Me.GetSensorGroup(Me.m_structTemperatureDefinition(row + 1).device, sensor_num))
                Else
                    dg_table(row, 0, -1) = Me.Language("Temp_def_" & Me.GetSensorGroup(Me.m_structTemperatureDefinition(row + 1).device, sensor_num)) & " " & sensor_num
                End If
            Else
                Exit For
            End If
        Next


    End Sub

    Private Function GetSensorGroup(ByVal sensor As modConsts.Relays, Optional ByRef sensor_num As String = "") As String
        Dim ret As String = ""
        ' The number suffix is the relay's enum name from its first digit on, lower-cased, with
        ' "low" and "_op" removed.
        Dim delimiters() As Char = New Char() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0"}
        Dim index As Integer
        ' Only relays up to LAMP_14 get a number. For any other relay, sensor_num keeps whatever
        ' value was passed in.
        If sensor > 0 And sensor <= modConsts.Relays.LAMP_14 Then
            index = sensor.ToString.IndexOfAny(delimiters)
            If index > -1 Then
                sensor_num = sensor.ToString.Substring(index)
            End If
        End If

        sensor_num = sensor_num.ToLower.Replace("low", "")
        sensor_num = sensor_num.ToLower.Replace("_op", "")

        ' Groups are matched on the relay value minus one against ranges of the relay enum.
        Select Case CShort(sensor) - 1
            Case modConsts.Relays.HEAT_1_LOW To modConsts.Relays.HEAT_16_LOW
                ret = Temp_Sensors_Groups.Heaters.ToString
            Case modConsts.Relays.RAD_HEAT_1_LOW To modConsts.Relays.RAD_HEAT_48_LOW
                ret = Temp_Sensors_Groups.Rad_Heaters.ToString
            Case modConsts.Relays.TUN_HEAT_1_LOW To modConsts.Relays.TUN_HEAT_20_LOW
                ret = Temp_Sensors_Groups.Tunnels.ToString
            Case modConsts.Relays.EXH_FAN_1_LOW To modConsts.Relays.EXH_FAN_10_LOW
                ret = Temp_Sensors_Groups.Exh_Fan.ToString
            Case modConsts.Relays.STIR_FAN_1_LOW To modConsts.Relays.STIR_FAN_15_LOW
                ret = Temp_Sensors_Groups.Stir_Fan.ToString
            Case modConsts.Relays.COOL_1_LOW To modConsts.Relays.COOL_4_LOW
                ret = Temp_Sensors_Groups.Cool.ToString
            Case modConsts.Relays.COOL_PAD_1_LOW To modConsts.Relays.COOL_PAD_4_LOW
                ret = Temp_Sensors_Groups.Cool_Pad.ToString
            Case modConsts.Relays.FOG_1_LOW To modConsts.Relays.FOG_4_LOW
                ret = Temp_Sensors_Groups.Foggers.ToString
            Case modConsts.Relays.CURTAIN_BOTH_1 To modConsts.Relays.CURTAIN_CLOSE_4
                ret = Temp_Sensors_Groups.Curtains.ToString
            Case modConsts.Relays.HOT_WATER_OP To modConsts.Relays.ROOF_COOLING_OP
                ret = Temp_Sensors_Groups.Ext_Sys.ToString
            Case modConsts.Relays.CURTAIN_BOTH_AXIS_5, modConsts.Relays.CURTAIN_OPEN_AXIS_5
                ret = Temp_Sensors_Groups.Tunnel_Curtain.ToString
            Case Else
                ' With no matching range, the relay value's name in Temp_Sensors_Groups is used. A
                ' value with no name there yields its number as text.
                ret = CType(sensor, TempDefinition.Temp_Sensors_Groups).ToString
        End Select

        Return ret
    End Function

 
End Class
#End Region
