' Keeps up to four pairs of on and off second values, transfers them through conv_buf, and edits
' them in a two-column grid whose row count depends on m_enumSmartCurve. SetRowsAndColsNum and
' DisplayDataGridVer1 size and label the grid. UpdateDataGridVer1 fills it and refreshes
' help_array. ValueValidationVer1 checks each edit against 0 to 999 and reverts rejected ones from
' help_array, and UpdateStructVer1 copies the cells back. Transfer, display, fill, store-back and
' validation act only when Table_Version is 1.
Imports System.Windows.Forms
Imports DalnoMex

Public Class ControlMinVent
    Inherits cSmartTable

#Region "Declarations"

    ''' <summary>
    ''' Index 0 of each array is never transferred, shown or edited; pairs 1 to 4 are used, with
    ''' On_Sec(n) and Off_Sec(n) forming one step of the cycle.
    ''' </summary>
    Structure MinVent_Struct
        Dim On_Sec() As Short
        Dim Off_Sec() As Short
        ''' <summary>
        ''' Sizes both arrays to five elements (0-4); this is needed before any indexing, since
        ''' array fields start as Nothing.
        ''' </summary>
        Sub initialize()
            ReDim On_Sec(4)
            ReDim Off_Sec(4)
        End Sub
    End Structure

    Dim m_structCycle As MinVent_Struct 'See: MN_MinVent_Struct at SmartTeam
    Dim m_dgt As DalnoMex.datagridTable
#End Region

    Sub New()
        m_structCycle.initialize()
        m_intTableCommandID = 24
        ' Column headers are turned off, so DisplayDataGridVer1 sets no captions, only the row
        ' labels in column 0.
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        'version 1
        If Table_Version = 1 Then

            CopyDataVer1(data_direction)

        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ' The index starts at 1 and is shared by all calls, so conv_buf carries the four On values
        ' and then the four Off values, always all four pairs whatever curve is selected.
        Dim i As Integer = 1

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(1), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(2), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(3), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(4), data_direction, i, IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(1), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(2), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(3), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(4), data_direction, i, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Table_Version = 1 Then

            Return DisplayDataGridVer1(dg_display)

        Else
            Return True
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean


        ' Column 0 holds fixed labels and is read-only, while column 1 stays editable for the
        ' values.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' The labels follow the same rows as SetRowsAndColsNum: 2, 4 or 8 rows alternating on and
        ' off. Any other curve value leaves the labels unset.
        Select Case m_enumSmartCurve

            Case enumSmartCurve.Curve_1

                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table4").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table5").ToString

            Case enumSmartCurve.Curve_2

                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table0").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table1").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Cycle_Table2").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Cycle_Table3").ToString


            Case enumSmartCurve.Curve_3

                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table14").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table15").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Cycle_Table16").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Cycle_Table17").ToString
                dg_display.Item(4, 0) = Language.Item("SM_Cycle_Table18").ToString
                dg_display.Item(5, 0) = Language.Item("SM_Cycle_Table19").ToString
                dg_display.Item(6, 0) = Language.Item("SM_Cycle_Table20").ToString
                dg_display.Item(7, 0) = Language.Item("SM_Cycle_Table21").ToString

        End Select

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Every curve uses two columns, with two rows per active pair: Curve_1 shows pair 1,
        ' Curve_2 pairs 1-2 and Curve_3 all four. An unmatched curve leaves the previous counts in
        ' place.
        Select Case m_enumSmartCurve

            Case enumSmartCurve.Curve_1
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 2

            Case enumSmartCurve.Curve_2
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 4

            Case enumSmartCurve.Curve_3
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8

        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        ' Row 2k holds On_Sec(k+1) and row 2k+1 holds Off_Sec(k+1); for example, row 5 is
        ' Off_Sec(3).
        Select Case m_enumSmartCurve

            Case enumSmartCurve.Curve_1

                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)

            Case enumSmartCurve.Curve_2

                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)

            Case enumSmartCurve.Curve_3

                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)
                dg_table.AddData(m_structCycle.On_Sec(3), 4, 1)
                dg_table.AddData(m_structCycle.Off_Sec(3), 5, 1)
                dg_table.AddData(m_structCycle.On_Sec(4), 6, 1)
                dg_table.AddData(m_structCycle.Off_Sec(4), 7, 1)

        End Select

        ' ValueValidationVer1 restores rejected cells from help_array, so it is refreshed after
        ' the cells are filled.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' This reverses UpdateDataGridVer1's row mapping. Pairs beyond the selected curve keep their
    ''' previous values, which CopyDataVer1 still sends. Cells are assigned to Short fields, so
    ''' validation keeping them within 0-999 keeps the conversion in range.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As datagridDisplay)

        Select Case m_enumSmartCurve

            Case enumSmartCurve.Curve_1

                m_structCycle.On_Sec(1) = dg_table(0, 1)
                m_structCycle.Off_Sec(1) = dg_table(1, 1)

            Case enumSmartCurve.Curve_2

                m_structCycle.On_Sec(1) = dg_table(0, 1)
                m_structCycle.Off_Sec(1) = dg_table(1, 1)
                m_structCycle.On_Sec(2) = dg_table(2, 1)
                m_structCycle.Off_Sec(2) = dg_table(3, 1)

            Case enumSmartCurve.Curve_3

                m_structCycle.On_Sec(1) = dg_table(0, 1)
                m_structCycle.Off_Sec(1) = dg_table(1, 1)
                m_structCycle.On_Sec(2) = dg_table(2, 1)
                m_structCycle.Off_Sec(2) = dg_table(3, 1)
                m_structCycle.On_Sec(3) = dg_table(4, 1)
                m_structCycle.Off_Sec(3) = dg_table(5, 1)
                m_structCycle.On_Sec(4) = dg_table(6, 1)
                m_structCycle.Off_Sec(4) = dg_table(7, 1)

        End Select

    End Sub


    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub

    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

        With dg_table

            Dim min As Object : min = 0
            Dim max As Object : max = 0

            Dim val As Object = dg_table.Item(row_num, col_num)

            ' Non-numeric input, or input that Utilities.CheckMinus rejects, is silently replaced
            ' by the last accepted value for that cell.
            If Utilities.CheckMinus(val) = False Or Not IsNumeric(val) Then

                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

                Exit Sub

            End If

            ' Every cell shares the range 0 to 999; for example, entering 1200 shows the range
            ' message and the cell reverts to its help_array value.
            min = 0 : max = 999

            If Not Utilities.CheckMinMaxValue(val, min, max) Then

                Utilities.ShowMinMaxMsg(Language.Item("Smart_Msg0"), min, max)

                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

                Exit Sub

            End If
            ' Only accepted values become the fallback for later rejected edits in this cell.
            help_array(row_num, col_num) = val

        End With

    End Sub

    ''' <summary>
    ''' Returns True without reading file_path or changing dg_table.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, file_path As String, form_title As String) As Boolean

        Return True

    End Function

    Private Sub ChangeChartValues(sender As Object, e As MouseEventArgs)


    End Sub

End Class
