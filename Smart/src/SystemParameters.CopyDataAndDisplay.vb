' Moves the system parameter structure to and from conv_buf and prepares its grid display,
' choosing a layout by Table_Version. CopyData sends version 1 tables to CopyDataVer1 and every
' other version to CopyDataVer2. Both walk the relays first, telling m_objDeviceManager to connect
' or disconnect each relay's IO, then pass the scalar fields through ElementConverterA in a fixed
' order. PrepareGridForDisplay turns listed rows into combo box cells and locks two value cells
' picked by relay count. ConvertDataFromStructureToDataTable picks a fill routine by version and
' smart type, then records the row count and refreshes the help array.
Imports DalnoMex
Imports DeviceManager


Partial Public Class SystemParameters
    Inherits cSmartTable


    ''' <summary>
    ''' Only version 1 gets its own layout; any other value, including 2 and higher, uses the Ver2
    ''' layout. ConvertDataFromStructureToDataTable differs here, because it separates version 1,
    ''' version 2 and the rest.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select

    End Sub


    ''' <summary>
    ''' Copies the version 1 layout in the given direction: one device ID per relay, then the
    ''' currents, clock and settings fields, all through the shared conv_buf.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim version As Integer = 1
        Dim lngDeviceID As Integer


        ' IONumber is 1-based, so index 0 is IO 1 and index 3 is IO 4. It is only assigned when
        ' the direction is not Device_to_DataStructure; otherwise the IONumber already stored in
        ' the structure is used.
        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1
            ' In Device_to_DataStructure the local is loaded from the structure before the
            ' conversion. In DataStructure_to_Device the structure is written from the local after
            ' it. Either way the same local carries the ID through ElementConverterA.
            If data_direction = DataDirection.Device_to_DataStructure Then
                lngDeviceID = m_structSystemParameters.Relays(i).DeviceID.DeviceID
            Else
                m_structSystemParameters.Relays(i).IONumber = i + 1
            End If

            ElementConverterA(conv_buf, lngDeviceID, data_direction, version)
            ' NOT_EXIST_IO marks a relay with no device. Its IO is released by IO number, and the
            ' connect step below is skipped for it.
            If lngDeviceID = NOT_EXIST_IO Then
                m_objDeviceManager.DisconnectIOFromDevice(m_structSystemParameters.Relays(i).IONumber)
            End If

            If data_direction = DataDirection.DataStructure_to_Device Then
                m_structSystemParameters.Relays(i).DeviceID.DeviceID = lngDeviceID
            End If

            ' The connect call reads DeviceID back from the structure. In DataStructure_to_Device
            ' that field was just set from lngDeviceID above, so the assignment has to come before
            ' this call.
            If lngDeviceID <> NOT_EXIST_IO Then
                m_objDeviceManager.ConnectDeviceToIO(m_structSystemParameters.Relays(i).DeviceID.DeviceID, m_structSystemParameters.Relays(i).IONumber, m_structSystemParameters.Relays(i).IOState)
            End If
        Next

        ' The same call sequence serves both directions, so reordering or inserting a field
        ' changes the layout for reading and writing alike.
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(0), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(1), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(0), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(1), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Hour, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Minute, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Second, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Dummy, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Empty_House, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Allow_Natural, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output1, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output2, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp_Curve, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Max_Relay_Number, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp3_In_Out, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Dig_In_2, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Pot, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Cal_Steps, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Unit, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.BaudRate, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.History_Res, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Tunnel_Fan, data_direction, version)

    End Sub


    ''' <summary>
    ''' Version 2 layout. It matches CopyDataVer1 through Tunnel_Fan, then adds Var_Fan_By and
    ''' Temp_Unit at the end.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim version As Integer = 1
        Dim lngDeviceID As Integer


        ' The relay loop matches CopyDataVer1 step for step, including the 1-based IONumber and
        ' the connect or disconnect call for each relay.
        For i As Int16 = 0 To m_structSystemParameters.Relays.Length - 1
            If data_direction = DataDirection.Device_to_DataStructure Then
                lngDeviceID = m_structSystemParameters.Relays(i).DeviceID.DeviceID
            Else
                m_structSystemParameters.Relays(i).IONumber = i + 1
            End If

            ElementConverterA(conv_buf, lngDeviceID, data_direction, version)
            If lngDeviceID = NOT_EXIST_IO Then
                m_objDeviceManager.DisconnectIOFromDevice(m_structSystemParameters.Relays(i).IONumber)
            End If

            If data_direction = DataDirection.DataStructure_to_Device Then
                m_structSystemParameters.Relays(i).DeviceID.DeviceID = lngDeviceID
            End If

            If lngDeviceID <> NOT_EXIST_IO Then
                m_objDeviceManager.ConnectDeviceToIO(m_structSystemParameters.Relays(i).DeviceID.DeviceID, m_structSystemParameters.Relays(i).IONumber, m_structSystemParameters.Relays(i).IOState)
            End If
        Next

        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(0), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_1(1), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(0), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Curt_2(1), data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Hour, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Minute, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Second, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Sys_Clock.Dummy, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Empty_House, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Allow_Natural, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output1, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Ana_Output2, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp_Curve, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Max_Relay_Number, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp3_In_Out, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Dig_In_2, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Pot, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Cal_Steps, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Unit, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.BaudRate, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.History_Res, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Tunnel_Fan, data_direction, version)
        ' These are the fields added for versions other than 1. They come last, so every earlier
        ' field keeps its place in the sequence.
        ElementConverterA(conv_buf, m_structSystemParameters.Var_Fan_By, data_direction, version)
        ElementConverterA(conv_buf, m_structSystemParameters.Temp_Unit, data_direction, version)

    End Sub


    ''' <summary>
    ''' Returns whatever the chosen display method returns; both methods shown here return True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim status As Boolean


        Select Case Table_Version
            Case 1
                status = DisplayDataGridVer1(dg_display)
            Case Else
                status = DisplayDataGridVer2(dg_display)
        End Select

        Return status

    End Function


    ''' <summary>
    ''' Sets column alignment and makes the label column read-only. It then turns each row listed in
    ''' combo_rows into a combo box cell in column 1 with its items. Finally it locks two value
    ''' cells chosen by relay count.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim j As Byte
        Dim row_data As combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Each combo_def gives a grid row, an item count nof_combo_rows, and either an ItemList or
        ' a row name used to build Language keys. ComboCellList is assigned once per item index
        ' for the same cell.
        For j = 0 To combo_rows.Count - 1

            row_data = combo_rows(j)
            dg_display.CellPresentation(row_data.grid_row, 1) = New DataGridViewComboBoxCell
            For i = 0 To row_data.nof_combo_rows - 1

                If row_data.ItemList IsNot Nothing Then
                    Dim a As String = row_data.ItemList.GetType.Name
                    ' SortedList is tested before List because its type name also contains "List".
                    ' An ItemList whose type name has neither adds no items.
                    If a.Contains("SortedList") Then
                        dg_display.ComboCellList(row_data.grid_row, 1) = row_data.ItemList.values(i)
                    ElseIf a.Contains("List") Then
                        dg_display.ComboCellList(row_data.grid_row, 1) = row_data.ItemList(i)
                    End If
                Else
                    ' With no ItemList, items come from Language using the row name followed by the
                    ' index. A row with three items reads the keys name0, name1 and name2.
                    dg_display.ComboCellList(row_data.grid_row, 1) = Language(row_data.name & i)
                End If
            Next

        Next

        ' The relay count for the current smart type picks the two value cells to lock. With 4
        ' relays, rows 10 and 11 are locked; with 8, rows 17 and 18; with 10, rows 19 and 20. Any
        ' other count locks none.
        Select Case m_listIntNOFRelayForType(m_enumSmartType)
            Case 4
                dg_display.TheDataGrid.Rows(10).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(11).Cells(1).ReadOnly = True
            Case 8
                dg_display.TheDataGrid.Rows(17).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(18).Cells(1).ReadOnly = True
            Case 10
                dg_display.TheDataGrid.Rows(19).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(20).Cells(1).ReadOnly = True
        End Select


        Return True

    End Function


    ''' <summary>
    ''' Same setup as DisplayDataGridVer1. The item filling follows the same rules, including
    ''' testing SortedList before List and building Language keys from the row name and index.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        Dim j As Byte
        Dim row_data As combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        For j = 0 To combo_rows.Count - 1

            row_data = combo_rows(j)
            dg_display.CellPresentation(row_data.grid_row, 1) = New DataGridViewComboBoxCell
            For i = 0 To row_data.nof_combo_rows - 1

                If row_data.ItemList IsNot Nothing Then
                    Dim a As String = row_data.ItemList.GetType.Name
                    If a.Contains("SortedList") Then
                        dg_display.ComboCellList(row_data.grid_row, 1) = row_data.ItemList.values(i)
                    ElseIf a.Contains("List") Then
                        dg_display.ComboCellList(row_data.grid_row, 1) = row_data.ItemList(i)
                    End If
                Else
                    dg_display.ComboCellList(row_data.grid_row, 1) = Language(row_data.name & i)
                End If
            Next

        Next

        ' For versions other than 1, each locked pair sits one row lower than in version 1. For
        ' example, with 4 relays the locked rows are 11 and 12 instead of 10 and 11. Relay counts
        ' other than 4, 8 or 10 lock nothing.
        Select Case m_listIntNOFRelayForType(m_enumSmartType)
            Case 4
                Select Case Me.Table_Version
                    Case 1
                        dg_display.TheDataGrid.Rows(10).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(11).Cells(1).ReadOnly = True
                    Case Else
                        dg_display.TheDataGrid.Rows(11).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(12).Cells(1).ReadOnly = True
                End Select
            Case 8
                Select Case Me.Table_Version
                    Case 1
                        dg_display.TheDataGrid.Rows(17).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(18).Cells(1).ReadOnly = True
                    Case Else
                        dg_display.TheDataGrid.Rows(18).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(19).Cells(1).ReadOnly = True
                End Select
            Case 10
                Select Case Me.Table_Version
                    Case 1
                        dg_display.TheDataGrid.Rows(19).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(20).Cells(1).ReadOnly = True
                    Case Else
                        dg_display.TheDataGrid.Rows(20).Cells(1).ReadOnly = True
                        dg_display.TheDataGrid.Rows(21).Cells(1).ReadOnly = True
                End Select
        End Select


        Return True

    End Function


    ''' <summary>
    ''' The table has five columns, of which the first two are displayed. Columns 0 and 1 are the
    ''' ones the display methods align and use.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub


    ''' <summary>
    ''' Chooses a fill routine by table version (1, 2, or anything higher) and by smart type.
    ''' Smart_C4 and Smart_I4 share the _4 routines, and every other type uses the general one.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                Select Case Me.m_enumSmartType
                    Case SmartType.Smart_C4, SmartType.Smart_I4
                        UpdateDataGridSmart_4(dg_table)
                    Case Else
                        UpdateDataGridSmart(dg_table)
                End Select
            Case 2
                Select Case Me.m_enumSmartType
                    Case SmartType.Smart_C4, SmartType.Smart_I4
                        UpdateDataGridSmart_4_Ver_2(dg_table)
                    Case Else
                        UpdateDataGridSmart_Ver_2(dg_table)
                End Select
            Case Else
                Select Case Me.m_enumSmartType
                    Case SmartType.Smart_C4, SmartType.Smart_I4
                        UpdateDataGridSmart_4_Ver_3(dg_table)
                    Case Else
                        UpdateDataGridSmart_Ver_3(dg_table)
                End Select
        End Select


        ' The total row count is taken from m_intRowIndex after the fill routine has run, and
        ' UpdateHelpArray is called only after that, so the fill must stay first.
        m_intTableTotalRows = m_intRowIndex

        UpdateHelpArray(dg_table)

    End Sub

End Class
