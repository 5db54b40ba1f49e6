' Fills a temperature-definition grid with one row per device entry. Column 0 gets a localized
' group name, plus the device's number where it has one, and columns 1 through NOF_SENSORS get one
' flag per sensor. GetSensorGroup maps a relay code to a group through fixed ranges and returns
' the numeric suffix of the relay's enum name through its ByRef argument. The private enum
' supplies the group names that complete the language keys.
Imports DalnoMex
Public Class TempDefinition
    Inherits Ralsator.TempDefinition
#Region "Methods"
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Virtual function that converts the data from a specific object into a target DataGrid
    ''' </summary>
    ''' <param name="dg_table">The target datagrid to update</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim sensors_of_rel0 As Integer = 1
        Dim sensor_num As String = ""
        Dim i, j As Integer
        For i = 0 To m_intTableTotalRows - 1
            ' Rows stop at the first entry whose device is zero or less, so no entry after it is
            ' shown.
            If temp_definition_ver7(i + 1).device > 0 Then

                sensors_of_rel0 = 1
                ' Reset for each row because GetSensorGroup only overwrites it when the device
                ' lies in 1..174 and its enum name contains a digit. Without the reset, the
                ' previous row's number would carry over.
                sensor_num = ""
                For j = 1 To NOF_SENSORS
                    Dim sensorBit As Short = CShort((temp_definition_ver7(i + 1).sensors And sensors_of_rel0) / mul2(sensors_of_rel0))
                    dg_table.AddData(sensorBit, i, j)
                Next
                ' Devices 134 and 135 fall into the Tunnel_Curtain range in GetSensorGroup, and
                ' their row name is shown without a number.
                If temp_definition_ver7(i + 1).device = 134 Or temp_definition_ver7(i + 1).device = 135 Then
                    dg_table(i, 0) = Language("Temp_def_" & GetSensorGroup(CType(temp_definition_ver7(i + 1).device, modConsts.Relays), sensor_num))
                Else
                    dg_table(i, 0) = Language("Temp_def_" & GetSensorGroup(CType(temp_definition_ver7(i + 1).device, modConsts.Relays), sensor_num)) & " " & sensor_num

                End If
            Else
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Takes the text from the first digit onward of the relay's enum name, lowercased, with "low"
    ''' and "_op" removed. For example, a name ending in "2_op" yields "2".
    ''' </summary>
    Private Function GetSensorGroup(ByVal sensor As modConsts.Relays, Optional ByRef sensor_num As String = "") As String
        Dim chars As Char() = {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c}
        Dim res As String = ""
        Dim i As Integer
        If sensor > 0 And sensor <= 174 Then
            i = sensor.ToString.IndexOfAny(chars)
            If i > -1 Then sensor_num = sensor.ToString.Substring(i)
        End If
        sensor_num = sensor_num.ToLower.Replace("low", "")
        sensor_num = sensor_num.ToLower.Replace("_op", "")
        ' The ranges apply to sensor minus one. Device 1 gives 0, which is Heaters. Device 17
        ' gives 16, which is Rad_Heaters. Device 134 gives 133, which is Tunnel_Curtain.
        Select Case CShort(CShort(sensor) - 1)
            Case 0 To 15
                res = Temp_Sensors_Groups.Heaters.ToString
            Case 16 To 63
                res = Temp_Sensors_Groups.Rad_Heaters.ToString
            Case 64 To 83
                res = Temp_Sensors_Groups.Tunnels.ToString
            Case 84 To 93
                res = Temp_Sensors_Groups.Exh_Fan.ToString
            Case 94 To 108
                res = Temp_Sensors_Groups.Stir_Fan.ToString
            Case 109 To 112
                res = Temp_Sensors_Groups.Cool.ToString
            Case 113 To 116
                res = Temp_Sensors_Groups.Cool_Pad.ToString
            Case 117 To 120
                res = Temp_Sensors_Groups.Foggers.ToString
            Case 121 To 128
                res = Temp_Sensors_Groups.Curtains.ToString
            Case 129 To 132 'Ext_sys_1 to Ext_sys_4
                res = Temp_Sensors_Groups.Ext_Sys.ToString
            Case 133 To 134 '//tunnel _curtain and Side_tunnel_curtain
                res = Temp_Sensors_Groups.Tunnel_Curtain.ToString
            ' For other codes, the device value itself is converted to the enum. A value matching
            ' a named member gives its name, and any other value gives its number as text.
            Case Else
                res = CType(sensor, Temp_Sensors_Groups).ToString
        End Select

        Return res
    End Function
#End Region
    Private Enum Temp_Sensors_Groups As Integer
        None = 0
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
        ''' Members from 259 on are reached only through Case Else, which maps device code 259 to
        ''' ATTIC, 260 to OUTSIDE, and so on in order.
        ''' </summary>
        ATTIC = 259
        OUTSIDE
        Third_BROOD
        Second_BROOD
        First_BROOD
        FULL_HOUSE
        NATURAL
        TUNNEL_SETTING
    End Enum
End Class
