''' <summary>
''' Table of command 65 holding two bytes. Every step runs only when Table_Version equals 1.
''' CopyData moves both bytes through conv_buf, the grid gets two read-only centred columns headed
''' (1) and (2), and the conversion step writes each byte as text. For any other version, CopyData
''' and the conversion do nothing. LoadChart draws a chart from a copy of the grid's table and
''' starts a real-time thread for its column count.
''' </summary>
Public Class TestDigitalInput

    Inherits SolnoLio.cAC2000Table

    Structure DigIn_Temp_Struct
        Dim DigIn() As Byte

        Sub init()
            ' Upper bound 1 gives two elements, matching the two grid cells.
            ReDim DigIn(1)

        End Sub
    End Structure


    Private m_structDigIn As DigIn_Temp_Struct

    Public Sub New()
        m_intTableCommandID = 65
        m_structDigIn.init()
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' For other versions DigIn keeps whatever it held before.
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim len As Integer = 1

        For index = 0 To m_structDigIn.DigIn.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structDigIn.DigIn(index), data_direction, len, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version the function falls through and returns the Boolean default, False.
        If Table_Version = 1 Then Return DisplayDataGridVer1(dg_display)
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim col As Integer

        dg_display.TheDataGrid.ReadOnly = True
        For col = 0 To 1
            dg_display.TheDataGrid.Columns(col).HeaderText = "(" & (col + 1).ToString & ")"
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)


    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        ' The bound is inclusive and m_intTableTotalRows is 1, so row takes 0 and 1. This matches
        ' the two DigIn elements only while that count stays 1.
        For row = 0 To m_intTableTotalRows

            dg_table(0, row, -1) = m_structDigIn.DigIn(row).ToString()

        Next row

        UpdateHelpArray(dg_table)


    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim my_table As New DataTable

        ' The new DataTable is replaced by a copy, so the chart works on a snapshot and later grid
        ' changes do not reach it.
        my_table = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(my_table, form_title, file_path, TableCaption, 20, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        m_objChart.StartRealTimeThread(my_table.Columns.Count)
        Return True
    End Function


End Class
