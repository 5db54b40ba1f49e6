' Stores five relay numbers as bytes for table command 63. It exposes them through a count
' property and a default indexer, and edits them in a five-row, two-column grid. Every step checks
' Table_Version and acts only for version 1; for other versions PrepareGridForDisplay simply
' returns True. CopyDataVer1 moves the bytes through conv_buf in index order, UpdateDataGridVer1
' shows row i as NC_Relays(i), and UpdateStructVer1 writes the value column back.
' ValueValidationVer1 restores the help_array value for entries that are empty, fail CheckMinus,
' are non-numeric, or lie outside 0 to 80.
Imports DalnoMex

Public Class Sys_RelayLayout
    Inherits cPlatinumProTable


    ''' <summary>
    ''' The bound 4 gives indices 0 to 4, so five bytes. The copy loop, the grid row count and
    ''' GetNumOfRelays all depend on that count.
    ''' </summary>
    Private NC_Relays(4) As Byte
#Region "Constructor"

    Sub New()

        m_intTableCommandID = 63
        _ShowColumnsHeader = False

        m_strTableName = "TableName_RelayLayout"

    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    '''  Returning the number of the relays - all in the array are valid
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property GetNumOfRelays() As Integer
        Get
            ' Length is 5 because the array is declared with upper bound 4.
            GetNumOfRelays = NC_Relays.Length
        End Get
    End Property

    ''' <summary>
    ''' gets the non cover relay in the index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default ReadOnly Property GetNCRelay(ByVal index As Integer) As Integer
        Get
            ' An index outside 0 to 4 throws IndexOutOfRangeException. The byte is widened to
            ' Integer on return.
            GetNCRelay = NC_Relays(index)
        End Get
    End Property
#End Region


#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 1 Then CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)


        Dim v As Integer = 1
        Dim i As Integer
        ' The fixed bounds 0 to 4 cover the whole array, so all five bytes are copied in index
        ' order.
        For i = 0 To 4
            ElementConverterA(conv_buf, NC_Relays(i), data_direction, v)
        Next i

    End Sub

#End Region

#Region "Display Grid"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = 1 Then Return DisplayDataGridVer1(dg_display) Else Return True


    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean


        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnSpecialPresentation(1, "55") = Column_Special_Presentation.Mask

        ' Relies on SetRowsAndColsNum having set m_intTableTotalRows to 5 first. Each value cell
        ' is shown as a whole number.
        For i = 0 To Me.m_intTableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next
        Return True

    End Function
#End Region

#Region "Grid From Structure"

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 5
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)


        ' Row i shows NC_Relays(i), so the row count must not exceed the array's five entries.
        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PP_Set_Relays" & i.ToString)
            dg_table(i, 1) = NC_Relays(i)
        Next

        ' Snapshot of the shown values, which ValueValidationVer1 restores when an edit is
        ' refused.
        UpdateHelpArray(dg_table)

    End Sub
#End Region

#Region "Grid To Structure"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display)

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        For i = 0 To m_intTableTotalRows - 1
            ' Each cell is assigned to a byte by implicit conversion. Validation keeps accepted
            ' values within 0 to 80.
            NC_Relays(i) = dg_table(i, 1)
        Next

    End Sub
#End Region

#Region "TableSpecificFunctions"


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If Table_Version = 1 Then ValueValidationVer1(row_num, col_num, dg_table)

    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0

        Dim v As Object = dg_table(row_num, col_num)
        ' A cleared cell gets its last accepted value back without a message.
        If v.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' if negative or not number
        If Not Utilities.CheckMinus(v) Or Not IsNumeric(v) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        min = 0
        max = 80


        ' Example: 81 fails, so the 0 to 80 message shows and the old value returns. 12 passes and
        ' becomes the new fallback.
        If Not Utilities.CheckMinMaxValue(v, min, max) Then
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' An accepted value becomes the fallback for later refused edits of the same cell.
        help_array(row_num, col_num) = v

    End Sub

#End Region


End Class
