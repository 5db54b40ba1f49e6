' Two history table classes turn controller record blocks into rows of a DataTable, one for alarms
' and one for events, and a structure scales values for a history graph. In each class, CopyData
' decodes m_intNofRecordsInBlock records from conv_buf into MessagesHistoryRecordData objects by
' reading their fields in a fixed order. AddReceivedRecordToDB then dequeues one queued record per
' call and maps its fields onto a new row. InitializeTable must run first, because it names the
' columns those rows write to and creates the table. HistoryViewItemsDefinition_Struct divides a
' raw value by a per-group divider and shows a per-group sentinel value as "---".
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

''' <summary>
''' Alarm history with up to MAX_ALARMS records, stored in table "Alarms" and requested with command
''' ID 88.
''' </summary>
Public Class NewHistoryAlarm
    Inherits PlatinumHistoryMessages

    Protected Class AlarmControllerData
        Inherits MessagesControllerData
        Public Source As Short
        Public Status As Byte
        Public dummy As Byte
        Public DayOff As Short
        Public TimeOff As Single
        Public Time As Single

    End Class

    ''' <summary>
    ''' Passed to the base constructor together with a fresh AlarmControllerData.
    ''' </summary>
    Const MAX_ALARMS As Integer = 250

    Sub New()
        MyBase.New(New AlarmControllerData, MAX_ALARMS)

        ' AddReceivedRecordToDB compares against this exact name; under any other name its rows
        ' get only RecordIndex.
        m_strTableName = "Alarms"
        m_intTableCommandID = 88
        m_strListTableColumnsHeaderKeys.AddRange(New String() _
                                               {"AlarmHistoryColumnsHeader1", "AlarmHistoryColumnsHeader2",
                                                "AlarmHistoryColumnsHeader3", "AlarmHistoryColumnsHeader4",
                                                "AlarmHistoryColumnsHeader5"})

    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Every added RecordIndex is also kept in m_intListAddedIndexes, in the order the records
        ' were dequeued.
        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)

        If m_strTableName = "Alarms" Then

            m_objTableRecordToAdd.Item("Message") = GetAlaramMessage(CInt(m_objQueueRecord.controllerdata.Source), "Alarm_List_")

            m_objTableRecordToAdd.Item("AlarmOnDay") = m_objQueueRecord.controllerdata.Day

            m_objTableRecordToAdd("AlarmOnTime") = FromNumToTime_sec(m_objQueueRecord.controllerdata.Time)

            ' A DayOff of 0 shows as "---", and 12 shows as 12. IIf evaluates both branches, so on
            ' the next line FromNumToTime_sec also runs on a TimeOff of -1.0.
            m_objTableRecordToAdd("AlarmOffDay") = IIf(m_objQueueRecord.controllerdata.DayOff = 0,
                                                        "---", m_objQueueRecord.controllerdata.DayOff)
            m_objTableRecordToAdd("AlarmOffTime") = IIf(m_objQueueRecord.controllerdata.TimeOff = -1.0,
                                                   "---", FromNumToTime_sec(m_objQueueRecord.controllerdata.TimeOff))


        End If ' If (Me.m_strTableName = "Alarms" )
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub


    Public Overrides Sub InitializeTable(TablePreferncesSet As Object,
                       Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' These names must match the column keys written in AddReceivedRecordToDB. They are added
        ' after the base initialisation and before CreateHistoryDBTable.
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex",
            "Message", "AlarmOnDay", "AlarmOnTime", "AlarmOffDay", "AlarmOffTime"})
        Me.CreateHistoryDBTable()
        m_dtObjTableDB.TableName = Me.m_strTableName
        SetLanguageColumnsNames()

    End Sub

    ''' <summary>
    ''' The order of the ElementConverterA calls is the record layout in conv_buf: byte, byte, short
    ''' number, short source, short dayoff, single time, single timeoff. Reordering them shifts
    ''' every later field. The two leading bytes are read but never passed to UpdateData. intcell is
    ''' 3 when m_intOffset is zero and 1 otherwise.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim byte_value As Byte
        Dim short_value As Short
        Dim single_value As Single
        Dim intcell As Integer = 3
        If (m_intOffset <> 0) Then intcell = 1
        Try

            For i As Byte = 0 To m_intNofRecordsInBlock - 1

                m_objHistoryRecord = New MessagesHistoryRecordData(New AlarmControllerData())
                ElementConverterA(conv_buf, byte_value, data_direction, intcell)

                ElementConverterA(conv_buf, byte_value, data_direction, intcell)
                ElementConverterA(conv_buf, short_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_Number, short_value)
                ElementConverterA(conv_buf, short_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_source, short_value)
                ElementConverterA(conv_buf, short_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_dayoff, short_value)
                ElementConverterA(conv_buf, single_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_time, single_value)
                ElementConverterA(conv_buf, single_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_timeoff, single_value)

                ' Runs once per decoded record, after its last field and before the next record
                ' object is created.
                AdvancedOffsetsAndGrowthDay()


            Next

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its stack trace kept,
            ' after it has been logged.
            Debug.WriteLine(ex.ToString)
            Throw
        End Try

    End Sub

End Class


