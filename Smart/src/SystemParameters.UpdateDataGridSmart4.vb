' Fills the system-parameter grid one row at a time from m_structSystemParameters, with two
' builders that produce two layouts of the same table. Both share the running row counter
' m_intRowIndex. Each row is appended with AddRow, filled at that index, and then the counter is
' advanced through Utilities.increase before the next AddRow, so a row must be complete before the
' next one begins. Rows picked from a fixed option list also register a combo editor through
' define_grid_cell_combo. Relay rows record relay number against grid row in
' m_listIntRelaysRowsIndexes.
Imports DalnoMex
Imports Dev = DeviceManager
Imports Smart.SystemParameters

Partial Public Class SystemParameters
    Inherits cSmartTable
#Region "Fields"
#End Region
#Region "Methods"
    ''' <summary>
    ''' Builds the first layout. Its rows are curve, Temp3, one row per relay present for
    ''' m_enumSmartType, the two analog outputs, history, clock, unit, baud rate and empty house.
    ''' Column 0 holds the translated label, column 1 the shown value, column 2 a key string and
    ''' column 3 the row's own index.
    ''' </summary>
    Private Sub UpdateDataGridSmart_4(ByRef dg_table As datagridTable)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table0")
        ' The stored parameter is used directly as an index into its option list, so it must lie
        ' between 0 and Count - 1. The same rule holds for every list-backed row below.
        dg_table(m_intRowIndex, 1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2) = "System.Curve"
        ' Column 3 is written before Utilities.increase runs on the next line, so it holds this
        ' row's index and not the next one.
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows, Nothing, Nothing)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2) = "System.Temp3"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows, Nothing, Nothing)
        ' Relay slots are 0-based in the array but relay numbers are 1-based, so slot 0 is relay
        ' 1.
        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1
            Dim On_Relay As RelaysNames = i + 1

            ' A relay absent for this smart type gets no row at all, so the indexes of every later
            ' row depend on m_enumSmartType.
            If m_objRelayHelper.RelayExist(On_Relay, m_enumSmartType) = False Then
                Continue For
            End If
            dg_table.AddRow()
            Dim RelayDeviceID As DeviceID = m_structSystemParameters.Relays(i).DeviceID
            Dim str_RelayDescription As String = m_objRelayHelper.GetRelayHeaderForRelay(On_Relay, m_enumSmartType)
            dg_table(m_intRowIndex, 0) = str_RelayDescription

            Dim relayOption As List(Of Object) = m_objRelayHelper.GetRelayOptionBYRelayNumber(On_Relay, m_enumSmartType, False)
            ' The shown text comes from the relay helper rather than from a list index, and relay
            ' rows leave columns 2 and 3 unset.
            dg_table(m_intRowIndex, 1) = m_objRelayHelper.GetDeviceIDString(On_Relay, RelayDeviceID, m_enumSmartType)
            define_grid_cell_combo(Utilities.increase(m_intRowIndex), relayOption.Count, "RelayOption", combo_rows, Nothing, relayOption) 'must define before
            ' Utilities.increase has already moved m_intRowIndex past this row, so the - 1 points
            ' back at the relay's own row.
            m_listIntRelaysRowsIndexes.Add(On_Relay, m_intRowIndex - 1)
        Next
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table12")
        dg_table(m_intRowIndex, 1) = m_listAnalog1(m_structSystemParameters.Ana_Output1)
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriac", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
        dg_table(m_intRowIndex, 1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2) = "System.History"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table18")
        ' Hour and minute are each padded to two digits, so 7 and 5 display as "07:05".
        dg_table(m_intRowIndex, 1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)
        dg_table(m_intRowIndex, 2) = "System.Time"
        ' The display format is keyed by the current row before the counter moves. The next line
        ' then stores the increase result in column 3 and advances the counter, and no combo is
        ' defined for this row.
        Cellformat.Add(m_intRowIndex, "0.00:00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table19")
        ' The counter advances inside the index expression, so the unit value lands in this row
        ' and m_intRowIndex already points at the next row. That is why the format line below uses
        ' m_intRowIndex - 1.
        dg_table(Utilities.increase(m_intRowIndex), 1) = m_structSystemParameters.Unit
        Cellformat.Add(m_intRowIndex - 1, "0.00")

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table20")
        ' The label key is built by appending the stored baud rate, so a value of 3 looks up
        ' "SM_Baud_Rate3". This row gets no key string, index column or combo.
        dg_table(Utilities.increase(m_intRowIndex), 1) = Language("SM_Baud_Rate" & m_structSystemParameters.BaudRate)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table25")
        dg_table(m_intRowIndex, 1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2) = "System.Empty.House"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Same as UpdateDataGridSmart_4, but it adds a Var_Fan_By row after the curve row and a
    ''' Temp_Unit row at the end. From the second row on, every row therefore sits one index lower
    ''' in the grid than in the first layout.
    ''' </summary>
    Private Sub UpdateDataGridSmart_4_Ver_2(ByRef dg_table As datagridTable)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table0")
        dg_table(m_intRowIndex, 1) = m_listStrTempCurve(m_structSystemParameters.Temp_Curve)
        dg_table(m_intRowIndex, 2) = "System.Curve"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTempCurve.Count, "SM_Curve_Point", combo_rows, Nothing, Nothing)
        dg_table.AddRow()
        ' This extra row moves Temp3, the relay rows and everything after them down by one
        ' compared with UpdateDataGridSmart_4.
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table27") 'SM_Var_Fan_By
        dg_table(m_intRowIndex, 1) = m_listStrVarFanBy(m_structSystemParameters.Var_Fan_By)
        dg_table(m_intRowIndex, 2) = "System.Var_Fan_By"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrVarFanBy.Count, "SM_VarFanBy", combo_rows, Nothing, Nothing)
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table1")
        dg_table(m_intRowIndex, 1) = m_listStrTemp3_In_Out(m_structSystemParameters.Temp3_In_Out)
        dg_table(m_intRowIndex, 2) = "System.Temp3"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTemp3_In_Out.Count, "SM_Temp_Sys", combo_rows, Nothing, Nothing)
        ' Relay rows follow the same rules as in the first layout: 1-based relay numbers, absent
        ' relays skipped, and the grid row recorded after the counter has advanced.
        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1
            Dim On_Relay As RelaysNames = i + 1
            If m_objRelayHelper.RelayExist(On_Relay, m_enumSmartType) = False Then
                Continue For
            End If
            dg_table.AddRow()
            Dim RelayDeviceID As DeviceID = m_structSystemParameters.Relays(i).DeviceID
            Dim str_RelayDescription As String = m_objRelayHelper.GetRelayHeaderForRelay(On_Relay, m_enumSmartType)
            dg_table(m_intRowIndex, 0) = str_RelayDescription

            Dim relayOption As List(Of Object) = m_objRelayHelper.GetRelayOptionBYRelayNumber(On_Relay, m_enumSmartType, False)
            dg_table(m_intRowIndex, 1) = m_objRelayHelper.GetDeviceIDString(On_Relay, RelayDeviceID, m_enumSmartType)
            define_grid_cell_combo(Utilities.increase(m_intRowIndex), relayOption.Count, "RelayOption", combo_rows, Nothing, relayOption) 'must define before
            m_listIntRelaysRowsIndexes.Add(On_Relay, m_intRowIndex - 1)
        Next
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table12")
        dg_table(m_intRowIndex, 1) = m_listAnalog1(m_structSystemParameters.Ana_Output1)
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput1"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog1.Count, "SM_Analog1_OutNoTriac", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table13")
        dg_table(m_intRowIndex, 1) = m_listAnalog2(m_structSystemParameters.Ana_Output2)
        dg_table(m_intRowIndex, 2) = "System.AnalogOutput2"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listAnalog2.Count, "SM_Analog2_Out", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table17")
        dg_table(m_intRowIndex, 1) = m_listStrm_History(m_structSystemParameters.History_Res)
        dg_table(m_intRowIndex, 2) = "System.History"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_History.Count, "SM_Hist_Res", combo_rows, Nothing, Nothing)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table18")
        ' Hour and minute are each padded to two digits, the same as in the first layout.
        dg_table(m_intRowIndex, 1) = String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Hour) & ":" & String.Format("{0:00}", m_structSystemParameters.Sys_Clock.Minute)
        dg_table(m_intRowIndex, 2) = "System.Time"
        Cellformat.Add(m_intRowIndex, "0.00:00")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table19")
        ' The same in-index advance as in the first layout, so the format below targets
        ' m_intRowIndex - 1.
        dg_table(Utilities.increase(m_intRowIndex), 1) = m_structSystemParameters.Unit
        Cellformat.Add(m_intRowIndex - 1, "0.00")

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table20")
        dg_table(Utilities.increase(m_intRowIndex), 1) = Language("SM_Baud_Rate" & m_structSystemParameters.BaudRate)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table25")
        dg_table(m_intRowIndex, 1) = m_listStrm_Empty_House(m_structSystemParameters.Empty_House)
        dg_table(m_intRowIndex, 2) = "System.Empty.House"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrm_Empty_House.Count, "SM_NO_YES", combo_rows, Nothing, Nothing)

        ' This row appears only in this layout. Its stored Temp_Unit must index within
        ' m_listStrTempUnit, and it leaves m_intRowIndex one past the last row built.
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_System_Table26")
        dg_table(m_intRowIndex, 1) = m_listStrTempUnit(m_structSystemParameters.Temp_Unit)
        dg_table(m_intRowIndex, 2) = "System.Temp_Unit"
        dg_table(m_intRowIndex, 3) = m_intRowIndex
        define_grid_cell_combo(Utilities.increase(m_intRowIndex), m_listStrTempUnit.Count, "SM_Temp_Unit", combo_rows, Nothing, Nothing)
    End Sub
#End Region
End Class
