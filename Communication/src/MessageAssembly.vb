' Reads and writes controller messages by splitting each transfer into blocks that fit the
' protocol block size, passing each block to the protocol object and reporting progress through
' the events manager. ReadMessage and TransmitMessage first call CalculateBlockSizeAndByteToRead,
' which fills the per-block byte counts, then loop over the blocks while setting _CurrentBlock, so
' protocol byte events can be matched to the block in transfer. Abort and disconnect requests
' arrive as events and only set flags, which each block loop checks before its next block. A
' disconnect request also starts a polling timer that raises ReadWritePrecessStoped once
' m_boolReadWriteOpInProcess is False or 5000 ms have passed.
Imports DalnoMex
Imports Communication.CyroTixProtocol

Public Class MessageAssembly

    ''' <summary>
    ''' Holds a block's number, bytes and command ID together so they can go out as one event
    ''' argument.
    ''' </summary>
    Private Structure DBBlockData
        Public BlockNumber As Integer
        Public BlockData() As Byte
        Public CommandID As Integer
    End Structure

#Region " Declarations "
    Private m_intProtocolBlockSize As Integer
    ''' <summary>
    ''' Whole records that fit in one protocol block times the record length, so no record is split
    ''' across blocks; also the stride used for protocol offsets.
    ''' </summary>
    Private m_intCalculatedBlockSize As Integer
    Private m_intNofMessageBlocks As Integer
    Private m_intNofRecordsInBlock As Integer
    Private m_intMessageSize As Integer
    Private m_intRecordLength As Integer
    ''' <summary>
    ''' Bytes to transfer for each block; every entry equals m_intCalculatedBlockSize except the
    ''' last, which holds the remainder.
    ''' </summary>
    Private m_intArrayBytesToRead() As Integer

    Private _EventsFireIntervals As Integer
    Private _ProtocolObj As Object
    Private _Offset As Integer
    Private _EventManager As clsEventsManager
    Private _AbortTableRead As Boolean = False
    ''' <summary>
    ''' Per-block flag passed to the protocol on transmit; only the last block's entry is True.
    ''' </summary>
    Private _EndOfDataToSendIndicator() As Boolean
    ''' <summary>
    ''' Index of the block in transfer, read by ReceiveDataFromProtocol to pick the progress
    ''' reference for that block.
    ''' </summary>
    Private _CurrentBlock As Integer = 0
    Private m_intTotalTablesBytes As Integer
    Private _ReceivedByteAccumulator As Integer()
    ''' <summary>
    ''' Set by a disconnect request and cleared only by the timer tick; while True, every block loop
    ''' stops before its next block.
    ''' </summary>
    Private m_boolRequestToDisconnect As Boolean = False
    ''' <summary>
    ''' True while a transfer method is running; the timer tick waits on it before raising
    ''' ReadWritePrecessStoped.
    ''' </summary>
    Private m_boolReadWriteOpInProcess As Boolean = False
    ''' <summary>
    ''' A Windows Forms timer, so its Tick runs on the thread that owns the message loop, not on the
    ''' thread doing the transfer.
    ''' </summary>
    Private WithEvents m_timerWaitForReadWriteOpProcessToFinish As New System.Windows.Forms.Timer
    Private m_longStartTime As Long

    Private Const PROGRESS_BAR_1 As Integer = 0
    Private Const PROGRESS_BAR_2 As Integer = 1
    ''' <summary>
    ''' Milliseconds the timer waits for a running transfer to finish after a disconnect request.
    ''' </summary>
    Private Const WAIT_TIME_FOR_ABORT As Integer = 5000

    ''' <summary>
    ''' When True, the read methods skip the protocol call and copy an all-zero buffer into
    ''' conv_buf.
    ''' </summary>
    Private m_boolDemoMode As Boolean
    Private m_objSimulator As New clsCommunicationSimulator
    ''' <summary>
    ''' While True, protocol byte-received events are ignored, so no progress is reported from them.
    ''' </summary>
    Private m_boolFreezeRNPBytesReceiveEventHandler As Boolean = False

    ''' <summary>
    ''' Raised only from the timer tick, once no read or write is flagged in process or the wait
    ''' time has run out.
    ''' </summary>
    Public Event ReadWritePrecessStoped()

    ''' <summary>
    ''' Running byte count across DB table reads; reset only by GetNumberOfRecoredsInBlock and added
    ''' to by ReadHistoryMessage and ReadDBMessage.
    ''' </summary>
    Private m_intDBTableReceivedByte As Long
#End Region

#Region " Public Proberty "
    ''' <summary>
    ''' Registers no event handlers and leaves the protocol object unset.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' ProtocolObj must be a clsRNP, because its events are hooked through DirectCast; any other
    ''' type throws InvalidCastException here.
    ''' </summary>
    Sub New(ByVal ProtocolObj As Object, _
            ByVal ProtocolBlockSize As Integer, _
            ByVal EventManagerObj As clsEventsManager, _
            ByVal DemoMode As Boolean)

        Me._ProtocolObj = ProtocolObj
        Me._EventManager = EventManagerObj
        ' A block size of 256 is stored as 255; any other value is kept as given.
        Me.m_intProtocolBlockSize = IIf(ProtocolBlockSize = 256, 255, ProtocolBlockSize)
        Me.m_boolDemoMode = DemoMode

        ' Register to Abort event
        AddHandler EventManagerObj.AbortControllerTableReading, AddressOf Me.AbortTableRead
        ' The handlers stay attached to this object even if the ProtocolObj property is later
        ' given another one.
        AddHandler DirectCast(Me._ProtocolObj, clsRNP).BytesReceived, AddressOf Me.ReceiveDataFromProtocol
        AddHandler DirectCast(Me._ProtocolObj, clsRNP).RNPError, AddressOf Me.ReceiveErrorFromProtocol
        AddHandler EventManagerObj.DisconnectRequestByUser, AddressOf Me.AbortTableReadDueToDisconnectRequest
        AddHandler EventManagerObj.FreezeRNPBytesReceiveEventHandler, AddressOf Me.FreezeRNPBytesReceiveEventHandler
        AddHandler EventManagerObj.ResumeRNPBytesReceiveEventHandler, AddressOf Me.ResumeRNPBytesReceiveEventHandler

        ' The timer stays idle until a disconnect request starts it.
        m_timerWaitForReadWriteOpProcessToFinish.Stop()
        m_timerWaitForReadWriteOpProcessToFinish.Enabled = False

    End Sub

    ''' <summary>
    ''' Reference total for DB read progress; ReadDBMessage caps it at 20000 before using it.
    ''' </summary>
    Public WriteOnly Property TotalTablesBytes() As Integer
        Set(ByVal Value As Integer)
            m_intTotalTablesBytes = Value
        End Set
    End Property

    Public Property ProtocolBlockSize() As Integer
        Get
            Return m_intProtocolBlockSize
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the constructor, stores the value as given, so 256 is not lowered to 255.
            m_intProtocolBlockSize = Value
        End Set
    End Property

    Public Property EventsFireIntervals() As Integer
        Get
            Return _EventsFireIntervals
        End Get
        Set(ByVal Value As Integer)
            _EventsFireIntervals = Value
        End Set
    End Property

    Public Property ProtocolObj() As Object
        Get
            Return _ProtocolObj
        End Get
        Set(ByVal Value As Object)
            ' Replaces only the object used for calls; event handlers remain on the one passed to
            ' the constructor.
            _ProtocolObj = Value
        End Set
    End Property

