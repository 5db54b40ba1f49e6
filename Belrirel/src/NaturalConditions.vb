' Keeps one set of natural-conditions settings in nat_con and moves it between the transmit buffer
' and a two-column grid. CopyData packs or unpacks the fields through conv_buf,
' ConvertDataFromStructureToDataTable turns them into display values beside labels in column 0,
' and UpdateStruct converts the edited cells back. Each public override acts only for
' Table_Version 1. The label loop in UpdateDataGridVer1 reads the row count set by
' SetRowsAndColsNum, so that method has to run before the grid is filled.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex.Utilities
#If compact_framework Then
Imports Velvono3.Velvono3Classes
#End If

Partial Public Class NaturalConditions
    Inherits cTable

    ''' <summary>
    ''' Holds the settings in their transmitted form; CopyData exchanges it with conv_buf and the
    ''' grid methods convert it to and from display values.
    ''' </summary>
    Dim nat_con As NaturalConditions_Struct


    ''' <summary>
    ''' Command ID 36 and table name Menu_1_5P identify this table; nat_con is initialised before
    ''' any copy or grid call touches it.
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 36
        nat_con.Initiailze()
        Me._ShowColumnsHeader = False
        Me.m_strTableName = "Menu_1_5P"
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only version 1 has a layout; for any other version the buffer and nat_con are left
        ' untouched.
        If Me.Table_Version = 1 Then
            Me.CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' index starts at 1 and is handed to each call in turn, so the order of the calls below
        ' fixes the byte layout. That order differs from the grid row order: Rain and Dummy come
        ' first, and Dummy is carried in the buffer but has no grid row.
        Dim index As Integer = 1

        ElementConverter(conv_buf, nat_con.Rain, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Dummy, data_direction, index, Me.IsBigEndian)

        ElementConverter(conv_buf, nat_con.Day(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Day(1), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Time(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Time(1), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Wind(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Wind(1), data_direction, index, Me.IsBigEndian)

        ElementConverter(conv_buf, nat_con.Temp_Band, data_direction, index, Me.IsBigEndian)

        ElementConverter(conv_buf, nat_con.Diff(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Diff(1), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Out_Temp(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, nat_con.Out_Temp(1), data_direction, index, Me.IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return Me.DisplayDataGridVer1(dg_display)
        Else
            ' False tells the caller that no layout exists for this version.
            Return False
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Column 0 holds the fixed labels and is made read-only, so only column 1 can be edited.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Rows 4 to 10 hold the Diff, Out_Temp, Temp_Band and Wind values and show one decimal
        ' place, for example 2.5.
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        dg_display.CellFormat(5, 1) = "{0:0.0}"
        dg_display.CellFormat(6, 1) = "{0:0.0}"
        dg_display.CellFormat(7, 1) = "{0:0.0}"

        dg_display.CellFormat(8, 1) = "{0:0.0}"
        dg_display.CellFormat(9, 1) = "{0:0.0}"
        dg_display.CellFormat(10, 1) = "{0:0.0}"

        ' Row 11 becomes a combo cell whose texts use the same keys that UpdateDataGridVer1 builds
        ' from Rain, so a Rain of 0 or 1 matches one of these entries.
        Dim combo_cell As New DataGridViewComboBoxCell()
        dg_display.CellPresentation(11, 1) = combo_cell
        dg_display.ComboCellList(11, 1) = Language("PPE_Natural_Conditions_Combo0")
        dg_display.ComboCellList(11, 1) = Language("PPE_Natural_Conditions_Combo1")

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 12
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            Me.UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Try
            ' Labels come from keys numbered by row; for example, row 3 reads
            ' PPE_Natural_Conditions3.
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = Language("PPE_Natural_Conditions" & i)
            Next


            ' Day is stored unchanged, Time goes through FromNumToTime, the temperature values
            ' through DiffToView and wind through WindSpeedView. UpdateStructVer1 applies the
            ' matching reverse converters to the same rows.
            dg_table(0, 1) = nat_con.Day(0)
            dg_table(1, 1) = nat_con.Day(1)
            dg_table(2, 1) = FromNumToTime(nat_con.Time(0))
            dg_table(3, 1) = FromNumToTime(nat_con.Time(1))

            dg_table(4, 1) = DiffToView(nat_con.Diff(0))
            dg_table(5, 1) = DiffToView(nat_con.Diff(1))
            dg_table(6, 1) = DiffToView(nat_con.Out_Temp(0))
            dg_table(7, 1) = DiffToView(nat_con.Out_Temp(1))
            dg_table(8, 1) = DiffToView(nat_con.Temp_Band)
            dg_table(9, 1) = WindSpeedView(nat_con.Wind(0))
            dg_table(10, 1) = WindSpeedView(nat_con.Wind(1))

            dg_table(11, 1) = Language("PPE_Natural_Conditions_Combo" & nat_con.Rain)
            ' Runs only if every conversion above succeeds; an exception is dropped and leaves the
            ' cells after the failing one as they were.
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            Me.UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Try
            With nat_con
                .Day(0) = dg_table(0, 1)
                .Day(1) = dg_table(1, 1)
                .Time(0) = FromTimeToNum(dg_table(2, 1))
                .Time(1) = FromTimeToNum(dg_table(3, 1))
                .Diff(0) = DiffToTransmit(dg_table(4, 1))
                .Diff(1) = DiffToTransmit(dg_table(5, 1))
                .Out_Temp(0) = DiffToTransmit(dg_table(6, 1))
                .Out_Temp(1) = DiffToTransmit(dg_table(7, 1))
                .Temp_Band = DiffToTransmit(dg_table(8, 1))
                .Wind(0) = WindSpeedTransmit(dg_table(9, 1))
                .Wind(1) = WindSpeedTransmit(dg_table(10, 1))

                ' Rain is read from the display's row 11 cell rather than from dg_table and must
                ' convert with CByte. Any failure in this block is dropped, so the fields after it
                ' keep their old values.
                .Rain = CByte(dg_display(11, 1))
            End With
        Catch ex As Exception

        End Try

    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Validation exists only for version 1; for other versions nothing is checked.
        If Me.Table_Version = 1 Then
            Me.ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
End Class
