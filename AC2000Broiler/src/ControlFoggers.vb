' Holds five fogger schedule rows, each a time pair, a temperature, a humidity limit and two
' on/off durations, and moves them between a controller byte buffer and a grid. CopyData reads or
' writes the records through conv_buf, ConvertDataFromStructureToDataTable fills the grid, and
' UpdateStruct writes edited cells back. ValueValidation checks each edited cell against
' help_array, which UpdateDataGridVer1 refreshes. Table versions 1 and 2 share one byte layout;
' version 2 treats the temperature as a difference rather than an absolute value, and any other
' version is left untouched.
Partial Public Class ControlFoggers

    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' One fogger record; the trailing numbers are byte sizes, so each record takes 14 bytes.
    ''' </summary>
    Structure Fooger
        Dim time() As Int16 '4
        Dim from_temp As Single '4
        Dim till_humid As Int16 '2
        Dim on_off() As Int16 '4
        ''' <summary>
        ''' Structure arrays start as Nothing, so this must run before any element of time or on_off
        ''' is read or written.
        ''' </summary>
        Sub initialize()
            ReDim time(1)
            ReDim on_off(1)
        End Sub
    End Structure

    ''' <summary>
    ''' Upper bound 4 gives five records, which matches the five grid rows set in SetRowsAndColsNum.
    ''' </summary>
    Private m_structFooger(4) As Fooger

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 38

        Dim i As Int32

        ' Every record is initialized here, so CopyDataVer1 and the grid methods can index time
        ' and on_off without a null check.
        For i = 0 To m_structFooger.Length - 1
            m_structFooger(i).initialize()
        Next

        Me.m_strTableName = "Foggers"
        MyBase.enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If ((Table_Version = 1) Or (Table_Version = 2)) Then CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Int32

        ' The order of the calls below fixes the field order of each record in conv_buf: both
        ' times, the temperature, the humidity, then both on/off values.
        Dim start_byte As Int32 = 1
        For i = 0 To m_structFooger.Length - 1

            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).time(0), data_direction, start_byte, MyBase.IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).time(1), data_direction, start_byte, MyBase.IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).from_temp, data_direction, start_byte, MyBase.IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).till_humid, data_direction, start_byte, MyBase.IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).on_off(0), data_direction, start_byte, MyBase.IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structFooger(i).on_off(1), data_direction, start_byte, MyBase.IsBigEndian)

        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim result As Boolean
        ' For any other version the function returns False and the grid is left unformatted.
        If ((Table_Version = 1) Or (Table_Version = 2)) Then result = DisplayDataGridVer1(dg_display)
        Return result
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Int32

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = "###"
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter


        ' Columns 1 to 6 take the headers Ac2_Fooger_Col0 to Ac2_Fooger_Col5; column 0 only shows
        ' the row number.
        For i = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("Ac2_Fooger_Col" & (i - 1).ToString).ToString
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' In version 2, column 3 holds a temperature difference, so it gets its own header.
        If Table_Version = 2 Then
            dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("FoggersTemperatueDiffTarget").ToString
        End If
        dg_display.ColumnFormat(1) = "{00:00}" 'time col
        dg_display.ColumnFormat(2) = "{00:00}" 'time col
        dg_display.ColumnFormat(3) = "{0:0.0}" 'temp col
        dg_display.ColumnFormat(5) = "{0:0.0}"
        dg_display.ColumnFormat(6) = "{0:0.0}"
        dg_display.ColumnFormat(7) = "{0.0}"
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Seven columns are the row number plus the six record fields.
        m_intTableTotalColumns = 7
        m_intTableTotalRows = 5

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If ((Table_Version = 1) Or (Table_Version = 2)) Then UpdateDataGridVer1(dg_table)

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Int32

        For i = 0 To m_intTableTotalRows - 1
            dg_table.Cell(i, 0) = i + 1
            dg_table.Cell(i, 1) = DalnoMex.Utilities.FromNumToTime(m_structFooger(i).time(0))
            dg_table.Cell(i, 2) = DalnoMex.Utilities.FromNumToTime(m_structFooger(i).time(1))
            dg_table.Cell(i, 3) = TempToView(m_structFooger(i).from_temp, False)
            ' This overwrites the value written just above, so version 2 shows from_temp as a
            ' difference.
            If Table_Version = 2 Then
                dg_table.Cell(i, 3) = DiffToView(m_structFooger(i).from_temp)
            End If
            dg_table.Cell(i, 4) = m_structFooger(i).till_humid
            ' On/off values are stored in tenths, so a stored 125 is shown as 12.5.
            dg_table.Cell(i, 5) = m_structFooger(i).on_off(0) / 10
            dg_table.Cell(i, 6) = m_structFooger(i).on_off(1) / 10

        Next
        ' This saves the shown values, which ValueValidationVer1 restores when an entry is
        ' rejected.
        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If ((Table_Version = 1) Or (Table_Version = 2)) Then UpdateStructVer1(dg_table, dg_display)

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim i As Int32

        For i = 0 To m_intTableTotalRows - 1
            m_structFooger(i).time(0) = DalnoMex.Utilities.FromTimeToNum(CStr(dg_table.Cell(i, 1)))
            m_structFooger(i).time(1) = DalnoMex.Utilities.FromTimeToNum(CStr(dg_table.Cell(i, 2)))
            m_structFooger(i).from_temp = Me.TempToTransmit(CSng(dg_table.Cell(i, 3)))
            If Table_Version = 2 Then
                ' As in UpdateDataGridVer1, version 2 replaces the absolute conversion with the
                ' difference conversion.
                m_structFooger(i).from_temp = Me.DiffToTransmit(CSng(dg_table.Cell(i, 3)))
            End If
            m_structFooger(i).till_humid = CShort(dg_table.Cell(i, 4))
            ' Display values are scaled back to tenths: 12.5 becomes 125, and the maximum of 999.9
            ' becomes 9999, which still fits an Int16.
            m_structFooger(i).on_off(0) = CShort(Val(dg_table.Cell(i, 5)) * 10)
            m_structFooger(i).on_off(1) = CShort(Val(dg_table.Cell(i, 6)) * 10)
        Next

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As DalnoMex.datagridTable)
        If ((Table_Version = 1) Or (Table_Version = 2)) Then ValueValidationVer1(row_num, col_num, dg_table)
    End Sub


    ''' <summary>
    ''' Times go through Check_Time; numbers must lie in their range. A rejected entry returns to the
    ''' last accepted value in help_array.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim min As Object = 0
        Dim max As Object = 0
        If col_num = 1 Or col_num = 2 Then
            ' Check_Time is given the last accepted value along with the new one, and its result
            ' becomes the accepted value.
            dg_table.Value(row_num, col_num) = Utilities.Check_Time(new_val, help_array(row_num, col_num))
            help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Exit Sub
        End If
        ' A negative or non-numeric entry is reverted at once, with no range message.
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' min stays 0 for columns 4 to 6. Column 3 takes its limits from controller values 0 to 50
        ' converted for display, or 0 to 20 as a difference in version 2.
        Select Case col_num
            Case 3
                min = ACTempToView(0)
                max = ACTempToView(50)
                If Table_Version = 2 Then
                    min = DiffToView(0)
                    max = DiffToView(20)
                End If
            Case 4
                max = 100
            Case 5, 6
                max = 999.9
        End Select
        If Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' Only entries inside the range are stored as the value to revert to later.
            help_array(row_num, col_num) = new_val
        End If
    End Sub
End Class