#End Region
    Private m_boolIsReadAlarm As Boolean
    ''' <summary>
    ''' When True, each progress value is added to m_intBytesReceived; when False, it replaces it.
    ''' </summary>
    Private m_boolAccumulateByte As Boolean
    ''' <summary>
    ''' Progress count sent with UpdateProgressBar; each transfer method resets it to 0 first.
    ''' </summary>
    Private m_intBytesReceived As Integer

    Private Sub ResumeRNPBytesReceiveEventHandler()
        m_boolFreezeRNPBytesReceiveEventHandler = False
    End Sub

    ''' <summary>
    ''' Together with ResumeRNPBytesReceiveEventHandler, toggles whether protocol byte events reach
    ''' the progress bar.
    ''' </summary>
    Private Sub FreezeRNPBytesReceiveEventHandler()
        m_boolFreezeRNPBytesReceiveEventHandler = True
    End Sub

    Private Sub AbortTableReadDueToDisconnectRequest()
        ' A request that arrives while the timer is already running is ignored, so the start time
        ' of the first request governs the 5000 ms wait.
        If m_timerWaitForReadWriteOpProcessToFinish.Enabled = False Then

            m_timerWaitForReadWriteOpProcessToFinish.Enabled = True

            Utilities.WriteLoggerFile("clsFTP", "AbortTableReadDueToDisconnectRequest", 0, 0, "Receive AbortTableReadDueToDisconnectRequest", 0, True, False, "", False, True)

            ' Set abort request
            m_boolRequestToDisconnect = True
            ' Set start time for timer expire
            m_longStartTime = CurrentTimeInMiliSecond()
            ' Set timer
            m_timerWaitForReadWriteOpProcessToFinish.Interval = 100
            ' Polls every 100 ms; the tick handler stops the timer and starts it again as long as
            ' it keeps waiting.
            m_timerWaitForReadWriteOpProcessToFinish.Start()
        End If

    End Sub

    ''' <summary>
    ''' Turns a protocol byte-received event into a progress report measured against the current
    ''' block's byte count; TransmitMessage also calls it directly with its running total of bytes
    ''' sent.
    ''' </summary>
    Private Sub ReceiveDataFromProtocol(ByVal BytesReceived As Integer)

        If m_boolIsReadAlarm = True Then
            Exit Sub
        End If

        If m_boolFreezeRNPBytesReceiveEventHandler = True Then
            Exit Sub
        End If

        Dim intTmpValue As Integer = 0
        Try
            ' Before any block calculation the array is Nothing, and events in that state are
            ' dropped.
            If Not IsNothing(m_intArrayBytesToRead) Then
                Me.ProgressBarUpdater(PROGRESS_BAR_1, BytesReceived, m_intArrayBytesToRead(Me._CurrentBlock))
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsFTP", "ReceiveDataFromProtocol", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

    Private Sub UpdateProgressBarMaxValue(ByVal MaxValue As Integer)
        Me._EventManager.Raise_Event(clsEventsManager.Events.UpdateProgressBarMaxValue, MaxValue)
    End Sub

    Private Sub ReceiveErrorFromProtocol(ByVal objProtocolError As Object)
        Me._EventManager.Raise_Event(clsEventsManager.Events.ReceiveProtocolError, objProtocolError)
    End Sub

    ''' <summary>
    ''' Sets a flag that block loops check before each block; each transfer method clears it on
    ''' entry, so it only stops the transfer in progress.
    ''' </summary>
    Private Sub AbortTableRead()
        Me._AbortTableRead = True
    End Sub

    ''' <summary>
    ''' Derives the records per block and the block size, then, unless CalcRecordPerBlockOnly is
    ''' set, the number of blocks and each block's byte count; exceptions are rethrown to the
    ''' caller.
    ''' </summary>
    Private Sub CalculateBlockSizeAndByteToRead(Optional ByVal CalcRecordPerBlockOnly As Boolean = False)

        Dim intMessageSize As Integer = Me.m_intMessageSize

        Try
            ' With a record length of 0 nothing is recalculated and all derived fields keep their
            ' earlier values.
            If Me.m_intRecordLength = 0 Then Exit Sub
            ' Example: block size 255 and record length 20 give Fix(12.75) = 12 records and a
            ' calculated block size of 240.
            Me.m_intNofRecordsInBlock = Fix(Me.m_intProtocolBlockSize / Me.m_intRecordLength)
            Me.m_intCalculatedBlockSize = Me.m_intNofRecordsInBlock * Me.m_intRecordLength

            ' GetNumberOfRecoredsInBlock stops here, leaving the block count and per-block arrays
            ' unchanged.
            If CalcRecordPerBlockOnly = True Then Exit Sub

            ' Calculate number of Blocks
            Me.m_intNofMessageBlocks = Fix(Me.m_intMessageSize / Me.m_intCalculatedBlockSize)

            ' Rounds the block count up: 500 bytes over 240-byte blocks gives Fix(2.08) = 2, and 2
            ' * 240 = 480 < 500, so 3 blocks.
            If ((Me.m_intNofMessageBlocks * Me.m_intCalculatedBlockSize) < Me.m_intMessageSize) Then
                Me.m_intNofMessageBlocks += 1
            End If

            ' Indicate on data transfer in BLOCKS to screen
            If Me.m_intNofMessageBlocks > 1 Then Me._EventManager.Raise_Event(clsEventsManager.Events.DataTransferBlocks, Nothing)

            ' Calculate how many Bytes to read from each block
            ' Calculate last block Size

            Dim intLastBlockSize As Integer
            ' Remainder for the last block: 500 - 2 * 240 = 20.
            intLastBlockSize = Me.m_intMessageSize - ((Me.m_intNofMessageBlocks - 1) * Me.m_intCalculatedBlockSize)
            ReDim m_intArrayBytesToRead(Me.m_intNofMessageBlocks - 1)
            ReDim Me._EndOfDataToSendIndicator(Me.m_intNofMessageBlocks - 1)
            ReDim Me._ReceivedByteAccumulator(Me.m_intNofMessageBlocks - 1)

            Dim intIDX As Integer
            For intIDX = 0 To Me.m_intNofMessageBlocks - 1
                ' Spreads the bytes before the last block evenly over the remaining blocks, which
                ' always gives the calculated block size. For 500 bytes: 480 / 2 = 240, then 240 /
                ' 1 = 240, then the 20 left are not above 20, so the last entry is 20 and only its
                ' end flag is True.
                If intMessageSize > intLastBlockSize Then
                    Me.m_intArrayBytesToRead(intIDX) = (intMessageSize - intLastBlockSize) / (Me.m_intNofMessageBlocks - intIDX - 1)
                    Me._EndOfDataToSendIndicator(intIDX) = False
                Else
                    Me.m_intArrayBytesToRead(intIDX) = intMessageSize
                    Me._EndOfDataToSendIndicator(intIDX) = True
                End If

                intMessageSize = intMessageSize - Me.m_intArrayBytesToRead(intIDX)
            Next

            ' Calculate the values of received bytes accumulators
            Me._ReceivedByteAccumulator(0) = 0
            For intIDX = 1 To Me.m_intArrayBytesToRead.Length - 1
                Me._ReceivedByteAccumulator(intIDX) = _ReceivedByteAccumulator(intIDX - 1) + Me.m_intArrayBytesToRead(intIDX)
            Next


        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Updates m_intBytesReceived from CalculatedValue, then raises UpdateProgressBar with a
    ''' two-item array of the progress bar index and the new count.
    ''' </summary>
    Private Sub ProgressBarUpdater(ByVal ProgressBar As Integer, ByVal CalculatedValue As Integer, ByVal ReferenceValue As Integer)

        ' A ReferenceValue of 12 or 0 returns before the count changes, so those calls report
        ' nothing.
        If ReferenceValue = 12 Then Exit Sub
        Dim intValuesToUpdate(1) As Integer

        If ReferenceValue = 0 Then Exit Sub
        ' TransmitMessage and ReadDBMessage do not set the accumulate flag; ReadMessage and
        ' ReadHistoryMessage clear it on their normal exit, so there the value usually replaces
        ' the count.
        If Me.m_boolAccumulateByte = True Then
            Me.m_intBytesReceived += CalculatedValue
        Else : Me.m_intBytesReceived = CalculatedValue
        End If

        intValuesToUpdate(0) = ProgressBar

        Dim intTmpValue As Integer = Me.m_intBytesReceived
        If intTmpValue = 0 Then Exit Sub

        System.Diagnostics.Debug.WriteLine("CalculatedValue: " & m_intBytesReceived & "  ReferenceValue:" & ReferenceValue & "  ProgressBarNewValue:" & intTmpValue)

        intValuesToUpdate(1) = intTmpValue
        ' The count is raised as is; the reference value decides only whether a report is made.
        Me._EventManager.Raise_Event(clsEventsManager.Events.UpdateProgressBar, intValuesToUpdate)
    End Sub

    Private Sub DBBlockUpdate(ByVal BlockNumber As Integer, ByVal BlockData() As Byte, ByVal CommandID As Integer)
        Dim Data As New DBBlockData With {.BlockNumber = BlockNumber, _
                                          .BlockData = BlockData, _
                                          .CommandID = CommandID}
        Me._EventManager.Raise_Event(clsEventsManager.Events.DBBlockDataUpdated, Data)
    End Sub

    ''' <summary>
    ''' In both branches that stop waiting it clears the disconnect flag and raises
    ''' ReadWritePrecessStoped, so after a timeout a still-running transfer is no longer stopped by
    ''' that request.
    ''' </summary>
    Private Sub m_timerWaitForReadWriteOpProcessToFinish_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_timerWaitForReadWriteOpProcessToFinish.Tick

        m_timerWaitForReadWriteOpProcessToFinish.Stop()
        ' m_boolRequestToDisconnect is cleared only here, either once no operation is flagged or
        ' when the 5000 ms wait runs out; ReadWritePrecessStoped is raised in both cases.
        If m_boolReadWriteOpInProcess = False Then
            m_boolRequestToDisconnect = False
            Utilities.WriteLoggerFile("clsFTP", "m_timerWaitForReadWriteOpProcessToFinish_Tick", 0, 0, "Raise ReadWritePrecessStoped event", 0, True, False, "", False, True)
            RaiseEvent ReadWritePrecessStoped()
            m_timerWaitForReadWriteOpProcessToFinish.Enabled() = False
        Else
            ' Check if timer expired
            If TimerExpire() Then
                Utilities.WriteLoggerFile("clsFTP", "m_timerWaitForReadWriteOpProcessToFinish_Tick", 0, 0, "TimerExpire", 0, True, False, "", False, True)
                m_timerWaitForReadWriteOpProcessToFinish.Enabled() = False
                m_boolRequestToDisconnect = False
                RaiseEvent ReadWritePrecessStoped()
                ' Start Timer again
            Else : m_timerWaitForReadWriteOpProcessToFinish.Start()
            End If
        End If

    End Sub

    Private Function CurrentTimeInMiliSecond() As Long
        ' Milliseconds from a single clock reading, counted from the start of the calendar, so
        ' the value keeps rising across midnight.
        CurrentTimeInMiliSecond = Now.Ticks \ TimeSpan.TicksPerMillisecond
    End Function

    ''' <summary>
    ''' True once 5000 ms or more have passed since the disconnect request stored m_longStartTime.
    ''' </summary>
    Private Function TimerExpire() As Boolean

        If (CurrentTimeInMiliSecond() - m_longStartTime) < WAIT_TIME_FOR_ABORT Then
            Return False
        Else : Return True
        End If

    End Function

    ''' <summary>
    ''' Reads TotalMessageSize bytes block by block starting at MessageOffset on the controller,
    ''' placing the data in conv_buf from index 1 on, so conv_buf needs at least TotalMessageSize +
    ''' 1 elements. Returns False on abort, disconnect, a failed block or an exception.
    ''' </summary>
    Public Function ReadMessage(ByRef conv_buf() As Byte, _
                                ByVal ControllerID As Byte, _
                                ByVal MessageCommand As UShort, _
                                ByVal TotalMessageSize As UInt16, _
                                ByVal MessageOffset As UInt16, _
                                ByVal MessageVersion As Byte, _
                                Optional ByVal MessageRecordSize As Integer = 0, _
                                Optional ByVal IsReadAlarm As Boolean = False, _
                                Optional ByVal ReloadProtocolConfig As Boolean = False) As Boolean

        ' The four transfer methods lock this instance, so transfers on one object run one at a
        ' time and do not overwrite each other's block fields.
        SyncLock Me
            ' Clears any abort left from an earlier transfer before this one starts.
            Me._AbortTableRead = False
            Dim intBlockIDX As Integer = 0
            Dim boolRetVal As Boolean = True
            m_intMessageSize = TotalMessageSize
            Me.m_boolIsReadAlarm = IsReadAlarm

            Try

                ' A message that fits in one protocol block, or one without a record size, uses
                ' the whole message as one record, giving a single block. Example: 100 bytes with
                ' block size 255 gives 1 record of 100 bytes.
                If MessageRecordSize = 0 Or m_intMessageSize <= Me.m_intProtocolBlockSize Then   ' if MessageRecordSize=0 then MessageSize is smaller then ProtocolBlockSize
                    MessageRecordSize = m_intMessageSize
                End If

                Me.m_intRecordLength = MessageRecordSize

                ' Calculate data transfer in Blocks
                Me.CalculateBlockSizeAndByteToRead()
                Me.m_boolReadWriteOpInProcess = True
                Me.m_boolAccumulateByte = True

                m_intBytesReceived = 0

                ' Calculate how many Bytes need to be read for Write Progress bar update
                Dim intNofBytesToRead As Integer
                For intIDX As Integer = 0 To m_intNofMessageBlocks - 1
                    intNofBytesToRead += Me.m_intArrayBytesToRead(intIDX)
                Next

                Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, String.Format("Number OF Byte: {0}", intNofBytesToRead), 0, True, False, "", False, False)

                ' Sets the progress maximum only when the command is above 2 and more than 2 bytes
                ' are to be read.
                If MessageCommand > 2 And intNofBytesToRead > 2 Then Me.UpdateProgressBarMaxValue(intNofBytesToRead)

                ' Start reading the data
                For intBlockIDX = 0 To Me.m_intNofMessageBlocks - 1

                    ' Mark in class level Current block 
                    Me._CurrentBlock = intBlockIDX

                    ' Checked before each block, so an abort or disconnect lets the block in
                    ' progress finish and stops before the next one.
                    If Me._AbortTableRead = True Or Me.m_boolRequestToDisconnect = True Then
                        Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "STOP SENDING DATA DUE TO DISCONNECT REQUEST " & Me.m_intNofMessageBlocks & " MessageRecordSize: " & MessageRecordSize, 0, True, True, "", False, False)
                        boolRetVal = False
                        Exit For
                    End If

                    ' Sized TotalMessageSize + 1, so it can hold any single block.
                    Dim block_buf(TotalMessageSize) As Byte
                    ' In demo mode no read takes place and the zero-filled buffer is copied as the
                    ' block's data.
                    If Me.m_boolDemoMode = True Then
                    Else

                        ' Late-bound call on the protocol object. The controller offset is block
                        ' index times the calculated block size plus MessageOffset; for 240-byte
                        ' blocks the offsets are MessageOffset, +240 and +480.
                        If Me._ProtocolObj.ReadMessage(block_buf, _
                                                       ControllerID, _
                                                       MessageCommand, _
                                                       Me.m_intArrayBytesToRead(intBlockIDX), _
                                                       intBlockIDX * Me.m_intCalculatedBlockSize + MessageOffset, _
                                                       MessageVersion, _
                                                       ReloadProtocolConfig) = False Then

                            Utilities.WriteErrorToFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "Failed to get data from controller. [" & _
                                                  "MeesageSize:" & TotalMessageSize & _
                                                  ", Block: " & (intBlockIDX + 1).ToString & _
                                                  " Offset:" & (intBlockIDX * Me.m_intCalculatedBlockSize).ToString & _
                                                  " BytesToread:" & Me.m_intArrayBytesToRead(intBlockIDX).ToString & _
                                                  "]", 0, False, "")
                            boolRetVal = False
                            Exit For
                        End If

                    End If

                    ' Block i lands at conv_buf(i * calculated block size + 1), so 240-byte blocks
                    ' go to indexes 1, 241 and 481.
                    Array.Copy(block_buf, 0, conv_buf, intBlockIDX * m_intCalculatedBlockSize + 1, Me.m_intArrayBytesToRead(intBlockIDX))

                Next
                ' Reached after the loop ends, whether it finished or left early, so the read
                ' flags clear on abort and on block failure.
                Me.m_boolAccumulateByte = False
                m_boolIsReadAlarm = False
                Me.m_boolReadWriteOpInProcess = False
                Return boolRetVal

            Catch ex As Exception
                ' Only the in-process flag is cleared on this path.
                Utilities.WriteErrorToFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "{" & ex.ToString & "},[" & _
                                       "MeesageSize:" & TotalMessageSize & _
                                       ", Block: " & (intBlockIDX + 1).ToString & _
                                       " Offset:" & (intBlockIDX * Me.m_intCalculatedBlockSize).ToString & _
                                       " BytesToread:" & If(IsNothing(Me.m_intArrayBytesToRead), "", Me.m_intArrayBytesToRead(intBlockIDX).ToString) & _
                                       "]", 0, False, "")
                m_boolReadWriteOpInProcess = False
                Return False
            End Try

        End SyncLock

    End Function
    ' NEW DB update
    Public Function ReadHistoryMessage(ByRef conv_buf() As Byte, _
                            ByVal ControllerID As Byte, _
                            ByVal MessageCommand As UShort, _
                            ByVal MessageBlockSize As UInt16, _
                            ByVal MessageOffset As UInt16, _
                            ByVal MessageVersion As Byte, _
                            Optional ByVal MessageRecordSize As Integer = 0, _
                            Optional ByVal MessageTotalSize As Integer = 0) As Boolean

        ' Reads one MessageBlockSize chunk at MessageOffset into conv_buf from index 1 on, while
        ' progress is measured against MessageTotalSize instead of the chunk size.
        SyncLock Me
            Me._AbortTableRead = False
            Dim intBlockIDX As Integer = 0
            Dim boolRetVal As Boolean = True
            Me.m_boolIsReadAlarm = False
            Me.m_boolAccumulateByte = True
            m_intMessageSize = MessageBlockSize

            Try
                Me.m_intBytesReceived = 0
                Me.m_intRecordLength = MessageRecordSize
                ' Skips the block calculation: the single block's stride is the record size, and
                ' with block index 0 the controller offset is MessageOffset.
                Me.m_intNofRecordsInBlock = 1
                Me.m_intCalculatedBlockSize = MessageRecordSize
                Me.m_boolReadWriteOpInProcess = True
                ' Gives ReceiveDataFromProtocol MessageTotalSize as its reference for block 0, and
                ' with accumulation on, byte events add up against that total.
                Me.m_intArrayBytesToRead = New Integer() {MessageTotalSize}
                Me._CurrentBlock = intBlockIDX
                ' Start reading the data
                Dim intBytesToRead As Integer = MessageTotalSize

                ' Checked once, as there is only one block to read.
                If Me._AbortTableRead = True Or Me.m_boolRequestToDisconnect = True Then
                    Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "STOP SENDING DATA DUE TO DISCONNECT REQUEST " & Me.m_intNofMessageBlocks & " MessageRecordSize: " & MessageRecordSize, 0, True, True, "", False, False)
                    boolRetVal = False
                Else
                    Dim block_buf(MessageBlockSize) As Byte
                    If Me.m_boolDemoMode = True Then
                    Else

                        ' Unlike ReadMessage, no reload flag is passed to the protocol here.
                        If Me._ProtocolObj.ReadMessage(block_buf, _
                                                       ControllerID, _
                                                       MessageCommand, _
                                                       MessageBlockSize, _
                                                       intBlockIDX * Me.m_intCalculatedBlockSize + MessageOffset, _
                                                       MessageVersion) = False Then
                            Utilities.WriteErrorToFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "Failed to get data from controller. [" & _
                                              "MeesageSize:" & (MessageBlockSize) & _
                                              ", Block: " & (intBlockIDX + 1).ToString & _
                                              " Offset:" & (intBlockIDX * Me.m_intCalculatedBlockSize).ToString & _
                                              " BytesToread:" & Me.m_intArrayBytesToRead(intBlockIDX).ToString & _
                                              "]", 0, False, "")
                            boolRetVal = False
                        End If
                    End If
                    ' conv_buf needs at least MessageBlockSize + 1 elements, because the copy
                    ' starts at index 1.
                    Array.Copy(block_buf, 0, conv_buf, intBlockIDX * m_intCalculatedBlockSize + 1, MessageBlockSize)
                End If

                ' Added on every call that does not throw, including aborted ones.
                m_intDBTableReceivedByte += MessageBlockSize

                Me.m_boolReadWriteOpInProcess = False
                Me.m_boolAccumulateByte = False
                Return boolRetVal

            Catch ex As Exception
                Utilities.WriteErrorToFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "{" & ex.ToString & "},[" & _
                                               "MeesageSize:" & (MessageBlockSize) & _
                                               ", Block: " & (intBlockIDX + 1).ToString & _
                                               " Offset:" & (intBlockIDX * Me.m_intCalculatedBlockSize).ToString & _
                                               " BytesToread:" & Me.m_intArrayBytesToRead(intBlockIDX).ToString & _
                                               "]", 0, False, "")
                Me.m_boolReadWriteOpInProcess = False
                Return False
            End Try
        End SyncLock

    End Function

    ' new code
    Public Function TransmitMessage(ByRef conv_buf() As Byte, _
                                    ByVal ControllerID As Byte, _
                                    ByVal MessageCommand As UShort, _
                                    ByVal TotalMessageSize As UInt16, _
                                    ByVal MessageOffset As UInt16, _
                                    ByVal MessageVersion As Byte, _
                                    Optional ByVal MessageRecordSize As Integer = 0) As Boolean

        ' Sends conv_buf from index 1 on in blocks, using the same split as ReadMessage and
        ' marking only the last block as end of data. Unlike the read methods it has no Try, so
        ' exceptions reach the caller.
        SyncLock Me
            Me._AbortTableRead = False
            Dim intBlockIDX As Integer = 0
            Dim intMessageBlocksCounter As Integer = 0

            Dim boolRetVal As Boolean = True

            Me.m_boolIsReadAlarm = False

            m_intMessageSize = TotalMessageSize

            ' Same single-block rule as ReadMessage: a message that fits in one protocol block, or
            ' one with no record size, is sent as one record.
            If MessageRecordSize = 0 Or m_intMessageSize <= Me.m_intProtocolBlockSize Then   ' if MessageRecordSize=0 then MessageSize is smaller then ProtocolBlockSize
                MessageRecordSize = m_intMessageSize
            End If

            m_intBytesReceived = 0
            Me.m_intRecordLength = MessageRecordSize
            ' Fills the per-block byte counts and end flags used by the loop below.
            Me.CalculateBlockSizeAndByteToRead()

            Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "Calculated Nof Blocks:" & Me.m_intNofMessageBlocks & " MessageRecordSize: " & MessageRecordSize, 0, True, False, "", False, False)

            Me.m_boolReadWriteOpInProcess = True

            ' Calculate how many Bytes need to be read for Write Progress bar update
            Dim intNofBytesToRead As Integer
            For intIDX As Integer = 0 To m_intNofMessageBlocks - 1
                intNofBytesToRead += Me.m_intArrayBytesToRead(intIDX)
            Next
            Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, String.Format("Number OF Byte: {0}", intNofBytesToRead), 0, True, False, "", False, False)

            ' Unlike ReadMessage, the progress maximum does not depend on the command here.
            If intNofBytesToRead > 2 Then Me.UpdateProgressBarMaxValue(intNofBytesToRead)

            ' Start reading the data

            For intBlockIDX = 0 To Me.m_intNofMessageBlocks - 1
                Me._CurrentBlock = intBlockIDX
                ' Checked before each block; blocks already sent are not undone.
                If Me._AbortTableRead = True Or Me.m_boolRequestToDisconnect = True Then
                    boolRetVal = False
                    Exit For
                End If

                ' One element larger than the block; only the first block-size bytes are filled
                ' and passed on.
                Dim block_buf(Me.m_intArrayBytesToRead(intBlockIDX)) As Byte

                ' The source index follows the running count of bytes sent; since every block
                ' before the last is full, it equals block index times block size plus 1.
                Array.Copy(conv_buf, intMessageBlocksCounter + 1, block_buf, 0, Me.m_intArrayBytesToRead(intBlockIDX))

                ' The end-of-data flag is True only on the last block, for example False, False,
                ' True for blocks of 240, 240 and 20.
                If Me._ProtocolObj.TransmitMessage(block_buf, _
                                                   ControllerID, _
                                                   MessageCommand, _
                                                   Me.m_intArrayBytesToRead(intBlockIDX), _
                                                   intBlockIDX * Me.m_intCalculatedBlockSize + MessageOffset, _
                                                   MessageVersion, _
                                                   Me._EndOfDataToSendIndicator(intBlockIDX)) = False Then
                    Utilities.WriteErrorToFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, "Failed to get data from controller. [" & _
                                                                       "MeesageSize:" & TotalMessageSize & _
                                                                       ", Block: " & (intBlockIDX + 1).ToString & _
                                                                       " Offset:" & (intBlockIDX * Me.m_intCalculatedBlockSize).ToString & _
                                                                       " BytesToread:" & Me.m_intArrayBytesToRead(intBlockIDX).ToString & _
                                                                       "]", 0, False, "")
                    boolRetVal = False
                    Exit For
                End If
                ' Counts a block only after the protocol accepts it, so the count feeds the next
                ' copy and the progress report.
                intMessageBlocksCounter += Me.m_intArrayBytesToRead(intBlockIDX)

                If MessageCommand > 2 Then
                    Utilities.WriteLoggerFile("clsFTP", "ReadMessage", ControllerID, MessageCommand, String.Format("Bytes Sent: {0} out of {1}", intMessageBlocksCounter, intNofBytesToRead), 0, True, False, "", False, False)
                    ' Reports the running total sent; with blocks of 240, 240 and 20 the values
                    ' are 240, 480 and 500.
                    ReceiveDataFromProtocol(intMessageBlocksCounter)
                    System.Threading.Thread.Sleep(5)

                End If
            Next

            ' Reached after the loop ends, whether it finished or stopped early.
            Me.m_boolReadWriteOpInProcess = False

            Return boolRetVal

        End SyncLock

    End Function

    ''' <summary>
    ''' Hands the whole DB read to the protocol in one call, then adds TotalRecoredsToRead to the
    ''' running DB byte count and reports it against the total table bytes. It neither clears nor
    ''' checks the abort flag.
    ''' </summary>
    Public Function ReadDBMessage(ByRef conv_buf() As Byte, _
                                  ByVal ControllerID As Byte, _
                                  ByVal MessageCommand As UShort, _
                                  ByVal TotalRecoredsToRead As ULong, _
                                  ByVal MasterDBIndex As ULong, _
                                  ByVal MessageVersion As Byte) As Boolean

        SyncLock Me
            Dim boolRetVal As Boolean = True

            ' Caps the progress reference at 20000, so the bar's reference never exceeds that
            ' value.
            If Me.m_intTotalTablesBytes >= 20000 Then Me.m_intTotalTablesBytes = 20000

            m_intBytesReceived = 0
            Me.m_boolReadWriteOpInProcess = True
            Try
                ' The protocol fills conv_buf directly; no block split or copy is done here.
                If Me._ProtocolObj.ReadDBMessage(conv_buf, _
                                                 ControllerID, _
                                                 MessageCommand, _
                                                 TotalRecoredsToRead, _
                                                 MasterDBIndex, _
                                                 MessageVersion) = False Then

                    Utilities.WriteErrorToFile("clsFTP", "ReadDBMessage", ControllerID, MessageCommand, "Failed to get data from controller. [" & _
                                               "MeesageSize:" & (TotalRecoredsToRead) & _
                                               ",  MasterDBIndex:" & MasterDBIndex.ToString & _
                                               "]", 0, False, "")
                    boolRetVal = False
                End If

                ' Clear the in-process flag set before the read.
                Me.m_boolReadWriteOpInProcess = False

                ' Added even when the protocol call returns False.
                Me.m_intDBTableReceivedByte += TotalRecoredsToRead
                ProgressBarUpdater(PROGRESS_BAR_1, Me.m_intDBTableReceivedByte, Me.m_intTotalTablesBytes)

                Return boolRetVal

            Catch ex As Exception
                Utilities.WriteErrorToFile("clsFTP", "ReadDBMessage", ControllerID, MessageCommand, "Failed to get data from controller. [" & _
                                               "MeesageSize:" & (TotalRecoredsToRead) & _
                                               ",  MasterDBIndex:" & MasterDBIndex.ToString & _
                                               "]", 0, False, "")
                Me.m_boolReadWriteOpInProcess = False
                ' Zeroing the reference makes ProgressBarUpdater skip DB progress until
                ' TotalTablesBytes or GetNumberOfRecoredsInBlock sets it again.
                Me.m_intTotalTablesBytes = 0
                Return False

            End Try
        End SyncLock

    End Function

    ''' <summary>
    ''' Prepares a DB table read: stores the record size, sets the total table bytes to RecordSize *
    ''' TotalRecord and resets the running DB byte count. It then returns the calculated block size
    ''' and gives the records per block through NumerOfRecords.
    ''' </summary>
    Public Function GetNumberOfRecoredsInBlock(ByVal RecordSize As Long, ByRef NumerOfRecords As Integer, ByVal TotalRecord As Integer) As Long

        Me.m_intRecordLength = RecordSize
        Me.m_intTotalTablesBytes = RecordSize * TotalRecord
        Me.m_intDBTableReceivedByte = 0
        ' Calculate data transfer in Blocks
        Me.CalculateBlockSizeAndByteToRead(True)
        NumerOfRecords = Me.m_intNofRecordsInBlock
        Return Me.m_intCalculatedBlockSize

    End Function

End Class
