' Holds one water calibration factor, moved as a single Single between the conversion buffer and
' the field for table version 1. It shows the factor in a read-only grid of one row and two
' columns, with a label in the first column and the factor, to three decimals, in the second.
' CopyData fills the field, ConvertDataFromStructureToDataTable puts it in the grid, and LoadChart
' charts a copy of that grid.
Imports SolnoLio
Imports DalnoMex

Public Class CalibrationWaterPulseRatio
    Inherits cAC2000Table


#Region "Declarations"
    Private Water_Factor As Single
#End Region

#Region "Constructor"

    Public Sub New()
        m_intTableCommandID = AC_PCCommands.WaterRatio
    End Sub

#End Region

#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The factor is the only value converted, starting from a bit_index of 1.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim bit_index As Integer = 1

        Utilities.ElementConverter(conv_buf, Water_Factor, data_direction, bit_index, IsBigEndian)

    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' For any version other than 1, the grid is left unformatted and the function returns False,
    ''' the Boolean default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        For c = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_CalibrationWaterPR_Col0").ToString
        dg_display.TheDataGrid.Columns(0).HeaderText = " "
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0.000}"

        dg_display.Item(0, 0) = Language("Ac2_CalibrationWaterPR_Row0").ToString '"Water pulse ratio"

        Return True

    End Function
#End Region

#Region "Data Grid"
    Public Overrides Sub SetRowsAndColsNum()
        ' There is only one row, so the label at Item(0, 0) and the value at Value(0, 1) make up
        ' the whole table.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.Value(0, 1) = Water_Factor
        UpdateHelpArray(dg_table)
    End Sub

#End Region

#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable

        ' Copy gives the chart a separate DataTable, so charting leaves the grid's data untouched;
        ' the empty table created by New is replaced.
        dt = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, TableCaption, 36, 0)

        m_objChart.Language = DirectCast(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region


End Class
