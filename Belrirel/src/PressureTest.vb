' Holds one Short pressure reading for table version 1. It shows the reading as a single
' label-and-value grid row without column headers, plus a one-series live chart. CopyData moves
' the value between the conversion buffer and press, and UpdateDataGridVer1 writes a localized
' label and the value. LoadChart and RefreshChart read both cells back from the grid.
Imports ZalviNo
Imports DalnoMex
Imports SolnoLio

Public Class PressureTest : Inherits cTable

    ''' <summary>
    ''' Raw value from the last CopyData, also returned unchanged by Pressure.
    ''' </summary>
    Private press As Short

    Sub New()
        m_intTableCommandID = 125
        ' Headers are hidden because the row carries its own label in column 0.
        _ShowColumnsHeader = False
        ' Set to true to get table "refresh" when
        ' recive master packet.
        m_boolRefreshTable = True
    End Sub

    Public ReadOnly Property Pressure() As Short
        Get
            Return press
        End Get
    End Property

    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is handled; other versions copy nothing.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
            Return
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim curr_struct_index As Integer = 1
        ElementConverter(conv_buf, press, data_direction, curr_struct_index, IsBigEndian)
    End Sub
    '----------------------------------------------------------
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    '----------------------------------------------------------
    Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then
            ' Two columns in one row: label, then value.
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 1
        End If

    End Sub
    '--------------------------------------------------------------
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
            Return
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Column 0 text comes from the language table, and LoadChart reuses it as the chart series
        ' name.
        dg_table.AddData(Language.Item("PPE_Test_Pressure"), 0, 0)
        dg_table.AddData(press, 0, 1)

    End Sub
    '-----------------------------------------------------------------
    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    '-----------------------------------------------------------------
    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    '-----------------------------------------------------------------
    Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim temp_dt As New DataTable
        Dim temp_row As DataRow

        ' The single chart column is named after the localized label in grid cell (0, 0) and takes
        ' the reading from cell (0, 1), so the grid must already be filled.
        temp_dt.Columns.Add(dg_table(0, 0, -1).ToString)
        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)
        temp_dt.Rows(0).Item(0) = dg_table(0, 1, -1)

        m_objChart = New Chart(form_title, file_path, TableCaption, table_index.PressureTest, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True
        m_objChart.DataTable = temp_dt
        ' Y axis step of 10, against 100 for the analog chart and a fixed 0 to 1 range for the
        ' digital inputs.
        m_objChart.AxisYInterval = 10
        m_objChart.ShowChart()
        m_objChart.StartRealTimeThread(temp_dt.Columns.Count)

        Return True
    End Function

    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)

        Dim temp_dt As New DataTable
        Dim temp_row As DataRow

        temp_dt.Columns.Add(dg_table(0, 0, -1).ToString)
        temp_row = temp_dt.NewRow
        temp_dt.Rows.Add(temp_row)
        temp_dt.Rows(0).Item(0) = dg_table(0, 1, -1)
        ' Swaps fresh data into the chart made by LoadChart, so LoadChart must run first.
        m_objChart.DataTable = temp_dt

    End Sub
End Class
