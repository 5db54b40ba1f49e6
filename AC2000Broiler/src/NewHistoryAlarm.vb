' Reads alarm-history records from a controller buffer and turns them into rows of a DataTable
' that is shown in a grid. CopyData decodes each record of a received block from conv_buf into an
' AlarmsHistoryData value, gives it a running index and queues it. AddReceivedRecordToDB later
' dequeues one record per call, expands its alarm code into language text and stores the row,
' unless the day is zero or an identical alarm is already stored. PrepareGridForDisplay depends on
' the values that SetRowsAndColsNum and SetLanguageColumnsNames set.
' ConvertDataFromStructureToDataTable gives the grid a copy without the internal RecordIndex
' column.
Imports DalnoMex
Public Class NewHistoryAlarm
    Inherits HistoryBaseClass
    ''' <summary>
    ''' One decoded alarm record. CopyData reads Code, AlarmCode, Day and Time from the buffer in
    ''' that order, and takes RecordIndex from m_intRecordsCounter instead of the buffer.
    ''' </summary>
    Private Structure AlarmsHistoryData
        Dim RecordIndex As Integer
        Dim Code As Byte
        Dim AlarmCode As UShort
        Dim Day As UShort
        Dim Time As Short
    End Structure
    Private m_objAlarmLanguage As MyCol
    Private m_intRecordsCounter As Integer

    Public Sub New()
        MyBase.New()
        MyBase._ShowColumnsHeader = True
        Me.m_objHistoryRecord = New AlarmsHistoryData
        ' The buffer record size drops the 4-byte Integer RecordIndex, which is never read from
        ' the buffer, and adds the one spare byte that CopyData consumes after Time.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord) + 1 - 4
        Utilities.DisposeObject(Me.m_objHistoryRecord)
        Me.m_strTableName = "Alarms"

        Me.m_strListDBTableColumnsNames.Clear()
        Me.m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Num", "GrowthDay", "Time", "Message"})


        Me.CreateHistoryDBTable()
        Me.select_last_row = True
        Me.m_intRecordSize = struct_size
        ' The controller's history buffer holds 99 records of this size.
        Me.m_intControllersHistoryBufferSizeInBytes = 99 * Me.m_intRecordSize

        Me.m_intTableCommandID = 62
        ' No member here resets this counter, so record numbering continues across blocks for the
        ' life of the object.
        Me.m_intRecordsCounter = 0
        Me.m_boolUseGraph = False
    End Sub

    Public Overrides Property AlarmLangCollection() As MyCol
        Get
            Return Me.m_objAlarmLanguage
        End Get
        Set(ByVal value As MyCol)
            Me.m_objAlarmLanguage = value
        End Set
    End Property
    Protected Overrides Sub AddReceivedRecordToDB()
        ' Takes the oldest record that CopyData queued, so rows are added in buffer order.
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue

        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow
        Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.Day
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
        ' Num shows the same running index as RecordIndex, because RecordIndex itself is removed
        ' before display.
        Me.m_objTableRecordToAdd("Num") = Me.m_objQueueRecord.RecordIndex

        Me.m_objTableRecordToAdd("Message") = Me.GetAlaramMessage(Me.m_objQueueRecord.AlarmCode)
        Me.m_objTableRecordToAdd("Time") = Utilities.FromNumToTime(Me.m_objQueueRecord.Time)

        ' The row is added, and its index reported in m_intListAddedIndexes, only when AlarmExist
        ' finds no row with the same day, time and message. Rereading the buffer therefore adds no
        ' duplicates, and zero-day records are never stored.
        If Me.AlarmExist(Me.m_objQueueRecord.Day, Me.m_objTableRecordToAdd("Time"), Me.m_objTableRecordToAdd("Message")) = False Then
            Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))
            Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        End If

        Utilities.DisposeObject(Me.m_objQueueRecord)

        Utilities.DisposeObject(Me.m_objTableRecordToAdd)
    End Sub
    ''' <summary>
    ''' The low byte of AlarmCode picks the language entry Alarm_List_n, with Trim removing the sign
    ''' space that Str adds. The first '#' in that text is then replaced by a value taken from the
    ''' high byte. For code 773 (&amp;H305) a template "X#Y" becomes "X3 Y". For code 625
    ''' (&amp;H271: low byte 113, high byte 2) it becomes "XB Y". Code 0 yields "....." without a
    ''' lookup.
    ''' </summary>
    Private Function GetAlaramMessage(ByVal AlarmCode As Integer) As String
        Dim al_msg As String
        Dim al_code_ext As Integer
        Dim msg_p1 As String
        If AlarmCode = 0 Then
            al_msg = "....."
        Else
            al_msg = Me.m_objAlarmLanguage("Alarm_List_" & Trim(Str(AlarmCode And &HFF)))
        End If
        Dim s_ind As Integer = InStr(al_msg, "#", CompareMethod.Binary)
        If s_ind > 0 Then
            msg_p1 = Left(al_msg, s_ind - 1)
            ' For low byte 113, only high bytes 1 to 6 map to the letters A to F. Any other high
            ' byte leaves the '#' in the text.
            If (AlarmCode And &HFF) = 113 Then
                al_code_ext = AlarmCode >> 8
                Select Case al_code_ext
                    Case 1
                        al_msg = msg_p1 & "A " & Right(al_msg, Len(al_msg) - s_ind)
                    Case 2
                        al_msg = msg_p1 & "B " & Right(al_msg, Len(al_msg) - s_ind)
                    Case 3
                        al_msg = msg_p1 & "C " & Right(al_msg, Len(al_msg) - s_ind)
                    Case 4
                        al_msg = msg_p1 & "D " & Right(al_msg, Len(al_msg) - s_ind)
                    Case 5
                        al_msg = msg_p1 & "E " & Right(al_msg, Len(al_msg) - s_ind)
                    Case 6
                        al_msg = msg_p1 & "F " & Right(al_msg, Len(al_msg) - s_ind)
                End Select
            ElseIf ((AlarmCode And &HFF) = 82) Then
                ' For low byte 82, the '#' becomes a space only when the high byte is zero.
                ' Otherwise the text is returned unchanged, '#' included.
                If ((AlarmCode >> 8) = 0) Then
                    al_msg = msg_p1 & " " & Right(al_msg, Len(al_msg) - s_ind)
                End If
            Else
                al_msg = msg_p1 & (AlarmCode >> 8).ToString & " " & Right(al_msg, Len(al_msg) - s_ind)
            End If
        End If

        Return al_msg
    End Function
    Protected Overrides Sub SetLanguageColumnsNames()
        Me.m_strListLanguageColumnsNames.Clear()
        Me.m_strKeyListLanguageColumnsNames.Clear()
        ' Count - 2 gives one header per displayed column. The five table columns minus the hidden
        ' RecordIndex give the keys Ac2_AlarmHistory_Col0 to Col3.
        For cnt As Integer = 0 To Me.m_strListDBTableColumnsNames.Count - 2
            Me.m_strListLanguageColumnsNames.Add(CStr(Me.Language.Item("Ac2_AlarmHistory_Col" & cnt)))
        Next
        Me.m_strKeyListLanguageColumnsNames.Add(Me.m_strTableName, Me.m_strListLanguageColumnsNames)
    End Sub

    Private Function AlarmExist(ByVal AlarmDay As Integer, ByVal AlarmTime As String, ByVal Message As String) As Boolean
        ' A record with day 0 counts as already present, so AddReceivedRecordToDB discards it.
        If AlarmDay = 0 Then
            AlarmExist = True
        ElseIf Me.m_dtObjTableDB.Select("GrowthDay=" & CStr(AlarmDay) & "and Time='" & Replace(AlarmTime, "'", "''") & "'and Message='" & Replace(Message, "'", "''") & "'").Length > 0 Then
            AlarmExist = True
        Else
            AlarmExist = False
        End If

    End Function
    Public Overrides Property CurrentControllerTableIndex() As Int64
        Get
            Return MyBase.CurrentControllerTableIndex
        End Get
        Set(ByVal Value As Int64)
            ' Whatever value is assigned, the stored index becomes 99.
            MyBase.CurrentControllerTableIndex = 99
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Decoding starts at byte 1 of conv_buf, so the first byte belongs to no record.
        Dim Offset As Integer = 1
        Dim spare As Byte

        Try
            Dim il As Byte
            For il = 0 To Me.m_intNofRecordsInBlock - 1
                Me.m_objHistoryRecord = New AlarmsHistoryData


                ' The call order fixes the record layout: Code, AlarmCode, Day, Time, then one
                ' spare byte that is read and discarded.
                Utilities.ElementConverter(conv_buf, Me.m_objHistoryRecord.Code, data_direction, Offset, Me.IsBigEndian)


                Utilities.ElementConverter(conv_buf, Me.m_objHistoryRecord.AlarmCode, data_direction, Offset, Me.IsBigEndian)

                Utilities.ElementConverter(conv_buf, Me.m_objHistoryRecord.Day, data_direction, Offset, Me.IsBigEndian)
                Utilities.ElementConverter(conv_buf, Me.m_objHistoryRecord.Time, data_direction, Offset, Me.IsBigEndian)
                Utilities.ElementConverter(conv_buf, spare, data_direction, Offset, Me.IsBigEndian)
                Me.m_intRecordsCounter += 1

                ' Each record moves the PC-side position on by one record size and lowers the
                ' count still to be received.
                Me.m_intCurrentPCIndex += Me.m_intRecordSize
                Me.m_intTotalNofRecordsToComplete -= 1

                Me.m_objHistoryRecord.RecordIndex = Me.m_intRecordsCounter
                Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)

                Utilities.DisposeObject(Me.m_objHistoryRecord)

            Next

        Catch e As Exception
            ' If decoding fails, records already queued from this block stay in the queue, and the
            ' exception is rethrown.
            Utilities.DisposeObject(Me.m_objHistoryRecord)

            Throw

        End Try

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try

            Dim col_num As Integer
            dg_display.TheDataGrid.ReadOnly = True
            ' m_intTableTotalColumns excludes RecordIndex and must not exceed the number of
            ' language headers.
            For col_num = 0 To Me.m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(col_num).HeaderText = Me.m_strListLanguageColumnsNames.Item(col_num)
                dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
            Next
            ' Once RecordIndex is removed, column 3 of the displayed table is Message, so the
            ' message text is left-aligned.
            dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleLeft



            dg_display.TheDataGrid.ReadOnly = True
        Catch ex As Exception
            ' Any failure, such as a missing column or header, is reported as False instead of
            ' being thrown.
            Return False

        End Try
        Return True
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim dtTable As DataTable = Me.m_dtObjTableDB.Copy
        ' Only the copy loses RecordIndex; m_dtObjTableDB keeps the column.
        dtTable.Columns.Remove("RecordIndex")

        dg_table.Copy(dtTable.Copy)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
        ' This is one less than the stored columns, because RecordIndex is hidden from the grid.
        Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count - 1

    End Sub
End Class
