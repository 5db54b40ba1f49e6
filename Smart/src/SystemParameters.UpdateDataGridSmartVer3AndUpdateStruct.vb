' Moves a controller's system parameters between m_structSystemParameters and an editable grid.
' UpdateDataGridSmart_Ver_3 appends one row per setting. Column 0 holds a localized label, column
' 1 the current value, column 2 a lookup name such as "System.Curve", and column 3 the row number.
' m_intRowIndex tracks the row being written, and relay rows are recorded in
' m_listIntRelaysRowsIndexes. UpdateStruct picks a read-back routine by Table_Version and smart
' type. UpdateStructSmart_4 finds rows by those names or through the relay map, then writes the
' chosen values back into the struct and its mirrored fields, so it depends on a grid build having
' filled that map first.
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits cSmartTable

    ''' <summary>
    ''' Builds the version 3 layout. Every row follows one pattern: AddRow, fill the columns at
    ''' m_intRowIndex, then pass increase(m_intRowIndex) so the counter moves on. Each row must
    ''' advance the counter exactly once, or the next row's cells would be written onto the wrong
    ''' row.
    ''' </summary>
    Private Sub UpdateDataGridSmart_Ver_3(ByRef dg_table As DalnoMex.datagridTable)
        Dim relay As RelaysNames
        Dim dev As DeviceID
        Dim text As String
        Dim combo_options As List(Of Object)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table0")
        ' Column 1 shows the list entry at the stored index; for example, Temp_Curve = 2 shows the
        ' third entry of m_listStrTempCurve. The combo on the next line offers the same list's
        ' Count choices.
        dg_table(m_intRowIndex, 1, -1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2, -1) = "System.Curve"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table27")
        dg_table(m_intRowIndex, 1, -1) = m_listStrVarFanBy(m_structSystemParameters.Var_Fan_By)
        dg_table(m_intRowIndex, 2, -1) = "System.Var_Fan_By"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrVarFanBy.Count, "SM_VarFanBy", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1, -1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2, -1) = "System.Temp3"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table2")
        dg_table(m_intRowIndex, 1, -1) = m_listStrAllow_Natural(m_structSystemParameters.Allow_Natural)
        dg_table(m_intRowIndex, 2, -1) = "System.Natural.Vent"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrAllow_Natural.Count, "SM_NO_YES", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table3")
        ' The tunnel options come from a nested lookup chosen first by the triac flag and then by
        ' the relay count for the current smart type. The same inner list supplies both the
        ' displayed value and the combo's options.
        dg_table(m_intRowIndex, 1, -1) = m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType))(m_structSystemParameters.Tunnel_Fan)
        dg_table(m_intRowIndex, 2, -1) = "System.Tunnel.Fan"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)).Count, "Tunnel", combo_rows, , m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)))

        'For the Relays:
        For index = 0 To m_structSystemParameters.Relays.Length - 1
            ' Relay numbers start at 1 while Relays is 0-based, so slot 0 is relay 1. Relays the
            ' helper reports as absent for this smart type get no row.
            relay = index + 1
            If (Not m_objRelayHelper.RelayExist(relay, m_enumSmartType)) Then
                Continue For
            End If
            dg_table.AddRow()
            ' Relay rows set no lookup name or row number in columns 2 and 3, so they cannot be
            ' found by name. The relay-number-to-row map filled below is the only way
            ' UpdateStructSmart_4 finds them.
            dev = m_structSystemParameters.Relays(index).DeviceID
            text = m_objRelayHelper.GetRelayHeaderForRelay(relay, m_enumSmartType)
            dg_table(m_intRowIndex, 0, -1) = text
            combo_options = m_objRelayHelper.GetRelayOptionBYRelayNumber(relay, m_enumSmartType, False)
            dg_table(m_intRowIndex, 1, -1) = m_objRelayHelper.GetDeviceIDString(relay, dev, m_enumSmartType)
            define_grid_cell_combo(increase(m_intRowIndex), combo_options.Count, "RelayOption", combo_rows, , combo_options)
            ' Stored as m_intRowIndex - 1 because the increase call above has already moved the
            ' counter past this relay's row.
            m_listIntRelaysRowsIndexes.Add(relay, m_intRowIndex - 1)
        Next
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table12")
        dg_table(m_intRowIndex, 1, -1) = m_listAnalog1(m_structSystemParameters.Ana_Output1)
        dg_table(m_intRowIndex, 2, -1) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex

        ' The analog choice is keyed on m_enumOriginalSmartType, while UpdateStruct dispatches on
        ' m_enumSmartType. Only the types listed here advance the counter after the analog output
        ' 1 row.
        Select Case m_enumOriginalSmartType
            Case SmartType.SHUTTERS, SmartType.SHUTTERS_CF, SmartType.WATER_PAD
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriacNew", combo_rows)

            Case SmartType.SHUTTERS_NEW, SmartType.WATER_PAD_NEW, SmartType.AIR_COOLED_NEW
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_Out", combo_rows)

            ' Dual drive and three-step types get no combo here. The counter is only advanced, so
            ' the row stays a plain cell.
            Case SmartType.DUAL_Drive, SmartType.THREE_STEPS
                increase(m_intRowIndex)

            Case SmartType.DUAL_Drive_NEW, SmartType.THREE_STEPS_NEW
                increase(m_intRowIndex)

        End Select


        ' The analog output 2 row is added only for the shutter and water pad families; the dual
        ' drive and three-step cases below add nothing.
        Select Case m_enumOriginalSmartType
            Case SmartType.SHUTTERS, SmartType.SHUTTERS_CF, SmartType.WATER_PAD
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table13")
                dg_table(m_intRowIndex, 1, -1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
                dg_table(m_intRowIndex, 2, -1) = "System.AnalogOutput2"
                dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out_New", combo_rows)

            Case SmartType.SHUTTERS_NEW, SmartType.WATER_PAD_NEW, SmartType.AIR_COOLED_NEW
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table13")
                dg_table(m_intRowIndex, 1, -1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
                dg_table(m_intRowIndex, 2, -1) = "System.AnalogOutput2"
                dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows)

            Case SmartType.DUAL_Drive, SmartType.THREE_STEPS

            Case SmartType.DUAL_Drive_NEW, SmartType.THREE_STEPS_NEW

        End Select
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table14")
        dg_table(m_intRowIndex, 1, -1) = m_listStrm_Digital(m_structSystemParameters.Dig_In_2)
        dg_table(m_intRowIndex, 2, -1) = "System.DigitalIn2"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Digital.Count, "SM_Digital", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table15")
        dg_table(m_intRowIndex, 1, -1) = m_listStrm_Pot(m_structSystemParameters.Pot)
        dg_table(m_intRowIndex, 2, -1) = "System.Potentiometer"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Pot.Count, "SM_Pot", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table16")
        ' Calibration steps are a numeric cell with a one-decimal format rather than a combo.
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Cal_Steps
        dg_table(m_intRowIndex, 2, -1) = "System.Cal.Steps"
        Cellformat.Add(m_intRowIndex, "0.0")
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1, -1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2, -1) = "System.History"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table18")
        ' Hour and minute are each zero-padded to two digits, so 7:05 becomes "07:05".
        ' UpdateStructSmart_4 relies on this fixed width when it takes the first and last two
        ' characters.
        dg_table(m_intRowIndex, 1, -1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)
        dg_table(m_intRowIndex, 2, -1) = "System.Time"
        Cellformat.Add(m_intRowIndex, "0.00:00")


        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table19")
        ' This row gets no lookup name or row number. Its only counter advance happens inside the
        ' Cellformat.Add call.
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Unit
        Cellformat.Add(increase(m_intRowIndex), "0.00")


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table20")
        ' The label key is built by appending the stored rate code to "SM_Baud_Rate". This row
        ' also carries no name or row number, and the counter advances in the row indexer itself.
        dg_table(increase(m_intRowIndex), 1, -1) = Language("SM_Baud_Rate" & m_structSystemParameters.BaudRate)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table21")
        ' Each curtain array holds two values: element 0 feeds the Open row and element 1 the
        ' Close row. The same split is used for Curt_2 below.
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Curt_1(0)
        dg_table(m_intRowIndex, 2, -1) = "System.Curt1.Open"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table22")
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Curt_1(1)
        dg_table(m_intRowIndex, 2, -1) = "System.Curt1.Close"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table23")
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Curt_2(0)
        dg_table(m_intRowIndex, 2, -1) = "System.Curt2.Open"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table24")
        dg_table(m_intRowIndex, 1, -1) = m_structSystemParameters.Curt_2(1)
        dg_table(m_intRowIndex, 2, -1) = "System.Curt2.Close"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table25")

        dg_table(m_intRowIndex, 1, -1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2, -1) = "System.Empty.House"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_System_Table26")
        ' This is the final row; after it, m_intRowIndex points one past the last row added.
        dg_table(m_intRowIndex, 1, -1) = m_listStrTempUnit(m_structSystemParameters.Temp_Unit)
        dg_table(m_intRowIndex, 2, -1) = "System.Temp_Unit"
        dg_table(m_intRowIndex, 3, -1) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTempUnit.Count, "SM_Temp_Unit", combo_rows)


    End Sub


    ''' <summary>
    ''' Dispatches on the table layout version: 1, 2, and anything else, which takes the Ver3
    ''' routines. Within each version, the new dual drive and three-step types go to the _4 variants
    ''' and every other type to the general routine.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                Select Case m_enumSmartType
                    Case SmartType.DUAL_Drive_NEW, SmartType.THREE_STEPS_NEW
                        UpdateStructSmart_4(dg_table, dg_display)
                    Case Else
                        UpdateStructSmart(dg_table, dg_display)
                End Select
            Case 2
                Select Case m_enumSmartType
                    Case SmartType.DUAL_Drive_NEW, SmartType.THREE_STEPS_NEW
                        UpdateStructSmart_4_Ver2(dg_table, dg_display)
                    Case Else
                        UpdateStructSmart_Ver2(dg_table, dg_display)
                End Select
            Case Else
                Select Case m_enumSmartType
                    Case SmartType.DUAL_Drive_NEW, SmartType.THREE_STEPS_NEW
                        UpdateStructSmart_4_Ver3(dg_table, dg_display)
                    Case Else
                        UpdateStructSmart_Ver3(dg_table, dg_display)
                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Reads the edited grid back for the new dual drive and three-step types. Named rows are
    ''' located in dg_table via their column 2 name, and the selection is read from column 1 of
    ''' dg_display. Relay rows come from m_listIntRelaysRowsIndexes instead.
    ''' </summary>
    Private Sub UpdateStructSmart_4(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        ' The value in column 1 of the display row is stored directly as the field's index or enum
        ' value.
        m_structSystemParameters.Temp_Curve = dg_display.Item(GetRowNumFromGridByName(dg_table, "System.Curve"), 1)

        m_structSystemParameters.Temp3_In_Out = dg_display.Item(GetRowNumFromGridByName(dg_table, "System.Temp3"), 1)

        Dim index As Integer
        Dim output_index As Integer
        Dim output_name As String

        Dim temp_dev As DeviceID
        '################# Relay 1 - 8  ##########################
        index = 0
        ' Walks the relay map in its stored order. index is the struct slot being filled and
        ' advances separately from the relay number, because one relay row can fill two slots.
        For key_index = 0 To m_listIntRelaysRowsIndexes.Values.Count - 1
            Dim row_index As Int32 = m_listIntRelaysRowsIndexes.Values(key_index)
            Dim replay_num = m_listIntRelaysRowsIndexes.Keys(key_index)
            output_index = dg_display.Item(row_index, 1)
            output_name = dg_display.Item(row_index, 0)
            ' With no selection (an index of -1 or less), the relay is skipped entirely. Its slot
            ' is not consumed and no IO connection is made.
            If output_index <= -1 Then
                Continue For
            End If
            ' The helper turns the chosen option position into a device ID for this relay number
            ' and smart type.
            temp_dev.DeviceID = m_objRelayHelper.GetDeviceIDByIndex(replay_num, Me.m_enumSmartType, output_index)
            Dim grp = temp_dev.GroupID
            m_structSystemParameters.Relays(index).DeviceID.DeviceID = temp_dev.DeviceID
            ' A row whose column 0 label contains "&" fills two consecutive slots, the second
            ' holding the hidden relay's ID, or 0 when the first ID is 0. For example, if relay
            ' 1's label has "&", Relays(0) and Relays(1) are written, and the next relay writes
            ' Relays(2).
            If output_name.Contains("&") Then
                index += 1
                If temp_dev.DeviceID <> 0 Then
                    temp_dev.DeviceID = m_objRelayHelper.GetHidenRelayDeviceID(temp_dev.DeviceID)
                    m_structSystemParameters.Relays(index).DeviceID.DeviceID = temp_dev.DeviceID
                Else
                    m_structSystemParameters.Relays(index).DeviceID.DeviceID = 0
                End If
            End If
            ' The 1-based relay number becomes a 0-based IO position. When the "&" branch replaced
            ' temp_dev's ID, the hidden ID is what gets connected.
            m_objDeviceManager.ConnectDeviceToIO(temp_dev.DeviceID, replay_num - 1)
            index += 1
        Next
        ' Both analog selections pass through AnalogTransmit1 and AnalogTransmit2 before being
        ' stored.
        m_structSystemParameters.Ana_Output1 = AnalogTransmit1(dg_display.Item(GetRowNumFromGridByName(dg_table, "System.AnalogOutput1"), 1))
        m_structSystemParameters.Ana_Output2 = AnalogTransmit2(dg_display.Item(GetRowNumFromGridByName(dg_table, "System.AnalogOutput2"), 1))


        m_structSystemParameters.History_Res = dg_display.Item(GetRowNumFromGridByName(dg_table, "System.History"), 1)
        ' The time cell is read as its first two characters for the hour and last two for the
        ' minute; for example, "07:05" gives 07 and 05.
        m_structSystemParameters.Sys_Clock.Hour = Left(dg_display.Item(GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)
        m_structSystemParameters.Sys_Clock.Minute = Right(dg_display.Item(GetRowNumFromGridByName(dg_table, "System.Time"), 1), 2)

        m_structSystemParameters.Empty_House = dg_display.Item(GetRowNumFromGridByName(dg_table, "System.Empty.House"), 1)
        ' Mirrors the struct values into the fields other code reads, so these must follow the
        ' struct updates above.
        m_enumEmptyHouse = m_structSystemParameters.Empty_House
        m_enumSmartCurve = m_structSystemParameters.Temp_Curve
        m_enumTemperatureSensor3Function = m_structSystemParameters.Temp3_In_Out

        ' The list is rebuilt from empty so repeated calls do not pile up entries. When
        ' m_boolIsTriac is set, TRIAC takes position 0 and the two analog outputs shift to
        ' positions 1 and 2.
        m_listEnumAnalogOutputsFunctions.Clear()

        If m_boolIsTriac Then
            m_listEnumAnalogOutputsFunctions.Add(Analog_Outputs.TRIAC)
        End If

        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output1)
        m_listEnumAnalogOutputsFunctions.Add(m_structSystemParameters.Ana_Output2)
    End Sub

End Class
