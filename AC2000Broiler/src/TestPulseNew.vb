''' <summary>
''' Table for command 60, like TestPulse, but active only for Table_Version 4 and higher, with the
''' value held as a ULong. It does not override ReadData, so no growth-day offset is computed here.
''' CopyData converts conv_buf into Pulse, the grid shows it in one read-only column, and LoadChart
''' charts a copy of the grid table.
''' </summary>
Public Class TestPulseNew

    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' ULong rather than the Short used by TestPulse; this is the variable handed to the converter.
    ''' </summary>
    Private Pulse As ULong

    Public Sub New()
        m_boolRefreshTable = True
        m_intTableCommandID = 60

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' For versions below 4 Pulse keeps its earlier value.
        If Table_Version >= 4 Then
            CopyDataVer4(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim len As Integer = 1

        Try
            ' Any conversion exception is discarded and the method returns normally.
            DalnoMex.Utilities.ElementConverter(conv_buf, Pulse, data_direction, len, IsBigEndian)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Below version 4 the function falls through and returns False.
        If Table_Version >= 4 Then
            Return DisplayDataGridVer4(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean


        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("Pulse_Test_Col_Header"))
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 1
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version >= 4 Then
            UpdateDataGridVer4(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)

        dg_table(0, 0, -1) = Pulse

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim my_table As New DataTable

        my_table = dg_table.GetDataTable.Copy

        ' Same chart arguments as TestPulse, 40 and 0.
        m_objChart = New ZalviNo.Chart(my_table, form_title, file_path, TableCaption, 40, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function


End Class
