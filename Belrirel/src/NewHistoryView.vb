' Reads history records from a controller's circular history buffer in blocks and shows them as a
' table with the newest growth day and time first. CalcTotalRecordsToRead compares the
' controller's write index with the PC's saved index to count the records still to fetch.
' CalculateOffsetAndByteToRead turns that count into a byte offset and block size inside the
' buffer. CopyData converts each record of a block into a HistoryViewRecordData and queues it, and
' AddReceivedRecordToDB moves one queued record into a row of m_dtObjTableDB. m_intCalcIndex is
' the running byte position these steps share, and LoadRelatedTableData needs the items definition
' found by InitializeTable, because record size, buffer size and columns all come from the
' selected items.
Imports DalnoMex.Utilities
Imports SolnoLio
Imports DalnoMex
Imports ZalviNo
Imports Belrirel.modConsts

Public Class NewHistoryView
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' One decoded history record: its position in the controller buffer plus one value per
    ''' selected item, in the order of the selected item definitions.
    ''' </summary>
    Private Structure HistoryViewRecordData
        Public RecordIndex As UInt32
        Public ListItemsData As List(Of HistoryViewItemsDefinition_Struct)
        ''' <summary>
        ''' The unused parameter exists because a Visual Basic structure cannot declare a
        ''' parameterless constructor; it makes sure ListItemsData starts as an empty list instead
        ''' of Nothing.
        ''' </summary>
        Public Sub New(dummy As Integer)
            ListItemsData = New List(Of HistoryViewItemsDefinition_Struct)()
        End Sub
        ''' <summary>
        ''' Keeps the caller's list object itself, so later changes made through either reference
        ''' are seen by both.
        ''' </summary>
        Public Sub SetItemsList(ListOfItems As List(Of HistoryViewItemsDefinition_Struct))
            ListItemsData = ListOfItems
        End Sub
        ''' <summary>
        ''' Returns the value of the first item whose type matches, or an empty string when no
        ''' selected item has that type, so log lines still build when an item is not selected.
        ''' </summary>
        Public Function GetItemValueFromList(ItemType As HISTORY_VIEW_ITEMS) As Object
            For Each item As HistoryViewItemsDefinition_Struct In ListItemsData
                If item.ItemType = ItemType Then
                    Return item.Value
                End If
            Next
            Return ""
        End Function
    End Structure

    ''' <summary>
    ''' Set by InitializeTable; it supplies the selected items, their names and the value
    ''' converters, so most methods below need it to be set first.
    ''' </summary>
    Private m_objHistoryViewItemsDefinition As HistoryViewItemsDefinition
    ''' <summary>
    ''' Last index returned by CalcRecordIndex, reused when a wrapped index lands exactly on a
    ''' multiple of the buffer size.
    ''' </summary>
    Private m_intLastIndex As Long
    ''' <summary>
    ''' Running byte position of the next record to read; it starts at the PC index and grows by one
    ''' record size per record in CopyData.
    ''' </summary>
    Private m_intCalcIndex As Long
    ''' <summary>
    ''' Becomes True once PCTableIndex is given a positive value; CopyData then keeps the unwrapped
    ''' index instead of reducing it modulo the buffer size.
    ''' </summary>
    Private m_boolDBExist As Boolean = False
    Private m_listStrNewAddedRowCriteria As New List(Of String)
    ''' <summary>
    ''' Value returned by the PCTableIndex getter; AddReceivedRecordToDB overwrites it with the
    ''' index of each row it adds.
    ''' </summary>
    Private m_intLastPCIndexUpdate As Long

    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = 2
        select_last_row = True
        m_intTableCommandID = 82
        m_strTableName = "History View"
    End Sub

    Public Overrides ReadOnly Property SaveRelatedTableToDB As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property RelatedTableDBTableNames As List(Of String)
        Get
            Return New List(Of String)(New String() {"History Setup"})
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the stored, doubled value, not the value that was set.
    ''' </summary>
    Public Overrides Property CurrentControllerTableIndex As Long

        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(value As Long)
            ' The stored index is twice the value given, so setting 10200 stores 20400. The record
            ' count is recomputed only when nothing is left to read from an earlier calculation.
            m_intCurrentControllerIndex = value * 2
            WriteLoggerFile("HistoryView", "CurrentControllerTableIndex", _
                            m_intControllerID, 0, "m_intCurrentControllerIndex = " & m_intCurrentControllerIndex.ToString, 0, True, False, "", True, False)
            If m_intTotalNofRecordsToComplete <= 0 Then
                CalcTotalRecordsToRead()
                WriteLoggerFile("HistoryView", "CurrentControllerTableIndex", m_intControllerID, 0, "m_intTotalNofRecordsToComplete = " & m_intTotalNofRecordsToComplete.ToString, 0, True, False, "", True, False)
            End If
        End Set
    End Property
    Public Overrides Property PCTableIndex As Long
        Get
            Return m_intLastPCIndexUpdate
        End Get
        Set(value As Long)
            ' Both the working PC index and the value reported by the getter start from the same
            ' saved index.
            m_intCurrentPCIndex = value
            m_intLastPCIndexUpdate = m_intCurrentPCIndex
            WriteLoggerFile("HistoryView", "PCTableIndex", _
                            m_intControllerID, 0, "m_intCurrentPCIndex = " & m_intCurrentPCIndex.ToString, 0, True, False, "", True, False)
            If value > 0 Then
                m_boolDBExist = True
            End If
        End Set
    End Property
    Protected Overrides Sub CalcTotalRecordsToRead()
        ' A Static local in an instance method lasts per instance, so the detailed input and
        ' result logging happens only on the first calculation.
        Static boolFirstCalcAfterReceiveTableIndex As Boolean = True

        Dim strCalc As String
        Dim strCalc1 As String
        Dim strCalc2 As String
        Dim strCalc3 As String

        ' Without a record size (no items selected yet) no record count can be formed, so the
        ' previous count stays.
        If m_intRecordSize = 0 Then
            Exit Sub
        End If
        If boolFirstCalcAfterReceiveTableIndex Then
            strCalc = String _
                      .Format("m_intRecordSize: {0}, m_intCurrentControllerIndex: {1}, m_intControllersHistoryBufferSizeInBytes: {2}",
                              m_intRecordSize, m_intCurrentControllerIndex,
                              m_intControllersHistoryBufferSizeInBytes)
            WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead", _
                           m_intControllerID, 0, strCalc, 0, True, False, "", True, False)
        End If
        If m_intCurrentControllerIndex >= m_intControllersHistoryBufferSizeInBytes And
            m_intCurrentPCIndex = 0 Then        'This is the very first time that there is wrap around in the controller index

            WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead", _
                            m_intControllerID, 0, "CASE: m_intCurrentControllerIndex > m_intControllersHistoryBufferSizeInBytes And m_intCurrentPCIndex = 0", 0, True, False, "", True, False)
            ' The controller has wrapped and the PC has nothing yet, so the whole buffer is read.
            ' The division is exact because LoadRelatedTableData makes the buffer size a multiple
            ' of the record size.
            m_intTotalNofRecordsToComplete = m_intControllersHistoryBufferSizeInBytes / m_intRecordSize


        Else
            WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead", _
                            m_intControllerID, 0, "CASE: m_intCurrentControllerIndex > m_intControllersHistoryBufferSizeInBytes And m_intCurrentPCIndex <> 0", 0, True, False, "", True, False)
            ' If the distance from the PC position to the controller position exceeds the buffer,
            ' older unread records have been overwritten, so the whole buffer is collected again.
            If (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex >
                m_intControllersHistoryBufferSizeInBytes Then   'The buffer in the controller was ran over completly by new data and needs to be recollected

                strCalc1 = String _
                            .Format("(m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes): {0}",
                                    (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes))
                WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead",
                                m_intControllerID, 0, "CASE: (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes ==>" & strCalc1, 0, True, False, "", True, False)
                m_intTotalNofRecordsToComplete = m_intControllersHistoryBufferSizeInBytes / m_intRecordSize


            ElseIf (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - (m_intCurrentPCIndex Mod m_intControllersHistoryBufferSizeInBytes) < 0 Then     'Case where there is just 1 sample in the PC table
                strCalc2 = String _
                           .Format("(m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes)={0}, m_intCurrentPCIndex={1}, THE RESULT: {2}", (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes),
                                    m_intCurrentPCIndex,
                                    (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex)

                ' The controller position is behind the PC position inside the buffer, so the
                ' count is the records from the buffer start up to the controller position plus
                ' those from the PC position to the buffer end. Example: buffer 20000, record 20,
                ' controller at 400, PC at 19800 gives 20 + 10 = 30.
                m_intTotalNofRecordsToComplete = (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) / m_intRecordSize
                strCalc2 &= vbCrLf & vbTab & vbTab & String.Format("Number of rows from the start of the buffer to the current position of the controller index: {0}", m_intTotalNofRecordsToComplete)

                If m_intControllersHistoryBufferSizeInBytes > (m_intCurrentPCIndex Mod m_intControllersHistoryBufferSizeInBytes) Then
                    m_intTotalNofRecordsToComplete += (m_intControllersHistoryBufferSizeInBytes - (m_intCurrentPCIndex Mod m_intControllersHistoryBufferSizeInBytes)) / m_intRecordSize
                    strCalc2 &= vbCrLf & vbTab & vbTab & String.Format("Number of rows from the current PC index to the END the controller buffer: {0}", (((m_intControllersHistoryBufferSizeInBytes - m_intCurrentPCIndex) / m_intRecordSize)))
                End If
                WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead",
                                m_intControllerID, 0, "CASE: (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex <  0==> " & strCalc2, 0, True, False, "", True, False)
            Else
                WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead",
                                m_intControllerID, 0, "CASE: (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex >=  0==> ", 0, True, False, "", True, False)
                ' No wrap between the two positions: for example, controller at 1000, PC at 600
                ' and record size 20 give 20 records.
                m_intTotalNofRecordsToComplete = ((m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - (m_intCurrentPCIndex Mod m_intControllersHistoryBufferSizeInBytes)) / m_intRecordSize

            End If
        End If
        ' Reading always starts from the PC index; CalculateOffsetAndByteToRead may move it when
        ' the buffer has wrapped.
        m_intCalcIndex = m_intCurrentPCIndex
        If boolFirstCalcAfterReceiveTableIndex Then
            strCalc3 = String.Format("m_intTotalNofRecordsToComplete: {0}", m_intTotalNofRecordsToComplete)
            WriteLoggerFile("HistoryView", "CalcTotalRecordsToRead",
                            m_intControllerID, 0, strCalc3, 0, True, False, "", True, False)
            boolFirstCalcAfterReceiveTableIndex = False
        End If
        ' Only the first calculation sets the overall record total; later ones change only the
        ' remaining count.
        If m_intTotalNofRecords = 0 Then
            m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        End If
    End Sub

    Protected Overrides Sub CalculateOffsetAndByteToRead()
        ' Nothing is left to read, so offset and block size keep their previous values.
        If m_intTotalNofRecordsToComplete = 0 Then
            Exit Sub
        End If
        If m_intNofRecordsInBlock = 0 Then
            m_intNofRecordsInBlockSizeInBytes = CommunicationMessageAssembly.
                GetNumberOfRecoredsInBlock(m_intRecordSize, m_intNofRecordsInBlock, m_intTotalNofRecordsToComplete)
        End If
        ' The last block is shrunk to the records still remaining, so no read goes past the
        ' computed total.
        If m_intTotalNofRecordsToComplete <= m_intNofRecordsInBlock Then
            m_intNofRecordsInBlock = m_intTotalNofRecordsToComplete
        End If

        m_intNofRecordsInBlockSizeInBytes = m_intNofRecordsInBlock * m_intRecordSize
        If m_intCurrentControllerIndex >= m_intControllersHistoryBufferSizeInBytes Then
            If m_intCurrentPCIndex = 0 Then    'This is the first time that we try to collect data for the PC table
                m_intOffset = 0


                ' On the first read after a wrap, the oldest record in a full buffer sits one
                ' record after the controller position. Example: buffer 20000, record 20,
                ' controller 20400 gives an offset of 420, and the PC index jumps to the
                ' controller index.
                m_intCalcIndex = (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) + m_intRecordSize
                m_intCurrentPCIndex = m_intCurrentControllerIndex
                m_intOffset = m_intCalcIndex

            Else
                If (m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes) - m_intCurrentPCIndex >=
                    m_intControllersHistoryBufferSizeInBytes Then   'The buffer in the controller was ran over completly by new data and needs to be recollected
                    m_intOffset = 0

                    ' After an overrun, reading restarts at the controller's position in the
                    ' buffer and the PC index is moved to the controller index.
                    m_intCalcIndex = m_intCurrentControllerIndex Mod m_intControllersHistoryBufferSizeInBytes
                    m_intCurrentPCIndex = m_intCurrentControllerIndex

                    m_intOffset = m_intCalcIndex

                Else
                    m_intOffset = m_intCalcIndex Mod m_intControllersHistoryBufferSizeInBytes
                End If
            End If
        Else
            m_intOffset = m_intCalcIndex Mod m_intControllersHistoryBufferSizeInBytes
        End If
        ' A block may not cross the buffer end. Example: offset 19900, block of 200 bytes and
        ' record size 20 in a 20000 byte buffer is cut to 100 bytes, which is 5 records; the rest
        ' is read from offset 0 in a later block.
        If m_intOffset + m_intNofRecordsInBlockSizeInBytes > m_intControllersHistoryBufferSizeInBytes Then
            m_intNofRecordsInBlockSizeInBytes = m_intControllersHistoryBufferSizeInBytes - m_intOffset
            m_intNofRecordsInBlock = m_intNofRecordsInBlockSizeInBytes / m_intRecordSize
        End If

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches by runtime type name. If several related objects match, the last one is kept; if
        ' none match, the definition stays Nothing.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case CStr(_RelatedObjects(i).GetType.Name)
                Case "HistoryViewItemsDefinition"
                    m_objHistoryViewItemsDefinition = _RelatedObjects(i)
            End Select

        Next
        WriteLoggerFile("HistoryView", "InitializeTable",
                               m_intControllerID, 0, "START HISTORY VIEW LOADING", 0, True, False, "History", True, True)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim objValue As Short
        ' The definition gets the temperature, feed and time conversion routines before any values
        ' are decoded.
        m_objHistoryViewItemsDefinition.TempConvertor = AddressOf TempToView
        m_objHistoryViewItemsDefinition.FeedConvertor = AddressOf WeightToView
        m_objHistoryViewItemsDefinition.TimeConvertor = AddressOf FromNumToTime
        Dim offset As Integer = 1
        ' Each selected item takes one Short (2 bytes) from conv_buf, which matches the record
        ' size of item count times 2 set in LoadRelatedTableData.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            Try
                m_objHistoryRecord = New HistoryViewRecordData(0)
                For j As Integer = 0 To m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count - 1
                    Call ElementConverterA(conv_buf, objValue, data_direction, offset)
                    ' The item definition at position j is taken from the definition's default
                    ' indexer and given the decoded value before it is added to the record.
                    Dim structHistoryItem As HistoryViewItemsDefinition_Struct = m_objHistoryViewItemsDefinition(j)
                    structHistoryItem.Value = objValue
                    m_objHistoryRecord.ListItemsData.Add(structHistoryItem)
                Next
                m_intCalcIndex += m_intRecordSize
                m_intTotalNofRecordsToComplete -= 1

                ' Only when the whole read is finished is the PC index moved to the end position.
                ' It is reduced modulo the buffer size only when no saved PC index above zero was
                ' ever given.
                If m_intTotalNofRecordsToComplete = 0 Then
                    If m_intCalcIndex > m_intControllersHistoryBufferSizeInBytes Then
                        m_intCurrentPCIndex = IIf(Not m_boolDBExist, m_intCalcIndex Mod m_intControllersHistoryBufferSizeInBytes, m_intCalcIndex)
                    Else
                        m_intCurrentPCIndex = m_intCalcIndex
                    End If
                End If
                ' Must run after m_intCalcIndex has been advanced, because the index is derived
                ' from it.
                m_objHistoryRecord.RecordIndex = CalcRecordIndex()
                WriteLoggerFile("HistoryView", "CopyDate",
                                m_intControllerID, 0, "Record Data:,m_intCurrentPCIndex = ," & m_intCurrentPCIndex.ToString & ",m_intCalcIndex = ," &
                                m_intCalcIndex & ", RecordIndex = ," & m_objHistoryRecord.RecordIndex &
                                ", Day:," & m_objHistoryRecord.GetItemValueFromList(HISTORY_VIEW_ITEMS.GROWTH_DAY) &
                                ", Time:," & m_objHistoryRecord.GetItemValueFromList(HISTORY_VIEW_ITEMS.HISTORY_TIME), 0, True, False, "", True, False)
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)

            Catch ex As Exception
                ' Any failure is rethrown with the full text of the original exception as its
                ' message, so callers see the whole stack trace as text.
                Throw New Exception(ex.ToString)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Maps the running byte position into the buffer range. Example: buffer 20000, record 20,
    ''' position 20420 gives 420. A position of exactly 40000 gives a remainder of 0, so the
    ''' previous index plus one record is used instead, giving 20000 after 19980.
    ''' </summary>
    Private Function CalcRecordIndex() As Long
        If m_intCalcIndex < m_intControllersHistoryBufferSizeInBytes Then
            m_intLastIndex = m_intCalcIndex
            Return m_intCalcIndex
        Else
            Dim restIndex As Long = 0
            restIndex = (m_intCalcIndex - m_intControllersHistoryBufferSizeInBytes) Mod m_intControllersHistoryBufferSizeInBytes
            If restIndex = 0 Then
                restIndex = m_intLastIndex + m_intRecordSize
            End If
            m_intLastIndex = restIndex
            Return restIndex

        End If
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        ' One column is left out of the count, so PrepareGridForDisplay never styles the table's
        ' last column.
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        For j As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(j).HeaderText = m_strListLanguageColumnsNames(j)
        Next
        ' Needs at least two columns. The first two columns stay visible while scrolling, and the
        ' second is followed by a wider divider.
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(1).Frozen = True
        dg_display.TheDataGrid.Columns(1).DividerWidth = 3
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' The column is removed from m_dtObjTableDB itself, not from a copy. Remove throws if the
        ' column is already gone, so this runs once per table created by LoadRelatedTableData.
        m_dtObjTableDB.Columns.Remove("RecordIndex")
        dg_table.Copy(m_dtObjTableDB.Copy())
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Try
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB",
                                m_intControllerID, 0, "m_objRecordsQueue.Count = " & m_objRecordsQueue.Count.ToString, 0, True, False, "", True, False)
            ' Takes exactly one queued record per call; an empty queue raises an exception that
            ' the Catch below rethrows.
            m_objQueueRecord = m_objRecordsQueue.Dequeue()
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB",
                                m_intControllerID, 0, "Save record number =, " & m_objQueueRecord.RecordIndex.ToString, 0, True, False, "", True, False)
            Dim strListOfSelectedNames() = m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).ToArray
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB",
                                m_intControllerID, 0, "Added Index =, " & m_objQueueRecord.RecordIndex.ToString, 0, True, False, "", True, False)
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB",
                                m_intControllerID, 0, "Record Data:,Index = ," & m_objQueueRecord.RecordIndex & ", Day:," & m_objQueueRecord.GetItemValueFromList(HISTORY_VIEW_ITEMS.GROWTH_DAY) &
                                ", Time:," & m_objQueueRecord.GetItemValueFromList(HISTORY_VIEW_ITEMS.HISTORY_TIME), 0, True, False, "", True, False)
            m_listStrNewAddedRowCriteria = New List(Of String)
            ' Values are matched to column names by position, which relies on ListItemsData and
            ' SelectedItemsNamseList(False) following the same item order.
            For i = 0 To strListOfSelectedNames.Length - 1
                If m_objQueueRecord.ListItemsData(i).ItemType = HISTORY_VIEW_ITEMS.GROWTH_DAY Then
                    ' The day is truncated to a whole number and padded to three digits (7 becomes
                    ' 007, 42 becomes 042, 123 stays), so it sorts numerically even when compared
                    ' as text.
                    Dim strConvert = Int(m_objQueueRecord.ListItemsData(i).Value).ToString
                    Select Case strConvert.Length - 1
                        Case 0
                            strConvert = "00" & strConvert
                        Case 1
                            strConvert = "0" & strConvert
                    End Select
                    m_objTableRecordToAdd(strListOfSelectedNames(i)) = strConvert
                    ' Each growth day row adds a new two-entry list of padded day and time to
                    ' m_intListAddedIndexes.
                    m_listStrNewAddedRowCriteria.AddRange({strConvert, CStr(m_objQueueRecord.GetItemValueFromList(HISTORY_VIEW_ITEMS.HISTORY_TIME))})
                    m_intListAddedIndexes.Add(m_listStrNewAddedRowCriteria)
                Else
                    m_objTableRecordToAdd(strListOfSelectedNames(i)) = m_objQueueRecord.ListItemsData(i).Value
                End If
            Next

            ' After this the PCTableIndex getter reports the index of the last saved row.
            m_intLastPCIndexUpdate = CLng(m_objTableRecordToAdd("RecordIndex"))
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
            Dim dv As New DataView(m_dtObjTableDB)
            ' Sorting by day and then time, both descending, puts the newest record first; this
            ' needs the selected column names to equal the enum names.
            dv.Sort = HISTORY_VIEW_ITEMS.GROWTH_DAY.ToString & " DESC," & HISTORY_VIEW_ITEMS.HISTORY_TIME.ToString & " DESC"

            ' ToTable builds a new sorted table that replaces the old one, so references to the
            ' previous table no longer see new rows.
            m_dtObjTableDB = dv.ToTable
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    Public Overrides Sub LoadRelatedTableData()
        m_strListDBTableColumnsNames.Clear()
        ' RecordIndex is always the first column, followed by the selected items in definition
        ' order.
        m_strListDBTableColumnsNames.Add("RecordIndex")
        m_strListDBTableColumnsNames.AddRange(m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False))
        Me.CreateHistoryDBTable()
        m_dtObjTableDB.TableName = m_strTableName

        ' Two bytes per selected item, matching the Short read for each item in CopyData.
        Me.struct_size = m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 2

        m_intRecordSize = struct_size
        ' The buffer size is the largest multiple of the record size not above 20000; for example
        ' a record of 14 bytes gives 1428 * 14 = 19992. That keeps every whole-buffer division in
        ' the record counts exact.
        m_intControllersHistoryBufferSizeInBytes =
            m_intRecordSize * Fix(20000 / m_intRecordSize)

        SetLanguageColumnsNames()
        ' The count can only be computed here, after the record and buffer sizes are known.
        CalcTotalRecordsToRead()
    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' Both lists stay empty when no items definition has been found.
        If m_objHistoryViewItemsDefinition Is Nothing Then Exit Sub
        For i As Integer = 0 To m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count - 1
            ' The count comes from the list returned with False, and the entries come from the
            ' list returned with True at the same positions.
            m_strListLanguageColumnsNames.Add(m_objHistoryViewItemsDefinition.SelectedItemsNamseList(True)(i))
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
    ''' <summary>
    ''' Passes only when the number of cells equal to "YES" in the saved setup's first row equals
    ''' the number of selected items; for example, 3 selected items need exactly 3 YES cells. The
    ''' comparison ignores case, and at least one row is needed.
    ''' </summary>
    Public Overrides Function VerifyRelatedTableData(HistorySetupSavedData As Object, Optional RelatedTableSavedData As DataTable = Nothing) As Boolean
        Dim intVerificationCounter As Integer = 0
        For i As Integer = 0 To CInt(HistorySetupSavedData.Columns.Count - 1)
            If HistorySetupSavedData.Rows(0)(i).ToString.ToUpper = "YES" Then
                intVerificationCounter += 1
            End If
        Next

        If intVerificationCounter = m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
