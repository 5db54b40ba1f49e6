Public Class NewHistoryAlarm
    Inherits SolnoLio.PlatinumHistoryMessages

    ''' <summary>
    ''' flag that the controller is version 3.01 or above in order to deal with the historic alarm time change
    ''' </summary>
    Dim m_boolPlatinumVersion301AndUp As Boolean

    Const MAX_ALARMS As Integer = 250 'XLT2 has 1024 alarms - cannot read them all in one block
    Sub New()
        MyBase.New(MAX_ALARMS) 'override the basic table definitions, set the number of records to be read, i.e. all
        m_strTableName = "Alarms"
        m_intTableCommandID = 87 'HISTORY_CMD_ALRM

        ' The column list is replaced before CreateHistoryDBTable, which builds the table from it.
        ' RecordIndex has no header key.
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Message", "GrowthDay", "Time"})
        Me.CreateHistoryDBTable()

        m_strListTableColumnsHeaderKeys.AddRange(New String() {"PP_Massage", "PP_Day", "PP_Time"})

    End Sub
    ''' <summary>
    ''' This Controller was version 3.01 or above in order to have time in DOS format
    ''' </summary>
    Public Property PlatinumVersion301AndUp() As Object
        Get
            Return m_boolPlatinumVersion301AndUp
        End Get
        Set(ByVal value As Object)
            ' The Object value is converted to Boolean here, so a value that cannot convert
            ' throws.
            m_boolPlatinumVersion301AndUp = value
        End Set
    End Property


    ''' <summary>
    ''' Add Date to the DB using the Language alarm string
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue 'get the parsed controller data class from queue

        'add the record into the DB
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.ControllerData.Day
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)
        m_objTableRecordToAdd("Message") = GetAlaramMessage(m_objQueueRecord.ControllerData.Source, "Alarm_List_")

        ' The flag must be set before records are added, because it decides whether Time is read
        ' as DOS format or as seconds.
        If m_boolPlatinumVersion301AndUp Then
            'this controller was version 3.01 or above in order to have time in DOS format

            m_objTableRecordToAdd("Time") = DalnoMex.Utilities.FromDosTimeFormatToTime(m_objQueueRecord.ControllerData.Time, DalnoMex.Date_Part.Time)
        Else
            m_objTableRecordToAdd("Time") = DalnoMex.Utilities.FromNumToTime_sec(m_objQueueRecord.ControllerData.Time)
        End If

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Returns a new instance on each call, so every record gets its own data object.
    ''' </summary>
    Private Function GetControllerAlarmDataObject() As Object
        Dim obj

        If Table_Version = 1 Then
            'the controller return a single type
            obj = New AlarmControllerDataSingle
        Else
            obj = New AlarmControllerDataShort
        End If

        Return obj
    End Function
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects) 'Specific Table Initiation 
        ControllerData = Me.GetControllerAlarmDataObject

        'The alarm table is different from the standard history table, in that the "offset" counts bytes and not record numbers
        'since the index refers to a single alarm message, there could be more than one alarm per history record
        'the buffer size to receive the raw alarms is the NOF records multiplied by the alarm size (rather than the history size)
        'thus, it is assigned to the variable in this class

        m_intControllersHistoryBufferSizeInBytes = MAX_ALARMS * m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        'some controllers use one type for the alarm others use another
        Dim dummy As Byte
        Dim control_value As Int16
        Dim Time As Single

        Try
            Dim length As Integer = 3
            If m_intOffset <> 0 Then length = 1
            For i As Byte = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New SolnoLio.PlatinumHistoryMessages.MessagesHistoryRecordData(Me.GetControllerAlarmDataObject)

                ' For the first block (offset 0) each element is converted with length 3; later
                ' blocks use length 1.
                DalnoMex.Utilities.ElementConverterA(conv_buf, dummy, data_direction, length)
                DalnoMex.Utilities.ElementConverterA(conv_buf, dummy, data_direction, length)

                ' The field order here must match the alarm data classes below: two skipped bytes,
                ' source, code, then time.
                DalnoMex.Utilities.ElementConverterA(conv_buf, control_value, data_direction, length)
                m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_source, control_value)

                DalnoMex.Utilities.ElementConverterA(conv_buf, control_value, data_direction, length)
                m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_code, control_value)


                ' Time is a Single for table version 1 and an Int16 otherwise. This test must
                ' agree with GetControllerAlarmDataObject.
                If Table_Version = 1 Then
                    DalnoMex.Utilities.ElementConverterA(conv_buf, Time, data_direction, length)
                    m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_time, Time)
                Else
                    DalnoMex.Utilities.ElementConverterA(conv_buf, control_value, data_direction, length)
                    m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_time, control_value)
                End If

                ' This is called once per record, after all of its fields have been converted.
                Me.AdvancedOffsetsAndGrowthDay()

            Next
        Catch ex As Exception
            ' The exception is logged and rethrown with its stack trace kept.
            Debug.WriteLine(ex.ToString)
            Throw
        End Try
    End Sub

    Protected Class AlarmControllerDataSingle
        Inherits SolnoLio.PlatinumHistoryMessages.MessagesControllerData

        Public dummy As Int16
        Public Source As Int16 'House = 6
        Public Time As Single

    End Class

    Protected Class AlarmControllerDataShort
        Inherits SolnoLio.PlatinumHistoryMessages.MessagesControllerData

        Public dummy As Int16
        Public Source As Int16 'house = 6
        Public Time As Int16

    End Class


End Class

#Region "Event"
Public Class NewHistoryEvent
    Inherits SolnoLio.PlatinumHistoryMessages

    Const MAX_EVENTS As Integer = 999
    Sub New()

        ' The event layout is fixed, so one data class is used for every table version.
        MyBase.New(New EventControllerData, MAX_EVENTS) 'override the basic table definitions, set the number of records to be read, i.e. all

        m_intTableCommandID = 91 ' HISTORY_CMD_EVNT
        m_strTableName = "Table Of Events"

        m_strListTableColumnsHeaderKeys.AddRange(New String() {"PP_Massage", "PP_Day", "PP_Time"})
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Message", "GrowthDay", "Time"})
        Me.CreateHistoryDBTable()
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue 'get the parsed controller data class from queue

        'add the record into the DB
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.ControllerData.Day

        ' Str adds a leading space to non-negative numbers and Trim removes it. For example,
        ' Source 5 gives the key "PP_H_Event5".
        m_objTableRecordToAdd("Message") = Me.Language("PP_H_Event" & Trim(Str(m_objQueueRecord.ControllerData.Source)))

        m_objTableRecordToAdd("Time") = DalnoMex.Utilities.FromNumToTime_sec(m_objQueueRecord.ControllerData.Time)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim control_source As Byte
        Dim dummy As Int16
        Dim Time As Single
        Dim length As Integer = 3

        If m_intOffset <> 0 Then length = 1
        Try
            For i As Byte = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New SolnoLio.PlatinumHistoryMessages.MessagesHistoryRecordData(New EventControllerData)


                DalnoMex.Utilities.ElementConverterA(conv_buf, control_source, data_direction, length)
                m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_source, control_source)

                ' The second byte is read into the same variable and is not passed on, so it only
                ' moves the buffer position.
                DalnoMex.Utilities.ElementConverterA(conv_buf, control_source, data_direction, length)

                DalnoMex.Utilities.ElementConverterA(conv_buf, dummy, data_direction, length)
                m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_code, dummy)


                DalnoMex.Utilities.ElementConverterA(conv_buf, Time, data_direction, length)
                m_objHistoryRecord.UpdateData(SolnoLio.PlatinumHistoryMessages.MessagesStructMember.control_err_time, Time)

                Me.AdvancedOffsetsAndGrowthDay()
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
            Throw
        End Try
    End Sub

    Protected Class EventControllerData

        Inherits SolnoLio.PlatinumHistoryMessages.MessagesControllerData

        ''' <summary>
        ''' The field order is source byte, skipped byte, then time.
        ''' </summary>
        Public Source As Byte
        Public dummy As Byte
        Public Time As Single

    End Class

