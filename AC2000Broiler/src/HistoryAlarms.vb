' Reads alarm-history records from a byte buffer into an array of AlarmHistory, shows them in a
' read-only grid colored by status, and saves them to a tbl_Alarm database table. CopyDataVer1 or
' Collect_CopyData fill the array and count records whose day is nonzero into m_intTableTotalRows,
' which later steps use as their row count. UpdateDataGridVer1 and Collect_UpdateValues turn each
' comm_code into text: the low byte picks an "Alarm_List_" entry in AlarmLangCollection, and the
' high byte is spliced in at its "#". UpdateDB rewrites tbl_Alarm from collect_table, while
' ReadFromDB followed by Collect_UpdateGrid brings stored rows back into a grid. Version-specific
' work runs only when Table_Version is 1.
Imports DalnoMex

Public Class HistoryAlarms
    Inherits cHisTable
    ''' <summary>
    ''' One alarm record as laid out in the buffer: 1 + 2 + 2 + 2 + 1 bytes, which gives the 8 used
    ''' as struct_size in the constructor.
    ''' </summary>
    Public Structure AlarmHistory
        Dim cod As Byte
        Dim comm_code As UInt16
        Dim day As UInt16
        Dim time As Int16
        Dim status As Byte
    End Structure
    ''' <summary>
    ''' Holds 99 records (indexes 0 to 98) for the version 1 copy; Collect_CopyData re-dimensions it
    ''' to the requested record count.
    ''' </summary>
    Dim m_structAlarmHistory(98) As AlarmHistory
    ''' <summary>
    ''' Alarm texts looked up by keys of the form "Alarm_List_" plus the low byte of comm_code, for
    ''' example "Alarm_List_113".
    ''' </summary>
    Private alarm_lang_collection As MyCol
    Dim Alarm_Active(m_intTableTotalRows) As Color

    Public Property AlarmLangCollection() As MyCol
        Get
            Return alarm_lang_collection
        End Get
        Set(ByVal value As MyCol)
            alarm_lang_collection = value
        End Set
    End Property

    ''' <summary>
    ''' Record size equals struct_size, so each record takes 8 bytes of the table data.
    ''' </summary>
    Sub New()

        m_intTableCommandID = 62
        struct_size = 8
        m_intRecordSize = struct_size
        m_strTableName = "AC_Menu_3_6"
        m_boolUseGraph = False

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Converts every array slot whether or not it holds an alarm, so with the fixed 99 slots it
    ''' covers 99 × 8 = 792 bytes.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim strct_index As Integer = 1
        Try
            For i As Integer = 0 To m_structAlarmHistory.Length - 1
                ' The five calls run in the structure's field order with one shared strct_index,
                ' so reordering them would change which buffer bytes land in which field.
                ElementConverter(conv_buf, m_structAlarmHistory(i).cod, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).comm_code, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).day, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).time, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).status, data_direction, strct_index, IsBigEndian)
                ' A zero day marks a record as empty; only nonzero days add to the row count used
                ' by the display and database steps.
                If (m_structAlarmHistory(i).day <> 0) Then
                    m_intTableTotalRows += 1
                End If
            Next
        Catch ex As Exception
            ' The error is logged with controller and command ids and then rethrown, so the caller
            ' still sees the failure.
            WriteErrorToFile("HistoryAlarms", "CopyDataVer1", m_intControllerID, m_intTableCommandID, ex.ToString())
            Throw
        End Try
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function
    ''' <summary>
    ''' Sets headers, alignment and formats for the four columns, then colors each row's text by the
    ''' status of the record at the same index.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Try

            dg_display.TheDataGrid.ReadOnly = True

            For col As Integer = 0 To m_intTableTotalColumns - 1
                ' Header keys are built from the column index, for example column 2 reads
                ' "Ac2_AlarmHistory_Col2".
                dg_display.TheDataGrid.Columns(col).HeaderText = Language("Ac2_AlarmHistory_Col" & col).ToString()
                dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
            Next
            ' Column 3 carries the alarm text, so it is left-aligned while the other columns stay
            ' centered.
            dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleLeft

            dg_display.TheDataGrid.ReadOnly = True
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0}"
            dg_display.ColumnFormat(2) = "{0:0}"
            dg_display.ColumnFormat(3) = "{0:0}"

            ' Uses the first m_intTableTotalRows entries of the array, one per grid row.
            For rows As Integer = 0 To m_intTableTotalRows - 1
                For cols As Integer = 0 To m_intTableTotalColumns - 1
                    ' Status 0 gives black text, 1 red and 2 blue; any other status leaves the
                    ' cell's existing color.
                    If (m_structAlarmHistory(rows).status = 0) Then
                        dg_display.TheDataGrid.Rows(rows).Cells(cols).Style.ForeColor = Color.Black
                    ElseIf (m_structAlarmHistory(rows).status = 1) Then
                        dg_display.TheDataGrid.Rows(rows).Cells(cols).Style.ForeColor = Color.Red
                    ElseIf (m_structAlarmHistory(rows).status = 2) Then
                        dg_display.TheDataGrid.Rows(rows).Cells(cols).Style.ForeColor = Color.Blue
                    End If
                Next
            Next

        Catch ex As Exception
            ' Errors are shown to the user and reported as False instead of being rethrown.
            MessageBox.Show(ex.Message, "HistoryAlarms::DisplayDataGridVer1")
            Return False
        End Try
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Four displayed columns: number, day, time and alarm text.
        m_intTableTotalColumns = 4
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        Else
        End If
    End Sub
    ''' <summary>
    ''' Fills the display table: column 0 is i + m_intFirst_day, column 1 the day, column 2 the time
    ''' text and column 3 the alarm text.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Try
            For i As Integer = 0 To m_intTableTotalRows - 1
                ' With m_intFirst_day = 5, the first row shows 5, the second 6.
                dg_table(i, 0) = i + m_intFirst_day
                dg_table(i, 1) = m_structAlarmHistory(i).day
                dg_table(i, 2) = Utilities.FromNumToTime(m_structAlarmHistory(i).time)
                Dim tmp As String = ""

                ' The raw text is stored first, so codes that match no rule below keep it
                ' unchanged, "#" included.
                dg_table(i, 3) = AlarmLangCollection("Alarm_List_" & (m_structAlarmHistory(i).comm_code And 255))
                tmp = AlarmLangCollection("Alarm_List_" & (m_structAlarmHistory(i).comm_code And 255))

                If tmp.Contains("#") Then
                    ' Only ar(0) and ar(1) are used; text after a second "#" is dropped. Since the
                    ' text contains "#", ar(1) always exists.
                    Dim ar() As String = tmp.Split("#"c)

                    ' For low byte 113 the high byte minus one picks a letter: comm_code 881 has
                    ' low byte 113 and high byte 3, so case 2 gives ar(0) & "C " & ar(1). High
                    ' bytes outside 1 to 6 keep the raw text.
                    If (m_structAlarmHistory(i).comm_code And 255) = 113 Then
                        Select Case ((m_structAlarmHistory(i).comm_code >> 8) - 1)
                            Case 0
                                dg_table(i, 3) = ar(0) & "A" & " " & ar(1)
                            Case 1
                                dg_table(i, 3) = ar(0) & "B" & " " & ar(1)
                            Case 2
                                dg_table(i, 3) = ar(0) & "C" & " " & ar(1)
                            Case 3
                                dg_table(i, 3) = ar(0) & "D" & " " & ar(1)
                            Case 4
                                dg_table(i, 3) = ar(0) & "E" & " " & ar(1)
                            Case 5
                                dg_table(i, 3) = ar(0) & "F" & " " & ar(1)
                        End Select
                    ElseIf (m_structAlarmHistory(i).comm_code And 255) = 82 Then
                        ' Code 82 is rewritten only when its high byte is 0; otherwise the raw
                        ' text with "#" stays.
                        If (m_structAlarmHistory(i).comm_code >> 8) = 0 Then
                            dg_table(i, 3) = ar(0) & " " & ar(1)
                        End If
                    Else
                        ' Example: comm_code 517 has low byte 5 and high byte 2, giving ar(0) & "2
                        ' " & ar(1).
                        dg_table(i, 3) = ar(0) & (m_structAlarmHistory(i).comm_code >> 8).ToString() & " " & ar(1)
                    End If
                End If

            Next
        Catch ex As Exception

        End Try
        ' Runs even when the loop above fails, because exceptions inside the loop are ignored.
        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    ''' <summary>
    ''' Set by Collect_BytesToRead to the last requested offset.
    ''' </summary>
    Private _OffserForCollect As Integer
    ''' <summary>
    ''' Always returns 0.
    ''' </summary>
    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Sets the tbl_Indexes entry for this table number to index 0, inserting a row with the table
    ''' name and 0 when none exists.
    ''' </summary>
    Public Overrides Sub Collect_SetLastIndex(ByVal table_number As Integer)

        Dim table_command As String
        Try
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM " & "tbl_Indexes" & " WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'")
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                table_command = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='0'" & _
                                "WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'"
            Else 'added to fix problem of missing line in database.
                ' An empty command is the signal to insert rather than update.
                table_command = ""
            End If
            If table_command <> "" Then
                m_objCollectDatabase.UpdateDB(table_command)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", New Object() {table_number, m_strTableName, 0})
            End If
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            ' The connection is closed on failure too before the exception is passed on.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the bytes left after the offset: with 792 bytes of table data and offset 200, 592
    ''' bytes are read; offset 0 reads everything.
    ''' </summary>
    Public Overrides Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Try
            Dim bytes_to_read As Integer
            If offset = 0 Then
                bytes_to_read = m_intTotalTableDataSize
            Else
                bytes_to_read = m_intTotalTableDataSize - offset
            End If
            _OffserForCollect = offset
            Return bytes_to_read
        Catch ex As Exception
            Throw

        End Try
    End Function

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try

            ' The five column names match the five values per row that UpdateDB inserts; any
            ' exception here is ignored, so UpdateDB goes on.
            m_objCollectDatabase.CreateTable("tbl_Alarm", New String() {"_No", "_Day", "_Time", "_Code", "_Status"})
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Length is a record count, not a byte count; a length of 0 leaves an empty array and no rows
    ''' are counted.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim strct_index As Integer = 1
        Try

            ' Resizing discards earlier contents, so the array holds exactly the records copied
            ' here.
            ReDim m_structAlarmHistory(length - 1)
            For i As Integer = 0 To length - 1
                ElementConverter(conv_buf, m_structAlarmHistory(i).cod, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).comm_code, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).day, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).time, data_direction, strct_index, IsBigEndian)
                ElementConverter(conv_buf, m_structAlarmHistory(i).status, data_direction, strct_index, IsBigEndian)

                If (m_structAlarmHistory(i).day <> 0) Then
                    m_intTableTotalRows += 1
                End If
            Next
        Catch ex As Exception
            WriteErrorToFile("HistoryAlarms", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString())
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds collect_table rows in the tbl_Alarm column order: number, day, time, alarm text,
    ''' status.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)

        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Try
            For i As Integer = 0 To (m_intTableTotalRows - 1)
                ' Numbers are 1-based after start_number: with start_number 0 the first row is 1.
                collect_table(i, 0) = i + 1 + start_number
                collect_table(i, 1) = CStr(m_structAlarmHistory(i).day)
                collect_table(i, 2) = Utilities.FromNumToTime(m_structAlarmHistory(i).time)
                collect_table(i, 4) = CStr(m_structAlarmHistory(i).status)
                Dim tmp As String = ""
                collect_table(i, 3) = AlarmLangCollection("Alarm_List_" & (m_structAlarmHistory(i).comm_code And 255))
                tmp = AlarmLangCollection("Alarm_List_" & (m_structAlarmHistory(i).comm_code And 255))

                ' Same "#" splicing as UpdateDataGridVer1, written into column 3 of collect_table.
                If tmp.Contains("#") Then
                    Dim ar() As String = tmp.Split("#"c)

                    If (m_structAlarmHistory(i).comm_code And 255) = 113 Then
                        Select Case ((m_structAlarmHistory(i).comm_code >> 8) - 1)
                            Case 0
                                collect_table(i, 3) = ar(0) & "A" & " " & ar(1)
                            Case 1
                                collect_table(i, 3) = ar(0) & "B" & " " & ar(1)
                            Case 2
                                collect_table(i, 3) = ar(0) & "C" & " " & ar(1)
                            Case 3
                                collect_table(i, 3) = ar(0) & "D" & " " & ar(1)
                            Case 4
                                collect_table(i, 3) = ar(0) & "E" & " " & ar(1)
                            Case 5
                                collect_table(i, 3) = ar(0) & "F" & " " & ar(1)
                        End Select
                    ElseIf (m_structAlarmHistory(i).comm_code And 255) = 82 Then
                        If (m_structAlarmHistory(i).comm_code >> 8) = 0 Then
                            collect_table(i, 3) = ar(0) & " " & ar(1)
                        End If
                    Else
                        ' Other codes insert the high byte as a number.
                        collect_table(i, 3) = ar(0) & (m_structAlarmHistory(i).comm_code >> 8).ToString() & " " & ar(1)
                    End If
                End If
            Next


        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Clears tbl_Alarm and inserts one row per counted record; the delete comes before the
    ''' inserts, so the table ends up holding only the current records.
    ''' </summary>
    Public Overrides Sub UpdateDB()
        Dim from As Integer = 0

        MyBase.UpdateDB()

        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()
            DeleteRowByDay("tbl_Alarm", collect_last_index)
            ' Rows are numbered from 1 because from is 0.
            Collect_UpdateValues(m_intTableTotalRows - 1, 4, from)
            For i As Integer = 0 To m_intTableTotalRows - 1
                m_objCollectDatabase.InsertIntoDB("tbl_Alarm", New String() {collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4)})
            Next

            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads every tbl_Alarm row into m_objCollectDatabase.DataTable, which Collect_UpdateGrid
    ''' reads afterwards.
    ''' </summary>
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_Alarm")
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the grid from the DataTable left by the last Read, with one grid column fewer than
    ''' the DataTable; DataTable columns 0 up to Count - 2 are copied.
    ''' </summary>
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            grid.Rows.Clear()
            grid.Columns.Clear()
            For col As Integer = 1 To m_objCollectDatabase.DataTable.Columns.Count() - 1

                grid.Columns.Add(col, col)

            Next
            For row As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count() - 1
                grid.Rows.Add()
            Next

            For row As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count() - 1
                For col As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count() - 2
                    If col = 0 Then
                        grid.Item(col, row).Value = Trim(m_objCollectDatabase.DataTable.Rows(row).Item(col))
                    Else
                        grid.Item(col, row).Value = Trim(m_objCollectDatabase.DataTable.Rows(row).Item(col))
                        Format(grid.Item(col, row).Value, "{0:0}")
                    End If

                Next
            Next

            For col As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count() - 2
                grid.Columns(col).HeaderText = CStr(Language("Ac2_AlarmHistory_Col" & col))
                grid.Columns(col).Width = 80
            Next
            ' Every column is 80 wide except the number column at 40 and the alarm-text column at
            ' 150.
            grid.Columns(0).Width = 40
            grid.Columns(3).Width = 150
            grid.ReadOnly = True
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Appends from_grid's columns after to_grid's existing ones, skipping from_grid column 0, and
    ''' prefixes each header with the "Alarms" text.
    ''' </summary>
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        Dim first_col As Integer
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim gr_Temp As New DataGridView
        Dim col As Integer
        Dim prefix As String = Language("Alarms") + " "
        Try
            first_col = to_grid.Columns.Count
            For col = 1 To from_grid.Columns.Count() - 1

                to_grid.Columns.Add(1, prefix + from_grid.Columns(col).HeaderText)
            Next
            ' With first_col = 10 and five source columns, target columns 10 to 13 take source
            ' columns 1 to 4. to_grid must already have at least as many rows as from_grid.
            For col = first_col To from_grid.Columns.Count() - 1 + first_col - 1
                For row As Integer = 0 To from_grid.Rows().Count() - 1
                    to_grid.Item(col, row).Value = from_grid.Item(col - first_col + 1, row).Value

                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Runs a DELETE with no condition, removing every row of the named table.
    ''' </summary>
    Public Sub DeleteRowByDay(ByVal table_name_in_db As String, ByVal day As String)
        Try
            m_objCollectDatabase.DeleteFromDB("DELETE FROM " & table_name_in_db)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
