' Decodes alarm history records into a data table and shows them in a read-only grid. CopyData
' unpacks a block of fixed-size records from conv_buf into queued structures.
' AddReceivedRecordToDB then dequeues one record per call and turns it into a table row with a
' translated message and a converted time. ConvertDataFromStructureToDataTable and
' SetRowsAndColsNum expose that table for display. Alarm texts come from the collection set
' through AlarmLangCollection, which must be assigned before any nonzero alarm code is converted.
Imports DalnoMex
Public Class HistoryAlarms
    Inherits cPlatinumProHistoryTable
    Private m_objAlarmLanguage As MyCol
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New AlarmsHistoryData()
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_strTableName = "Alarms"
        m_strListDBTableColumnsNames.Clear()
        ' Source and State get no columns of their own: Source is turned into Message and State is
        ' dropped. Column 1 is Message because of this order.
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Message", "GrowthDay", "Time"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 87
        m_boolUseGraph = False
        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Property AlarmLangCollection() As MyCol
        Get
            Return m_objAlarmLanguage
        End Get
        Set(ByVal value As MyCol)
            m_objAlarmLanguage = value
        End Set
    End Property
    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentPCIndex = value
        End Set
    End Property
    ''' <summary>
    ''' The converter calls must follow the record layout in conv_buf: GrowthDay, RecordIndex,
    ''' Source, State, Time. conv_index is declared once outside the loop, so its value carries over
    ''' from one record to the next.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim conv_index As Integer
        conv_index = 0
        For rcd_cnt = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New AlarmsHistoryData()

            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Source, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.State, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Time, data_direction, conv_index)
            ' After the loop this holds the last record's index, which PCTableIndex returns.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For col = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(col).HeaderText = m_strListLanguageColumnsNames(col)
        Next
        dg_display.TheDataGrid.ReadOnly = True

        ' Column 1 is Message (see the column order in the constructor), so it is left-aligned as
        ' free text.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft

        Return True

    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' The blank header sits over the RecordIndex column, matching the column order set in the
        ' constructor.
        m_strListLanguageColumnsNames.Add("")
        m_strListLanguageColumnsNames.Add(Language.Item("PP_Massage"))
        m_strListLanguageColumnsNames.Add(Language.Item("PP_Day"))
        m_strListLanguageColumnsNames.Add(Language.Item("PP_Time"))

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()
        m_dtObjTableDB.Copy()
        ' Each call turns at most one queued record into a row, and an empty queue leaves the
        ' table unchanged.
        If m_objRecordsQueue.Count = 0 Then
            Exit Sub
        End If
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        If m_objQueueRecord Is Nothing Then
        Else

            m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
            m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
            Dim d1 = Val(m_objTableRecordToAdd.Item("RecordIndex"))

            m_intListAddedIndexes.Add(d1)
            Dim eventval As UInt16


            ' The table name picks the wording: HistoryEvents renames the table, so its records
            ' take the Else branch.
            If m_strTableName = "Alarms" Then
                m_objTableRecordToAdd.Item("Message") = GetAlaramMessage(m_objQueueRecord.Source)
            Else

                If MemoryVersion >= 24 Then
                    ' The low byte of Source picks the message family, and codes 75 to 79 take
                    ' their key suffix from the high byte. For example, Source &H034B gives
                    ' eventval 75 and suffix 3.
                    eventval = (m_objQueueRecord.Source >> 0) And 255

                    If eventval >= 75 And eventval <= 79 Then
                        m_objTableRecordToAdd.Item("Message") = Language.Item("EvebtsLoadTableMessage" + Trim((m_objQueueRecord.Source >> 8) And 255))

                    Else
                        m_objTableRecordToAdd.Item("Message") = Language.Item("PP_H_EventNew" + Trim(Str(m_objQueueRecord.Source)))
                    End If

                Else
                    m_objTableRecordToAdd.Item("Message") = Language.Item("PP_H_Event" + Trim(Str(m_objQueueRecord.Source)))
                End If

            End If
            m_objTableRecordToAdd.Item("Time") = Utilities.FromDosTimeFormatToTime(m_objQueueRecord.Time, Date_Part.DateAndTime)
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
            Utilities.DisposeObject(m_objQueueRecord)
            Utilities.DisposeObject(m_objTableRecordToAdd)
        End If
    End Sub
    ''' <summary>
    ''' The low byte picks the Alarm_List_ entry, and a nonzero high byte replaces the first '#' in
    ''' that text. With a zero high byte the '#' is simply removed, and text without '#' is returned
    ''' as is. Example: AlarmCode 515 gives key Alarm_List_3 and high byte 2, so "Pump # fault"
    ''' becomes "Pump 2 fault".
    ''' </summary>
    Private Function GetAlaramMessage(ByVal AlarmCode As Integer) As String
        Dim result As String
        Dim s As String
        If AlarmCode = 0 Then
            s = "....."
        Else
            s = m_objAlarmLanguage("Alarm_List_" + Trim(Str(AlarmCode And 255)))

        End If

        Dim i As Integer = InStr(s, "#")

        If i > 0 Then
            result = Left(s, i - 1)
            If Fix(AlarmCode / 256) Then
                result = result & Fix(AlarmCode / 256)
            End If
            result = result + Right(s, Len(s) - i)
            s = result
        End If

        Return s
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Passes a copy of the table, so the grid's data is separate from m_dtObjTableDB.
        dg_table.Copy(m_dtObjTableDB.Copy)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
    End Sub
    ''' <summary>
    ''' Field order and types match the binary record, and the fields add up to 12 bytes.
    ''' struct_size is taken from this structure and used as the record size.
    ''' </summary>
    Private Structure AlarmsHistoryData
        Public GrowthDay As Short
        Public RecordIndex As UInt16
        Public Source As UInt16
        Public State As UInt16
        Public Time As UInt32
    End Structure


End Class
