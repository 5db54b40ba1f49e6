' Edits a 20-row nipple flush schedule of start time, on time in minutes, and a status chosen from
' Stop, Auto and Manual. CopyData moves the three arrays to and from the conversion buffer.
' ConvertDataFromStructureToDataTable fills the grid from them, UpdateStruct reads the grid back,
' and CheckCell guards the two typed columns. InitializeTable must fill the status list before the
' table is filled, because stored statuses are indices into that list.
Imports System.Windows.Forms.DataGridView
Imports DevicesGroupsManager
Imports System.Windows.Forms.DataGridViewComboBoxCell
Imports DalnoMex
Imports SolnoLio.cTable
Imports SolnoLio

Partial Public Class NippleFlush
    Inherits SolnoLio.cTable
    Dim nipple_flush As NippleFlush_Struct
    Dim m_listStrCombo As New List(Of String)()

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 139

        _ShowColumnsHeader = True

        ' Called here, before any method indexes From_T, On_T or Status.
        nipple_flush.Initialize()

        _ShowColumnsHeader = True

        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' List order fixes the stored status codes: 0 is Stop, 1 is Auto, 2 is Manual.
        m_listStrCombo.AddRange({Language.Item("PP_Stop"), Language.Item("PP_Auto"), Language.Item("PP_Manual")})
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(data_direction As DataDirection)
        Dim element_num As Integer = 1

        ' The buffer holds all 20 start times, then all 20 on times, then all 20 statuses, as
        ' three blocks rather than per-row records.
        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.From_T(i), data_direction, element_num)
        Next

        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.On_T(i), data_direction, element_num)
        Next

        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.Status(i), data_direction, element_num)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return DisplayDataGridVer(dg_display)
    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean

        For i As Byte = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

        Next

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_StartTime")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_OnTimeMinute")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_Status")
        ' Column 2 is shown as a combo box, while columns 0 and 1 get the time and integer formats
        ' below.
        dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell

        For j As Byte = 0 To m_intTableTotalRows - 1
            dg_display.ComboCellList(j, 2) = m_listStrCombo(0)
            dg_display.ComboCellList(j, 2) = m_listStrCombo(1)
            dg_display.ComboCellList(j, 2) = m_listStrCombo(2)
        Next


        dg_display.ColumnFormat(0) = "{0:00:00}"

        dg_display.ColumnFormat(1) = "{0:0}"

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3
        m_intTableTotalRows = 20

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        UpdateDataGridVer(dg_table)
    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        For i_row As Integer = 0 To m_intTableTotalRows - 1
            Try

                ' Start times are stored as numbers and converted to time text for the cell;
                ' FromTimeToNum converts them back in UpdateStructVer.
                dg_table(i_row, 0) = Utilities.FromNumToTime(nipple_flush.From_T(i_row))

                dg_table(i_row, 1) = nipple_flush.On_T(i_row)

                ' Any exception in a row is swallowed. For example, a Status of 3 has no list
                ' item, so that row's status cell is not set while its two time cells are.
                dg_table(i_row, 2) = m_listStrCombo.Item(nipple_flush.Status(i_row))
            Catch ex As Exception

            End Try
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer(dg_table As datagridTable, dg_display As datagridDisplay)

        ' All 20 rows are written back in one pass, using the same column indices as the fill
        ' above.
        For i_row As Integer = 0 To m_intTableTotalRows - 1
            nipple_flush.From_T(i_row) = DalnoMex.Utilities.FromTimeToNum(dg_table(i_row, 0))
            nipple_flush.On_T(i_row) = dg_table(i_row, 1)
            nipple_flush.Status(i_row) = dg_display.Item(i_row, 2)
        Next

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        ValueValidationVer(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case col_num
            ' Column 2, the status combo, is not checked here.
            Case 0 : CheckCell(dg_table, row_num, col_num, True)
            Case 1 : CheckCell(dg_table, row_num, col_num, False)
        End Select
    End Sub
    ''' <summary>
    ''' A refused entry gets the last accepted value (help_array) back; an accepted one becomes the
    ''' new fallback. Time cells take hh:mm, number cells 0 to 999.
    ''' </summary>
    Private Sub CheckCell(ByRef dg_table As datagridTable, ByVal row_num As Integer, ByVal col_num As Integer, ByVal is_time As Boolean)
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        ' Null and DBNull become empty text, which fails both the time and the numeric checks and
        ' so restores the fallback.
        Dim text As String = If(IsDBNull(cell_value) OrElse cell_value Is Nothing, "", CStr(cell_value))
        Dim ok As Boolean
        If is_time Then
            ' For example, "07:30" passes, while "24:00", "7:60" and "7:30:00" fail.
            Dim parts() As String = text.Split(":"c)
            ok = parts.Length = 2 AndAlso IsNumeric(parts(0)) AndAlso IsNumeric(parts(1)) AndAlso Val(parts(0)) >= 0 AndAlso Val(parts(0)) <= 23 AndAlso Val(parts(1)) >= 0 AndAlso Val(parts(1)) <= 59
        ElseIf IsNumeric(text) AndAlso Utilities.CheckMinus(text) Then
            ok = Utilities.CheckMinMaxValue(text, 0, 999)
            If Not ok Then Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), 0, 999)
        End If
        If ok Then
            help_array(row_num, col_num) = cell_value
        Else
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
