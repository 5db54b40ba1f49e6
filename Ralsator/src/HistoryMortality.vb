' Unpacks a mortality history table from the controller buffer and presents it as a grid and a
' chart. Each record holds three groups of mortality, culled, total, percent and update values.
' CopyData decodes conv_buf, which the base ReadData filled, into records appended to
' _historyData. SetRowsAndColsNum sizes the grid from that list, and
' ConvertDataFromStructureToDataTable writes one row per record. PrepareGridForDisplay sets
' headers and formats. LoadChart charts a copy of the grid table without the percent and update
' columns. The copy, display and fill steps act only when Table_Version is 1.
Imports DalnoMex
Imports System.ComponentModel

''' <summary>
''' Index 0, 1 and 2 of every array form the three groups shown in grid columns 1–5, 6–10 and 11–15.
''' Precent holds hundredths, so a stored 1234 is shown as 12.34.
''' </summary>
Public Structure HistoryMortality_Struct
    <VBFixedArray(2)> Public Mortality() As Short
    <VBFixedArray(2)> Public Culled() As Short
    <VBFixedArray(2)> Public Total() As Short
    <VBFixedArray(2)> Public Precent() As Short
    <VBFixedArray(2)> Public Update() As Integer

    Public Sub Initialize()
        ReDim Mortality(2)
        ReDim Culled(2)
        ReDim Total(2)
        ReDim Precent(2)
        ReDim Update(2)
    End Sub
End Structure

