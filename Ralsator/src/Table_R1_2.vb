Imports System.Windows.Forms
Imports DalnoMex.Utilities

''' <summary>
''' Six on/off flags, one per alarm-type row, stored as 1 for on and 0 for off. VBFixedArray(5) and
''' ReDim Active(5) both give indices 0 to 5.
''' </summary>
Friend Structure Fail_Save_struct
    <VBFixedArray(5)> Dim Active() As Byte
    Public Sub Initialize()
        ReDim Active(5)
    End Sub
End Structure

''' <summary>
''' Fail-safe command (ID 145): one check box per alarm type. The row order is also the index into
''' Active.
''' </summary>
Public Class FailSave
    Inherits SolnoLio.cTable
#Region "Inner Table Variables"
    Dim fail_save As Fail_Save_struct
#End Region

    Public Sub New()
        m_intTableCommandID = 145
        m_strTableName = "TableName_FailSave"
        enable_send_to = True
        _ShowColumnsHeader = True
        fail_save.Initialize()
    End Sub

    ''' <summary>Copy data from buffer to the DB and vice versa</summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then                   'The original table
            CopyDataVer1(data_direction)

        Else                                                             'The later tables
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim j As Byte, conv_len As Integer = 1

        ' Active.Length drives the loop, so six bytes are converted, in row order.
        For j = 0 To fail_save.Active.Length - 1
            ElementConverterA(conv_buf, fail_save.Active(j), data_direction, conv_len)
        Next
    End Sub

    ''' <summary>The function initializes the (*Fields) structure for send to controllers</summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then                   'The original table
            Return DisplayDataGridVer1(dg_display)

        Else                                                             'The later tables
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Visible = False

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 1 holds check boxes, so UpdateStructVer1 reads their state back as text.
        dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell
        dg_display.TheDataGrid.Columns(0).ReadOnly = True   'First column is read-only
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("AlarmType").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Select").ToString
        dg_display.TheDataGrid.Visible = True

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then                   'The original table
            m_intTableTotalColumns = 2      'Column number should be set to 2
            ' Six rows must match the six labels in UpdateDataGridVer1 and the six Active entries.
            m_intTableTotalRows = 6

        Else                                                             'The later tables
        End If
    End Sub

    ''' <summary>The function converts the data from 'structure' to the DataGrid of the table</summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then                   'The original table
            UpdateDataGridVer1(dg_table)
        Else                                                             'The later tables
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        ' Row i labels Active(i): 0 is high temperature and 5 is Aux.
        dg_table(0, 0) = Language("HighTemperature")
        dg_table(1, 0) = Language("LowTemperature")
        dg_table(2, 0) = Language("LowStaticPressure")
        dg_table(3, 0) = Language("HighStaticPressure")
        dg_table(4, 0) = Language("AllHouseSensorsFail")
        dg_table(5, 0) = Language("Aux")
        For i = 0 To fail_save.Active.Length - 1
            dg_table.AddData(fail_save.Active(i), i, 1)
        Next
    End Sub

    ''' <summary>The function converts the data from the inner data Datagrid to the inner data structure</summary>
    ''' <param name="AbortTransmit">Signal from the table that the values are invalid and the command can't be transmitted</param>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then                   'The original table
            UpdateStructVer1(dg_table, dg_display)

        Else                                                             'The later tables
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer
        For i = 0 To fail_save.Active.Length - 1
            ' Each flag is cleared first and set to 1 only when the cell text is not "False", so
            ' any other content counts as on.
            fail_save.Active(i) = 0
            If dg_table(i, 1) <> "False" Then
                fail_save.Active(i) = 1
            End If
        Next
    End Sub

    ''' <summary>The validation activates for each cell after changing the data</summary>
    ''' <param name="row_num">Row number</param>
    ''' <param name="col_num">Column number</param>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
