' Holds eight byte-sized digital sensor values for table version 1 and shows them as a single
' read-only grid row and a live chart. CopyData fills the digital array from the conversion buffer
' in index order, and UpdateDataGridVer1 puts value i in column i. LoadChart and RefreshChart copy
' that row into a one-row table whose columns take the grid's captions. For any other version,
' every step does nothing.
Imports ZalviNo
Imports DalnoMex
Imports SolnoLio

Public Class DigitalSensorsTest : Inherits cTable

    Const ARRAY_SIZE As Short = 8
    ''' <summary>
    ''' One entry per grid column. The 8 columns set in SetRowsAndColsNum match ARRAY_SIZE, and
    ''' UpdateDataGridVer1 indexes this array by column, so a column count above 8 would run past
    ''' its end.
    ''' </summary>
    Private digital(ARRAY_SIZE - 1) As Byte

    Sub New()
        m_intTableCommandID = 124
        _ShowColumnsHeader = True
        ' Set to true to get table "refresh" when
        ' recive master packet.
        m_boolRefreshTable = True
    End Sub

    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
            Return
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The conversion cursor starts at 1 for the first of the eight bytes.
        Dim curr_struct_index As Integer = 1

        For i = 0 To ARRAY_SIZE - 1
            ElementConverter(conv_buf, digital(i), data_direction, curr_struct_index, IsBigEndian)
        Next

    End Sub
    '----------------------------------------------------------
    Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Any other version falls through and returns the default False.
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        ' Headers are 1-based input numbers, so column 0 is headed 1 and column 7 is headed 8.
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = i + 1
            dg_display.ColumnAlignment(i) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    ' '----------------------------------------------------------
    Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then
            m_intTableTotalRows = 1
            m_intTableTotalColumns = 8
        End If

    End Sub
    ''--------------------------------------------------------------
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
            Return
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i = 0 To m_intTableTotalColumns - 1
            dg_table.AddData(digital(i), 0, i)
        Next
    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    '-----------------------------------------------------------------
    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean


        Dim temp_dt As New DataTable
        Dim i As Integer
        Dim temp_row As DataRow

        ' Adds one chart column per grid column, named by that column's caption.
        For i = 0 To dg_table.GetDataTable.Columns.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(i).Caption)
        Next

        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)

        For i = 0 To dg_table.GetDataTable.Columns.Count - 1
            temp_dt.Rows(0).Item(i) = dg_table(0, i, -1)
        Next

        m_objChart = New Chart(form_title, file_path, TableCaption, table_index.DigitalSensorTest, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True
        m_objChart.DataTable = temp_dt
        ' Unlike the analog and pressure charts, the Y range here is pinned to 0 through 1 instead
        ' of being left open.
        m_objChart.AxisYInterval = 1
        m_objChart.MinYAxis = 0
        m_objChart.MaxYAxis = 1
        m_objChart.ShowChart()
        m_objChart.StartRealTimeThread(temp_dt.Columns.Count)

        Return True
    End Function

    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)
        Dim temp_dt As New DataTable
        Dim i As Integer
        Dim temp_row As DataRow

        For i = 0 To dg_table.GetDataTable.Columns.Count - 1
            temp_dt.Columns.Add(dg_table.GetDataTable.Columns(i).Caption)
        Next

        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)

        For i = 0 To dg_table.GetDataTable.Columns.Count - 1
            temp_dt.Rows(0).Item(i) = dg_table(0, i, -1)
        Next

        ' Rebuilds the row from scratch and replaces the data of the chart built in LoadChart, so
        ' LoadChart must have run first.
        m_objChart.DataTable = temp_dt
    End Sub
End Class
