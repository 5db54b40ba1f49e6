' Copies the settings a user picks in the system grid into a parameter record, maps the chosen
' relays to device IDs, and republishes the choices as enum fields that UpdateVariables passes on
' to other tables. Each update method reads column 1 of the display by row name, fills
' m_structSystemParameters, then copies its bytes into the m_enum fields and rebuilds the
' analog-output list. The record's arrays must be sized by its initialize method before any update
' runs. A separate one-row table formats seven raw version bytes as text, and the enums give the
' numeric codes used by the relay, analog-output and device-group fields.
Imports System.Windows.Forms

Partial Public Class SystemParameters
    Inherits cSmartTable

#Region "System Constant Value"
  ''' <summary>
  ''' Four bytes; the update methods fill only Hour and Minute, from the hh:mm text of the
  ''' System.Time row.
  ''' </summary>
  Public Structure Clock_Struct
    Dim Hour As Byte
    Dim Minute As Byte
    Dim Second As Byte
    Dim Dummy As Byte
  End Structure

  ''' <summary>
  ''' Field comments give byte widths per value; the arrays are Nothing until initialize sizes them.
  ''' </summary>
  Public Structure structSystemParameters
    Sub initialize()
      ' Ten relay slots, 0 to 9, and an open/close pair for each curtain; indexing Relays or
      ' Curt_x before this call throws.
      ReDim Relays(9)
      ReDim Curt_1(1)
      ReDim Curt_2(1)
    End Sub

    Dim Relays() As DeviceManager.structIOAttribute
    Dim Curt_1() As Int16
    Dim Curt_2() As Int16
    Dim Sys_Clock As Clock_Struct
    Dim Empty_House As Byte '1 Byte
    Dim Allow_Natural As Byte ' 1bytes
    Dim Ana_Output1 As Int16 ' 2 Byte
    Dim Ana_Output2 As Int16 ' 2 Byte
    Dim Temp_Curve As Byte  ' 1 byte
    Dim Max_Relay_Number As Byte  ' 1 byte
    Dim Temp3_In_Out As Byte   ' 1 byte 0Hangar 1 -Tunnel
    Dim Dig_In_2 As Byte '1 Byte
    Dim Pot As Byte  ' 1 byte support manual control
    Dim Cal_Steps As Byte   ' 1 byte
    Dim Unit As Byte   ' 1 byte Not in use
    Dim BaudRate As Byte ' 1byte Not in use !! 
    Dim History_Res As Byte    ' 1 Byte
    Dim Tunnel_Fan As Byte    ' 1 Byte
    Dim Temp_Unit As Byte   ' 1byte -> Enum: C /F
        Dim Var_Fan_By As Byte '1 Byte Enum 0 = Speed / 1 = Cycle
    End Structure
#End Region

#Region "Update Struct From Table"
    ''' <summary>
    ''' Reads each row's chosen position from the display and never writes the grid itself;
    ''' AbortTransmit is not touched here.
    ''' </summary>
    Private Sub UpdateStructSmart_Ver2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay,
                                   Optional ByRef AbortTransmit As Boolean = False)

        m_structSystemParameters.Temp_Curve = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Curve"), 1)
        m_structSystemParameters.Temp3_In_Out = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Temp3"), 1)
        m_structSystemParameters.Allow_Natural = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Natural.Vent"), 1)
        m_structSystemParameters.Tunnel_Fan = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Tunnel.Fan"), 1)

        Dim valR As Integer, grpR As String
        Dim DevID As New DalnoMex.DeviceID
        Dim cntR As Integer = 0
        ' m_listIntRelaysRowsIndexes pairs each RelaysNames key with its grid row; r walks both in
        ' the same order, so key r matches value r.
        For r = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1
            Dim i As Integer = m_listIntRelaysRowsIndexes.Values.Item(r)
            Dim RelayName As RelaysNames = m_listIntRelaysRowsIndexes.Keys.Item(r)

            ' Column 1 holds the chosen list position (-1 when nothing is chosen); column 0 holds
            ' the group text tested for "&".
            valR = dg_display.Item(i, 1)
            grpR = dg_display.Item(i, 0)

            ' A row with no choice leaves its slot unchanged but still uses it, because cntR
            ' advances below either way.
            If valR > -1 Then
                DevID.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(RelayName, m_enumSmartType, valR)
                Dim grp_id As Byte = DevID.GroupID
                ' cntR is the slot in Relays, which can run ahead of r: a row whose group text
                ' holds "&" takes two slots. Example: Relay_1 shows "A&B" and is chosen, so slots
                ' 0 and 1 are filled and the next row writes slot 2. Rows plus "&" rows must stay
                ' within the ten slots.
                m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = DevID.DeviceID
                If grpR.Contains("&") Then
                    cntR += 1
                    If DevID.DeviceID <> 0 Then
                        ' The second slot of a paired row gets the ID from GetHidenRelayDeviceID;
                        ' an unassigned first device (ID 0) gives 0 there as well.
                        DevID.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(DevID.DeviceID)
                        m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = DevID.DeviceID
                    Else
                        m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = 0
                    End If

                End If
                ' RelayName - 1 turns the 1-based relay name into a zero-based IO index, e.g.
                ' Relay_3 goes to IO 2. For a paired row with a non-zero ID, DevID now holds the
                ' ID from GetHidenRelayDeviceID, so that ID is the one connected.
                m_objDeviceManager.ConnectDeviceToIO(DevID.DeviceID, RelayName - 1, 0)
            End If

            cntR += 1
        Next

    ' The grid cell holds the position of the chosen entry, not the output value. The list at that
    ' position supplies the Analog_Outputs value that is stored. A row shown without a choice list
    ' (DC_Smart, DiffSmart) holds the shown name, and the stored output stays.
    Dim intAnalogOutput1Row As Integer = DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput1")
    If DalnoMex.Utilities.row_is_combo(intAnalogOutput1Row, combo_rows) Then m_structSystemParameters.Ana_Output1 = AnalogTransmit1.Item(CByte(dg_display.Item(intAnalogOutput1Row, 1)))

    ' Unlike output 1, output 2 is always converted through AnalogTransmit2, using the cell's
    ' position as the index.
    m_structSystemParameters.Ana_Output2 = AnalogTransmit2.Item(CByte(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2"), 1)))

    m_structSystemParameters.Dig_In_2 = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.DigitalIn2"), 1)
    m_structSystemParameters.Pot = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Potentiometer"), 1)
    ' The current Cal_Steps value goes in as the last argument to GetValueFromGridByName; the
    ' curtain rows below follow the same pattern.
    m_structSystemParameters.Cal_Steps = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Cal.Steps", 0, 0, m_structSystemParameters.Cal_Steps)
        m_structSystemParameters.History_Res = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.History"), 1)

    ' The hour and minute are sliced from the edited time text: "08:30" gives "08" -> 8 and "30"
    ' -> 30. This assumes a two-digit hour and minute, the shape ValueValidationVer1 checks for on
    ' entry.
    m_structSystemParameters.Sys_Clock.Hour = Microsoft.VisualBasic.Left(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)
    m_structSystemParameters.Sys_Clock.Minute = Microsoft.VisualBasic.Right(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)

    m_structSystemParameters.Curt_1(0) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Open", 0, 0, m_structSystemParameters.Curt_1(0))
    m_structSystemParameters.Curt_1(1) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Close", 0, 0, m_structSystemParameters.Curt_1(1))
    m_structSystemParameters.Curt_2(0) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Open", 0, 0, m_structSystemParameters.Curt_2(0))
    m_structSystemParameters.Curt_2(1) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Close", 0, 0, m_structSystemParameters.Curt_2(1))

    m_structSystemParameters.Empty_House = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Empty.House"), 1)

        m_structSystemParameters.Temp_Unit = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Temp_Unit"), 1)
        m_structSystemParameters.Var_Fan_By = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Var_Fan_By"), 1)

        ' The enum fields mirror the record bytes, so UpdateVariables hands out exactly what this
        ' pass stored.
        m_enumVarFanBy = m_structSystemParameters.Var_Fan_By
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        m_enumAllowNatural = m_structSystemParameters.Allow_Natural
        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out
        m_enumTempUnit = m_structSystemParameters.Temp_Unit

        ' The list is rebuilt on each call. Here TRIAC is added only when m_boolIsTriac is set, so
        ' the list holds 2 or 3 entries and output 1 sits at index 0 or 1.
        m_listEnumAnalogOutputsFunctions.Clear()
    If m_boolIsTriac Then
      m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        End If
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)

  End Sub
    ''' <summary>
    ''' Same flow as UpdateStructSmart_Ver2, except for how Analog Output 2 is looked up and a fixed
    ''' three-entry analog-output list.
    ''' </summary>
    Private Sub UpdateStructSmart_Ver3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay,
                                   Optional ByRef AbortTransmit As Boolean = False)

        m_structSystemParameters.Temp_Curve = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Curve"), 1)
        m_structSystemParameters.Temp3_In_Out = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Temp3"), 1)
        m_structSystemParameters.Allow_Natural = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Natural.Vent"), 1)
        m_structSystemParameters.Tunnel_Fan = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Tunnel.Fan"), 1)

        Dim valR As Integer, grpR As String
        Dim DevID As New DalnoMex.DeviceID
        Dim cntR As Integer = 0
        For r = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1
            Dim i As Integer = m_listIntRelaysRowsIndexes.Values.Item(r)
            Dim RelayName As RelaysNames = m_listIntRelaysRowsIndexes.Keys.Item(r)

            valR = dg_display.Item(i, 1)
            grpR = dg_display.Item(i, 0)

            If valR > -1 Then
                DevID.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(RelayName, m_enumSmartType, valR)
                Dim grp_id As Byte = DevID.GroupID
                m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = DevID.DeviceID
                If grpR.Contains("&") Then
                    cntR += 1
                    If DevID.DeviceID <> 0 Then
                        DevID.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(DevID.DeviceID)
                        m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = DevID.DeviceID
                    Else
                        m_structSystemParameters.Relays(cntR).DeviceID.DeviceID = 0
                    End If

                End If
                m_objDeviceManager.ConnectDeviceToIO(DevID.DeviceID, RelayName - 1, 0)
            End If

            cntR += 1
        Next

        ' A row shown without a choice list (DUAL_Drive, THREE_STEPS) leaves the stored output.
        Dim intAnalogOutput1Row As Integer = DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput1")
        If DalnoMex.Utilities.row_is_combo(intAnalogOutput1Row, combo_rows) Then m_structSystemParameters.Ana_Output1 = AnalogTransmit1.Item(CByte(dg_display.Item(intAnalogOutput1Row, 1)))
        ' The table for output 2 depends on m_enumOriginalSmartType: Fmezzanin and FmezzaninHybrid
        ' use AnalogTransmit2, and every other type uses AnalogTransmit2New.
        Select Case m_enumOriginalSmartType
            Case DalnoMex.SmartType.Fmezzanin
                m_structSystemParameters.Ana_Output2 = AnalogTransmit2.Item(CByte(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2"), 1)))
            Case DalnoMex.SmartType.FmezzaninHybrid
                m_structSystemParameters.Ana_Output2 = AnalogTransmit2.Item(CByte(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2"), 1)))
            Case Else
                m_structSystemParameters.Ana_Output2 = AnalogTransmit2New.Item(CByte(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2"), 1)))
        End Select


        m_structSystemParameters.Dig_In_2 = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.DigitalIn2"), 1)
        m_structSystemParameters.Pot = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Potentiometer"), 1)
        m_structSystemParameters.Cal_Steps = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Cal.Steps", 0, 0, m_structSystemParameters.Cal_Steps)
        m_structSystemParameters.History_Res = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.History"), 1)

        m_structSystemParameters.Sys_Clock.Hour = Microsoft.VisualBasic.Left(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)
        m_structSystemParameters.Sys_Clock.Minute = Microsoft.VisualBasic.Right(dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)

        m_structSystemParameters.Curt_1(0) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Open", 0, 0, m_structSystemParameters.Curt_1(0))
        m_structSystemParameters.Curt_1(1) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Close", 0, 0, m_structSystemParameters.Curt_1(1))
        m_structSystemParameters.Curt_2(0) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Open", 0, 0, m_structSystemParameters.Curt_2(0))
        m_structSystemParameters.Curt_2(1) = DalnoMex.Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Close", 0, 0, m_structSystemParameters.Curt_2(1))

        m_structSystemParameters.Empty_House = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Empty.House"), 1)

        m_structSystemParameters.Temp_Unit = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Temp_Unit"), 1)
        m_structSystemParameters.Var_Fan_By = dg_display.Item(DalnoMex.Utilities.GetRowNumFromGridByName(dg_table, "System.Var_Fan_By"), 1)

        m_enumVarFanBy = m_structSystemParameters.Var_Fan_By
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        m_enumAllowNatural = m_structSystemParameters.Allow_Natural
        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out
        m_enumTempUnit = m_structSystemParameters.Temp_Unit

        ' NONE fills the first entry when there is no triac, so the list always has three entries:
        ' index 0 is the triac entry, 1 is output 1 and 2 is output 2.
        m_listEnumAnalogOutputsFunctions.Clear()
        If m_boolIsTriac Then
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        Else
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.NONE)
        End If
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)

    End Sub

#End Region


    ''' <summary>
    ''' Appends values in a fixed order, so readers find each value by its position. The
    ''' analog-output list is added as a single list object, not entry by entry.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_enumSmartCurve)
        VariablesList.Add(m_enumEmptyHouse)
        VariablesList.Add(m_enumAllowNatural)
        VariablesList.Add(m_listEnumAnalogOutputsFunctions)
        VariablesList.Add(m_enumTemperatureSensor3Function)

        ' Table version 1 adds a single 0 after the sensor-3 function, for six entries; later
        ' versions re-read Temp_Unit from the record and add it plus the fan mode, for seven.
        Select Case Table_Version
            Case 1
                VariablesList.Add(0)
            Case Else
                m_enumTempUnit = m_structSystemParameters.Temp_Unit
                VariablesList.Add(m_enumTempUnit)
                VariablesList.Add(m_enumVarFanBy)
        End Select
    End Sub

  ''' <summary>
  ''' All validation is handled by ValueValidationVer1.
  ''' </summary>
  Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    ValueValidationVer1(row_num, col_num, dg_table)

  End Sub

  ''' <summary>
  ''' The clock row is the only typed entry (the others are drop-down lists): a value that is no
  ''' hh:mm time gets the last accepted value back.
  ''' </summary>
  Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    ' help_array holds the grid's previous values by row and column, so a rejected time goes back
    ' to the value kept there for that cell.
    If dg_table(row_num, ParamNameColumn).ToString = "System.Time" AndAlso Not IsDate(dg_table(row_num, col_num)) Then
      dg_table(row_num, col_num) = help_array(row_num, col_num)
    End If
  End Sub

  ''' <summary>
  ''' Reports success without reading file_path or changing dg_table.
  ''' </summary>
  Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, form_title As String) As Boolean
    Return True
  End Function



  Private Sub ChangeChartValues(sender As Object, e As MouseEventArgs)

  End Sub


