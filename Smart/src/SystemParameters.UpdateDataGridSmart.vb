' Fills the system-parameters grid with one row per setting: a localized label in column 0 and the
' current value in column 1, plus, for most rows, a dotted key in column 2 and the row's own index
' in column 3. Settings with a fixed set of choices are shown as the text found by indexing a
' display list with the stored value, and the row is then registered as a combo cell sized to that
' list. The shared counter m_intRowIndex drives every write: each block calls AddRow, writes at
' m_intRowIndex, then advances it once through increase, so on entry the counter must equal the
' index of the row AddRow is about to create. Relay rows are added only for relays that exist on
' the current m_enumSmartType, and their row positions are recorded by relay type.
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits cSmartTable

    ''' <summary>
    ''' Each stored value in m_structSystemParameters that feeds a list lookup must fall inside that
    ''' list's range, because it is used directly as the index.
    ''' </summary>
    Private Sub UpdateDataGridSmart(ByRef dg_table As datagridTable)

        'SM_System
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table0")
        dg_table(m_intRowIndex, 1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2) = "System.Curve"
        ' Column 3 stores this row's index; the increase inside the next call then moves the
        ' counter past the row.
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        ' The combo gets as many choices as m_listStrTempCurve, so the dropdown matches the set of
        ' texts the lookup above can display.
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2) = "System.Temp3"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        define_grid_cell_combo(increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table2")
        dg_table(m_intRowIndex, 1) = m_listStrAllow_Natural(m_structSystemParameters.Allow_Natural)
        dg_table(m_intRowIndex, 2) = "System.Natural.Vent"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        define_grid_cell_combo(increase(m_intRowIndex), m_listStrAllow_Natural.Count, "SM_NO_YES", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table3")
        ' Two-level choice of list: first by the triac flag, then by the relay count for this
        ' smart type; Tunnel_Fan then picks the entry shown.
        dg_table(m_intRowIndex, 1) = m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType))(m_structSystemParameters.Tunnel_Fan)
        dg_table(m_intRowIndex, 2) = "System.Tunnel.Fan"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        ' The same nested list is passed as the last argument here, while rows backed by plain
        ' string lists pass Nothing.
        define_grid_cell_combo(increase(m_intRowIndex), m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)).Count, "Tunnel", combo_rows, Nothing, m_listTunnelobj(m_boolIsTriac)(m_listIntNOFRelayForType(m_enumSmartType)))

        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1
            ' Array slot i maps to relay name i + 1, so slot 0 corresponds to the RelaysNames
            ' value 1.
            Dim reltype As RelaysNames = CType(i + 1, RelaysNames)

            ' Relays that do not exist for this smart type get no row, so the grid's row count
            ' varies with m_enumSmartType.
            If m_objRelayHelper.RelayExist(reltype, m_enumSmartType) Then
                dg_table.AddRow()
                Dim Relayid As DeviceID = m_structSystemParameters.Relays(i).DeviceID
                Dim Relayheader As String = m_objRelayHelper.GetRelayHeaderForRelay(reltype, m_enumSmartType)
                dg_table(m_intRowIndex, 0) = Relayheader
                Dim listRelayOPTION = m_objRelayHelper.GetRelayOptionBYRelayNumber(reltype, m_enumSmartType, False)

                dg_table(m_intRowIndex, 1) = m_objRelayHelper.GetDeviceIDString(reltype, Relayid, m_enumSmartType)

                define_grid_cell_combo(increase(m_intRowIndex), listRelayOPTION.Count, "RelayOption", combo_rows, Nothing, listRelayOPTION)
                ' increase has already advanced the counter, so m_intRowIndex - 1 is the relay row
                ' just filled; it is stored under its relay type.
                m_listIntRelaysRowsIndexes.Add(reltype, m_intRowIndex - 1)
            End If

        Next

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table12")

        ' Ana_Output1 is cast to Analog_Outputs before the lookup, so m_listAnalog1 is keyed by
        ' that enum rather than by a raw number.
        dg_table(m_intRowIndex, 1) = m_listAnalog1(CType(m_structSystemParameters.Ana_Output1, Analog_Outputs))
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        ' For CL99 the combo is registered under a different name, while the displayed list and
        ' choice count stay the same.
        If m_enumSmartType = SmartType.CL99 Then
            define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriac", combo_rows, Nothing, Nothing)
        Else
            define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_Out", combo_rows, Nothing, Nothing)
        End If

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")

        dg_table(m_intRowIndex, 1) = m_listAnalog2(CType(m_structSystemParameters.Ana_Output2, Analog_Outputs))
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        define_grid_cell_combo(increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table14")
        dg_table(m_intRowIndex, 1) = m_listStrm_Digital(m_structSystemParameters.Dig_In_2)
        dg_table(m_intRowIndex, 2) = "System.DigitalIn2"
        dg_table(m_intRowIndex, 3) = m_intRowIndex


        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Digital.Count, "SM_Digital", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table15")
        dg_table(m_intRowIndex, 1) = m_listStrm_Pot(m_structSystemParameters.Pot)
        dg_table(m_intRowIndex, 2) = "System.Potentiometer"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Pot.Count, "SM_Pot", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table16")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Cal_Steps
        dg_table(m_intRowIndex, 2) = "System.Cal.Steps"
        ' Cal_Steps is shown as a number with the "0.0" format and gets no combo; the counter
        ' advances inside the column-3 assignment below.
        Cellformat.Add(m_intRowIndex, "0.0")

        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2) = "System.History"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table18")
        ' Hour and minute are zero-padded to two digits each, e.g. 7 and 5 give "07:05".
        dg_table(m_intRowIndex, 1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)

        dg_table(m_intRowIndex, 2) = "System.Time"
        Cellformat.Add(m_intRowIndex, "0.00:00")

        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table19")
        ' This row gets only a label and a value; increase sits in the row index of the write
        ' itself, so the format below has to use m_intRowIndex - 1.
        dg_table(increase(m_intRowIndex), 1) = m_structSystemParameters.Unit
        Cellformat.Add(m_intRowIndex - 1, "0.00")

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table20")
        ' The language key is built by appending the stored value, e.g. a BaudRate of 3 looks up
        ' "SM_Baud_Rate3".
        dg_table(increase(m_intRowIndex), 1) = Language("SM_Baud_Rate" & m_structSystemParameters.BaudRate)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table21")
        ' Element 0 of each curtain pair fills the Open row and element 1 the Close row, as the
        ' keys in column 2 show.
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_1(0)
        dg_table(m_intRowIndex, 2) = "System.Curt1.Open"
        Cellformat.Add(m_intRowIndex, "0.00")

        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table22")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_1(1)
        dg_table(m_intRowIndex, 2) = "System.Curt1.Close"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table23")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_2(0)
        dg_table(m_intRowIndex, 2) = "System.Curt2.Open"
        Cellformat.Add(m_intRowIndex, "0.00")

        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table24")
        dg_table(m_intRowIndex, 1) = m_structSystemParameters.Curt_2(1)
        dg_table(m_intRowIndex, 2) = "System.Curt2.Close"
        Cellformat.Add(m_intRowIndex, "0.00")


        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table25")
        ' Last row: after its increase, m_intRowIndex points one past the final row added by this
        ' method.
        dg_table(m_intRowIndex, 1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2) = "System.Empty.House"
        dg_table(m_intRowIndex, 3) = m_intRowIndex

        define_grid_cell_combo(increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows, Nothing, Nothing)
    End Sub

End Class
