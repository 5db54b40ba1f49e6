' Reads a controller's history records block by block, tracks how many are still missing, and
' collects them in a DataTable that a delegate writes to disk. A caller starts with
' StartReadProcess and then calls ReadData repeatedly. Each ReadData call first recomputes the
' remaining count from the controller index and the PC index, and clears the reading flag once
' nothing remains. DequeueData drains m_objRecordsQueue through the derived AddReceivedRecordToDB
' until reading has ended and the queue is empty, then saves the table. Application-end and abort
' events clear the same flag, which lets that loop finish early.
Imports DalnoMex
Imports System.Runtime.InteropServices
Public MustInherit Class cHistoryTable
    Inherits cTable

#Region "Class Members"

    Protected m_objHistoryRecord As Object
    Protected m_objQueueRecord As Object
    Protected m_objTableRecordToAdd As DataRow
    ''' <summary>
    ''' Emptied by every StartReadProcess call, so it only holds records from the current read.
    ''' </summary>
    Protected m_objListHistoryRecords As New List(Of Object)
    Protected m_objDBRow As DataRow
    Protected m_dtObjTableDB As DataTable
    Protected m_strTableSignature As String

    ''' <summary>
    ''' Last record index the PC already holds. Block requests start from it, and the remaining
    ''' count is the controller index minus this value. Zero means no position is known yet.
    ''' </summary>
    Protected m_intCurrentPCIndex As Long

    ''' <summary>
    ''' Records still to fetch, recomputed by CalculatedRecords and clamped at zero. Zero is what
    ''' AllRecordsReceived treats as finished.
    ''' </summary>
    Protected m_intTotalNofRecordsToComplete As Integer
    Protected m_intTotalNofRecords As Integer = 0
    ''' <summary>
    ''' Byte size of the next block request. It is trimmed to the remainder when the last block is
    ''' smaller than a full one.
    ''' </summary>
    Protected m_intNofRecordsInBlockSizeInBytes As Integer
    Protected m_intNofRecordsInBlock As Integer

    ''' <summary>
    ''' Controller's current record index, the upper end of the range still to read.
    ''' </summary>
    Protected m_intCurrentControllerIndex As Long
    ''' <summary>
    ''' Set by StartReadProcess and cleared on completion, on a failed read or by StopProcess. While
    ''' it is True, DequeueData keeps waiting for more queued records.
    ''' </summary>
    Protected m_boolReadingInProcess As Boolean = False
    Protected m_actionObjSaveHistoryTableDatabase As Action(Of DataTable)

    Protected m_boolLogReadHistory As Boolean = False
    ''' <summary>
    ''' Default columns used by CreateHistoryDBTable. RecordIndex is the column the resume logic
    ''' reads back.
    ''' </summary>
    Protected m_strListDBTableColumnsNames As New List(Of String) From {"GrowthDay", "RecordIndex"}
    ''' <summary>
    ''' Shared between whatever enqueues received records and DequeueData, which drains it.
    ''' </summary>
    Protected m_objRecordsQueue As Queue(Of Object)
    Protected m_boolDequeueThreadIsRunning As Boolean = False

    Protected m_strKeyListLanguageColumnsNames As New SortedList(Of String, List(Of String))
    Protected m_strListLanguageColumnsNames As New List(Of String)
    Protected m_intListAddedIndexes As New List(Of Object)
    Protected m_intControllerIndexAtFirstBufferEntry As Integer = 0
    Protected m_intCalcGrowthDayAtControllerBufferFirstEntry As Integer = 0
    Protected m_boolControllerBufferSpin As Boolean

#End Region
#Region "Class Properties"

    Public ReadOnly Property AddedIndexes As List(Of Object)
        Get
            Return m_intListAddedIndexes
        End Get
    End Property


    Public ReadOnly Property TableLanguagesColumn As SortedList(Of String, List(Of String))
        Get
            ' Returns Nothing instead of an empty list when no language columns were set, so
            ' callers must test for Nothing.
            If m_strKeyListLanguageColumnsNames.Count > 0 Then
                Return m_strKeyListLanguageColumnsNames
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property DequeueThreadIsRunning As Boolean
        Get
            Return m_boolDequeueThreadIsRunning
        End Get
    End Property

    Public Property SaveHistoryTableDatabaseFunction As System.Action(Of System.Data.DataTable)
        Get
            Return m_actionObjSaveHistoryTableDatabase
        End Get
        Set(ByVal Value As Action(Of DataTable))
            m_actionObjSaveHistoryTableDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' Represent the the table version + controller ID + controle channel if exist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' 200_1_b - settings table, controller 1, buffer b
    ''' 201_2 - Log table, controlelr 2
    ''' </remarks>
    Public Overridable ReadOnly Property TableSignature As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable Property CurrentControllerTableIndex As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(ByVal Value As Long)
            m_intCurrentControllerIndex = Value
        End Set
    End Property


    Public Overridable Property PCTableIndex As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal Value As Long)
            ' Stores one less than the given value, so setting 101 stores 100. Setting 1 stores 0,
            ' which CalculatedRecords treats as "no position" and replaces with the stored table's
            ' last RecordIndex.
            m_intCurrentPCIndex = Value - 1
        End Set
    End Property


    Public Overridable Property TableDB As DataTable
        Get
            Return m_dtObjTableDB
        End Get
        Set(ByVal Value As DataTable)
            ' A null table or one without columns is ignored, and the previous table stays in
            ' place.
            If Not Value Is Nothing AndAlso Value.Columns.Count > 0 Then
                m_dtObjTableDB = Value

                ' The setup table is accepted without any change to the PC index.
                If m_dtObjTableDB.TableName = "History Setup" Then Exit Property

                If m_dtObjTableDB.Rows.Count > 0 Then
                    ' Only a history view with buffer spin set resumes from the last stored
                    ' RecordIndex here. Other tables leave the PC index for CalculatedRecords to
                    ' resolve.
                    If m_dtObjTableDB.TableName = "History View" And m_boolControllerBufferSpin Then
                        m_intCurrentPCIndex = CLng(m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count() - 1).Item("RecordIndex"))
                    End If
                End If
            End If
        End Set
    End Property
    Public Property LogReadHistory As Boolean
        Get
            Return m_boolLogReadHistory
        End Get
        Set(ByVal Value As Boolean)
            m_boolLogReadHistory = Value
        End Set
    End Property


    Public Overridable Property AlarmLangCollection As MyCol
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MyCol)
        End Set
    End Property


    Public Overridable ReadOnly Property SaveRelatedTableToDB As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property RelatedTableDBTableNames As List(Of String)
        Get
            Return Nothing
        End Get
    End Property

#End Region
#Region "Class Constructor"

    Public Sub New()
        m_objRecordsQueue = New Queue(Of Object)
        m_intCurrentPCIndex = 0

        m_boolUseGraph = True

    End Sub

#End Region

#Region "Class Functions"

    ''' <summary>
    ''' Setting the table columns display names language
    ''' </summary>
    ''' <remarks></remarks>
    Protected MustOverride Sub SetLanguageColumns()


    ''' <summary>
    ''' Initialize the structure and DB table
    ''' </summary>
    ''' <param name="TablePreferncesSet">Type: Object; Return structure setp object</param>
    ''' <remarks>Use TablePreferncesSet argument and convert it to local structure type</remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' StopProcess only clears the reading flag. A second InitializeTable call adds the
        ' handlers again, which just clears the flag twice.
        AddHandler _EventManager.ApplicationEndRequest, AddressOf StopProcess
        AddHandler _EventManager.AbortCollectingProcess, AddressOf StopProcess

        ' Runs after the base initialization, so the derived language setup can use whatever the
        ' base has prepared.
        SetLanguageColumns()

    End Sub

    ''' <summary>
    ''' Sends READ message for controller array
    ''' </summary>
    ''' <param name="Primary"></param>
    ''' <param name="Secondery"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Try

            ' AllRecordsReceived recomputes the block size before the buffer is sized below, so a
            ' trimmed last block is requested at its exact length.
            If AllRecordsReceived() Then
                m_boolReadingInProcess = False
                Return True
            End If
            Utilities.WriteLoggerFile("cHistoryTable", "ReadData - START", CByte(m_intControllerID), m_intTableCommandID, "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")", 0, True, True, "", False, False)
            ' ReDim takes an upper bound, so the buffer holds one byte more than the block size.
            ReDim conv_buf(m_intNofRecordsInBlockSizeInBytes)

            If m_boolOfflineMode Then
                ' The offline path receives no PC index and returns without writing the END log
                ' entry.
                If m_objOfflineManager.ReadData(conv_buf, m_intControllerID, m_intTableCommandID, m_intNofRecordsInBlockSizeInBytes, Table_Version, m_enumScaleMode) = False Then
                    m_boolReadingInProcess = False
                    Return False
                End If
                Return True
            Else
                ' Read highitory block
                If CommunicationMessageAssembly.ReadDBMessage(conv_buf, m_intControllerID, m_intTableCommandID, m_intNofRecordsInBlockSizeInBytes, m_intCurrentPCIndex, Table_Version) = False Then
                    ' A failed request ends the reading flag, which lets DequeueData finish with
                    ' whatever was already queued.
                    Utilities.WriteErrorToFile("cHistoryTable", "ReadData", CByte(m_intControllerID), m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER", 0, False, "")
                    m_boolReadingInProcess = False
                    Return False
                End If
            End If
            Utilities.WriteLoggerFile("cHistoryTable", "ReadData - END", CByte(m_intControllerID), m_intTableCommandID, "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")", 0, True, True, "", False, False)

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("cHistoryTable", "ReadData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0, False, "")
            m_boolReadingInProcess = False
            Return False
        End Try
    End Function

    Public Sub StartReadProcess()
        Utilities.WriteLoggerFile("cHistoryTable", "StartReadProcess", CByte(m_intControllerID), m_intTableCommandID, "START READ PROCESS", 0, m_boolLogReadHistory, False, "", False, m_boolLogReadHistory)
        m_objListHistoryRecords.Clear()
        ' Must be set before DequeueData starts. Otherwise that loop exits as soon as the queue is
        ' empty.
        m_boolReadingInProcess = True
    End Sub

    Public Function DoneReadProcess() As Boolean
        Return Not m_boolReadingInProcess
    End Function

    Public Function DoneSavingData() As Boolean
        Return Not m_boolDequeueThreadIsRunning
    End Function

    Protected MustOverride Sub AddReceivedRecordToDB()

    ''' <summary>
    ''' Copy block of data to the correct location in the global arrays
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessReceivedBlockOfData()
        ' Blocks that arrive after completion or an abort are ignored.
        If DoneReadProcess() Then
            Exit Sub
        End If

        Utilities.WriteLoggerFile("cHistoryTable", "ProcessReceivedBlockOfData", CByte(m_intControllerID), m_intTableCommandID, "C O N V E R T   the received block from bytes array to datatable format", 0, m_boolLogReadHistory, False, "", False, False)

        Try
            ' CopyData is empty in this class, so no conversion happens unless a derived class
            ' overrides it.
            CopyData(DalnoMex.DataDirection.Receive)

            Return
        Catch excSub As Exception
            ' Rewraps the error as a plain Exception whose message carries the original type, text
            ' and stack trace.
            Throw New Exception(excSub.ToString)

        Finally

        End Try

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' This removes the column from a copy only, so later RecordIndex-based resumes can
        ' still read it from the stored table.
        Dim l_dtCopy As DataTable = m_dtObjTableDB.Copy()
        If l_dtCopy.Columns.Contains("RecordIndex") Then
            l_dtCopy.Columns.Remove("RecordIndex")
        End If
        dg_table.Copy(l_dtCopy)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

        ' One fewer column than the stored table, in line with the grid and chart copies that drop
        ' RecordIndex.
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1

    End Sub


    Public Overridable Sub LoadRelatedTableData()
    End Sub

    Public Overridable Function VerifyRelatedTableData(ByVal RelatedTableData As Object, Optional ByVal RelatedTableSavedData As DataTable = Nothing) As Boolean
        Return True
    End Function


    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        ' Charts a copy without RecordIndex, leaving the stored table intact for resuming.
        Dim l_dtChartTable As DataTable = m_dtObjTableDB.Copy()
        If l_dtChartTable.Columns.Contains("RecordIndex") Then
            l_dtChartTable.Columns.Remove("RecordIndex")
        End If

        ' The chart title combines the application title, the localized house label and the
        ' controller ID.
        Dim l_objVelvonoChart As New ZalviNo.Chart(l_dtChartTable, My.Application.Info.Title & ", " & Language("COMMON_house") & ":" & m_intControllerID, "", m_strTableLangaugeName, 41, 0)

        l_objVelvonoChart.Language = Language
        l_objVelvonoChart.AllowUpdateChart = False
        l_objVelvonoChart.AxisYInterval = 0
        l_objVelvonoChart.InitializeChart()
        l_objVelvonoChart.ShowChart()

        Return True
    End Function


    Private Sub StopProcess()
        m_boolReadingInProcess = False
    End Sub

    Protected Overridable Sub CreateHistoryDBTable()
        Utilities.WriteLoggerFile("cHistoryTable", "CreateHistoryDBTable", CByte(m_intControllerID), m_intTableCommandID, "clear table DB and and build it column structure", 0, m_boolLogReadHistory, False, "", False, False)
        m_dtObjTableDB = New DataTable(m_strTableName)

        For Each l_strColumnCaption As String In m_strListDBTableColumnsNames
            Dim l_dtColumnType As Type = Type.GetType("System.String")
            ' RecordIndex is the only numeric column. TableDB and CalculatedRecords read it back
            ' with CLng.
            If l_strColumnCaption = "RecordIndex" Then l_dtColumnType = Type.GetType("System.UInt32")
            Dim l_objColumn As New DataColumn(l_strColumnCaption, l_dtColumnType)

            ' A column that fails to add, such as a duplicate name, is skipped so the remaining
            ' columns are still added.
            Try
                m_dtObjTableDB.Columns.Add(l_objColumn)

            Catch excSub2 As Exception
            End Try
        Next

    End Sub

    Protected Overridable Sub SaveHistoryTableDatabase()
        Utilities.WriteLoggerFile("cHistoryTable", "SaveHistoryTableDatabase", CByte(m_intControllerID), m_intTableCommandID, "Call the delegate sub in order to save the complete db to the disk", 0, m_boolLogReadHistory, False, "", False, False)

        Try
            ' With no delegate assigned, nothing is written and no error is raised.
            If m_actionObjSaveHistoryTableDatabase IsNot Nothing Then
                m_actionObjSaveHistoryTableDatabase(m_dtObjTableDB)
            End If
        Catch excSub As Exception
            ' Rethrown, so a save failure reaches the caller of DequeueData.
            Throw
        End Try
    End Sub

    Protected Function AllRecordsReceived() As Boolean

        CalculatedRecords()
        ' Depends on CalculatedRecords having just refreshed the count.
        If m_intTotalNofRecordsToComplete = 0 Then
            Return True

        Else
            Return False
        End If

    End Function


    Protected Overridable Sub CalculatedRecords()
        Try

            ' A PC index of 0 means no position yet, so reading resumes after the last stored
            ' RecordIndex. This needs the RecordIndex column in the stored table.
            If m_dtObjTableDB.Rows.Count > 0 And m_intCurrentPCIndex = 0 Then
                m_intCurrentPCIndex = CLng(m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count() - 1).Item("RecordIndex"))

            End If

            ' Raised whenever the previous remaining count is zero, as on the first call. With
            ' controller index 120, PC index 100 and 40-byte records, it reports (120-100)*40 =
            ' 800 bytes.
            If m_intTotalNofRecordsToComplete = 0 Then
                'raise total bytes will read from controller is all blocks will acccumulte
                _EventManager.Raise_Event(clsEventsManager.Events.UpdateTotalBytesToRead, (m_intCurrentControllerIndex - m_intCurrentPCIndex) * m_intRecordSize)
            End If

            ' Assigned from a Long difference. A PC index ahead of the controller gives a negative
            ' value, which is clamped below.
            m_intTotalNofRecordsToComplete = m_intCurrentControllerIndex - m_intCurrentPCIndex

            If m_intTotalNofRecordsToComplete < 0 Then
                m_intTotalNofRecordsToComplete = 0
            End If

            ' The full block size is fetched only while no block record count is known yet.
            If m_intNofRecordsInBlock = 0 Then
                m_intNofRecordsInBlockSizeInBytes = CommunicationMessageAssembly.GetNumberOfRecoredsInBlock(m_intRecordSize, m_intNofRecordsInBlock, m_intTotalNofRecordsToComplete)
            End If

            ' With 20 records left, 40-byte records and a 2000-byte block, 800 <= 2000, so the
            ' block shrinks to 800 bytes and 20 records.
            If m_intTotalNofRecordsToComplete * m_intRecordSize <= m_intNofRecordsInBlockSizeInBytes Then
                m_intNofRecordsInBlockSizeInBytes = m_intTotalNofRecordsToComplete * m_intRecordSize
                m_intNofRecordsInBlock = m_intTotalNofRecordsToComplete
            End If

            ' Keeps the first nonzero remaining count as the overall total for the read.
            If m_intTotalNofRecords = 0 Then
                m_intTotalNofRecords = m_intTotalNofRecordsToComplete
            End If

        Catch excSub As Exception
            ' Errors are logged and not rethrown, so the counts keep their previous values.
            Utilities.WriteErrorToFile("cHistoryTable", "CalculatedRecords", CByte(m_intControllerID), m_intTableCommandID, excSub.ToString(), 0, False, "")

        End Try
    End Sub


    ''' <summary>
    '''  After the parent process of receiving collection of messages from controller
    ''' Dequeue data buffer from memory (Queue type buffer) and save it to disk saveHistoryTableDatabase()
    ''' </summary>
    ''' <remarks>
    ''' Runing on Sub separated thread
    ''' </remarks>
    Public Sub DequeueData()

        If Not m_boolDequeueThreadIsRunning Then
            m_boolDequeueThreadIsRunning = True
        End If

        ' Locking on the instance serializes concurrent DequeueData calls on the same table.
        SyncLock Me
            ' A nonzero Count converts to True, so the loop runs until reading has ended and the
            ' queue is empty. AddReceivedRecordToDB must remove items from the queue, or the loop
            ' never ends.
            While m_boolReadingInProcess Or m_objRecordsQueue.Count
                If m_objRecordsQueue.Count > 0 Then
                    AddReceivedRecordToDB()
                End If

                ' The 1 ms pause keeps the wait for new records from spinning at full speed.
                Threading.Thread.Sleep(1)
            End While
            ' The table is saved once, after the final record is added.
            SaveHistoryTableDatabase()

            ' From here DoneSavingData returns True.
            m_boolDequeueThreadIsRunning = False

        End SyncLock

    End Sub

    ''' <summary>
    ''' Left empty here. Derived tables supply the actual byte-to-row conversion.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

#End Region
End Class