End Class
''' <summary>
''' Shows the unit's version as one read-only row: a label and a formatted number built from the
''' cVersion bytes.
''' </summary>
Public Class TestDisplayVersion
    Inherits cSmartTable
    ''' <summary>
    ''' Seven bytes, indexes 0 to 6; only bytes 2, 3 and 4 appear in the displayed text.
    ''' </summary>
    Dim cVersion(6) As Byte

    Public Sub New()
        ' Command ID 1 is the ID this table uses; no column header row is shown.
        m_intTableCommandID = 1

        _ShowColumnsHeader = False

    End Sub

    ''' <summary>
    ''' Passes all seven bytes in order to ElementConverter between conv_buf and cVersion, in the
    ''' direction given, starting at buffer offset 1.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim pos As Integer = 1
        For i = 0 To 6
            DalnoMex.Utilities.ElementConverter(conv_buf, cVersion(i), data_direction, pos, IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Column 1 holds the version text; the whole grid is read-only because nothing here is
        ' editable.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True

    End Function

    ''' <summary>
    ''' One row with two columns: the label and the version string.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.Item(0, 0, -1) = LangCollection("SMART_Version0")
        ' Formats byte 4, then byte 3 and byte 2 padded to two digits: bytes 4=2, 3=5, 2=7 give
        ' "2.05r07".
        dg_table.Item(0, 1, -1) = cVersion(4) & "." & Format(cVersion(3), "00") & "r" & Format(cVersion(2), "00")
    End Sub


End Class

''' <summary>
''' Members take 0, 1 and 2 in declaration order.
''' </summary>
Public Enum enumSmartVentMode
    MinimumVent
    Natural
    Tunnel
End Enum

''' <summary>
''' SPEED = 0 and CYCLE = 1, the same codes as the Var_Fan_By byte, which becomes m_enumVarFanBy.
''' </summary>
Public Enum VAR_BY_FAN
    SPEED
    CYCLE

End Enum

'A list of names of the used Relays
'************************************************************************
Public Enum RelaysNames As Byte
    ''' <summary>
    ''' Zero means no relay, so each Relay_n equals n and RelayName - 1 gives a zero-based IO index.
    ''' </summary>
    NONE_EXIST = 0
    Relay_1 = 1
    Relay_2 = 2
    Relay_3 = 3
    Relay_4 = 4
    Relay_5 = 5
    Relay_6 = 6
    Relay_7 = 7
    Relay_8 = 8
    Relay_9 = 9
    Relay_10 = 10
End Enum

'A list of Analog_Outputs Transmiters names
'************************************************************************

Public Enum Analog_Outputs
  ''' <summary>
  ''' These codes are what Ana_Output1/Ana_Output2 hold and what the analog-output list carries;
  ''' TRIAC (1) and NONE (0) are added by the update methods themselves.
  ''' </summary>
  NONE = 0
  TRIAC = 1
  VAR_FAN = 2
  VAR_HEATER = 3
  INLET = 4
End Enum


'A list of the curtains
'************************************************************************

Public Enum Curtains
  ''' <summary>
  ''' Numbered from 0, matching the curtain pairs Curt_1 and Curt_2.
  ''' </summary>
  Curtain1
  Curtain2
End Enum

'List of Temerature Sensors
'************************************************************************

Public Enum TemeratureSensors
  ''' <summary>
  ''' Numbered 0 to 5 in declaration order; the last two are derived readings, not physical sensors.
  ''' </summary>
  TemeratureSensor1
  TemeratureSensor2
  TemeratureSensor3
  OutsideTemeratureSensor
  AverageTemerature
  TargetTemperature
End Enum


'List of curves
'************************************************************************

Public Enum enumSmartCurve
  ''' <summary>
  ''' Numbered 0 to 2, the same values Temp_Curve stores before it is copied into m_enumSmartCurve.
  ''' </summary>
  Curve_1
  Curve_2
  Curve_3
End Enum


''' <summary>
''' Timers numbered 0 to 2.
''' </summary>
Public Enum Timers
  Timer1
  Timer2
  Timer3
End Enum

''' <summary>
''' Fan1 and Fan2 are 0 and 1.
''' </summary>
Public Enum MV_FAN
  Fan1
  Fan2
End Enum

''' <summary>
''' The on/off fans continue the names from Fan3 but start their values at 0, so Fan3 = 0 and Fan9 =
''' 6.
''' </summary>
Public Enum ON_OFF_FAN
  Fan3
  Fan4
  Fan5
  Fan6
  Fan7
  Fan8
  Fan9
End Enum

''' <summary>
''' Lights numbered 0 to 4.
''' </summary>
Public Enum Lights
  Light1
  Light2
  Light3
  Light4
  Light5
End Enum

''' <summary>
''' Byte-sized, with implicit values from NONE = 0 to VAR_SPEED_FAN = 11.
''' </summary>
Public Enum DevicesGroups As Byte
    NONE
    FLOOR_HEAT
    ROOM_HEAT
    MV_FAN
    ON_OFF_FAN
    CURTAIN_OPEN
    CURTAIN_CLOSE
    LIGHT
    ALARM
    COOL
    TIMER
    VAR_SPEED_FAN
End Enum

''' <summary>
''' Four 16-bit fields, each stored as Int16.
''' </summary>
Public Structure SM_LIGHT
    Dim FromTime As Int16
    Dim ToTime As Int16
    Dim LightOn As Int16
    Dim LightOff As Int16
End Structure
