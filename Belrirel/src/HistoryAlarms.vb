' Reads the alarm history table (command 88) from a controller, decodes its fixed-size records
' into m_listAlarmsStruct, and shows them either in a live grid or, through the collect path, as
' rows inserted into tbl_ALARMS. For display, CopyData decodes the records, SetRowsAndColsNum
' sizes the grid and the colour array, ConvertDataFromStructureToDataTable fills the cells and row
' colours, and PrepareGridForDisplay styles them. For collection, Collect_CalculateOffset and
' Collect_BytesToRead work out how many records are new since collect_last_index. Collect_CopyData
' decodes them, UpdateDB stores them and Collect_SetLastIndex records the new count in
' tbl_Indexes. Every path relies on m_intControllerCurrentIndex, the controller's alarm count,
' which ReadCurrentIndexFromController refreshes.
Imports DalnoMex
Imports SolnoLio
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms


Public Class HistoryAlarms
    Inherits cHisTable
    ''' <summary>
    ''' Decoded records, rebuilt from scratch by CopyDataVer1 and Collect_CopyData and read by
    ''' UpdateDataGridVer1, Collect_UpdateValues and UpdateDB.
    ''' </summary>
    Private m_listAlarmsStruct As New List(Of Alarm_Struct)
    ''' <summary>
    ''' Scratch record reused by every decode and fill loop; the constructor also takes the record
    ''' byte size from it through Len.
    ''' </summary>
    Private m_objAlarmsStruct As Alarm_Struct
    ''' <summary>
    ''' Message texts keyed "Alarm_List_n", where n is the low byte of an alarm code.
    ''' </summary>
    Private m_strArrayAlarmLanguage As MyCol
    ''' <summary>
    ''' Picked out of the related objects by InitializeTable; if none was supplied, ReadDataVer1
    ''' fails inside its Try, shows the exception message and returns False.
    ''' </summary>
    Private m_objAlarmFlag As AlarmFlag
    ''' <summary>
    ''' Foreground colour per grid row; this initial size is replaced by the ReDim in
    ''' SetRowsAndColsNumVer1.
    ''' </summary>
    Private Alarm_Active(m_intTableTotalRows) As Color
    ''' <summary>
    ''' Per collected row, the high byte of the alarm code for messages containing "#" (0
    ''' otherwise), saved into the _CODES column.
    ''' </summary>
    Private codes() As Integer

    ''' <summary>
    ''' Number of alarm records the controller reports; Collect_BytesToRead sets it to -1 when
    ''' nothing new exists, which makes Collect_CopyData and UpdateDB do nothing.
    ''' </summary>
    Private m_intControllerCurrentIndex As Short


    Sub New()
        m_intTableCommandID = 88
        _ShowColumnsHeader = True
        ' Record size in bytes, used by Collect_BytesToRead to turn a record count into a byte
        ' count.
        struct_size = Len(m_objAlarmsStruct)
        m_strTableName = "Menu_5_10P"
        m_intRecordSize = struct_size
    End Sub

    Public Property AlarmLangCollection() As MyCol
        Get
            Return m_strArrayAlarmLanguage
        End Get
        Set(ByVal avalue As MyCol)
            m_strArrayAlarmLanguage = avalue
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Only the type name is checked, so a later AlarmFlag in the list replaces an earlier one.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "AlarmFlag"
                    m_objAlarmFlag = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function ReadRelatedTables() As Boolean

        Return True
    End Function

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        If Table_Version = 1 Then
            Return ReadDataVer1(Primery, Secondery, offset)
        ElseIf Table_Version = 2 Then
        End If
    End Function

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UInt16, ByVal offset As UInt16) As Boolean
        Return MyBase.ReadData(Primery, Secondery, bytes_to_read, offset)
    End Function

    Private Function ReadDataVer1(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As Short) As Boolean

        Dim objAlarmStruc As Alarm_Struct
        Dim line As Integer = 1
        Dim AbortTransmit As Boolean
        Dim dummy As String
        Dim ReadDataBool As Boolean = False

        Try
            m_intControllerID = CInt(Primery)
            curr_secondery = Secondery
            ' The alarm flag is read, set to item 1 and sent back to the controller before the
            ' history is read.
            m_objAlarmFlag.ReadData(Primery, Secondery)
            m_objAlarmFlag.Item = 1
            m_objAlarmFlag.CopyData(DataDirection.DATA_TO_CONTROLLER)
            ReadDataBool = m_objAlarmFlag.TransmitData(CByte(m_intControllerID), curr_secondery)

            ReadCurrentIndexFromController()
            ' With no records the base read is skipped and the result of the flag transmit is
            ' returned instead.
            If m_intControllerCurrentIndex > 0 Then
                ' Size is records times record length plus the 2 bytes of the Short index, e.g. 10
                ' records read 10 * Len(record) + 2 bytes.
                m_intTotalTableDataSize = (m_intControllerCurrentIndex) * Len(objAlarmStruc) + Len(m_intControllerCurrentIndex) 'read all the table except the Current_Index
                ReadDataBool = MyBase.ReadData(Primery, Secondery)
            End If

            Return ReadDataBool

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryAlarms::ReadDataVer1")
            Return False
        End Try

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim icount As Integer
        ' Every conversion below is handed this same position variable in field order, so the call
        ' order fixes the record layout and decoding starts at buffer position 3.
        Dim ByteLen As Integer = 3
        Try
            m_listAlarmsStruct.Clear()
            For icount = 0 To m_intControllerCurrentIndex - 1
                ' Assigning Nothing resets all fields to their defaults before the next record is
                ' converted.
                m_objAlarmsStruct = Nothing
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Status, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Dummy, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Code, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Day, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Day_Off, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Time, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Time_Off, data_direction, ByteLen, IsBigEndian)
                m_listAlarmsStruct.Add(m_objAlarmsStruct)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryAlarms::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        ElseIf Table_Version = 2 Then
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Try

            ' A count of 0 shows a message and jumps to ExitLine, so the caller gets False and no
            ' header or colour work is done.
            If m_intControllerCurrentIndex = 0 Then 'if no Alarm do not display
                MessageBox.Show("No Alarms...", "Alarms")
                GoTo ExitLine
            End If

            For icount = 0 To m_intTableTotalColumns - 1
                ' Header keys run PPE_His_Alarm0 to PPE_His_Alarm5; column 0 is then blanked
                ' because it only holds the row number.
                dg_display.TheDataGrid.Columns(icount).HeaderText = CStr(Language("PPE_His_Alarm" & icount))
                dg_display.ColumnAlignment(icount) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.Columns(0).HeaderText = ""
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft


            For i = 0 To m_intTableTotalRows - 1 '250
                ' Rows showing the "....." placeholder (alarm code 0) keep the default colour; the
                ' others use the colour UpdateDataGridVer1 stored for that row.
                If dg_display.Item(i, 1) <> "....." Then
                    For j = 0 To m_intTableTotalColumns - 1
                        dg_display.TheDataGrid.Rows(i).Cells(j).Style.ForeColor = Alarm_Active(i)
                    Next
                End If
            Next
            Return True
ExitLine:
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryAlarms::DisplayDataGridVer1")
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            SetRowsAndColsNumVer1()

        ElseIf Table_Version = 2 Then
        End If

    End Sub
    Private Sub SetRowsAndColsNumVer1()
        Try

            ' Rows are capped at 250: a count of 300 gives 250 rows, while a count of 40 gives 40.
            If m_intControllerCurrentIndex > 250 Then
                m_intTableTotalRows = 250
            Else
                m_intTableTotalRows = m_intControllerCurrentIndex
            End If
            ' ReDim without Preserve clears every colour, so this must run before
            ' UpdateDataGridVer1 fills Alarm_Active or the rows lose their colours.
            ReDim Alarm_Active(m_intControllerCurrentIndex)
            m_intTableTotalColumns = 6

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryAlarms::SetRowsAndColsNumVer1")

        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        ElseIf Table_Version = 2 Then
        End If

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim Alarm_code As Object
        Dim Comma_Separator As Integer

        Try
            For i = 0 To m_intControllerCurrentIndex - 1
                m_objAlarmsStruct = m_listAlarmsStruct(i)
                ' Column 0 holds the zero-based position of the record.
                dg_table(i, 0, -1) = CStr(i)
                If m_objAlarmsStruct.Alarm_Code = 0 Then
                    dg_table(i, 1, -1) = "....." ' Alarm_List_18
                Else

                    ' Only the low byte selects the message; Str adds a leading space for positive
                    ' numbers, which Trim removes, e.g. code 773 gives key "Alarm_List_5".
                    dg_table(i, 1, -1) = m_strArrayAlarmLanguage("Alarm_List_" & Trim(Str(m_objAlarmsStruct.Alarm_Code And 255))) 'to display the parameter code 
                End If
                ' InStr is 1-based, so a result above 0 means the message contains "#", which
                ' stands for the number taken from the high byte.
                Comma_Separator = InStr(dg_table(i, 1, -1), "#")
                If Comma_Separator > 0 Then
                    Alarm_code = Left(dg_table(i, 1, -1), Comma_Separator - 1)
                    ' Example: code 773 with text "Valve # open" gives Fix(773 / 256) = 3 and the
                    ' result "Valve 3 open"; with a high byte of 0 the "#" is simply dropped.
                    If Fix(m_objAlarmsStruct.Alarm_Code / 256) <> 0 Then
                        Alarm_code = Alarm_code & Fix(m_objAlarmsStruct.Alarm_Code / 256)
                    End If
                    Alarm_code = Alarm_code & Right(dg_table(i, 1, -1), Len(dg_table(i, 1, -1)) - Comma_Separator)
                    dg_table(i, 1, -1) = Alarm_code
                End If
                dg_table(i, 2, -1) = m_objAlarmsStruct.Alarm_Day
                dg_table(i, 3, -1) = Utilities.FromNumToTime_sec(m_objAlarmsStruct.Alarm_Time)
                ' A negative off time shows dash placeholders for both the off day and the off
                ' time.
                If m_objAlarmsStruct.Alarm_Time_Off < 0 Then ' cancel ofset if time OFF is negative
                    dg_table(i, 4, -1) = "- -"
                    dg_table(i, 5, -1) = "- -:- -:- -"
                Else
                    dg_table(i, 4, -1) = m_objAlarmsStruct.Alarm_Day_Off
                    dg_table(i, 5, -1) = Utilities.FromNumToTime_sec(m_objAlarmsStruct.Alarm_Time_Off)
                End If
                ' Status 2 is shown yellow-green, 1 red and 0 black; any other value leaves the
                ' colour as Color.Empty from the ReDim.
                If m_objAlarmsStruct.Status = 2 Then
                    Alarm_Active(i) = Color.YellowGreen
                ElseIf m_objAlarmsStruct.Status = 1 Then
                    Alarm_Active(i) = Color.Red
                ElseIf m_objAlarmsStruct.Status = 0 Then
                    Alarm_Active(i) = Color.Black
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryAlarms::UpdateDataGridVer1")

        End Try
    End Sub
    ''' <summary>
    ''' Nothing is written back, so edits to the grid never reach the record list.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)
        ' Nothing - there is no write option 
    End Sub

    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        Try
            ' The count is refreshed from the controller before the offset is chosen, so
            ' Collect_BytesToRead uses the current value.
            ReadCurrentIndexFromController()
            ' Up to 250 records, collection resumes after the last collected index, e.g. last 30
            ' and count 45 gives offset 30; above 250 it restarts at 0.
            If m_intControllerCurrentIndex <= 250 Then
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
            ' Equal counts mean nothing is new: the -1 sentinel makes the later collect steps
            ' skip.
            If m_intControllerCurrentIndex = collect_last_index Then
                m_intControllerCurrentIndex = -1
                Return 0
            End If
            If m_intControllerCurrentIndex <= 250 Then
                ' Example: count 45 and offset 30 read (45 - 30) * struct_size + 2 bytes; above
                ' 250 records the read is fixed at 250 records plus the 2-byte index.
                _BytesToRead = ((m_intControllerCurrentIndex - offset) * struct_size + Len(m_intControllerCurrentIndex))
            Else
                _BytesToRead = ((250) * struct_size + Len(m_intControllerCurrentIndex))
            End If
            Return _BytesToRead
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function

    Private Function ReadCurrentIndexFromController() As Short
        Try
            ' ReDim with upper bound Len(Short) = 2 gives a 3-byte buffer; 2 bytes are read from
            ' offset 0 and decoded from position 1.
            ReDim conv_buf((Len(m_intControllerCurrentIndex))) ' Current Index location in DLL file
            ReadData(conv_buf, CByte(m_intControllerID), m_intTableCommandID, conv_buf.Length - 1, 0, Table_Version)
            Utilities.ElementConverter(conv_buf, m_intControllerCurrentIndex, DataDirection.DATA_TO_PC, 1, IsBigEndian)
            ReadCurrentIndexFromController = m_intControllerCurrentIndex

        Catch ex As Exception
            ' Any failure closes the collect database connection before rethrowing, as the other
            ' collect methods do.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function

    Public Overrides Sub Collect_SetLastIndex(ByVal table_number As Integer)
        Dim sqlstr As String
        Try

            m_objCollectDatabase.OpenConnection()
            ' An existing row for this table number is updated with the current alarm count;
            ' otherwise a new row is inserted with the table number, table name and count.
            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & _
                                      "'")
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                sqlstr = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & NumOfAlarms.ToString() & _
                                "'WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'"
            Else
                sqlstr = ""
            End If
            If sqlstr <> "" Then
                m_objCollectDatabase.UpdateDB(sqlstr)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", table_number, m_strTableName, NumOfAlarms)
            End If
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the controller count as last read, which can be -1 after Collect_BytesToRead finds
    ''' nothing new.
    ''' </summary>
    Private Function NumOfAlarms() As Integer
        Return m_intControllerCurrentIndex
    End Function

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Runs on every UpdateDB call; any exception from CreateTable is discarded.
            m_objCollectDatabase.CreateTable("tbl_ALARMS", "_NO", "_MESSAGE", "_DAY", "_TIME", "_DAY_ON", "_TIME_ON", "_CODES")  ' copy to table
        Catch

        End Try
    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim icount As Integer
        Dim ByteLen As Integer = 3
        Dim number_of_records_to_save As Integer
        Try
            If m_intControllerCurrentIndex < 0 Then
                Exit Sub
            End If
            m_listAlarmsStruct.Clear()
            ' New records are those past the last collected index, e.g. count 45 and last index 30
            ' decode 15 records; a count above 250 decodes 250.
            number_of_records_to_save = CInt(m_intControllerCurrentIndex - (collect_last_index))
            If m_intControllerCurrentIndex > 250 Then
                number_of_records_to_save = 250
            End If

            For icount = 0 To number_of_records_to_save - 1
                m_objAlarmsStruct = Nothing
                ' Same layout and start position 3 as CopyDataVer1.
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Status, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Dummy, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Code, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Day, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Day_Off, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Time, data_direction, ByteLen, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objAlarmsStruct.Alarm_Time_Off, data_direction, ByteLen, IsBigEndian)
                m_listAlarmsStruct.Add(m_objAlarmsStruct)
            Next

        Catch
            Throw
        End Try

    End Sub
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Try
            ' With an empty list this gives an empty array; entries stay 0 unless a "#" message is
            ' found.
            ReDim codes(m_listAlarmsStruct.Count - 1)
            For icount = 0 To m_listAlarmsStruct.Count - 1
                m_objAlarmsStruct = m_listAlarmsStruct(icount)
                ' Numbers are 1-based and continue from start_number, e.g. start 30 labels the
                ' first new record "31".
                collect_table(icount, 0) = CStr(icount + 1 + start_number) 'OK
                If m_objAlarmsStruct.Alarm_Code = 0 Then
                    collect_table(icount, 1) = "....." ' Alarm_List_18
                Else
                    collect_table(icount, 1) = CStr(AlarmLangCollection("Alarm_List_" & Trim(Str(m_objAlarmsStruct.Alarm_Code And 255)))) 'to display the parameter code 
                End If

                ' IndexOf is 0-based, so a "#" in the very first character is not counted here.
                Dim Comma_Separator As Integer = collect_table(icount, 1).IndexOf("#") 'part2-number to be added
                If Comma_Separator > 0 Then
                    codes(icount) = Fix(m_objAlarmsStruct.Alarm_Code / 256)
                End If
                collect_table(icount, 2) = String.Format("{0:0}", m_objAlarmsStruct.Alarm_Day)
                collect_table(icount, 3) = Utilities.FromNumToTime_sec(m_objAlarmsStruct.Alarm_Time)
                ' Unlike the live grid, the off day and off time are written as they are, even
                ' when the off time is negative.
                collect_table(icount, 4) = String.Format("{0:0}", m_objAlarmsStruct.Alarm_Day_Off)
                collect_table(icount, 5) = Utilities.FromNumToTime_sec(m_objAlarmsStruct.Alarm_Time_Off)
            Next
        Catch
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        MyBase.UpdateDB()
        Try
            If m_intControllerCurrentIndex > 0 Then
                m_objCollectDatabase.OpenConnection()
                CreateTableInDB()
                ' start_number is collect_last_index, so stored numbers continue from earlier
                ' collections.
                Collect_UpdateValues(m_listAlarmsStruct.Count - 1, 5, collect_last_index)
                For i = 0 To m_listAlarmsStruct.Count - 1
                    ' Seven values per row: the six text columns plus the code from the codes
                    ' array, matching the tbl_ALARMS column order.
                    m_objCollectDatabase.InsertIntoDB("tbl_ALARMS", collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4), collect_table(i, 5), codes(i))
                Next
                m_objCollectDatabase.CloseConnection()
            End If
        Catch
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection()
            ' Loads every stored alarm into the DataTable that Collect_UpdateGrid then reads.
            m_objCollectDatabase.Read("SELECT * FROM tbl_ALARMS")
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        ' Subtracting 1 and looping to cols - 1 leaves out the last column, so with the seven
        ' tbl_ALARMS columns the grid shows six and _CODES is left out.
        Dim cols As Integer = m_objCollectDatabase.DataTable.Columns.Count - 1 ' 5
        Dim rows As Integer = m_objCollectDatabase.DataTable.Rows.Count - 1
        Dim tempString As String
        Dim x, col_num, i, j As Integer
        Try
            grid.Rows.Clear()
            grid.Columns.Clear()
            For j = 0 To cols - 1 '5
                grid.Columns.Add(j, j)
            Next
            For j = 0 To rows
                grid.Rows.Add()
            Next

            For j = 0 To rows
                For i = 0 To cols - 1
                    grid.Item(i, j).Value = Utilities.RemoveRightSpaces(CStr(m_objCollectDatabase.DataTable.Rows(j).Item(i)))
                Next
            Next
            For j = 0 To rows
                ' x is 0-based here, unlike the InStr position used in UpdateDataGridVer1.
                x = grid.Item(1, j).Value.ToString.IndexOf("#")

                If x > 0 Then
                    ' When the stored code is 0 the "#" stays in the text.
                    If m_objCollectDatabase.DataTable.Rows(j).Item(6) <> 0 Then
                        ' Left keeps x - 1 characters, dropping the one before "#": for "Valve #
                        ' open" with code 3, x = 6, giving "Valve" + " 3" + " open" = "Valve 3
                        ' open".
                        tempString = Left(grid.Item(1, j).Value, x - 1)
                        col_num = Fix(CInt(m_objCollectDatabase.DataTable.Rows(j).Item(6)))
                        tempString = tempString & " " & col_num.ToString() ' alarms code exists in our DB
                        tempString = tempString & Right$(grid.Item(1, j).Value, Len(grid.Item(1, j).Value) - (x + 1))
                        grid.Item(1, j).Value = tempString
                    End If
                End If

            Next
            grid.Columns(0).HeaderText = ""
            grid.Columns(1).HeaderText = Language("PPE_Alarms1")
            grid.Columns(2).HeaderText = Language("PPE_Alarms2")
            grid.Columns(3).HeaderText = Language("PPE_Alarms3")
            grid.Columns(4).HeaderText = Language("PPE_Alarms4")
            grid.Columns(5).HeaderText = Language("PPE_Alarms5")
            ' Every column starts at 80 pixels; the number column is then narrowed and the message
            ' column widened.
            For icount = 0 To cols - 1
                grid.Columns(icount).Width = 80
            Next
            grid.Columns(0).Width = 40
            grid.Columns(1).Width = 200
            grid.ReadOnly = True
            ' Freezing column 0 keeps the record numbers visible while scrolling sideways.
            grid.Columns(0).Frozen = True
            For i = 0 To rows
                grid.Item(1, i).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            Next
        Catch
            Throw
        End Try

    End Sub

End Class
