''' <summary>
''' Keeps 51 water and feed schedule records, each a day, a time and two flags each for water, feed
''' and auger. It copies them to and from a conversion buffer and edits records 1 to 50 in a grid.
''' InitializeTable must run first to find the relay layout. SetRowsAndColsNum then scans it to set
''' one flag per configured water, feed or auger relay and to count the grid columns. The display,
''' fill and read-back methods walk those flags in one order, water then feed then auger, so column
''' j names the same field in each; every public override acts only for table version 6.
''' </summary>
Structure WateAndFeed_Struct
    Dim Day As Short
    Dim Time As Short
    <VBFixedArray(1)> Dim Water() As Byte
    <VBFixedArray(1)> Dim Feed() As Byte
    <VBFixedArray(1)> Dim Auger() As Byte
    ''' <summary>
    ''' Arrays declared with VBFixedArray start unsized; this gives each two elements, and the
    ''' constructor calls it for all 51 records.
    ''' </summary>
    Public Sub Initialize()
        ReDim Water(1)
        ReDim Feed(1)
        ReDim Auger(1)
    End Sub

End Structure
''' <summary>
''' Grid rows 0 to 49 show records 1 to 50; record 0 is only moved through the buffer.
''' </summary>
Public Class WaterAndFeed
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Indices 0 to 50, hence 51 records.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 51
    Private water_feed(ARRAY_SIZE - 1) As WateAndFeed_Struct
    Private m_objRelayLayout As RelayLayout
    ''' <summary>
    ''' Per-output flags, 0 or 1; the index is the relay code minus 125 for water, 127 for feed and
    ''' 131 for auger.
    ''' </summary>
    Dim water_relay(1) As Byte
    Dim feed_relay(1) As Byte
    Dim auger_relay(1) As Byte
    Public Sub New()
        m_intTableCommandID = 48
        ' Sizes every record's arrays before Len and CopyData use them.
        For index As Integer = 0 To 50
            water_feed(index).Initialize()
        Next
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_9P"
        enable_send_to = True
        ' Record size is measured from record 0 after its arrays are sized.
        m_intRecordSize = Len(water_feed(0))
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Picks the relay layout by runtime type name; SetRowsAndColsNum indexes it, so it must be
        ' supplied here.
        For index As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(index).GetType().Name
                Case "RelayLayout"
                    m_objRelayLayout = _RelatedObjects(index)
            End Select
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 6
                CopyDataVer6(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Records 0 through 50 go field by field in a fixed order: day, time, then two water, two feed
    ''' and two auger flags. Reading and writing share this sequence, so changing it shifts every
    ''' later field in the buffer.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim current_field As Integer = 1
        Dim current_object As Integer = 0
        For i As Integer = 0 To 50
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Day, data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Time, data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Water(0), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Water(1), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Feed(0), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Feed(1), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Auger(0), data_direction, current_field, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, water_feed(i).Auger(1), data_direction, current_field, IsBigEndian)
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 6
                Return DisplayDataGridVer6(dg_display)
        End Select
    End Function
    
    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim day_col As Integer
        Dim time_col As Integer
        Dim water_col As Integer
        Dim feed_col As Integer
        Dim auger_col As Integer
        Dim total_water As Integer
        Dim total_feed As Integer
        Dim total_auger As Integer

        For k As Integer = 0 To 1
            If water_relay(k) = 1 Then total_water += 1
        Next
        For k As Integer = 0 To 1
            If feed_relay(k) = 1 Then total_feed += 1
        Next
        For k As Integer = 0 To 1
            If auger_relay(k) = 1 Then total_auger += 1
        Next
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Water_Feed0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Water_Feed1")
        For j = 0 To 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Day shows as a whole number; a numeric start such as 815 would show as 08:15 under this
        ' pattern.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:00:00}"

        ' Columns after day and time follow flag order: water k gets header PPE_Water_Feed(k+2),
        ' feed k PPE_Water_Feed(k+4), auger k PPE_Water_Feed(k+6). With water 1 and auger 2 set,
        ' column 2 is PPE_Water_Feed2 and column 3 is PPE_Water_Feed7.
        time_col = 2

        For k As Integer = 0 To 1
            If water_relay(k) = 1 Then
                dg_display.TheDataGrid.Columns(time_col).HeaderText = Language("PPE_Water_Feed" & (k + 2))
                dg_display.ColumnAlignment(time_col) = DataGridViewContentAlignment.MiddleCenter
                time_col += 1
            End If
        Next
        For k As Integer = 0 To 1
            If feed_relay(k) = 1 Then
                dg_display.TheDataGrid.Columns(time_col).HeaderText = Language("PPE_Water_Feed" & (k + 4))
                dg_display.ColumnAlignment(time_col) = DataGridViewContentAlignment.MiddleCenter
                time_col += 1
            End If
        Next
        For k As Integer = 0 To 1
            If auger_relay(k) = 1 Then
                dg_display.TheDataGrid.Columns(time_col).HeaderText = Language("PPE_Water_Feed" & (k + 6))
                dg_display.ColumnAlignment(time_col) = DataGridViewContentAlignment.MiddleCenter
                time_col += 1
            End If
        Next
        ' A second pass from column 2, in the same order, makes every configured column a
        ' checkbox, since all three kinds hold on/off values.
        time_col = 2
        For k As Integer = 0 To 1
            If water_relay(k) = 1 Then
                dg_display.ColumnPresentation(time_col) = New DataGridViewCheckBoxCell
                time_col += 1
            End If
        Next
        For k As Integer = 0 To 1
            If feed_relay(k) = 1 Then
                dg_display.ColumnPresentation(time_col) = New DataGridViewCheckBoxCell
                time_col += 1
            End If
        Next
        For k As Integer = 0 To 1
            If auger_relay(k) = 1 Then
                dg_display.ColumnPresentation(time_col) = New DataGridViewCheckBoxCell
                time_col += 1
            End If
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 6
                SetRowsAndColsNumVer6()
        End Select
    End Sub
    Private Sub SetRowsAndColsNumVer6()
        ' Rows are fixed at 50. Each of the 40 relay positions holding a water, feed or auger
        ' output sets its flag, and the column count is then taken from the flags, so one output
        ' assigned at two positions adds one column.
        m_intTableTotalRows = 50
        m_intTableTotalColumns = 2
        For k As Integer = 1 To 40
            Select Case m_objRelayLayout(k)
                Case modConsts.Relays.water_1, modConsts.Relays.water_2
                    ' The flag arrays have only indices 0 and 1, so these subtractions rely on
                    ' water codes 125 and 126, feed codes 127 and 128, and auger codes 131 and
                    ' 132.
                    water_relay(m_objRelayLayout(k) - 125) = 1
                Case modConsts.Relays.feed_1, modConsts.Relays.feed_2
                    feed_relay(m_objRelayLayout(k) - 127) = 1
                Case modConsts.Relays.auger_1, modConsts.Relays.auger_2
                    auger_relay(m_objRelayLayout(k) - 131) = 1
            End Select
        Next
        ' Summing works because each flag is 0 or 1; with water 1, feed 1 and feed 2 set, the
        ' total is 2 + 3 = 5.
        m_intTableTotalColumns += water_relay(0) + water_relay(1) + feed_relay(0) + feed_relay(1) + auger_relay(0) + auger_relay(1)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 6
                UpdateDataGridVer6(dg_table)
       End Select
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        Dim i, j As Integer
        Try
            ' Unlike the read-back below, this fills column by column: day and time for all rows
            ' first, then each configured column down all 50 rows. Grid row i shows record i+1.
            For i = 0 To m_intTableTotalRows - 1
                dg_table.AddData(water_feed(i + 1).Day, i, 0)
                dg_table.AddData(DalnoMex.Utilities.FromNumToTime(water_feed(i + 1).Time), i, 1)
            Next

            ' j advances once per configured output, water then feed then auger, matching the
            ' headers from DisplayDataGridVer6.
            j = 2
            For k As Integer = 0 To 1
                If water_relay(k) = 1 Then
                    For l As Integer = 0 To m_intTableTotalRows - 1
                        dg_table.AddData(water_feed(l + 1).Water(k), l, j)
                    Next
                    j += 1
                End If
            Next
            For k As Integer = 0 To 1
                If feed_relay(k) = 1 Then
                    For l As Integer = 0 To m_intTableTotalRows - 1
                        dg_table.AddData(water_feed(l + 1).Feed(k), l, j)
                    Next
                    j += 1
                End If
            Next
            For k As Integer = 0 To 1
                If auger_relay(k) = 1 Then
                    For l As Integer = 0 To m_intTableTotalRows - 1
                        dg_table.AddData(water_feed(l + 1).Auger(k), l, j)
                    Next
                    j += 1
                End If
            Next
            ' Called once, after every column is filled.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The exception is rethrown unchanged, so callers see the original error and stack.
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 6
                UpdateStructVer6(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Reads grid row i back into record i+1, row by row; the column walk must match
    ''' UpdateDataGridVer6 or values land in the wrong output.
    ''' </summary>
    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable)
        Dim i, j As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                water_feed(i + 1).Day = dg_table(i, 0)
                water_feed(i + 1).Time = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1))

                ' j restarts at 2 for every row.
                j = 2
                For k As Integer = 0 To 1
                    If water_relay(k) = 1 Then
                        ' Checkbox text is compared exactly: only "False" gives 0, and any other
                        ' value, empty included, gives 1.
                        If dg_table(i, j) = "False" Then
                            water_feed(i + 1).Water(k) = 0
                        Else
                            water_feed(i + 1).Water(k) = 1
                        End If
                        j += 1
                    End If
                Next
                For k As Integer = 0 To 1
                    If feed_relay(k) = 1 Then
                        If dg_table(i, j) = "False" Then
                            water_feed(i + 1).Feed(k) = 0
                        Else
                            water_feed(i + 1).Feed(k) = 1
                        End If
                        j += 1
                    End If
                Next
                For k As Integer = 0 To 1
                    If auger_relay(k) = 1 Then
                        If dg_table(i, j) = "False" Then
                            water_feed(i + 1).Auger(k) = 0
                        Else
                            water_feed(i + 1).Auger(k) = 1
                        End If
                        j += 1
                    End If
                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Validation is dispatched for version 6 only.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 6
                ValueValidationVer6(row_num, col_num, dg_table)
        End Select
    End Sub


End Class
