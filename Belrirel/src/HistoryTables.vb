' Reads a controller's event history and a history pointer as cHisTable tables. The event count is
' read first with a short request, and every size, loop bound and row cap depends on it. The
' decoded events are then either shown in a grid or appended to a database table, and only events
' past the last stored index are collected. The collect methods share m_intControllerCurrentIndex.
' Collect_CalculateOffset refreshes it, Collect_BytesToRead may set it to -1, and Collect_CopyData
' and UpdateDB test it, so it must hold a fresh count before decoding or storing.
Imports DalnoMex

''' <summary>
''' Keeps decoded events in m_listEventsStruct, which is rebuilt on each CopyData or
''' Collect_CopyData call and read by the grid and database methods.
''' </summary>
Public Class HistoryTableOfEvents
    Inherits cHisTable
    Dim m_intControllerCurrentIndex As Int16

    Dim m_objEventsStruct As HistoryEvent_Struct
    Dim m_listEventsStruct As New List(Of HistoryEvent_Struct)


    Public Sub New()
        m_intTableCommandID = &H5C
        _ShowColumnsHeader = True
        ' Len of the structure gives the byte size of one event record, which is used for both
        ' struct_size and the record size.
        struct_size = Len(m_objEventsStruct)
        m_strTableName = "Menu_5_11P"
        m_intRecordSize = struct_size
    End Sub


    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Select Case TABLE_VERSION
            Case 1
                Return ReadDataVer1(Primery, Secondery, offset)
            Case Else

        End Select
    End Function

    ''' <summary>
    ''' Sizes the full read from the event count so that the base read fetches the two-byte count
    ''' plus every record in one request, starting at offset 0.
    ''' </summary>
    Private Function ReadDataVer1(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Dim result As Boolean = False
        Dim index As Integer = 1
        ' This local shadows the field and is used only to measure one record with Len.
        Dim m_objEventsStruct As HistoryEvent_Struct
        Try
            m_intControllerID = Primery
            curr_secondery = Secondery

            'needs to read the current index of events from the controller
            ReadCurrentIndexFromController()
            If m_intControllerCurrentIndex > 0 Then
                ' For example, 10 events with a 12-byte record give 10*12+2 = 122 bytes, where the
                ' 2 is the Int16 count that precedes the records.
                m_intTotalTableDataSize = m_intControllerCurrentIndex * Len(m_objEventsStruct) + Len(m_intControllerCurrentIndex)
                result = MyBase.ReadData(Primery, Secondery, 0)
            End If
            Return result
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryTableOfEvents::ReadDataVer2")
            Return False
        End Try
    End Function

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        Return MyBase.ReadData(Primery, Secondery, bytes_to_read, offset)
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case TABLE_VERSION
            Case 1
                Call CopyDataVer1(data_direction)
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Decodes one event per count from conv_buf; the data must already hold that many records or
    ''' the conversion throws and the message box is shown.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The buffer is read from position 1, and the Int16 count fills positions 1 and 2, so the
        ' first record starts at 3.
        Dim index As Integer = 3


        Try

            m_listEventsStruct.Clear()
            For i = 0 To m_intControllerCurrentIndex - 1

                m_objEventsStruct = New HistoryEvent_Struct

                ' The same index is passed to all four conversions, so the fields are taken in
                ' this fixed order, and that order must match the controller's record layout.
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Code, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Num, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Day, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Time, data_direction, index, IsBigEndian)
                m_listEventsStruct.Add(m_objEventsStruct)

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryTableOfEvents::CopyDataVer1")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case TABLE_VERSION
            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case Else

        End Select
    End Function

    ''' <summary>
    ''' Returns False after a message when there are no events, so the grid is only set up when
    ''' there is data to show.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        Try

            If (m_intControllerCurrentIndex = 0) Then
                MessageBox.Show("No Events...", "Table Of Events")
                Return False
            End If

            ' Every column is centered first, and then column 1, which holds the event text, is
            ' switched to left alignment below.
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.Columns(0).HeaderText = ""
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_His_Event0")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PPE_His_Event1")
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("PPE_His_Event2")

            dg_display.TheDataGrid.ReadOnly = True
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryTableOfEvents::DisplayDataGridVer1")
        End Try
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        Select Case TABLE_VERSION
            Case 1
                Call SetRowsAndColsNumVer1()
            Case Else

        End Select

    End Sub


    ''' <summary>
    ''' Caps the display at 999 rows; with 1200 events only 999 rows are set, which matches the 999
    ''' cap used in the collect path.
    ''' </summary>
    Private Sub SetRowsAndColsNumVer1()

        Try

            If m_intControllerCurrentIndex > 999 Then
                m_intTableTotalRows = 999
            Else
                m_intTableTotalRows = m_intControllerCurrentIndex
            End If

            m_intTableTotalColumns = 4

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryTableOfEvents::SetRowsAndColsNumVer1")
        End Try
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case TABLE_VERSION
            Case 1
                Call UpdateDataGridVer1(dg_table)
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Builds each row from the decoded list, with a 1-based row number, the localized event text
    ''' with Num inserted, the day, and the formatted time.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim temp_string As String, index As Integer

        Try
            For i = 0 To m_intControllerCurrentIndex - 1

                m_objEventsStruct = m_listEventsStruct(i)

                dg_table(i, 0) = i + 1
                ' The event text is looked up by the code appended to the key prefix; Str adds a
                ' leading space for positive numbers, which Trim removes.
                dg_table(i, 1) = Language("PPE_Event_list" & Trim(Str(m_objEventsStruct.Event_Code)))
                index = dg_table(i, 1).ToString.IndexOf("#")
                Dim number As String
                ' For codes 42 and 43, Num is shown as two nibbles, so Num = &H23 gives (32/16) &
                ' "." & 3 = "2.3", and any other code shows Num as it is.
                If (m_objEventsStruct.Event_Code = 42) Or (m_objEventsStruct.Event_Code = 43) Then
                    number = ((m_objEventsStruct.Num And &HF0) / 16) & "." & (m_objEventsStruct.Num And &HF)
                Else
                    number = m_objEventsStruct.Num
                End If
                ' IndexOf is 0-based, so a "#" at position 0 is left as it is. For "Pump # fail",
                ' "#" is at 5, Left keeps "Pump", " #7" is added, and Right keeps " fail", giving
                ' "Pump #7 fail".
                If index > 0 Then
                    temp_string = Left(dg_table(i, 1), index - 1)
                    temp_string = temp_string & " #" & number
                    temp_string = temp_string & Right(dg_table(i, 1), Len(dg_table(i, 1)) - (index + 1))
                    dg_table(i, 1) = temp_string
                End If
                dg_table(i, 2) = m_objEventsStruct.Event_Day
                dg_table(i, 3) = Utilities.FromNumToTime_sec(m_objEventsStruct.Event_Time)

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryTableOfEvents::UpdateDataGridVer1")
        End Try

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    ''' <summary>
    ''' When the controller holds 999 events or fewer, collection resumes at last_index; above 999
    ''' it restarts at 0, because only 999 records are read in that case.
    ''' </summary>
    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer

        Try
            ' Refreshes the shared count, which Collect_BytesToRead and Collect_CopyData then use.
            ReadCurrentIndexFromController()

            If (m_intControllerCurrentIndex <= 999) Then
                _Offset = last_index
            Else
                _Offset = 0
            End If

            Return _Offset
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function

    Public Overrides Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Try

            ' When nothing is new, the count is set to -1 and 0 bytes are returned;
            ' Collect_CopyData then exits early on the negative count, and UpdateDB skips storing.
            If m_intControllerCurrentIndex = collect_last_index Then
                m_intControllerCurrentIndex = -1
                Return 0
            ElseIf m_intControllerCurrentIndex <= 999 Then
                ' For example, a count of 50, an offset of 30 and a 12-byte record give 20*12+2 =
                ' 242 bytes; a count below offset gives a negative value, and CUShort throws.
                _BytesToRead = CUShort((m_intControllerCurrentIndex - offset) * struct_size + Len(m_intControllerCurrentIndex))
            Else
                _BytesToRead = 999 * struct_size + Len(m_intControllerCurrentIndex)
            End If

            Return _BytesToRead

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads only the two-byte event count into conv_buf, and that read replaces the buffer's
    ''' earlier contents.
    ''' </summary>
    Private Function ReadCurrentIndexFromController() As Int16
        Dim index As Integer = 1

        Try

            ' ReDim with the upper bound Len(Int16) = 2 gives 3 elements; Length-1 = 2 bytes are
            ' requested, and the count is decoded from position 1.
            ReDim conv_buf(Len(m_intControllerCurrentIndex))
            ReadData(conv_buf, m_intControllerID, m_intTableCommandID, CUShort(conv_buf.Length - 1), 0, Table_Version)
            Utilities.ElementConverter(conv_buf, m_intControllerCurrentIndex, DataDirection.VelvonoTableToObject, index, IsBigEndian)

            Return m_intControllerCurrentIndex

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Stores the current event count as the last collected index for this table, updating the row
    ''' if one exists and inserting a new row otherwise.
    ''' </summary>
    Public Overrides Sub Collect_SetLastIndex(ByVal table_number As Integer)
        Dim sql_query As String

        Try

            m_objCollectDatabase.OpenConnection("")
            ' A non-empty result means a row already exists, so the UPDATE path is chosen; an
            ' empty result leads to an insert of the table number, name and count.
            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'")

            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                sql_query = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & NumOfEvents.ToString & "'WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'"
            Else
                sql_query = ""
            End If

            If sql_query <> "" Then
                m_objCollectDatabase.UpdateDB(sql_query)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", table_number, m_strTableName, NumOfEvents())
            End If

            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Private Function NumOfEvents() As Integer
        Return m_intControllerCurrentIndex
    End Function

    ''' <summary>
    ''' Any exception from CreateTable is ignored, so UpdateDB goes on to insert rows after calling
    ''' this.
    ''' </summary>
    Public Overrides Sub CreateTableInDB()

        MyBase.CreateTableInDB()

        Try
            m_objCollectDatabase.CreateTable("tbl_TABLE_OF_EVENTS", "_NO", "_EVENT", "_DAY", "_TIME", "_NUM")

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Decodes only the events after collect_last_index, capped at 999, into the list that
    ''' Collect_UpdateValues and UpdateDB then use.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

        ' The records start at position 3, after the Int16 count at positions 1 and 2, as in
        ' CopyDataVer1.
        Dim index As Integer = 3

        Try

            If m_intControllerCurrentIndex < 0 Then
                Exit Sub
            End If

            m_listEventsStruct.Clear()

            ' For example, a count of 50 with a last index of 30 decodes 20 events, while a count
            ' of 1200 decodes 999 whatever the last index is.
            Dim number_of_events As Integer = m_intControllerCurrentIndex - collect_last_index

            If m_intControllerCurrentIndex > 999 Then
                number_of_events = 999
            End If

            For i = 0 To number_of_events - 1

                m_objEventsStruct = New HistoryEvent_Struct

                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Code, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Num, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Day, data_direction, index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objEventsStruct.Event_Time, data_direction, index, IsBigEndian)
                m_listEventsStruct.Add(m_objEventsStruct)

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Fills collect_table in the column order _NO, _EVENT, _DAY, _TIME, _NUM, which is the order
    ''' CreateTableInDB uses.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)

        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Try

            For i = 0 To m_listEventsStruct.Count - 1

                m_objEventsStruct = m_listEventsStruct(i)

                ' Row numbers continue from start_number, so with a last index of 30 the first new
                ' event is numbered 31.
                collect_table(i, 0) = i + 1 + start_number
                collect_table(i, 1) = m_objEventsStruct.Event_Code
                collect_table(i, 2) = CInt(m_objEventsStruct.Event_Day)
                collect_table(i, 3) = Utilities.FromNumToTime_sec(m_objEventsStruct.Event_Time)
                collect_table(i, 4) = m_objEventsStruct.Num
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Stores nothing when the count is 0 or -1; otherwise it makes sure the table exists and
    ''' appends one row per decoded event.
    ''' </summary>
    Public Overrides Sub UpdateDB()

        MyBase.UpdateDB()

        Try
            If m_intControllerCurrentIndex > 0 Then

                m_objCollectDatabase.OpenConnection("")
                Call CreateTableInDB()

                ' collect_last_index is passed as the start number so that stored rows keep
                ' numbering from where the last collection stopped.
                Collect_UpdateValues(m_listEventsStruct.Count, 4, CInt(collect_last_index))
                For i = 0 To m_listEventsStruct.Count - 1
                    m_objCollectDatabase.InsertIntoDB("tbl_TABLE_OF_EVENTS", collect_table(i, 0), collect_table(i, 1), _
                                                 collect_table(i, 2), collect_table(i, 3), collect_table(i, 4))
                Next
                m_objCollectDatabase.CloseConnection()
            End If

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads every stored event into the database DataTable, which Collect_UpdateGrid reads
    ''' afterwards.
    ''' </summary>
    Public Overrides Sub ReadFromDB()

        Try

            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_TABLE_OF_EVENTS")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds the grid from the DataTable filled by ReadFromDB, merging the stored Num column
    ''' into the event text instead of showing it as its own column.
    ''' </summary>
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)

        Dim j As Integer, temp_string As String

        MyBase.Collect_UpdateGrid(grid)

        ' Both values are one less than the counts. Columns are added up to num_of_columns-1, so 5
        ' stored columns give 4 grid columns, while the row loops run up to num_of_rows inclusive.
        Dim num_of_columns As Integer = m_objCollectDatabase.DataTable.Columns.Count - 1
        Dim num_of_rows As Integer = m_objCollectDatabase.DataTable.Rows.Count - 1
        Dim index As Integer
        Dim number As String
        temp_string = ""

        Try

            grid.Rows.Clear()
            grid.Columns.Clear()
            For j = 0 To num_of_columns - 1
                grid.Columns.Add(j, j)
            Next
            For j = 0 To num_of_rows
                grid.Rows.Add()
            Next


            For j = 0 To num_of_rows
                grid(0, j).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(0)))
                grid(1, j).Value = Language("PPE_Event_list" & Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(1))))
                index = grid(1, j).Value.ToString.IndexOf("#")
                ' The codes 42 and 43 get the same nibble formatting as the live grid, so a stored
                ' Num of 35 becomes "2.3".
                If (Val(Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(1)))) = 42) Or (Val(Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(1)))) = 43) Then
                    number = ((Val(Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(4)))) And &HF0) / 16) & "." & (Val(Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(4)))) And &HF)
                Else
                    number = Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(4)))
                End If
                ' Unlike the live grid, the number here replaces the "#" with no "#" kept, so
                ' "Pump # fail" becomes "Pump 7 fail".
                If index > 0 Then
                    temp_string = Left(grid(1, j).Value, index - 1)
                    temp_string = temp_string & " " & number
                    temp_string = temp_string & Right(grid(1, j).Value, Len(grid(1, j).Value) - (index + 1))
                    grid(1, j).Value = temp_string
                End If
                grid(2, j).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(2)))
                grid(3, j).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(j)(3)))
            Next

            grid.Columns(0).HeaderText = ""
            grid.Columns(1).HeaderText = Language("PB_Alarm_Event1")
            grid.Columns(2).HeaderText = Language("PB_Alarm_Event2")
            grid.Columns(3).HeaderText = Language("PB_Alarm_Event4")
            For j = 0 To num_of_columns - 1
                grid.Columns(j).Width = 80
            Next
            grid.Columns(0).Width = 40
            grid.Columns(1).Width = 200

            grid.ReadOnly = True
            grid.Columns(0).Frozen = True

            For j = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid(1, j).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            Next

            ' Row numbers are read back as text, so they are converted to Int32 before sorting;
            ' otherwise "10" would sort before "2".
            For j = 0 To grid.Rows.Count - 1
                grid(0, j).Value = Convert.ToInt32(grid(0, j).Value)
            Next

            grid.Sort(grid.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class


''' <summary>
''' Holds one Int32 pointer value, which is converted to or from conv_buf from position 1.
''' </summary>
Public Class HistoryPointer
    Inherits cHisTable

    Dim history_pointer As Int32

    Public Sub New()
        m_intTableCommandID = &H50
    End Sub

    Public Property Item() As Int32
        Get
            Return history_pointer
        End Get
        Set(ByVal Value As Int32)
            ' The buffer is resized to Len(Int32)+1 = 5 elements whenever a value is set, so that
            ' CopyData can convert 4 bytes from position 1.
            ReDim conv_buf(Len(history_pointer))
            history_pointer = Value
        End Set
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case TABLE_VERSION
            Case 1
                Call CopyDataVer1(data_direction)
            Case Else

        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Try
            ' This conversion passes no IsBigEndian argument, unlike the event table's
            ' conversions.
            Utilities.ElementConverter(conv_buf, history_pointer, data_direction, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryPointer::CopyDataVer1")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)


    End Sub

End Class
