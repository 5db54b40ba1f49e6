' Copies the values edited in a settings grid into m_structSystemParameters, using one of three
' variants that differ in which rows they read and how they map the analog outputs. Each variant
' first reads scalar rows by name. It then walks m_listIntRelaysRowsIndexes to turn each relay
' row's selection into device IDs and connect them through m_objDeviceManager. Finally it copies
' several struct fields into the matching enum members and rebuilds
' m_listEnumAnalogOutputsFunctions. All three variants write the same shared fields, so whichever
' one runs last decides their values.
Imports System.Collections.Generic

Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cSmartTable

    ''' <summary>
    ''' Reads curve, sensor 3, relays, both analog outputs, history, clock, empty house, temperature
    ''' unit and variable fan rows, then refreshes the enum mirrors and the analog output list.
    ''' </summary>
    Private Sub UpdateStructSmart_4_Ver2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The row number found by name in dg_table is used directly as a row of dg_display, so
        ' both grids must list their rows in the same order; the value is always taken from column
        ' 1.
        m_structSystemParameters.Temp_Curve = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Curve", 0, Nothing), 1)
        m_structSystemParameters.Temp3_In_Out = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Temp3", 0, Nothing), 1)

        Dim intRelayState As Integer
        Dim strRelayState As String
        Dim strRelayGroupName As String
        Dim dvidDeviceID As DeviceID

        Dim intCounter As Integer = 0
        Dim intListIndex As Integer
        Dim intRowNum As Integer
        Dim enumRelayName As RelaysNames

        'count relay rows in grid
        For intListIndex = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1 Step 1
            ' Keys and Values are read at the same position, pairing a relay name with its grid
            ' row. intCounter is kept apart from intListIndex because a row with "&" fills two
            ' Relays slots.
            intRowNum = m_listIntRelaysRowsIndexes.Values(intListIndex)
            enumRelayName = m_listIntRelaysRowsIndexes.Keys(intListIndex)
            ' Column 1 holds the selected index, where -1 means nothing is chosen; column 0 holds
            ' the row's text, which is checked for "&" below.
            intRelayState = dg_display.Item(intRowNum, 1)
            strRelayState = dg_display.Item(intRowNum, 0)
            ' A skipped row still advances intCounter further down, so its Relays slot keeps
            ' whatever DeviceID it held before.
            If (intRelayState > -1) Then
                dvidDeviceID.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(enumRelayName, m_enumSmartType, intRelayState)
                strRelayGroupName = dvidDeviceID.GroupID

                m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                'we assume that hidden relays are always after the regular relays
                'get relay status and send it to the hidden relay
                If strRelayState.Contains("&") Then
                    ' Worked trace: row A has state 2 and text containing "&", and row B has state
                    ' -1. A writes Relays(0) and the hidden ID into Relays(1), and the counter
                    ' ends at 2. B writes nothing but moves the counter to 3.
                    intCounter += 1
                    If dvidDeviceID.DeviceID <> 0 Then
                        dvidDeviceID.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(dvidDeviceID.DeviceID)
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                    Else
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = 0
                    End If
                End If
                ' After the "&" branch, dvidDeviceID holds the hidden relay's ID (or 0), so that
                ' is the ID connected here. The relay name minus one is passed as the IO index.
                m_objDeviceManager.ConnectDeviceToIO(dvidDeviceID.DeviceID, enumRelayName - 1, Global.DeviceManager.IO_STATE.ENABLE)
            End If
            intCounter += 1
        Next

        ' CByte throws if the cell is not a whole number in 0–255. The byte is passed to
        ' AnalogTransmit1 or AnalogTransmit2, and their result is stored.
        m_structSystemParameters.Ana_Output1 = AnalogTransmit1(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput1", 0, Nothing), 1)))
        m_structSystemParameters.Ana_Output2 = AnalogTransmit2(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2", 0, Nothing), 1)))
        m_structSystemParameters.History_Res = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.History", 0, Nothing), 1)

        ' The first two and last two characters of the time cell become hour and minute, so
        ' "07:45" gives 7 and 45. A one-digit hour such as "7:45" makes Left return "7:", which
        ' CByte cannot convert.
        m_structSystemParameters.Sys_Clock.Hour = CByte(Microsoft.VisualBasic.Left(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))
        m_structSystemParameters.Sys_Clock.Minute = CByte(Microsoft.VisualBasic.Right(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))

        'rt -282
        m_structSystemParameters.Empty_House = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Empty.House", 0, Nothing), 1)
        m_structSystemParameters.Temp_Unit = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Temp_Unit", 0, Nothing), 1)
        m_structSystemParameters.Var_Fan_By = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Var_Fan_By", 0, Nothing), 1)
        ' The enum mirrors are set only after the struct fields are filled, so they reflect this
        ' call's grid values.
        m_enumVarFanBy = m_structSystemParameters.Var_Fan_By
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out
        m_enumTempUnit = m_structSystemParameters.Temp_Unit

        ' The list is cleared first so repeated calls don't accumulate entries. When m_boolIsTriac
        ' is set, TRIAC takes index 0 and the two analog outputs shift to indexes 1 and 2.
        m_listEnumAnalogOutputsFunctions.Clear()
        If m_boolIsTriac = True Then
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        End If
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)

    End Sub

    ''' <summary>
    ''' Same as UpdateStructSmart_4_Ver2 except for the analog outputs: output 1 is read only from a
    ''' combo row, and output 2 is mapped differently when the type is SS_V3.
    ''' </summary>
    Private Sub UpdateStructSmart_4_Ver3(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structSystemParameters.Temp_Curve = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Curve", 0, Nothing), 1)
        m_structSystemParameters.Temp3_In_Out = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Temp3", 0, Nothing), 1)

        Dim intRelayState As Integer
        Dim strRelayState As String
        Dim strRelayGroupName As String
        Dim dvidDeviceID As DeviceID

        Dim intCounter As Integer = 0
        Dim intListIndex As Integer
        Dim intRowNum As Integer
        Dim enumRelayName As RelaysNames

        'count relay rows in grid
        For intListIndex = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1 Step 1
            intRowNum = m_listIntRelaysRowsIndexes.Values(intListIndex)
            enumRelayName = m_listIntRelaysRowsIndexes.Keys(intListIndex)
            intRelayState = dg_display.Item(intRowNum, 1)
            strRelayState = dg_display.Item(intRowNum, 0)
            If (intRelayState > -1) Then
                dvidDeviceID.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(enumRelayName, m_enumSmartType, intRelayState)
                strRelayGroupName = dvidDeviceID.GroupID

                m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                'we assume that hidden relays are always after the regular relays
                'get relay status and send it to the hidden relay
                If strRelayState.Contains("&") Then
                    intCounter += 1
                    If dvidDeviceID.DeviceID <> 0 Then
                        dvidDeviceID.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(dvidDeviceID.DeviceID)
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                    Else
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = 0
                    End If
                End If
                m_objDeviceManager.ConnectDeviceToIO(dvidDeviceID.DeviceID, enumRelayName - 1, Global.DeviceManager.IO_STATE.ENABLE)
            End If
            intCounter += 1
        Next

        ' A row shown without a choice list (DUAL_Drive_NEW, THREE_STEPS_NEW) leaves the stored output.
        Dim intAnalogOutput1Row As Integer = Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput1", 0, Nothing)
        If Utilities.row_is_combo(intAnalogOutput1Row, combo_rows) Then m_structSystemParameters.Ana_Output1 = AnalogTransmit1(CByte(dg_display.Item(intAnalogOutput1Row, 1)))
        ' SS_V3 maps output 2 through AnalogTransmit2New; every other smart type uses
        ' AnalogTransmit2.
        Select Case m_enumSmartType
            Case SmartType.SS_V3
                m_structSystemParameters.Ana_Output2 = AnalogTransmit2New(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2", 0, Nothing), 1)))
            Case Else
                m_structSystemParameters.Ana_Output2 = AnalogTransmit2(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2", 0, Nothing), 1)))
        End Select
        m_structSystemParameters.History_Res = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.History", 0, Nothing), 1)

        m_structSystemParameters.Sys_Clock.Hour = CByte(Microsoft.VisualBasic.Left(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))
        m_structSystemParameters.Sys_Clock.Minute = CByte(Microsoft.VisualBasic.Right(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))

        'rt -282
        m_structSystemParameters.Empty_House = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Empty.House", 0, Nothing), 1)
        m_structSystemParameters.Temp_Unit = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Temp_Unit", 0, Nothing), 1)
        m_structSystemParameters.Var_Fan_By = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Var_Fan_By", 0, Nothing), 1)
        m_enumVarFanBy = m_structSystemParameters.Var_Fan_By
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out
        m_enumTempUnit = m_structSystemParameters.Temp_Unit

        m_listEnumAnalogOutputsFunctions.Clear()
        If m_boolIsTriac = True Then
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        End If
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)

    End Sub


    ''' <summary>
    ''' Reads natural vent, tunnel fan, digital input 2, potentiometer, calibration steps, curtain
    ''' times and empty house, besides the rows shared with the other variants. It neither reads
    ''' Temp_Unit or Var_Fan_By nor updates their enum fields.
    ''' </summary>
    Private Sub UpdateStructSmart(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structSystemParameters.Temp_Curve = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Curve", 0, Nothing), 1)
        m_structSystemParameters.Temp3_In_Out = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Temp3", 0, Nothing), 1)
        m_structSystemParameters.Allow_Natural = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Natural.Vent", 0, Nothing), 1)
        m_structSystemParameters.Tunnel_Fan = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Tunnel.Fan", 0, Nothing), 1)

        Dim intRelayState As Integer
        Dim strRelayState As String
        Dim strRelayGroupName As String
        Dim dvidDeviceID As DeviceID

        Dim intCounter As Integer = 0
        Dim intListIndex As Integer
        Dim intRowNum As Integer
        Dim enumRelayName As RelaysNames

        'count relay rows in grid
        For intListIndex = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1 Step 1
            intRowNum = m_listIntRelaysRowsIndexes.Values(intListIndex)
            enumRelayName = m_listIntRelaysRowsIndexes.Keys(intListIndex)
            intRelayState = dg_display.Item(intRowNum, 1)
            strRelayState = dg_display.Item(intRowNum, 0)
            ' The relay walk is the same as in the other variants: -1 skips the writes but still
            ' uses up a slot, and an "&" row also fills the following slot with the hidden relay's
            ' ID.
            If (intRelayState > -1) Then
                dvidDeviceID.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(enumRelayName, m_enumSmartType, intRelayState)
                strRelayGroupName = dvidDeviceID.GroupID

                m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                'we assume that hidden relays are always after the regular relays
                'get relay status and send it to the hidden relay
                If strRelayState.Contains("&") Then
                    intCounter += 1
                    If dvidDeviceID.DeviceID <> 0 Then
                        dvidDeviceID.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(dvidDeviceID.DeviceID)
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = dvidDeviceID.DeviceID
                    Else
                        m_structSystemParameters.Relays(intCounter).DeviceID.DeviceID = 0
                    End If
                End If
                m_objDeviceManager.ConnectDeviceToIO(dvidDeviceID.DeviceID, enumRelayName - 1, Global.DeviceManager.IO_STATE.ENABLE)
            End If
            intCounter += 1
        Next

        m_structSystemParameters.Ana_Output1 = AnalogTransmit1(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput1", 0, Nothing), 1)))
        m_structSystemParameters.Ana_Output2 = AnalogTransmit2(CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.AnalogOutput2", 0, Nothing), 1)))
        m_structSystemParameters.Dig_In_2 = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.DigitalIn2", 0, Nothing), 1)
        m_structSystemParameters.Pot = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Potentiometer", 0, Nothing), 1)
        ' Unlike the rows read through dg_display, calibration steps and curtain times are read
        ' from dg_table alone, and the field's current value is passed in as the last argument.
        m_structSystemParameters.Cal_Steps = Utilities.GetValueFromGridByName(dg_table, "System.Cal.Steps", 0, , m_structSystemParameters.Cal_Steps)
        m_structSystemParameters.History_Res = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.History", 0, Nothing), 1)

        m_structSystemParameters.Sys_Clock.Hour = CByte(Microsoft.VisualBasic.Left(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))
        m_structSystemParameters.Sys_Clock.Minute = CByte(Microsoft.VisualBasic.Right(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Time", 0, Nothing), 1), 2))

        ' Slot 0 of each curtain array comes from the Open row and slot 1 from the Close row.
        m_structSystemParameters.Curt_1(0) = Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Open", 0, , m_structSystemParameters.Curt_1(0))
        m_structSystemParameters.Curt_1(1) = Utilities.GetValueFromGridByName(dg_table, "System.Curt1.Close", 0, , m_structSystemParameters.Curt_1(1))
        m_structSystemParameters.Curt_2(0) = Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Open", 0, , m_structSystemParameters.Curt_2(0))
        m_structSystemParameters.Curt_2(1) = Utilities.GetValueFromGridByName(dg_table, "System.Curt2.Close", 0, , m_structSystemParameters.Curt_2(1))

        m_structSystemParameters.Empty_House = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "System.Empty.House", 0, Nothing), 1)
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        ' m_enumAllowNatural is refreshed only by this variant, from the natural ventilation row
        ' read at the start.
        m_enumAllowNatural = m_structSystemParameters.Allow_Natural

        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out

        ' The output list is rebuilt as in the other variants, with TRIAC first when m_boolIsTriac
        ' is set.
        m_listEnumAnalogOutputsFunctions.Clear()
        If m_boolIsTriac = True Then
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        End If
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)

    End Sub

End Class
