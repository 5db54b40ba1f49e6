' Fills the system-parameters grid for the smart controller, one row per setting, from the values
' in m_structSystemParameters. Most rows follow one pattern: a localized label in column 0, the
' current value in column 1 (usually as text from an option list), a setting key in column 2 and
' the row number in column 3. A combo cell or a number format is then attached to that row. The
' shared counter m_intRowIndex tracks the row being written and is advanced once per added row,
' keeping combo definitions, Cellformat entries and the relay row map aligned with dg_table's
' rows.
Imports DalnoMex
Imports SolnoLio

Partial Public Class SystemParameters
    Inherits cSmartTable

    ''' <summary>
    ''' Appends rows to the grid passed in and fills them in a fixed order. The row numbers recorded
    ''' in combo definitions, Cellformat and m_listIntRelaysRowsIndexes depend on that order, so
    ''' inserting or reordering a block shifts every later row. m_intRowIndex must already point at
    ''' the first row this call adds.
    ''' </summary>
    Private Sub UpdateDataGridSmart_Ver_2(ByRef dg_table As datagridTable)
        dg_table.AddRow()
        ' Column 1 is the option text chosen by the stored index. Temp_Curve = 2, for example,
        ' shows m_listStrTempCurve(2), so a stored value outside the list's range fails here.
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table0")
        dg_table(m_intRowIndex, 1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2) = "System.Curve"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' Binds the row to a combo with as many choices as the option list. The increase call
        ' supplies the current row and leaves m_intRowIndex on the next row to be added.
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows)
        ':Fan by Open/Close Relay or By Var Fan demande

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table27")
        dg_table(m_intRowIndex, 1) = m_listStrVarFanBy(m_structSystemParameters.Var_Fan_By)
        dg_table(m_intRowIndex, 2) = "System.Var_Fan_By"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrVarFanBy.Count, "SM_VarFanBy", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2) = "System.Temp3"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table2")
        dg_table(m_intRowIndex, 1) = m_listStrAllow_Natural(m_structSystemParameters.Allow_Natural)
        dg_table(m_intRowIndex, 2) = "System.Natural.Vent"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrAllow_Natural.Count, "SM_NO_YES", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table3")
        ' The tunnel option list is picked in two steps: first by whether the controller is triac,
        ' then by the relay count for the current smart type. Tunnel_Fan then selects the entry to
        ' show.
        dg_table(m_intRowIndex, 1) = m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType))(m_structSystemParameters.Tunnel_Fan)
        dg_table(m_intRowIndex, 2) = "System.Tunnel.Fan"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' Unlike the language-keyed combos above, this one also receives the selected list itself,
        ' so its choices come from that list rather than from the "Tunnel" key alone.
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)).Count, "Tunnel", combo_rows, Nothing, m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)))

        Dim l_enumRelayName As RelaysNames
        Dim l_enumDevice As DeviceID
        Dim l_strHeader As String
        Dim l_listOptions As List(Of Object)
        ' Relay slots are zero-based in the array, but RelaysNames is one-based, so slot 0 becomes
        ' relay 1. Only relays that the helper reports as present for this smart type get a row,
        ' so row numbers after this loop vary with the type.
        For relay_ind As Short = 0 To CShort(m_structSystemParameters.Relays.Length - 1)
            l_enumRelayName = CType(relay_ind + 1, RelaysNames)
            If m_objRelayHelper.RelayExist(l_enumRelayName, m_enumSmartType) Then
                dg_table.AddRow()
                l_enumDevice = m_structSystemParameters.Relays(relay_ind).DeviceID
                l_strHeader = m_objRelayHelper.GetRelayHeaderForRelay(l_enumRelayName, m_enumSmartType)
                dg_table(m_intRowIndex, 0) = l_strHeader
                ' The relay's choices come from the helper rather than from a fixed list. The
                ' option count passed to the combo below is taken from this list.
                l_listOptions = m_objRelayHelper.GetRelayOptionBYRelayNumber(l_enumRelayName, m_enumSmartType, False)
                ' Relay rows set no key in column 2 and no row number in column 3. Their rows are
                ' tracked through m_listIntRelaysRowsIndexes instead.
                dg_table(m_intRowIndex, 1) = m_objRelayHelper.GetDeviceIDString(l_enumRelayName, l_enumDevice, m_enumSmartType)
                Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), l_listOptions.Count, "RelayOption", combo_rows, Nothing, l_listOptions)
                ' Records the row just filled, keyed by relay name. The combo call before it has
                ' already advanced the counter, so the row is m_intRowIndex - 1.
                m_listIntRelaysRowsIndexes.Add(l_enumRelayName, m_intRowIndex - 1)
            End If
        Next
        ':Analog Output 1
        ' ":System.AnalogOutput1",Analog_Output1
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table12")
        ' The row is added for every type, but whether it becomes a combo depends on
        ' m_enumOriginalSmartType, not m_enumSmartType, which drives the relay rows.
        dg_table(m_intRowIndex, 1) = m_listAnalog1(CType(m_structSystemParameters.Ana_Output1, Analog_Outputs))
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Select Case m_enumOriginalSmartType
            Case SmartType.GENERAL, SmartType.SOLAR, SmartType.SOLAR_P
                ' Minor versions 0 through 5 use the older option key. Any later minor version
                ' uses the "New" key.
                If ControllerVersionMinor >= 0 AndAlso ControllerVersionMinor <= 5 Then
                    Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriac", combo_rows)
                Else
                    Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriacNew", combo_rows)
                End If
            Case SmartType.VENT, SmartType.GENERAL_P, SmartType.VENT_P
                Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_Out", combo_rows)
            Case SmartType.DC_Smart
                ' DC_Smart and DiffSmart keep the Analog Output 1 row without a combo, but still
                ' advance the counter because a row was added.
                Utilities.increase(m_intRowIndex)
            Case SmartType.DiffSmart
                Utilities.increase(m_intRowIndex)
        End Select

        ' ":System.AnalogOutput2",Analog_Output2
        Select Case m_enumOriginalSmartType
            Case SmartType.GENERAL, SmartType.SOLAR, SmartType.SOLAR_P
                ' The two version branches differ only in the combo key passed in the last call.
                If ControllerVersionMinor >= 0 AndAlso ControllerVersionMinor <= 5 Then
                    dg_table.AddRow()
                    dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
                    dg_table(m_intRowIndex, 1) = m_listAnalog2(CType(m_structSystemParameters.Ana_Output2, Analog_Outputs))
                    dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
                    dg_table(m_intRowIndex, 3) = m_intRowIndex
                    Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows)
                Else
                    dg_table.AddRow()
                    dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
                    dg_table(m_intRowIndex, 1) = m_listAnalog2(CType(m_structSystemParameters.Ana_Output2, Analog_Outputs))
                    dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
                    dg_table(m_intRowIndex, 3) = m_intRowIndex
                    Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out_New", combo_rows)
                End If
            Case SmartType.VENT, SmartType.GENERAL_P, SmartType.VENT_P
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
                dg_table(m_intRowIndex, 1) = m_listAnalog2(CType(m_structSystemParameters.Ana_Output2, Analog_Outputs))
                dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
                dg_table(m_intRowIndex, 3) = m_intRowIndex
                Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows)
            ' DC_Smart and DiffSmart get no Analog Output 2 row at all. The counter is not
            ' advanced either, so the next row reuses this index.
            Case SmartType.DC_Smart
            Case SmartType.DiffSmart
        End Select
        ' ":System.DigitalIn2",Dig_In_2

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table14")
        dg_table(m_intRowIndex, 1) = m_listStrm_Digital(m_structSystemParameters.Dig_In_2)
        dg_table(m_intRowIndex, 2) = "System.DigitalIn2"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_Digital.Count, "SM_Digital", combo_rows)

        ' ":System.Potentiometer",Pot
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table15")
        dg_table(m_intRowIndex, 1) = m_listStrm_Pot(m_structSystemParameters.Pot)
        dg_table(m_intRowIndex, 2) = "System.Potentiometer"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_Pot.Count, "SM_Pot", combo_rows)
        ':System.Cal.Steps,Cal_Steps
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table16")
        ' Cal_Steps is written as a number rather than looked up in a list. It gets a one-decimal
        ' format instead of a combo.
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Cal_Steps
        dg_table(m_intRowIndex, 2) = "System.Cal.Steps"
        Cellformat.Add(m_intRowIndex, "0.0")
        ' The row number and the counter advance share this one call, so no separate increase is
        ' needed for numeric rows.
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
        ':System.History,History_Res
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2) = "System.History"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows)
        ':System.Time,Sys_Clock
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table18")
        ' Hour and minute are zero-padded to two digits, so 7 and 5 display as "07:05".
        dg_table(m_intRowIndex, 1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)
        dg_table(m_intRowIndex, 2) = "System.Time"
        Cellformat.Add(m_intRowIndex, "0.00:00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table19")
        ' The format is registered before the counter moves, so it applies to the Unit row.
        Cellformat.Add(m_intRowIndex, "0.00")
        ' The Unit row sets only the label and the value, with no key in column 2 and no row
        ' number in column 3. The increase inside the index both targets this row and advances the
        ' counter.
        dg_table(Utilities.increase(m_intRowIndex), 1) = m_structSystemParameters.Unit

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table20")
        ' The label key is built from the stored baud rate number: BaudRate 3 looks up
        ' "SM_Baud_Rate3". Like Unit, this row carries no key or row number.
        dg_table(Utilities.increase(m_intRowIndex), 1) = Language("SM_Baud_Rate" & CStr(m_structSystemParameters.BaudRate))

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table21")
        ' Element 0 of Curt_1 holds the open value and element 1 the close value. The same layout
        ' is used for Curt_2 below.
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_1(0)
        dg_table(m_intRowIndex, 2) = "System.Curt1.Open"
        Cellformat.Add(m_intRowIndex, "0.00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table22")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_1(1)
        dg_table(m_intRowIndex, 2) = "System.Curt1.Close"
        Cellformat.Add(m_intRowIndex, "0.00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table23")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_2(0)
        dg_table(m_intRowIndex, 2) = "System.Curt2.Open"
        Cellformat.Add(m_intRowIndex, "0.00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table24")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_2(1)
        dg_table(m_intRowIndex, 2) = "System.Curt2.Close"
        Cellformat.Add(m_intRowIndex, "0.00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table25")
        dg_table(m_intRowIndex, 1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2) = "System.Empty.House"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' Empty_House reuses the same "SM_NO_YES" combo key as the natural ventilation row.
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table26")
        dg_table(m_intRowIndex, 1) = m_listStrTempUnit(m_structSystemParameters.Temp_Unit)
        dg_table(m_intRowIndex, 2) = "System.Temp_Unit"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' Temperature unit is the last row, and the counter is left pointing past it for any rows
        ' added afterward.
        Utilities.define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTempUnit.Count, "SM_Temp_Unit", combo_rows)
    End Sub


End Class
