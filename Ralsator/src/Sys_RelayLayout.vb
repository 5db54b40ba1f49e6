' Holds five relay values for table version 1 and moves them among a transfer buffer, a two-column
' grid and an indexed read-only property. CopyData fills or empties NC_Relays through conv_buf,
' and ConvertDataFromStructureToDataTable shows each value beside its label. ValueValidation keeps
' edits within 0 to 80 using help_array, and UpdateStruct copies column 1 back into NC_Relays.
' Other table versions leave everything untouched.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class Sys_RelayLayout
    Inherits cTable

    ''' <summary>
    ''' An upper bound of 4 gives five elements, matching the five grid rows and the five buffer
    ''' elements in CopyDataVer1.
    ''' </summary>
    Private NC_Relays(4) As Byte

    Sub New()
        MyBase.New()
        m_intTableCommandID = 63
        _ShowColumnsHeader = False
        m_strTableName = "TableName_RelayLayout"
    End Sub
    Public ReadOnly Property GetNumOfRelays() As Integer
        Get
            ' Always 5, the array's length.
            Return NC_Relays.Length
        End Get
    End Property
    Default Public ReadOnly Property GetNCRelay(ByVal index As Integer) As Integer
        Get
            ' The index must be 0 to 4, or the access throws IndexOutOfRangeException; the Byte
            ' widens to Integer.
            Return NC_Relays(index)
        End Get
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case table_version
            Case 1
                CopyDataVer1(data_direction)
        End Select

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer

        ' i starts at 1 and is handed to each conversion in turn, so NC_Relays(0) to NC_Relays(4)
        ' take their buffer positions in index order.
        i = 1
        For j As Integer = 0 To 4
            ElementConverterA(conv_buf, NC_Relays(j), data_direction, i)
        Next

    End Sub


    ' display data grid: update grid format (number of cols & rows, ...)
    ' return value: true = ok, false = error
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Any other version returns the default False.
        If table_version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 holds labels and is locked; every row of column 1 is shown as a whole number.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        For i = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next
        Return True
    End Function

    ' set table_total_rows & table_total_columns
    Public Overrides Sub SetRowsAndColsNum()

        Select Case table_version
            Case 1
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 5
        End Select

    End Sub


    ' convert data stored in external memory to data table (used to fill the data grid)

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case table_version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select

    End Sub


    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1
            ' Row i gets label key PP_Set_Relays plus i beside NC_Relays(i). UpdateHelpArray then
            ' records these values as the baseline for validation.
            dg_table(i, 0, -1) = Language("PP_Set_Relays" & i)
            dg_table(i, 1, -1) = NC_Relays(i)
        Next

        UpdateHelpArray(dg_table)

    End Sub


    ' convert (modified) data stored in data table & data grid to structure (ready to transmit data)
    ' return value: true = data ok, false = there are fields with wrong values
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case table_version
            Case 1
                UpdateStructVer1(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer1(dg_table As datagridTable, dg_display As datagridDisplay)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1
            ' Reads back the same cells UpdateDataGridVer1 filled, converting each with CByte.
            NC_Relays(i) = CByte(dg_table(i, 1, -1))
        Next

    End Sub

    ' value validation
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case table_version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
        End Select

    End Sub


    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim new_val As Object
        Dim min_val, max_val As Object
        min_val = 0
        ' These starting values are replaced before use; the real range is set only once the input
        ' is known to be numeric.
        max_val = 0
        new_val = dg_table(row_num, col_num, -1)

        ' Empty input, input failing CheckMinus and non-numeric input revert silently to
        ' help_array. A number outside 0 to 80, such as 85, first shows PP_Message5 with the
        ' limits, then reverts. An accepted number becomes the new help_array value.
        If (new_val.ToString() = "") Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

        ElseIf (CheckMinus(new_val) = False) Or (Not IsNumeric(new_val)) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

        Else
            min_val = 0
            max_val = 80
            If (CheckMinMaxValue(new_val, min_val, max_val) = False) Then
                ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = new_val
            End If
        End If

    End Sub
End Class
