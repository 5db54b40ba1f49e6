' Moves a stir-fan settings structure into a two-column, 48-row grid and back, and only table
' version 1 does anything. SetRowsAndColsNum sizes the table. ConvertDataFromStructureToDataTable
' fills labels and values from stir_fan, PrepareGridForDisplay sets alignment, formats and header
' rows, and UpdateStruct writes edited cells back into stir_fan. The same fixed row indices appear
' in the fill, format and read-back methods, so all three must change together. Times pass through
' FromNumToTime/FromTimeToNum and differentials through DiffToView/DiffToTransmit in each
' direction.
Imports System.Math
Imports DalnoMex

Partial Public Class Sys_StirFanProgram
    Inherits StirFanProgram

    Public Sub New()
        _ShowColumnsHeader = False

        m_strTableName = ""
    End Sub

    ''' <summary>
    ''' Only version 1 configures the grid; for any other version the function ends without a
    ''' Return, so Visual Basic returns False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If (Table_Version = 1) Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the labels and column 1 holds the values.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' The label column is locked, so only the value column can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Row 1 (Operate) becomes a combo cell and gets the same two texts that UpdateDataGridVer1
        ' picks from the 0/1 Operate value.
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(1, 1) = Language("PPE_On_Off0")
        dg_display.ComboCellList(1, 1) = Language("PPE_On_Off1")

        ' These are the rows whose value cell UpdateDataGridVer1 blanks, and they split the table
        ' into five sections.
        dg_display.SetRowAsHeader(0, 0)
        dg_display.SetRowAsHeader(8, 0)
        dg_display.SetRowAsHeader(18, 0)
        dg_display.SetRowAsHeader(26, 0)
        dg_display.SetRowAsHeader(37, 0)

        ' The loop relies on m_intTableTotalRows, so SetRowsAndColsNum must run before this.
        For cnt = 0 To m_intTableTotalRows - 1

            Select Case cnt
                ' These are the differential rows, filled through DiffToView and shown with one
                ' decimal.
                Case 9, 19, 33, 34, 44, 45
                    dg_display.CellFormat(cnt, 1) = "{0:0.0}"
                ' These are the From_Time/To_Time rows, filled through FromNumToTime.
                Case 6, 7, 16, 17, 24, 25, 31, 32, 42, 43
                    dg_display.CellFormat(cnt, 1) = "{0:00:00}"
                Case Else
                    dg_display.CellFormat(cnt, 1) = "{0:0}"
            End Select

        Next
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If (Table_Version = 1) Then
            ' 48 rows means 5 section headers plus 43 value rows, numbered 0 to 47.
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 48
        Else

        End If


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' In Visual Basic, + binds tighter than &, so row 0 gets key PPE_Set_Stir_Fan1 and row 47
        ' gets PPE_Set_Stir_Fan48.
        For cnt = 0 To m_intTableTotalRows - 1
            dg_table(cnt, 0) = Language("PPE_Set_Stir_Fan" & cnt + 1)
        Next

        ' Blank value for a section header row.
        dg_table(0, 1) = ""

        ' Operate picks the text key PPE_On_Off0 or PPE_On_Off1.
        dg_table(1, 1) = Language("PPE_On_Off" & stir_fan.Operate)
        dg_table(2, 1) = stir_fan.Delsy_Prog_A
        ' The first section uses index 0 of the arrays and has no Off_Time row. Each later section
        ' uses the next index, up to 4.
        dg_table(3, 1) = stir_fan.On_Time(0)
        dg_table(4, 1) = stir_fan.From_Level(0)
        dg_table(5, 1) = stir_fan.To_Level(0)
        dg_table(6, 1) = FromNumToTime(stir_fan.From_Time(0))
        dg_table(7, 1) = FromNumToTime(stir_fan.To_Time(0))

        dg_table(8, 1) = ""

        dg_table(9, 1) = DiffToView(stir_fan.Sensor_Diff)
        dg_table(10, 1) = stir_fan.Sensor(0)
        dg_table(11, 1) = stir_fan.Sensor(1)
        dg_table(12, 1) = stir_fan.On_Time(1)
        dg_table(13, 1) = stir_fan.Off_Time(1)
        dg_table(14, 1) = stir_fan.From_Level(1)
        dg_table(15, 1) = stir_fan.To_Level(1)
        dg_table(16, 1) = FromNumToTime(stir_fan.From_Time(1))
        dg_table(17, 1) = FromNumToTime(stir_fan.To_Time(1))

        dg_table(18, 1) = ""

        dg_table(19, 1) = DiffToView(stir_fan.Heat_Diff)
        dg_table(20, 1) = stir_fan.On_Time(2)
        dg_table(21, 1) = stir_fan.Off_Time(2)
        dg_table(22, 1) = stir_fan.From_Level(2)
        dg_table(23, 1) = stir_fan.To_Level(2)
        dg_table(24, 1) = FromNumToTime(stir_fan.From_Time(2))
        dg_table(25, 1) = FromNumToTime(stir_fan.To_Time(2))

        dg_table(26, 1) = ""

        dg_table(27, 1) = stir_fan.On_Time(3)
        dg_table(28, 1) = stir_fan.Off_Time(3)
        dg_table(29, 1) = stir_fan.From_Level(3)
        dg_table(30, 1) = stir_fan.To_Level(3)
        dg_table(31, 1) = FromNumToTime(stir_fan.From_Time(3))
        dg_table(32, 1) = FromNumToTime(stir_fan.To_Time(3))
        ' Sections four and five add differential and humidity pairs, using index 0 here and index
        ' 1 in the fifth section.
        dg_table(33, 1) = DiffToView(stir_fan.Diff_On(0))
        dg_table(34, 1) = DiffToView(stir_fan.Diff_Off(0))
        dg_table(35, 1) = stir_fan.Hum_On(0)
        dg_table(36, 1) = stir_fan.Hum_Off(0)

        dg_table(37, 1) = ""

        dg_table(38, 1) = stir_fan.On_Time(4)
        dg_table(39, 1) = stir_fan.Off_Time(4)
        dg_table(40, 1) = stir_fan.From_Level(4)
        dg_table(41, 1) = stir_fan.To_Level(4)
        dg_table(42, 1) = FromNumToTime(stir_fan.From_Time(4))
        dg_table(43, 1) = FromNumToTime(stir_fan.To_Time(4))
        dg_table(44, 1) = DiffToView(stir_fan.Diff_On(1))
        dg_table(45, 1) = DiffToView(stir_fan.Diff_Off(1))
        dg_table(46, 1) = stir_fan.Hum_On(1)
        dg_table(47, 1) = stir_fan.Hum_Off(1)

        ' This runs after every value cell is filled.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' For version 1, AbortTransmit is not passed on and stays unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table, dg_display)
        Else


        End If


    End Sub

    ''' <summary>
    ''' This mirrors UpdateDataGridVer1 row for row and skips the header rows. Each row must keep
    ''' the same index in both methods, or values land in the wrong fields.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Operate is read from the display grid's combo cell, while every other value comes from
        ' dg_table.
        stir_fan.Operate = dg_display.Item(1, 1)

        stir_fan.Delsy_Prog_A = dg_table(2, 1)

        stir_fan.On_Time(0) = dg_table(3, 1)
        stir_fan.From_Level(0) = dg_table(4, 1)
        stir_fan.To_Level(0) = dg_table(5, 1)
        ' Times go back through FromTimeToNum, the reverse of FromNumToTime used when filling.
        stir_fan.From_Time(0) = FromTimeToNum(dg_table(6, 1))
        stir_fan.To_Time(0) = FromTimeToNum(dg_table(7, 1))

        ' Differentials go back through DiffToTransmit, the counterpart of DiffToView.
        stir_fan.Sensor_Diff = DiffToTransmit(dg_table(9, 1))
        stir_fan.Sensor(0) = dg_table(10, 1)
        stir_fan.Sensor(1) = dg_table(11, 1)
        stir_fan.On_Time(1) = dg_table(12, 1)
        stir_fan.Off_Time(1) = dg_table(13, 1)
        stir_fan.From_Level(1) = dg_table(14, 1)
        stir_fan.To_Level(1) = dg_table(15, 1)
        stir_fan.From_Time(1) = FromTimeToNum(dg_table(16, 1))
        stir_fan.To_Time(1) = FromTimeToNum(dg_table(17, 1))

        stir_fan.Heat_Diff = DiffToTransmit(dg_table(19, 1))
        stir_fan.On_Time(2) = dg_table(20, 1)
        stir_fan.Off_Time(2) = dg_table(21, 1)
        stir_fan.From_Level(2) = dg_table(22, 1)
        stir_fan.To_Level(2) = dg_table(23, 1)
        stir_fan.From_Time(2) = FromTimeToNum(dg_table(24, 1))
        stir_fan.To_Time(2) = FromTimeToNum(dg_table(25, 1))

        stir_fan.On_Time(3) = dg_table(27, 1)
        stir_fan.Off_Time(3) = dg_table(28, 1)
        stir_fan.From_Level(3) = dg_table(29, 1)
        stir_fan.To_Level(3) = dg_table(30, 1)
        stir_fan.From_Time(3) = FromTimeToNum(dg_table(31, 1))
        stir_fan.To_Time(3) = FromTimeToNum(dg_table(32, 1))
        stir_fan.Diff_On(0) = DiffToTransmit(dg_table(33, 1))
        stir_fan.Diff_Off(0) = DiffToTransmit(dg_table(34, 1))
        stir_fan.Hum_On(0) = dg_table(35, 1)
        stir_fan.Hum_Off(0) = dg_table(36, 1)

        stir_fan.On_Time(4) = dg_table(38, 1)
        stir_fan.Off_Time(4) = dg_table(39, 1)
        stir_fan.From_Level(4) = dg_table(40, 1)
        stir_fan.To_Level(4) = dg_table(41, 1)
        stir_fan.From_Time(4) = FromTimeToNum(dg_table(42, 1))
        stir_fan.To_Time(4) = FromTimeToNum(dg_table(43, 1))
        stir_fan.Diff_On(1) = DiffToTransmit(dg_table(44, 1))
        stir_fan.Diff_Off(1) = DiffToTransmit(dg_table(45, 1))
        stir_fan.Hum_On(1) = dg_table(46, 1)
        stir_fan.Hum_Off(1) = dg_table(47, 1)

    End Sub

    ''' <summary>
    ''' For version 1 each edited cell is passed to ValueValidationVer1 with its row and column; any
    ''' other version does nothing.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If (Table_Version = 1) Then
            ValueValidationVer1(row_num, col_num, dg_table)
        Else

        End If

    End Sub

End Class