''' <summary>
''' Event history with up to MAX_EVENTS records, stored in table "Table Of Events" and requested
''' with command ID 92.
''' </summary>
Public Class NewHistoryEvent
    Inherits PlatinumHistoryMessages

    Protected Class EventControllerData
        Inherits MessagesControllerData
        Public Source As Byte
        Public Number As Byte
        Public Time As Single

    End Class

    Const MAX_EVENTS As Integer = 999
    Sub New()
        MyBase.New(New EventControllerData, MAX_EVENTS)

        m_intTableCommandID = 92
        m_strTableName = "Table Of Events"

        m_strListTableColumnsHeaderKeys.AddRange(New String() {"EventsHistoryColumnsHeader0", _
                                    "EventsHistoryColumnsHeader1", "EventsHistoryColumnsHeader2"})

    End Sub
    ''' <summary>
    ''' Unlike the alarm version, this has no table-name check, so every dequeued record gets Day,
    ''' Message and Time.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)

        m_objTableRecordToAdd("Day") = m_objQueueRecord.controllerdata.Day

        ' The text is looked up from both Source and Number under the key prefix "PPE_Event_list".
        m_objTableRecordToAdd.Item("Message") = GetEventMessage(CInt(m_objQueueRecord.controllerdata.Source), m_objQueueRecord.controllerdata.Number, "PPE_Event_list")
        m_objTableRecordToAdd("Time") = FromNumToTime_sec(m_objQueueRecord.controllerdata.Time)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object,
                   Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' RecordIndex, Message, Day and Time are the keys that AddReceivedRecordToDB writes.
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", _
            "Message", "Day", "Time"})


        Me.CreateHistoryDBTable()
        m_dtObjTableDB.TableName = Me.m_strTableName

        SetLanguageColumnsNames()
    End Sub


    ''' <summary>
    ''' Layout per event record: byte number, byte last, short source, single time. Here every field
    ''' read is stored through UpdateData.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim byte_value As Byte
        Dim short_value As Short
        Dim single_value As Single
        Dim intcell As Integer = 3
        If (m_intOffset <> 0) Then intcell = 1
        Try
            For i As Byte = 0 To m_intNofRecordsInBlock - 1

                m_objHistoryRecord = New MessagesHistoryRecordData(New EventControllerData)

                ElementConverterA(conv_buf, byte_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_Number, byte_value)

                ElementConverterA(conv_buf, byte_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_Last, byte_value)

                ElementConverterA(conv_buf, short_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_source, short_value)


                ElementConverterA(conv_buf, single_value, data_direction, intcell)
                m_objHistoryRecord.UpdateData(MessagesStructMember.DD_time, single_value)
                AdvancedOffsetsAndGrowthDay()

            Next
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
            Throw
        End Try

    End Sub

End Class
'Generic Graph
Public Structure HistoryViewItemsDefinition_Struct
    ''' <summary>
    ''' As a Structure this is copied on assignment, so calling SetConvertor or SetDivider on a copy
    ''' leaves the original unchanged.
    ''' </summary>
    Dim ItemSelected As YES_NO
    Dim ItemType As HISTORY_VIEW_ITEMS
    'Use for graphPerformance 
    Dim ItemName As String
    Dim ItemLanguageName As String
    Dim ItemTypeGroup As HISTORY_VIEW_ITEMS_GROUP
    Private Divider As Object
    Private Convertor As ValueConvertor
    Private itemValue As Object
    ''' <summary>
    ''' The value that Value displays as "---". Groups that fall to Case Else keep whatever NAValue
    ''' already holds, which is 0 in a new instance.
    ''' </summary>
    Private NAValue As Integer
    Public Sub SetConvertor(PointerToConvertor As ValueConvertor)
        Convertor = PointerToConvertor
    End Sub
    ''' <summary>
    ''' Call this after ItemTypeGroup is set and before Value is assigned, because the Value setter
    ''' divides by Divider and compares against NAValue.
    ''' </summary>
    Public Sub SetDivider()

        Select Case ItemTypeGroup
            Case Belrirel.HISTORY_VIEW_ITEMS_GROUP.PRESSURES
                Divider = 10.0
                NAValue = 1000
            Case Belrirel.HISTORY_VIEW_ITEMS_GROUP.ENGINE_TRIM_GC
                Divider = 10.0
                NAValue = -10
            Case Belrirel.HISTORY_VIEW_ITEMS_GROUP.SLS, Belrirel.HISTORY_VIEW_ITEMS_GROUP.DPF
                Divider = 1
                NAValue = -1
            Case Belrirel.HISTORY_VIEW_ITEMS_GROUP.SETUP_PARAMS
                Divider = 1
                NAValue = -10
            Case Belrirel.HISTORY_VIEW_ITEMS_GROUP.ENGINE_TRIM_RACK
                Divider = 1
                NAValue = -10

            Case Else
                Divider = 1
        End Select

    End Sub
    ''' <summary>
    ''' For example, in PRESSURES a raw 253 is stored as 25.3 and a raw 1000 as "---". In
    ''' ENGINE_TRIM_GC a raw -10 gives "---" and 125 gives 12.5.
    ''' </summary>
    Property Value As Object
        Get
            Return Me.itemValue
        End Get
        Set(value As Object)
            ' GROWTH_DAY and HISTORY_TIME items are never replaced by "---", even when the value
            ' equals NAValue. The And operator evaluates all three comparisons.
            If ((value = Me.NAValue) And ((Me.ItemType <> HISTORY_VIEW_ITEMS.GROWTH_DAY) _
                And (Me.ItemType <> HISTORY_VIEW_ITEMS.HISTORY_TIME))) Then
                Me.itemValue = "---"
            Else
                If Me.Convertor Is Nothing Then
                    Me.itemValue = value / Me.Divider
                Else
                    ' The convertor receives the value after division, so in PRESSURES a raw 253
                    ' reaches it as 25.3.
                    Me.itemValue = Me.Convertor(value / Me.Divider)
                End If
            End If
        End Set
    End Property
End Structure
