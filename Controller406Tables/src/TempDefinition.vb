' Fills the temperature definition grid from the temp_definition_ver7 entries, starting at index
' 1. Column 0 gets a localized group label, usually followed by a relay number. Columns 1 to
' NOF_SENSORS get values derived from the entry's sensors bit mask. GetSensorGroup maps a relay
' code to a group name and pulls the number out of the relay's enum name. Filling stops at the
' first entry whose device is 0 or less.
#Region " Temp Definition"
Public Class TempDefinition
    Inherits Controller_405_Tables.TempDefinition


    ''' <summary>
    ''' GetSensorGroup's Case Else casts the relay code straight to this enum. A code from 263 to
    ''' 270 therefore yields one of the names here, and a code not defined here yields its number as
    ''' text.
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

    ''' <summary>
    ''' Number of device entries the controller's temperature definition holds; setting it sizes the
    ''' entry array.
    ''' </summary>
    Protected Property m_intNumberOfElementInTempDefinition As Integer
        Get
            Return temp_definition_ver7.Length
        End Get
        Set(value As Integer)
            ' Setting 5 gives indices 0 to 4 and keeps existing entries; the grid reads from index
            ' 1, so index 0 is never shown.
            ReDim Preserve temp_definition_ver7(value - 1)
        End Set
    End Property

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim row As Integer
        Dim temp As Short
        Dim val As Integer = 1
        Dim sensor_num As String = ""

        For row = 0 To Me.m_intTableTotalRows - 1
            ' Grid row n shows entry n + 1. The first entry with no device ends the fill, so later
            ' entries are not shown even if they hold a device.
            If Me.temp_definition_ver7(row + 1).device > 0 Then

                val = 1
                ' sensor_num is cleared for each row because GetSensorGroup leaves it unchanged
                ' for relays above WATER_LINE10. Without this, such a row would show the previous
                ' row's number.
                sensor_num = ""

                For i = 1 To Me.NOF_SENSORS


                    ' val is reset to 1 for each row, so the masking of the sensors field starts
                    ' from the lowest bit for every device.
                    temp = (Me.temp_definition_ver7(row + 1).sensors And val) / DalnoMex.Utilities.mul2(val)

                    dg_table.AddData(temp, row, i)
                Next
                ' Tunnel curtain rows get their group label without a number suffix.
                If Me.temp_definition_ver7(row + 1).device = modConsts.Relays.TUNNEL_OP _
                Or Me.temp_definition_ver7(row + 1).device = modConsts.Relays.TUNNEL_CL Then

                    dg_table(row, 0, -1) = Me.Language("Temp_def_" & Me.GetSensorGroup(Me.temp_definition_ver7(row + 1).device, sensor_num))
                Else
                    dg_table(row, 0, -1) = Me.Language("Temp_def_" & Me.GetSensorGroup(Me.temp_definition_ver7(row + 1).device, sensor_num)) & " " & sensor_num
                End If
            Else
                Exit For
            End If
        Next


    End Sub

    Protected Overridable Function GetSensorGroup(ByVal sensorCode As Short, Optional ByRef sensor_num As String = "") As String
        ' The Short code is taken as a Relays value directly, so the Select Case below compares
        ' numeric relay codes.
        Dim sensor As modConsts.Relays = sensorCode
        Dim ret As String = ""
        ' The digit set finds where the first digit starts in the relay's enum name.
        Dim delimiters() As Char = New Char() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0"}
        Dim index As Integer
        ' Only relays up to WATER_LINE10 (174) get a number. For any other relay, sensor_num keeps whatever
        ' value was passed in.
        If sensor > 0 And sensor <= modConsts.Relays.WATER_LINE10 Then
            ' For HEAT12 the first digit is at index 4, so sensor_num becomes "12". RADIANT1LOW
            ' gives "1LOW", and the lines below reduce it to "1".
            index = sensor.ToString.IndexOfAny(delimiters)
            If index > -1 Then
                sensor_num = sensor.ToString.Substring(index)
            End If
        End If

        sensor_num = sensor_num.ToLower.Replace("low", "")
        ' For CURT1_Op the suffix "1_Op" is lowercased to "1_op" and then reduced to "1".
        sensor_num = sensor_num.ToLower.Replace("_op", "")

        ' Groups are matched on the relay value against ranges of the relay enum.
        Select Case sensor
            ' The ranges depend on the numeric order of the Relays enum; a relay placed outside
            ' these bounds falls through to Case Else.
            Case modConsts.Relays.HEAT1 To modConsts.Relays.HEAT16
                ret = Temp_Sensors_Groups.Heaters.ToString
            Case modConsts.Relays.RADIANT1LOW To modConsts.Relays.RADIANT16IGNITION
                ret = Temp_Sensors_Groups.Rad_Heaters.ToString
            Case modConsts.Relays.TUN_FAN1 To modConsts.Relays.TUN_FAN20
                ret = Temp_Sensors_Groups.Tunnels.ToString
            Case modConsts.Relays.EXH_FAN1 To modConsts.Relays.EXH_FAN10
                ret = Temp_Sensors_Groups.Exh_Fan.ToString
            Case modConsts.Relays.STIRFAN1 To modConsts.Relays.STIRFAN15
                ret = Temp_Sensors_Groups.Stir_Fan.ToString
            Case modConsts.Relays.COOL1 To modConsts.Relays.COOL4
                ret = Temp_Sensors_Groups.Cool.ToString
            Case modConsts.Relays.COOL_PAD1 To modConsts.Relays.COOL_PAD4
                ret = Temp_Sensors_Groups.Cool_Pad.ToString
            Case modConsts.Relays.FOGGER1 To modConsts.Relays.FOGGER4
                ret = Temp_Sensors_Groups.Foggers.ToString
            Case modConsts.Relays.CURT1_Op To modConsts.Relays.CURT4_CL
                ret = Temp_Sensors_Groups.Curtains.ToString
            Case modConsts.Relays.EXT_SYS1 To modConsts.Relays.EXT_SYS4
                ret = Temp_Sensors_Groups.Ext_Sys.ToString
            Case modConsts.Relays.TUNNEL_OP, modConsts.Relays.TUNNEL_CL
                ret = Temp_Sensors_Groups.Tunnel_Curtain.ToString
            Case Else
                ' Unmatched codes are cast to the local group enum, so 263 to 270 map to names
                ' such as ATTIC or NATURAL.
                ret = CType(sensor, TempDefinition.Temp_Sensors_Groups).ToString
        End Select

        Return ret
    End Function

 
End Class
#End Region
