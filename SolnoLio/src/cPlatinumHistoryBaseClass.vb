' Reads daily history records from a controller that keeps them in a circular buffer of MAX_DAY
' records. It works out how many records the PC still lacks, where in the controller buffer to
' start and how many bytes each request covers. Setting PCTableIndex (the index received from the
' database) and CurrentControllerTableIndex converts indexes and computes the total to read.
' CalculatedRecords then fixes offset and block size, ReadData fetches a block into conv_buf, and
' CopyData decodes it into m_objRecordsQueue while advancing the shared counters. SensorHistory is
' one such table, holding minimum, average and maximum values per day.
Imports DalnoMex
Imports System.Windows.Forms

Public MustInherit Class cPlatinumHistoryBaseClass
    Inherits cHistoryTable

    ''' <summary>
    ''' Capacity of the controller history buffer in records; the literal 80 in
    ''' CalculateControllerIndexAtFirstBufferEntry matches this value.
    ''' </summary>
    Public Const MAX_DAY As Short = 80
    ''' <summary>
    ''' Byte offset inside the controller buffer where the next read starts, set by
    ''' CalculateOffsetAndByteToRead and passed to ReadHistoryMessage.
    ''' </summary>
    Protected m_intOffset As Integer
    Private m_boolCalculateOffset As Boolean
    Protected m_boolCalculteTotalReords As Boolean
    ''' <summary>
    ''' Starts at MAX_DAY, but subclasses such as SensorHistory replace it with MAX_DAY times the
    ''' record size so it is a byte count.
    ''' </summary>
    Protected m_intControllersHistoryBufferSizeInBytes As Integer = MAX_DAY
    ''' <summary>
    ''' Running byte position of the last record consumed: it starts at the PC byte index and grows
    ''' by one record size per decoded record, and growth days are derived from it.
    ''' </summary>
    Protected m_intCalcIndexA As Long
    Protected m_intControllerBufferIndex As Long

    Sub New()
        MyBase.new()
        m_intOffset = 0
        m_boolCalculateOffset = True
        m_boolCalculteTotalReords = True
        m_intListAddedIndexes.Clear()
    End Sub

    Protected MustOverride Sub SetLanguageColumnsNames()

    Public Overrides Property CurrentControllerTableIndex As Long
        Get
            Return MyBase.CurrentControllerTableIndex

        End Get
        Set(ByVal value As Long)
            ' The base setter runs before the recalculations below, so they see the new controller
            ' index.
            Utilities.WriteLoggerFile("cPlatinumHistoryBaseClass", "CurrentControllerTableIndex", m_intControllerID, m_intTableCommandID, "Controller Index: " & value)
            MyBase.CurrentControllerTableIndex = value
            ' Runs before CalcTotalRecordsToRead because that method rescales
            ' m_intCurrentControllerIndex from records to bytes, and this calculation expects it
            ' still in records.
            CalculateControllerIndexAtFirstBufferEntry()
            ' The guard keeps the in-place record-to-byte conversion in CalcTotalRecordsToRead
            ' from running again while records remain.
            If Me.m_intTotalNofRecordsToComplete <= 0 Then
                CalcTotalRecordsToRead()
            End If
        End Set
    End Property

    Public Overrides Property PCTableIndex As Long
        Get
            If m_intTotalNofRecordsToComplete <> 0 Then
                ' While records remain, the record number is derived from the running byte
                ' position, e.g. 60 / 12 = 5; once the block is finished the stored value, which
                ' AdvancedOffsetsAndGrowthDay set to the last growth day, is returned.
                m_intCurrentPCIndex = Math.Round(m_intCalcIndexA / m_intRecordSize)
            End If

            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", "PCTableIndex", m_intControllerID, m_intTableCommandID, vbCrLf & vbTab & vbTab & "PC index received from DB: " & value)
            ' Turns a record number into the byte offset of that record's start, e.g. value 5 with
            ' a 12-byte record gives 5*12 - 12 = 48.
            m_intCurrentPCIndex = value * m_intRecordSize - m_intRecordSize
            Utilities.WriteLoggerFile("PlatinumHistoryBaseClass", "PCTableIndex", m_intControllerID, m_intTableCommandID, vbCrLf & vbTab & vbTab & "PC index calculated: " & m_intCurrentPCIndex)

            If m_intTotalNofRecordsToComplete = 0 Then
                CalcTotalRecordsToRead()
            End If
        End Set
    End Property

    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            'check if controller is out of spin and change spin accordingly
            If (Not (value Is Nothing)) AndAlso (value.Columns.Count > 0) Then

                MyBase.TableDB = value

            Else
                ' With no usable table, the first-entry index found during wrap detection becomes
                ' the starting growth day.
                If m_intControllerIndexAtFirstBufferEntry > 0 Then
                    m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
                End If

            End If

        End Set

    End Property

    Protected Sub CalculateStartGrowthDayForCollect()
    End Sub
    'this function is calculating for EVENTS the right location in the controller buffer to start reading records
    Protected Overridable Sub CalculateControllerIndexAtFirstBufferEntry()
        ' With a buffer of MAX_DAY records the ratio is the number of whole buffer lengths
        ' written, e.g. index 170 with 12-byte records gives Fix(2040 / 960) = 2, so the buffer
        ' has wrapped.
        Dim boarder As Integer = Fix(m_intCurrentControllerIndex * m_intRecordSize / m_intControllersHistoryBufferSizeInBytes)
        If boarder <> 0 Then 'then the controller buffer spun
            m_boolControllerBufferSpin = True
            ' For index 170 and border 2 this gives 170 Mod 80 + 80 * 1 = 90, the record number
            ' held at the buffer's first slot.
            m_intControllerIndexAtFirstBufferEntry = CInt((m_intCurrentControllerIndex Mod 80) + (MAX_DAY * (boarder - 1)))
            'this value can also be used to calculate the record index in the cEventHistoryRecord for the first record:
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            'set the controller buffer index according to the number of records that are left in the buffer and the current pc index
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - ((m_intCurrentControllerIndex - (m_intCurrentPCIndex / m_intRecordSize)) * m_intRecordSize)
            ' Clamped because a PC index far behind the controller makes the expression negative,
            ' e.g. PC at record 50 gives 960 - 120*12 < 0.
            If m_intControllerBufferIndex < 0 Then
                m_intControllerBufferIndex = 0
            End If
        End If
    End Sub

    Protected Overrides Sub CalculatedRecords()
        CalculateOffsetAndByteToRead()
    End Sub

    Protected Overridable Sub CalcTotalRecordsToRead()
        ' Converts the controller record count to bytes in place, so every later comparison with
        ' m_intCurrentPCIndex and the buffer size is in bytes.
        m_intCurrentControllerIndex = m_intCurrentControllerIndex * m_intRecordSize
        ' A gap larger than the buffer means older records were overwritten, so at most one full
        ' buffer is read, e.g. 2040 - 0 > 960 gives 80 records; 2040 - 1800 gives 20.
        If m_intCurrentControllerIndex - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes Then
            m_intTotalNofRecordsToComplete = m_intControllersHistoryBufferSizeInBytes / m_intRecordSize
        Else
            m_intTotalNofRecordsToComplete = (m_intCurrentControllerIndex - m_intCurrentPCIndex) / m_intRecordSize
        End If

        m_intCalcIndexA = m_intCurrentPCIndex
        ' The overall record total is kept from the first calculation and only filled when not yet
        ' set; ReadData uses it for the table's full byte length.
        If m_intTotalNofRecords <= 0 Then
            m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        End If
    End Sub

    Protected Overridable Sub CalculateOffsetAndByteToRead()
        If m_intTotalNofRecordsToComplete = 0 Then
            Exit Sub
        End If
        'messure number of total nof bytes expected in next message
        If m_intNofRecordsInBlock = 0 Then
            ' Asks the message assembly layer for a block size only when no block size exists yet.
            m_intNofRecordsInBlockSizeInBytes = CommunicationMessageAssembly.GetNumberOfRecoredsInBlock(m_intRecordSize, m_intNofRecordsInBlock, m_intTotalNofRecordsToComplete)
        End If
        'the message nof records can be larger from total records we nedd to complete
        If m_intTotalNofRecordsToComplete <= m_intNofRecordsInBlock Then
            m_intNofRecordsInBlock = m_intTotalNofRecordsToComplete
        End If
        m_intNofRecordsInBlockSizeInBytes = m_intNofRecordsInBlock * m_intRecordSize
        'calculate offset
        If m_intCurrentControllerIndex >= m_intControllersHistoryBufferSizeInBytes Then
            ' The PC fell a full buffer or more behind, so the whole buffer is read from offset 0,
            ' growth days restart from the first-entry record and the PC index jumps to the
            ' controller index.
            If Me.m_intCurrentControllerIndex - m_intCurrentPCIndex >= m_intControllersHistoryBufferSizeInBytes Then
                Me.m_intOffset = 0
                m_intControllerBufferIndex = 0
                m_intCalcIndexA = m_intControllerIndexAtFirstBufferEntry * m_intRecordSize
                m_intCurrentPCIndex = m_intCurrentControllerIndex
            Else
                ' Reads the last remaining records of the buffer, e.g. 960 - 20*12 = 720.
                m_intOffset = m_intControllersHistoryBufferSizeInBytes - (m_intTotalNofRecordsToComplete * m_intRecordSize)
            End If
        Else
            ' Before the buffer wraps, the offset is the running byte position within it.
            m_intOffset = m_intCalcIndexA Mod m_intControllersHistoryBufferSizeInBytes
        End If
        ' Tables whose type name contains NewHistoryAlarm or NewHistoryEvent get a 2-byte
        ' adjustment: at offset 0 the read grows by 2 bytes, otherwise the start moves 2 bytes
        ' further in.
        If Me.GetType.Name.Contains("NewHistoryAlarm") Or Me.GetType.Name.Contains("NewHistoryEvent") Then
            If m_intOffset = 0 Then
                m_intNofRecordsInBlockSizeInBytes = m_intNofRecordsInBlockSizeInBytes + 2
            Else
                m_intOffset = m_intOffset + 2
            End If
        End If
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

    Protected Overrides Sub SetLanguageColumns()
    End Sub

    Protected Overridable Sub AdvancedOffsetsAndGrowthDay()
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        ' The growth day is the record number reached, e.g. starting from byte 48 the first record
        ' moves the position to 60, giving day 5.
        m_objHistoryRecord.GrowthDay = m_intCalcIndexA / m_intRecordSize
        m_intControllerBufferIndex += m_intRecordSize
        m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay
        ' When the last needed record is consumed, the PC index holds that record number rather
        ' than a byte offset.
        If Me.m_intTotalNofRecordsToComplete = 0 Then
            Me.m_intCurrentPCIndex = CLng(m_objHistoryRecord.GrowthDay)
        End If
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)

    End Sub

    Protected Function RoundNumberForDisplay(ByVal value As Single, ByVal Fraction As Integer) As String
        Dim return_value As Double
        Dim int_value As Long = CLng(Fix(value))
        If value < 0 Then
            ' IIf evaluates both arguments, so RoundNumber runs either way; only a value with a
            ' fractional part takes its rounded result, and whole values keep their integer.
            return_value = CDbl(IIf(value < int_value, RoundNumber(value, Fraction), int_value))
        Else
            return_value = CDbl(IIf(value > int_value, RoundNumber(value, Fraction), int_value))
        End If

        Return String.Format(FractionFormat(Fraction), return_value)

    End Function

    Private Function FractionFormat(ByVal fraction As Integer) As String
        ' Builds a composite format with a fixed number of decimals, e.g. 2 gives "{0:0.00}" and 0
        ' or less gives "{0:0}".
        Dim frac_format As String = "{0:0"
        Dim sub_frac_format As String = ""
        For i As Integer = 0 To fraction - 1
            sub_frac_format &= "0"
        Next
        If fraction > 0 Then
            frac_format &= "."
        End If
        frac_format &= sub_frac_format & "}"
        Return frac_format
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Column names are set after the base initialisation has run.
        SetLanguageColumnsNames()
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Try

            ' A finished table reports success without contacting the controller and clears the
            ' in-progress flag.
            If AllRecordsReceived() Then
                m_boolReadingInProcess = False
                Return True
            End If

            WriteLoggerFile("cHistoryTable", "ReadData - START", CByte(m_intControllerID), CByte(m_intTableCommandID), _
                            "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")", 0, True, True)

            ' 0 To n allocates n + 1 bytes for a block of n bytes.
            ReDim conv_buf(0 To m_intNofRecordsInBlockSizeInBytes)

            ' The block length and offset come from CalculateOffsetAndByteToRead, and the last
            ' argument is the byte length of the whole table.
            If CommunicationMessageAssembly.ReadHistoryMessage(conv_buf, m_intControllerID, m_intTableCommandID, m_intNofRecordsInBlockSizeInBytes, _
                                              m_intOffset, Table_Version, m_intRecordSize, m_intRecordSize * m_intTotalNofRecords) = False Then

                ' Failure and exceptions both clear the in-progress flag and return False; success
                ' leaves the flag unchanged.
                WriteErrorToFile("cHistoryTable", "ReadData", CByte(m_intControllerID), CInt(m_intTableCommandID), "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
                m_boolReadingInProcess = False
                Return False
            Else
                WriteLoggerFile("cHistoryTable", "ReadData - END", CByte(m_intControllerID), CByte(m_intTableCommandID), _
                                "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")", 0, True, True)
                Return True
            End If

        Catch ex As Exception
            WriteErrorToFile("cHistoryTable", "ReadData", CByte(m_intControllerID), CInt(m_intTableCommandID), ex.ToString)
            m_boolReadingInProcess = False
            Return False
        End Try

    End Function


End Class

Public Class SensorHistory
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Member selectors for UpdateData; the order here differs from the minimum, average, maximum
    ''' order in which CopyData reads values.
    ''' </summary>
    Protected Enum SensorStructMembers
        Avarage
        Minimum
        Maximum
    End Enum

    Protected Structure SensorHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As Long
        Public ControllerData As ControllerHistorySensorData

        Public Sub UpdateData(ByVal MemberToUpdate As SensorStructMembers, ByVal Value As Object)
            Select Case MemberToUpdate
                Case SensorStructMembers.Avarage
                    ControllerData.AverageValue = CSng(Value)
                Case SensorStructMembers.Maximum
                    ControllerData.MaximumValue = CSng(Value)
                Case SensorStructMembers.Minimum
                    ControllerData.MinimumValue = CSng(Value)
            End Select
        End Sub

    End Structure

    Protected Structure ControllerHistorySensorData
        Public AverageValue As Single
        Public MinimumValue As Single
        Public MaximumValue As Single
    End Structure

    Sub New(ByVal TableName As String)
        MyBase.new()

        _ShowColumnsHeader = True
        m_objHistoryRecord = New SensorHistoryRecordData
        ' The record size comes from the controller data part only, not from the growth day and
        ' index fields.
        struct_size = sizeof(m_objHistoryRecord.ControllerData)

        ' Column order matches the order CopyData decodes the three values.
        m_strListDBTableColumnsNames.AddRange(New String() {"MinimumValue", "AverageValue", "MaximumValue"})


        m_strTableName = TableName
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        ' Set after m_intRecordSize because the buffer size in bytes depends on it, e.g. 80 * 12 =
        ' 960.
        m_intControllersHistoryBufferSizeInBytes = MAX_DAY * m_intRecordSize

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' Four headers are built, one more than the data columns, because the day comes first.
        m_strListLanguageColumnsNames.Add(CStr(Language("PP_Day")))
        m_strListLanguageColumnsNames.Add(CStr(Language("PP_Min")))
        m_strListLanguageColumnsNames.Add(CStr(Language("PP_Avg")))
        m_strListLanguageColumnsNames.Add(CStr(Language("PP_Max")))
        ' Both lists are cleared first, so repeated calls do not add the table name key twice.
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim sense As Single
        ' The same win_index is passed to every conversion, starting at 1.
        Dim win_index As Integer = 1
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New SensorHistoryRecordData
            ElementConverterA(conv_buf, sense, data_direction, win_index)

            m_objHistoryRecord.UpdateData(SensorStructMembers.Minimum, sense)
            ElementConverterA(conv_buf, sense, data_direction, win_index)

            m_objHistoryRecord.UpdateData(SensorStructMembers.Avarage, sense)
            ElementConverterA(conv_buf, sense, data_direction, win_index)

            m_objHistoryRecord.UpdateData(SensorStructMembers.Maximum, sense)

            ' Same counter advance as AdvancedOffsetsAndGrowthDay: one record size per record,
            ' remaining count down, growth day = byte position / record size, and at zero the PC
            ' index becomes that growth day.
            m_intCalcIndexA += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objHistoryRecord.GrowthDay = m_intCalcIndexA / m_intRecordSize
            m_intControllerBufferIndex += m_intRecordSize
            m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay
            If Me.m_intTotalNofRecordsToComplete = 0 Then
                Me.m_intCurrentPCIndex = CLng(m_objHistoryRecord.GrowthDay)
            End If
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try

            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                ' Headers come from SetLanguageColumnsNames, so that list needs at least
                ' m_intTableTotalColumns entries; if it is shorter the exception is caught and
                ' False is returned.
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames.Item(i)
            Next
            dg_display.TheDataGrid.ReadOnly = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim temp_Table As New DataTable
        ' The chart gets a copy of the grid's table, so later grid changes do not reach it; the
        ' empty DataTable created above is replaced.
        temp_Table = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(temp_Table, form_title, file_path, Me.TableCaption, 7)
        m_objChart.Language = LangCollection
        ' Chart updates are turned off before InitializeChart and ShowChart run.
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True

    End Function

End Class
