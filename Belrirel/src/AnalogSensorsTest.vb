' Holds two channels of analog sensor readings for table version 5 and shows them in a read-only
' grid and a live chart. CopyData moves 28 Short values between the conversion buffer and the
' analog array. ConvertDataFromStructureToDataTable writes the first 11 values of each channel
' into the grid. LoadChart and RefreshChart then rebuild a one-row table from that grid for the
' chart. The PlugAndPlay object found in InitializeTable decides, per channel, whether readings or
' a dash placeholder appear. For any other version, every step does nothing.
Imports ZalviNo
Imports DalnoMex
Imports SolnoLio

Public Class AnalogSensorsTest : Inherits cTable

    Private Const ARRAY_SIZE As Short = 14
    ''' <summary>
    ''' Two channels of 14 readings each: analog(0, j) goes to grid column 1 and analog(1, j) to
    ''' column 2. Only indexes 0 to 10 reach the grid, because version 5 uses 11 rows.
    ''' </summary>
    Private analog(1, ARRAY_SIZE - 1) As Short
    ''' <summary>
    ''' Set in InitializeTable. Its items 1 and 2 decide whether each channel shows readings, so
    ''' UpdateDataGridVer5 depends on it having been found.
    ''' </summary>
    Private m_objPandP As PlugAndPlay

    Sub New()
        m_intTableCommandID = 123
        _ShowColumnsHeader = True
        ' Set to true to get table "refresh" when
        ' recive master packet.
        m_boolRefreshTable = True
    End Sub

    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching is by exact runtime type name, so a subclass of PlugAndPlay is not picked up,
        ' and if several objects match, the last one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name

                Case "PlugAndPlay"
                    m_objPandP = _RelatedObjects.Item(i)

            End Select
        Next

    End Sub

    Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Only version 5 has a layout; for any other version nothing is copied.
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
            Return
        End If

    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim curr_struct_index As Integer = 1

        ' The outer loop runs over channels, so the buffer order is all 14 values of channel 0,
        ' then all 14 of channel 1, with the cursor starting at 1.
        For i = 0 To 1
            For j = 0 To ARRAY_SIZE - 1
                ElementConverter(conv_buf, analog(i, j), data_direction, curr_struct_index, IsBigEndian)
            Next
        Next
    End Sub
    '----------------------------------------------------------
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Test_Analog_Sensors0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Test_Analog_Sensors1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PPE_Test_Analog_Sensors2")
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    '---------------------------------------------------------
    Overrides Sub SetRowsAndColsNum()

        If Table_Version = 5 Then
            m_intTableTotalRows = 11
            m_intTableTotalColumns = 3
        End If

    End Sub
    '--------------------------------------------------------------
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
            Return
        End If

    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        ' Analog sensors
        For i = 0 To (m_intTableTotalRows - 1)

            ' Column 0 holds the 1-based sensor number, so row 0 shows 1 and row 10 shows 11.
            dg_table.AddData(i + 1, i, 0)
            ' Input or output?
            If m_objPandP(1) <> DevType.NONE Then
                ' The reading is shown only when slot 1 is not DevType.NONE; otherwise the cell
                ' gets the text "- - -", which the chart later receives as well.
                dg_table.AddData(analog(0, i), i, 1)
            Else
                dg_table.AddData("- - -", i, 1)
            End If

            If m_objPandP(2) <> DevType.NONE Then
                dg_table.AddData(analog(1, i), i, 2)
            Else
                dg_table.AddData("- - -", i, 2)
            End If

        Next

    End Sub
    '-----------------------------------------------------------------
    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    '-----------------------------------------------------------------
    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean


        Dim temp_dt As New DataTable
        Dim i As Integer
        Dim temp_row As DataRow

        ' Adds one chart column per grid row for channel 1, named from the column 1 and column 0
        ' captions plus the sensor number, so row 2 yields "<cap1> <cap0> 3". Columns.Add with
        ' only a name creates a String column, so dash placeholders fit.
        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(1).Caption & " " & dg_table.GetDataTable.Columns(0).Caption _
                               & " " & dg_table(i, 0, -1).ToString)
        Next

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(2).Caption & " " & dg_table.GetDataTable.Columns(0).Caption _
                               & " " & dg_table(i, 0, -1).ToString)
        Next

        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Rows(0).Item(i) = dg_table(i, 1, -1)
        Next

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            ' Channel 2 values go after all the channel 1 columns. The offset uses
            ' m_intTableTotalRows while the loop uses the grid's row count, so the two must match:
            ' with 11 rows, row 2 lands in column 13 of 22.
            temp_dt.Rows(0).Item(i + m_intTableTotalRows) = dg_table(i, 2, -1)
        Next

        m_objChart = New Chart(form_title, file_path, TableCaption, table_index.AnalogSensorTest, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True


        m_objChart.DataTable = temp_dt
        m_objChart.AxisYInterval = 100
        m_objChart.ShowChart()
        m_objChart.StartRealTimeThread(temp_dt.Columns.Count)

        Return True
    End Function

    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)

        Dim temp_dt As New DataTable
        Dim i As Integer
        Dim temp_row As DataRow

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(1).Caption & " " & dg_table.GetDataTable.Columns(0).Caption _
                               & " " & dg_table(i, 0, -1).ToString)
        Next

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(2).Caption & " " & dg_table.GetDataTable.Columns(0).Caption _
                               & " " & dg_table(i, 0, -1).ToString)
        Next

        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Rows(0).Item(i) = dg_table(i, 1, -1)
        Next

        For i = 0 To dg_table.GetDataTable.Rows.Count - 1
            temp_dt.Rows(0).Item(i + m_intTableTotalRows) = dg_table(i, 2, -1)
        Next

        ' Rebuilds the same one-row layout as LoadChart and swaps it into the chart created there,
        ' so LoadChart must have run first.
        m_objChart.DataTable = temp_dt
    End Sub
End Class