End Class

#End Region 'Event

Public Structure HistoryViewItemsDefinition_Struct

    Public ItemSelected As DalnoMex.YES_NO
    Public ItemType As HISTORY_VIEW_ITEMS
    Public ItemName As String
    Public ItemLanguageName As String
    Public ItemTypeGroup As HISTORY_VIEW_ITEMS_GROUP
    Private Divider As Object
    Private Convertor As ValueConvertor
    Private itemValue As Object
    Private NAValue As Integer
    ''' <summary>
    ''' Structure semantics apply, so the converter is set only on the instance this is called on.
    ''' </summary>
    Public Sub SetConvertor(ByVal PointerToConvertor As ValueConvertor)
        Convertor = PointerToConvertor
    End Sub
    ''' <summary>
    ''' Call this after ItemTypeGroup is set and before Value is assigned, or Divider stays Nothing.
    ''' Because this is a Structure, calling it on a copy leaves the original unchanged.
    ''' </summary>
    Public Sub SetDivider()
        Select Case ItemTypeGroup
            Case HISTORY_VIEW_ITEMS_GROUP.CO2
                Me.Divider = 10.0#
                Me.NAValue = 1000
            Case HISTORY_VIEW_ITEMS_GROUP.PH
                Me.Divider = 10.0#
                Me.NAValue = -10
            Case HISTORY_VIEW_ITEMS_GROUP.PERCENT_RH, HISTORY_VIEW_ITEMS_GROUP.PERCENT_CO2
                Me.Divider = 1
                Me.NAValue = -1
            Case HISTORY_VIEW_ITEMS_GROUP.PERCENT
                Me.Divider = 1
                Me.NAValue = 100
            Case Else
                Me.Divider = 1
        End Select
    End Sub

    Public Property Value() As Object
        Get
            Return Me.itemValue
        End Get
        Set(ByVal value As Object)
            ' A raw value equal to NAValue is shown as "---", except for growth day and history
            ' time. In the Case Else group NAValue keeps its default of 0, so a raw 0 also shows
            ' "---".
            If value = Me.NAValue And Not (Me.ItemType = HISTORY_VIEW_ITEMS.GROWTH_DAY Or Me.ItemType = HISTORY_VIEW_ITEMS.HISTORY_TIME) Then 'Means Empty ,"N/A"
                Me.itemValue = "---"
            ElseIf Me.Convertor Is Nothing Then
                ' For example, CO2 raw 4500 / 10 gives 450, and pH raw 72 / 10 gives 7.2.
                Me.itemValue = value / Me.Divider
            Else
                Me.itemValue = Me.Convertor.Invoke(value / Me.Divider)
            End If

        End Set
    End Property


End Structure
