' Holds 21 rows of CO2 treatment settings (day, start value, stop value, delay, duration) and
' moves them between a raw conversion buffer, a fixed struct array and an editable five-column
' grid. CopyData packs or unpacks the array through conv_buf, ConvertDataFromStructureToDataTable
' fills the grid, and UpdateStruct writes grid cells back into the array. ValueValidation checks
' each edited cell against per-column limits and reverts rejected input to the last value recorded
' in help_array. SetRowsAndColsNum must have set the row and column counts before the grid is
' prepared, since display formatting loops over the column count.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class CO2Treatment
    Inherits cTable


    Const ARRAY_SIZE As Int16 = 21

#Region "Structs"
#Region "CO2Treatment"

    ''' <summary>
    ''' VB arrays take an upper bound, so ARRAY_SIZE - 1 gives 21 entries indexed 0 to 20, matching
    ''' the hard-coded loops and the 21 rows set for version 1.
    ''' </summary>
    Dim m_structCO2Treatment(ARRAY_SIZE - 1) As CO2Treatment_Struct

#End Region
#End Region

    ''' <summary>
    ''' Sets the command ID, table name and flags that the base class uses for this table; the grid
    ''' shows column headers.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = CmdTable.CO2Treatment
        _ShowColumnsHeader = True
        m_strTableName = "Menu_1_10P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The same length value is passed for every field conversion of every entry.
        Dim len_type As Integer = Len(m_structCO2Treatment(0)) + 1
        ' Fields are handed to ElementConverter in this fixed order for each of the 21 entries, so
        ' reordering these calls changes the sequence of values read from or written to conv_buf.
        For i As Int32 = 0 To 20
            'Day
            Utilities.ElementConverter(conv_buf, m_structCO2Treatment(i).Day, data_direction, len_type, IsBigEndian)

            'StartCo2
            Utilities.ElementConverter(conv_buf, m_structCO2Treatment(i).StartCo2, data_direction, len_type, IsBigEndian)
            'StopCo2
            Utilities.ElementConverter(conv_buf, m_structCO2Treatment(i).StopCo2, data_direction, len_type, IsBigEndian)

            'Delay
            Utilities.ElementConverter(conv_buf, m_structCO2Treatment(i).Delay, data_direction, len_type, IsBigEndian)
            'Duration
            Utilities.ElementConverter(conv_buf, m_structCO2Treatment(i).Duration, data_direction, len_type, IsBigEndian)
        Next
    End Sub

#Region "Display Data Grid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return DisplayDataGridVer1(dg_display)
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Int32
        With dg_display
            .CaptionText = m_strTableCaption
            ' Relies on m_intTableTotalColumns already being 5 from SetRowsAndColsNum; if it were
            ' left at 0, no column would be aligned.
            For i = 0 To m_intTableTotalColumns - 1
                .ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            .TheDataGrid.Columns(0).HeaderText = Language("Day").ToString
            .TheDataGrid.Columns(1).HeaderText = Language("StartValue").ToString
            .TheDataGrid.Columns(2).HeaderText = Language("StopValue").ToString
            ' Delay and Duration headers carry a seconds unit in brackets, built from two
            ' localized strings.
            .TheDataGrid.Columns(3).HeaderText = Language("Delay").ToString & "(" + Language("Second") + ")"
            .TheDataGrid.Columns(4).HeaderText = Language("Duration").ToString & "(" + Language("Second") + ")"
            ' The "{0:0}" format shows each column as a whole number with no decimals.
            .ColumnFormat(0) = "{0:0}"
            .ColumnFormat(1) = "{0:0}"
            .ColumnFormat(2) = "{0:0}"
            .ColumnFormat(3) = "{0:0}"
            .ColumnFormat(4) = "{0:0}"
        End With
        Return True
    End Function
#End Region

    Public Overrides Sub SetRowsAndColsNum()
        ' Only table version 1 sets the dimensions; any other version leaves the previous row and
        ' column counts unchanged.
        If (Table_Version = 1) Then
            m_intTableTotalRows = 21
            m_intTableTotalColumns = 5
        End If
    End Sub

#Region "Show Data"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        UpdateDataGridVer1(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        With dg_table
            For i As Int32 = 0 To 20
                .AddData(m_structCO2Treatment(i).Day, i, 0)
                .AddData(m_structCO2Treatment(i).StartCo2, i, 1)
                .AddData(m_structCO2Treatment(i).StopCo2, i, 2)
                .AddData(m_structCO2Treatment(i).Delay, i, 3)
                .AddData(m_structCO2Treatment(i).Duration, i, 4)
            Next
            ' Records the values just shown so that validation can restore a cell to them when an
            ' edit is rejected.
            UpdateHelpArray(dg_table)
        End With
    End Sub
#End Region

#Region "Update Data"
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table)
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        For i As Int32 = 0 To 20
            ' Day is assigned from the cell as is, while the other four fields go through CSng.
            m_structCO2Treatment(i).Day = dg_table(i, 0)
            m_structCO2Treatment(i).StartCo2 = CSng(dg_table(i, 1))
            m_structCO2Treatment(i).StopCo2 = CSng(dg_table(i, 2))
            m_structCO2Treatment(i).Delay = CSng(dg_table(i, 3))
            m_structCO2Treatment(i).Duration = CSng(dg_table(i, 4))
        Next
    End Sub

#End Region

#Region "ValueValidation"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer1(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value, max_value As Object
        min_value = 0
        max_value = 0
        Dim temp_value As Object = dg_table(row_num, col_num)
        ' An emptied cell is restored to its last accepted value without showing a message.
        If (temp_value.ToString = "") Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Input rejected by CheckMinus or not numeric is also reverted silently.
        If (CheckMinus(temp_value) = False Or IsNumeric(temp_value) = False) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case col_num
            Case 0
                min_value = 0
                max_value = 999
            Case 1
                min_value = 0
                max_value = 5000
            Case 2
                min_value = 0
                ' The stop value is capped by the start value in the same row, e.g. a start of
                ' 1200 allows a stop from 0 to 1200.
                max_value = dg_table(row_num, 1)
            Case 3
                min_value = 0
                max_value = 9999
            Case 4
                min_value = 0
                max_value = 9999
        End Select

        ' Out-of-range input shows the allowed range and reverts; accepted input becomes the new
        ' fallback in help_array.
        If (CheckMinMaxValue(temp_value, min_value, max_value) = False) Then
            ShowMinMaxMsg(CType(Language("PPE_Message3"), String), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = temp_value
        End If
    End Sub
#End Region

End Class
