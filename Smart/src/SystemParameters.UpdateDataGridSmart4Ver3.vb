' Builds the system-parameter rows of a data grid table for this device type, appending one row
' per setting. Each row gets a localized label in column 0 and the current value in column 1. Most
' rows also get a key string in column 2 and their own index in column 3. The shared counter
' m_intRowIndex names the row being filled. Each row must be fully written before increase
' advances it, which is why later lines use m_intRowIndex - 1. Selectable rows are registered
' through define_grid_cell_combo, and relay rows also record their grid index in
' m_listIntRelaysRowsIndexes.
Option Strict Off
Imports DalnoMex.Utilities
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cSmartTable

    Private Sub UpdateDataGridSmart_4_Ver_3(ByRef dg_table As datagridTable)
        'line 1' temp curve
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table0")
        ' The struct field is used directly as an index into the option list, so it must lie
        ' between 0 and Count - 1 of that list.
        dg_table(m_intRowIndex, 1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2) = "System.Curve"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' Registers the row as a combo before advancing the counter; it receives the option count
        ' and the language key for the entries.
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows)

        '2014-04-06' 
        'line 2 var fan by
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table27")
        dg_table(m_intRowIndex, 1) = m_listStrVarFanBy(m_structSystemParameters.Var_Fan_By)
        dg_table(m_intRowIndex, 2) = "System.Var_Fan_By"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrVarFanBy.Count, "SM_VarFanBy", combo_rows)

        'line 3 - Temp3_In_Out
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2) = "System.Temp3"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows)

        Dim intRealyNumber As RelaysNames
        Dim strHeader As String
        Dim listFromRelay As List(Of Object)

        ' Walks every relay slot, but only relays that exist for m_enumSmartType get a row, so
        ' grid rows do not line up with relay positions.
        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1

            ' Relay numbers are one-based: slot i = 0 becomes relay 1.
            intRealyNumber = CByte(i + 1)

            If m_objRelayHelper.RelayExist(intRealyNumber, m_enumSmartType) Then
                dg_table.AddRow()

                Dim dev_id As DeviceID = m_structSystemParameters.Relays(i).DeviceID

                strHeader = m_objRelayHelper.GetRelayHeaderForRelay(intRealyNumber, m_enumSmartType)
                dg_table(m_intRowIndex, 0) = strHeader

                listFromRelay = m_objRelayHelper.GetRelayOptionBYRelayNumber(intRealyNumber, m_enumSmartType, False)

                ' Column 1 shows the relay's device ID as text; unlike the other rows, columns 2
                ' and 3 are not filled.
                dg_table(m_intRowIndex, 1) = m_objRelayHelper.GetDeviceIDString(intRealyNumber, dev_id, m_enumSmartType)
                ' Passes the relay-specific option list so the combo entries come from the relay
                ' helper rather than from a language key.
                define_grid_cell_combo(increase(m_intRowIndex), listFromRelay.Count, "RelayOption", combo_rows, Nothing, listFromRelay)
                ' The counter was already advanced by increase, so the row just filled is
                ' m_intRowIndex - 1; this map lets later code find a relay's row by its number.
                m_listIntRelaysRowsIndexes.Add(intRealyNumber, m_intRowIndex - 1)
            End If
        Next


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table12")
        dg_table(m_intRowIndex, 1) = m_listAnalog1(m_structSystemParameters.Ana_Output1)
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        ' Only the combo key depends on the device type; for any other type the row is added
        ' without a combo.
        Select Case m_enumOriginalSmartType
            Case SmartType.Smart_3
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriacNew", combo_rows)
            Case SmartType.Smart_4_Ver_3
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_Out", combo_rows)
        End Select


        ' Here the whole analog output 2 row is conditional, so other device types get no such row
        ' at all.
        Select Case m_enumOriginalSmartType
            Case SmartType.Smart_3
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
                dg_table(m_intRowIndex, 1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
                dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
                dg_table(m_intRowIndex, 3) = m_intRowIndex
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out_New", combo_rows)
            Case SmartType.Smart_4_Ver_3
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
                dg_table(m_intRowIndex, 1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
                dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
                dg_table(m_intRowIndex, 3) = m_intRowIndex
                define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows)
        End Select


        'line 18+2 History Reset
        '2014-04-02' new history
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2) = "System.History"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows)

        'line 19+2 Time
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table18")
        ' Hour and minute are zero-padded, so 7 and 5 show as "07:05".
        dg_table(m_intRowIndex, 1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)
        dg_table(m_intRowIndex, 2) = "System.Time"
        ' The format is registered under the current row before the counter moves on.
        Cellformat.Add(m_intRowIndex, "0.00:00")
        ' Stores this row's index in column 3 and advances the counter in one step; no combo is
        ' defined for this row.
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)


        'line 20+2 Flow Capacity
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table19")
        ' Writes Unit into the current row and advances the counter, so the format on the next
        ' line targets m_intRowIndex - 1.
        dg_table(increase(m_intRowIndex), 1) = m_structSystemParameters.Unit
        Cellformat.Add(m_intRowIndex - 1, "0.00")

        'line baud rate
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table20")
        ' The language key is built from the stored value, e.g. a BaudRate of 3 looks up
        ' "SM_Baud_Rate3"; no key or index columns are set.
        dg_table(increase(m_intRowIndex), 1) = Language("SM_Baud_Rate" & m_structSystemParameters.BaudRate)

        'line 25
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table25")
        dg_table(m_intRowIndex, 1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2) = "System.Empty.House"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table26")
        dg_table(m_intRowIndex, 1) = m_listStrTempUnit(m_structSystemParameters.Temp_Unit)
        dg_table(m_intRowIndex, 2) = "System.Temp_Unit"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        ' After this last row the counter points one past it.
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTempUnit.Count, "SM_Temp_Unit", combo_rows)

    End Sub

End Class
