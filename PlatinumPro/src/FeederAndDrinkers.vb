' Edits a ten-entry schedule of days with feeder position, feed-line and drinker-line settings,
' showing only the columns whose paired output groups have a connected device. SetRowsAndColsNum
' counts the columns and sets the three flags. Every later step (headers, table fill, struct
' update and validation ranges) walks the same column order: day, then feeder position, feed line
' and drinker line, each only when its flag is set. CopyData moves all ten records to and from the
' conversion buffer whichever columns are shown. Line lengths are kept in tenths in the records
' and shown divided by 10.
Imports DalnoMex
Imports System.Windows.Forms.DataGridView

Public Class FeederAndDrinkers
    Inherits cPlatinumProTable
    ''' <summary>
    ''' ARRAY_SIZE fixes both the record count and the table row count.
    ''' </summary>
    Const ARRAY_SIZE As Integer = 10
    Dim feeder_drinkers(ARRAY_SIZE - 1) As FeederAndDrinkers_Struct
    ''' <summary>
    ''' These flags are set by SetRowsAndColsNum and read by every later step, so they must be set
    ''' before the grid is prepared or filled.
    ''' </summary>
    Protected feeder_position As Boolean
    Protected feeder_line As Boolean
    Protected drinker_line As Boolean
    ''' <summary>
    ''' True when no optional column qualifies, leaving only the day column.
    ''' </summary>
    Protected do_not_open As Boolean

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 137
        _ShowColumnsHeader = True
        feeder_position = False
        feeder_line = False
        drinker_line = False

    End Sub

    Public Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean

        ' Headers follow the column order used by UpdateDataGridVer, with i advancing only past
        ' shown columns. For example, with feeder position off and both lines on, feed line lands
        ' in column 1 and drinker line in column 2.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")
        Dim i As Integer = 1

        If feeder_position Then
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers0")
            i += 1
        End If

        If feeder_line Then
            ' Feet selects the alternate header texts for the two line columns.
            If LengthUnit = LengthUnits.Feet Then
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers3")
            Else
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers1")
            End If

            i += 1
        End If

        If drinker_line Then
            If LengthUnit = LengthUnits.Feet Then
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers4")
            Else
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers2")
            End If
            i += 1
        End If

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

            ' Columns are recognized by their header text: day and feeder position show as whole
            ' numbers, line columns with one decimal.
            If dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Day") Or _
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers0") Then
                dg_display.ColumnFormat(i) = "{0:0}"
            Else
                dg_display.ColumnFormat(i) = "{0:0.0}"
            End If
        Next

        Return True

    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(data_direction As DataDirection)
        Dim element_num As Integer = 1

        ' Each record is laid out as day, feeder, dummy, drinker, feed_line. The dummy value takes
        ' a buffer slot, and drinker comes before feed_line here even though the grid shows feed
        ' line first.
        For i = 0 To ARRAY_SIZE - 1
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).day, data_direction, element_num)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feeder, data_direction, element_num)

            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).dummy, data_direction, element_num)

            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).drinker, data_direction, element_num)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feed_line, data_direction, element_num)

        Next


    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim ret_val As Boolean
        ret_val = DisplayDataGridVer(dg_display)
        Return ret_val
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = ARRAY_SIZE
        m_intTableTotalColumns = 0

        ' A column appears only when both groups of the pair have a connected output. For example,
        ' FeedLineUp connected but FeedLineDown not leaves the feed line column hidden.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen", TypeOfIO.Output) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose", TypeOfIO.Output) Then
            m_intTableTotalColumns += 1
            feeder_position = True
        End If

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", TypeOfIO.Output) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown", TypeOfIO.Output) Then
            m_intTableTotalColumns += 1
            feeder_line = True
        End If

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp", TypeOfIO.Output) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineDown", TypeOfIO.Output) Then
            m_intTableTotalColumns += 1
            drinker_line = True
        End If

        ' One more column is added for day. With no optional column the table still keeps the day
        ' column, and do_not_open is set.
        If m_intTableTotalColumns > 0 Then
            m_intTableTotalColumns += 1
            do_not_open = False
        Else
            m_intTableTotalColumns = 1
            do_not_open = True
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        UpdateDataGridVer(dg_table)
    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        For i_row As Integer = 0 To ARRAY_SIZE - 1

            Dim i_col As Integer = 1
            dg_table(i_row, 0) = feeder_drinkers(i_row).day

            If feeder_position Then
                dg_table(i_row, i_col) = feeder_drinkers(i_row).feeder
                i_col += 1
            End If

            If feeder_line Then
                ' Line values are kept in tenths, so a stored 125 shows as 12.5.
                dg_table(i_row, i_col) = feeder_drinkers(i_row).feed_line / 10
                i_col += 1
            End If


            If drinker_line Then
                ' The drinker column is always last, so i_col is not advanced.
                dg_table(i_row, i_col) = feeder_drinkers(i_row).drinker / 10
            End If
        Next

        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer(dg_table As datagridTable, dg_display As datagridDisplay)

        ' Cells are read back with the same column walk, so the flags must not change between
        ' filling the table and this update.
        For i_row As Integer = 0 To m_intTableTotalRows - 1

            feeder_drinkers(i_row).day = dg_table(i_row, 0)

            Dim i_col As Integer = 1
            If feeder_position Then
                feeder_drinkers(i_row).feeder = dg_table(i_row, i_col)
                i_col += 1
            End If

            If feeder_line Then
                ' Multiplying by ARRAY_SIZE, which is 10, turns a shown 12.5 back into 125.
                feeder_drinkers(i_row).feed_line = dg_table(i_row, i_col) * ARRAY_SIZE
                i_col += 1
            End If

            If drinker_line Then

                feeder_drinkers(i_row).drinker = dg_table(i_row, i_col) * ARRAY_SIZE
            End If
        Next


    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

        ValueValidationVer(row_num, col_num, dg_table)

    End Sub

    Private Sub ValueValidationVer(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0

        Dim val As Object = dg_table(row_num, col_num)


        ' An empty cell restores the last accepted value from help_array.
        If val.ToString = "" Then 'When val nothing 
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' A value that is not numeric, or that CheckMinus rejects, restores the previous value
        ' without showing a message.
        If MemoryVersion >= 24 And col_num = 0 Then ' Day in negative in memory version 24 
            If Not (Utilities.CheckMinus(val) = True) Or Not IsNumeric(val) Then
                'out of range
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Else
            If Not (Utilities.CheckMinus(val) = True) Or Not IsNumeric(val) Then
                'minus sign in positive values
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        End If

        Select Case col_num
            Case 0

                ' Day may go down to -7 from MemoryVersion 24 on, otherwise only to 0; the top is
                ' 999 either way.
                If MemoryVersion >= 24 Then
                    min = -7
                Else
                    min = 0
                End If

                max = 999
            Case 1
                ' Column 1 is feeder position only when that column is shown, and then it is
                ' limited to 0 to 100. Otherwise column 1 is a line column and takes 0 to 999.9.
                If feeder_position Then
                    min = 0
                    max = 100
                Else
                    min = 0
                    max = 999.9
                End If
            ' Columns 2 and 3 can only hold line values.
            Case 2, 3
                min = 0
                max = 999.9
        End Select

        'Check for min and max values
        If Not Utilities.CheckMinMaxValue(val, min, max) Then
            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val
        End If
    End Sub
End Class
