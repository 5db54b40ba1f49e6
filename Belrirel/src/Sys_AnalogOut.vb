' Holds eight byte values, one per analog output, and moves them between the controller buffer, a
' two-column grid and the user's edits. The table works only when its version is 6; for any other
' version every override does nothing, and PrepareGridForDisplay returns its default False.
' CopyData moves the bytes between conv_buf and the structure. ConvertDataFromStructureToDataTable
' fills the grid and snapshots it into help_array. ValueValidation restores that snapshot on bad
' input and records accepted input. UpdateStruct writes column 1 back into the structure.
' SetRowsAndColsNum must run before the grid methods, because their loops use its row count.
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' VBFixedArray(7) gives bounds 0 to 7, which is eight entries, one per grid row.
''' </summary>
Structure Sys_AnalogOut_Struct
    <VBFixedArray(7)> Public v_heat_min() As Byte
    Public Sub Initialize()
        ' The array is Nothing until this ReDim runs, so Initialize must be called before any copy
        ' or grid update reads Length or an element.
        ReDim Me.v_heat_min(7)
    End Sub
End Structure

Public Class Sys_AnalogOut
    Inherits cTable

    Dim set_analog As Sys_AnalogOut_Struct

#Region "Constructor"
    Public Sub New()
        m_intTableCommandID = 137
        ' Allocates the array in the constructor, so CopyDataVer6 and the grid loops never see a
        ' Nothing array.
        set_analog.Initialize()
        _ShowColumnsHeader = False
        m_strTableName = "PPE_Set_Analog_Output"
    End Sub
#End Region

#Region "I/O Functions"
#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 6 Then CopyDataVer6(data_direction)

    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim copyed_bytes As Integer = 1
        Dim ii As Integer

        ' Elements are converted in index order 0 to 7, so the byte order in the buffer follows
        ' the array order in both directions.
        For ii = 0 To set_analog.v_heat_min.Length - 1
            Utilities.ElementConverter(conv_buf, set_analog.v_heat_min(ii), data_direction, copyed_bytes, IsBigEndian)
        Next
    End Sub
#End Region
#Region "Display data grid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = 6 Then PrepareGridForDisplay = DisplayDataGridVer6(dg_display)

    End Function
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        Dim ii As Integer

        'set columns properties
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter ' all cells aligment
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        'set rows properties
        For ii = 0 To m_intTableTotalRows - 1
            ' The "{0:0}" format shows each value as a whole number; for example, 42 appears as
            ' "42".
            dg_display.CellFormat(ii, 1) = "{0:0}"
        Next

        DisplayDataGridVer6 = True
    End Function
#End Region
#Region "Set total rows and cols"
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            ' Eight rows matches the eight array entries; the update loops index v_heat_min by
            ' row, so these two sizes must change together.
            m_intTableTotalRows = 8
            m_intTableTotalColumns = 2
        End If
    End Sub
#End Region
#Region "Update Data From Structure To DataGrid"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 6 Then UpdateDataGridVer6(dg_table)
    End Sub
    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim ii As Integer
        For ii = 0 To m_intTableTotalRows - 1
            ' The label key is the row index appended to a fixed prefix; for example, row 3 reads
            ' "PPE_Set_Analog_Out3".
            dg_table(ii, 0) = Language("PPE_Set_Analog_Out" & ii)
            dg_table(ii, 1) = set_analog.v_heat_min(ii)
        Next
        ' Snapshots the shown values so ValueValidation can put back the last accepted value when
        ' an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub
#End Region
#Region "Update Data From DataGrid To Structure"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then UpdateStructVer6(dg_table, dg_display)
    End Sub
    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim ii As Integer
        For ii = 0 To m_intTableTotalRows - 1
            ' Each grid value is converted to Byte on assignment; ValueValidation has already
            ' limited accepted entries to 0..100.
            set_analog.v_heat_min(ii) = dg_table(ii, 1)
        Next
    End Sub
#End Region
#Region "Validate Values"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 6 Then ValueValidationVer6(row_num, col_num, dg_table)
    End Sub
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val
        Dim max_val

        min_val = 0
        max_val = 0

        Dim data = dg_table(row_num, col_num)

        ' An empty cell is not an error message case; it silently gets its previous value back.
        If data.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Input that fails either check is reverted without a message, unlike out-of-range input
        ' below.
        If Not Utilities.CheckMinus(data) Or Not IsNumeric(data) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Every row uses the range 0 to 100. For example, 120 shows the message with 0 and 100 and
        ' reverts, while 55 is kept.
        max_val = 100
        min_val = 0

        If Not Utilities.CheckMinMaxValue(data, min_val, max_val) Then
            Utilities.ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
    
        Else
            ' An accepted value becomes the new restore point, so a later bad edit reverts to it
            ' rather than to the loaded value.
            help_array(row_num, col_num) = data
        End If
    End Sub
#End Region
#End Region



End Class