Public Class HistoryMortality

    Inherits cHisTable

    ''' <summary>
    ''' Measured in the constructor to get the record length, then reused as a scratch copy while
    ''' rows are written to the grid.
    ''' </summary>
    Friend his_mortality As HistoryMortality_Struct

    Sub New()
        m_intTableCommandID = 88
        _ShowColumnsHeader = True
        ' The fixed arrays must exist before Len measures the structure, so this call comes first.
        his_mortality.Initialize()
        ' struct_size and m_intRecordSize both get this record length; the base class multiplies
        ' read offsets by it and CopyDataVer1 steps through the buffer by it.
        struct_size = Len(his_mortality)
        select_last_row = True
        m_intRecordSize = Len(his_mortality)
    End Sub

    ''' <summary>
    ''' Unboxes element i of _historyData, so i must lie within the list's current count.
    ''' </summary>
    ReadOnly Property HisMortality(ByVal i As Integer) As HistoryMortality_Struct
        Get
            Return _historyData.Item(i)
        End Get
    End Property
#Region "Read/Write Table"
    ''' <summary>
    ''' For any other version nothing is decoded and _historyData stays as it was.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Records are appended and the list is never cleared here, so decoding the same buffer twice
    ''' gives duplicate rows. On an exception the message is shown and the records added before the
    ''' failure stay in the list.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim cell As Integer = 1
        Try
            ' The loop runs once per record length started inside BytesToRead. With BytesToRead
            ' equal to three record lengths, x1 takes 1, 1+L and 1+2L, so three records are
            ' decoded.
            For x1 As Integer = 1 To BytesToRead Step Len(his_mortality)
                Dim his As New HistoryMortality_Struct
                his.Initialize()
                ' The field order here must match the byte layout of a record. cell is not changed
                ' in this method, so each field reaches its own buffer position only through the
                ' converter's handling of it.
                ElementConverterA(conv_buf, his.Mortality(0), data_direction, cell)
                ElementConverterA(conv_buf, his.Mortality(1), data_direction, cell)
                ElementConverterA(conv_buf, his.Mortality(2), data_direction, cell)
                ElementConverterA(conv_buf, his.Culled(0), data_direction, cell)
                ElementConverterA(conv_buf, his.Culled(1), data_direction, cell)
                ElementConverterA(conv_buf, his.Culled(2), data_direction, cell)
                ElementConverterA(conv_buf, his.Total(0), data_direction, cell)
                ElementConverterA(conv_buf, his.Total(1), data_direction, cell)
                ElementConverterA(conv_buf, his.Total(2), data_direction, cell)
                ElementConverterA(conv_buf, his.Precent(0), data_direction, cell)
                ElementConverterA(conv_buf, his.Precent(1), data_direction, cell)
                ElementConverterA(conv_buf, his.Precent(2), data_direction, cell)
                ElementConverterA(conv_buf, his.Update(0), data_direction, cell)
                ElementConverterA(conv_buf, his.Update(1), data_direction, cell)
                ElementConverterA(conv_buf, his.Update(2), data_direction, cell)
                _historyData.Add(his)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::CopyDataVer1")
        End Try
    End Sub
#End Region

#Region "Display datagrid"
    ''' <summary>
    ''' For any version other than 1 the function ends without a Return and so yields False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Try
            For i As Integer = 0 To Me.m_intTableTotalColumns - 1
                ' Str$ puts a leading space before a non-negative number and Trim removes it,
                ' giving keys PP_His_Mortality0 through PP_His_Mortality15.
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_His_Mortality" & Trim(Str$(i)))
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next i
            dg_display.TheDataGrid.ReadOnly = True
            ' The day column stays in place while the other columns scroll, and the wider divider
            ' sets it apart.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            ' Columns 4, 9 and 14 hold the percent values of the three groups.
            dg_display.ColumnFormat(4) = "{0:0.00}"
            dg_display.ColumnFormat(9) = "{0:0.00}"
            dg_display.ColumnFormat(14) = "{0:0.00}"
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::DisplayDataGridVer1")
            Return False
        End Try
    End Function
#End Region

#Region "DataGridTable"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = _historyData.Count
        ' One day column plus three groups of five values.
        m_intTableTotalColumns = 16
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Try
            For i As Integer = 0 To _historyData.Count - 1
                Me.his_mortality = _historyData.Item(i)
                ' Days are counted from _firstDayToDisplay. With it at 10, row 2 is labelled "12".
                dg_table.Item(i, 0, -1) = CStr(_firstDayToDisplay + i)
                dg_table.Item(i, 1, -1) = his_mortality.Mortality(0)
                dg_table.Item(i, 2, -1) = his_mortality.Culled(0)
                dg_table.Item(i, 3, -1) = his_mortality.Total(0)
                ' The stored hundredths are divided by 100 here, so 1234 becomes "12.34".
                dg_table.Item(i, 4, -1) = String.Format("{0:0.00}", his_mortality.Precent(0) / 100)
                dg_table.Item(i, 5, -1) = his_mortality.Update(0)

                dg_table.Item(i, 6, -1) = his_mortality.Mortality(1)
                dg_table.Item(i, 7, -1) = his_mortality.Culled(1)
                dg_table.Item(i, 8, -1) = his_mortality.Total(1)
                dg_table.Item(i, 9, -1) = String.Format("{0:0.00}", his_mortality.Precent(1) / 100)
                dg_table.Item(i, 10, -1) = his_mortality.Update(1)

                dg_table.Item(i, 11, -1) = his_mortality.Mortality(2)
                dg_table.Item(i, 12, -1) = his_mortality.Culled(2)
                dg_table.Item(i, 13, -1) = his_mortality.Total(2)
                dg_table.Item(i, 14, -1) = String.Format("{0:0.00}", his_mortality.Precent(2) / 100)
                dg_table.Item(i, 15, -1) = his_mortality.Update(2)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'Not used for this table
    End Sub

    ''' <summary>
    ''' DisplayDataGridVer1 makes the grid read-only, so no edits arrive here to validate.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub
#End Region

#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim temp_datatable As New DataTable
        ' The copy leaves the grid's own table untouched while columns are removed.
        temp_datatable = dg_table.GetDataTable.Copy
        ' Each removal shifts the later columns left. The first pair removes percent and update of
        ' group 1 (columns 4 and 5). The pair at 7 then removes the original columns 9 and 10, and
        ' the pair at 10 removes 14 and 15. That leaves the day and the three mortality, culled
        ' and total columns.
        temp_datatable.Columns.RemoveAt(4)
        temp_datatable.Columns.RemoveAt(4)
        temp_datatable.Columns.RemoveAt(7)
        temp_datatable.Columns.RemoveAt(7)
        temp_datatable.Columns.RemoveAt(10)
        temp_datatable.Columns.RemoveAt(10)

        m_objChart = New ZalviNo.Chart(temp_datatable, form_title, file_path, Me.TableCaption, 9, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region

End Class
