' Reads a controller's history-message ring buffer and turns it into grid rows and message text,
' and also holds the controller settings and unit conversions used by the controller table
' classes. PlatinumHistoryMessages takes its record size from a controller data object. Its
' overrides PCTableIndex, CalculateControllerIndexAtFirstBufferEntry and
' AdvancedOffsetsAndGrowthDay keep the PC-side index, the buffer offsets and the record queue in
' step. GetAlaramMessage and GetEventMessage build display text from numeric codes.
' SetLanguageColumnsNames, SetRowsAndColsNum and PrepareGridForDisplay label and lay out a grid
' fed from the database table. cPlatinumTable, cRFS6Table and cRSW2Table extend cTable with
' controller state kept in plain properties, and cPlatinumTable also converts pressure and air
' weight between stored and viewed units.
Imports System.Data
Imports System.Windows.Forms
Imports DalnoMex

''' <summary>
''' Positions are kept in two units. The PC index and the buffer offsets count bytes, while the
''' records counter and the controller index count records. Dividing or multiplying by
''' m_intRecordSize converts between the two.
''' </summary>
Public Class PlatinumHistoryMessages
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Looked up by key in GetAlaramMessage and assigned through AlarmLangCollection. An alarm
    ''' lookup made before it is set throws NullReferenceException.
    ''' </summary>
    Private m_objAlarmLanguage As MyCol

    ''' <summary>
    ''' Reset from a byte index in the PCTableIndex setter and raised by one for each queued record.
    ''' Each queued record gets its value as RecordIndex.
    ''' </summary>
    Private m_intRecordsCounter As Integer

    ''' <summary>
    ''' Capacity of the controller's ring buffer in records. Multiplied by the record size it gives
    ''' the buffer size in bytes, and it is also the modulus when locating the first buffer entry.
    ''' </summary>
    Protected m_intMaxNumberOfMessages As Integer

    ''' <summary>
    ''' Declares only Day, so an instance of it can take UpdateData's Day case and no other member.
    ''' </summary>
    Protected Class MessagesControllerData

        Public Day As Short

    End Class

    ''' <summary>
    ''' The alias members reuse the six base values, so every naming scheme lands in the same
    ''' UpdateData branch. For example, DD_dayoff equals DayOff (3) and DD_Last equals Day (2).
    ''' </summary>
    Protected Enum MessagesStructMember
        Number = 0
        Source
        Day
        DayOff
        Time
        TimeOff
        ' Names of Ralsator NewHistoryAlarm/NewHistoryEvent.
        control_err_source = Source
        control_err_code = Number
        control_err_time = Time
        ' Names of Belrirel's history messages (VelvonoGlobals).
        DD_Number = Number
        DD_source = Source
        DD_dayoff = DayOff
        DD_time = Time
        DD_timeoff = TimeOff
        DD_Last = Day
    End Enum

    ''' <summary>
    ''' The wrapped controller object is reached by late binding, so any object exposing members
    ''' with these names can be held.
    ''' </summary>
    Protected Structure MessagesHistoryRecordData
        Public RecordIndex As Integer
        Public ControllerData As Object

        Sub New(ByVal objControllerData As Object)

            ControllerData = objControllerData

        End Sub

        ''' <summary>
        ''' Each assignment is late-bound and converts Value to the member's type at run time. A
        ''' value that cannot convert, or an object lacking that member, throws.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As MessagesStructMember, ByVal Value As Object)

            Select Case MemberToUpdate

                Case MessagesStructMember.Day
                    ControllerData.Day = Value
                Case MessagesStructMember.DayOff
                    ControllerData.DayOff = Value
                Case MessagesStructMember.Number
                    ControllerData.Number = Value
                Case MessagesStructMember.Source
                    ControllerData.Source = Value
                Case MessagesStructMember.Time
                    ControllerData.Time = Value
                Case MessagesStructMember.TimeOff
                    ControllerData.TimeOff = Value

            End Select

        End Sub

    End Structure

    ''' <summary>
    ''' Translated in order by SetLanguageColumnsNames. Because a blank name is placed first, key n
    ''' labels grid column n + 1.
    ''' </summary>
    Protected m_strListTableColumnsHeaderKeys As New List(Of String)

    ''' <summary>
    ''' Of the three constructors, this one alone sizes records at once. The record size comes from
    ''' the controller data object, and the buffer size is MaxMessages times that, e.g. 200 messages
    ''' of 12 bytes give 2400 bytes.
    ''' </summary>
    Public Sub New(ControllerData As Object, MaxMessages As Integer)

        _ShowColumnsHeader = True

        m_objHistoryRecord = New MessagesHistoryRecordData(ControllerData)

        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        m_strListDBTableColumnsNames.Clear()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intRecordsCounter = 0
        m_intMaxNumberOfMessages = MaxMessages
        m_intControllersHistoryBufferSizeInBytes = MaxMessages * m_intRecordSize

        m_boolUseGraph = False

    End Sub

    ''' <summary>
    ''' Leaves the message limit, record size and buffer size unset. The ControllerData setter
    ''' computes the buffer size from whatever limit is in place when it runs, so set the limit
    ''' before assigning ControllerData.
    ''' </summary>
    Public Sub New()
        _ShowColumnsHeader = True

        m_strListDBTableColumnsNames.Clear()
        select_last_row = True

        m_intRecordsCounter = 0

        m_boolUseGraph = False

    End Sub

    ''' <summary>
    ''' Stores the limit first so that a later ControllerData assignment can derive the buffer size
    ''' in bytes from it.
    ''' </summary>
    Public Sub New(MaxMessages As Integer)
        _ShowColumnsHeader = True

        m_strListDBTableColumnsNames.Clear()
        select_last_row = True

        m_intRecordsCounter = 0

        m_intMaxNumberOfMessages = MaxMessages

    End Sub

    ''' <summary>
    ''' Builds a new history record, so RecordIndex restarts at the structure default of 0. Record
    ''' and buffer sizes are then recomputed from the new object.
    ''' </summary>
    Protected WriteOnly Property ControllerData() As Object

        Set(value As Object)

            m_objHistoryRecord = New MessagesHistoryRecordData(value)

            struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
            m_intRecordSize = struct_size
            m_intControllersHistoryBufferSizeInBytes = m_intMaxNumberOfMessages * m_intRecordSize

        End Set

    End Property

    Public Overrides Property PCTableIndex() As Long

        Get

            ' While records are pending, the getter derives the index from the running byte
            ' offset, e.g. offset 360 with 12-byte records gives 30. Once nothing is pending, it
            ' returns the stored value unchanged.
            If m_intTotalNofRecordsToComplete Then

                m_intCurrentPCIndex = m_intCalcIndexA / m_intRecordSize

            End If

            Return m_intCurrentPCIndex

        End Get

        Set(value As Long)

            Utilities.WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex", m_intControllerID, m_intTableCommandID, "PC index received from DB: " & value, 0, True, False, "", False, False)

            m_intCurrentPCIndex = value

            ' The quotient is a Double converted to Integer, which rounds half to even rather than
            ' truncating, e.g. a byte index of 30 with 12-byte records gives 2.5, stored as 2.
            m_intRecordsCounter = value / m_intRecordSize

            Utilities.WriteLoggerFile("PlatinumHistoryMessages", "PCTableIndex", m_intControllerID, m_intTableCommandID, "Records Counter: " & m_intRecordsCounter, 0, True, False, "", False, False)

            ' Recounts the pending records only when no read is in progress, so setting the index
            ' mid-read leaves the current count alone.
            If m_intTotalNofRecordsToComplete = 0 Then CalcTotalRecordsToRead()

        End Set

    End Property

    Public Overrides Property AlarmLangCollection() As MyCol

        Get
            Return m_objAlarmLanguage
        End Get
        Set(value As MyCol)
            m_objAlarmLanguage = value
        End Set

    End Property

    ''' <summary>
    ''' Finds where the PC's unread records begin once the controller has filled its ring buffer at
    ''' least once.
    ''' </summary>
    Protected Overrides Sub CalculateControllerIndexAtFirstBufferEntry()

        ' Counts how many whole buffers the controller has written. For example, with 100 records
        ' of 10 bytes (a 1000-byte buffer) and controller index 250, MultiSize = Fix(2500 / 1000)
        ' = 2.
        Dim MultiSize As Integer = Fix(m_intCurrentControllerIndex * m_intRecordSize / m_intControllersHistoryBufferSizeInBytes)

        ' Below one full buffer nothing is set here, and the spin flag and indexes keep their
        ' earlier values.
        If MultiSize Then

            m_boolControllerBufferSpin = True

            ' By Mod and multiply precedence this is (250 Mod 100) + 100 × 1 = 150. In general it
            ' works out to the controller index minus the capacity, which is the oldest record
            ' still held.
            m_intControllerIndexAtFirstBufferEntry = m_intCurrentControllerIndex Mod m_intMaxNumberOfMessages + m_intMaxNumberOfMessages * (MultiSize - 1)

            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry

            ' The unread count in records is taken back from the buffer's end. With a PC index of
            ' 2200 bytes there are 250 − 220 = 30 unread records, so the offset is 1000 − 300 =
            ' 700.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - (m_intCurrentControllerIndex - m_intCurrentPCIndex / m_intRecordSize) * m_intRecordSize

            ' When more records are unread than the buffer holds, reading starts at offset 0, e.g.
            ' a PC index of 0 gives 1000 − 2500 = −1500, clamped to 0.
            If m_intControllerBufferIndex < 0 Then

                m_intControllerBufferIndex = 0

            End If

        End If

    End Sub

    ''' <summary>
    ''' The low byte of the code selects the text, and the high byte, when non-zero, replaces the
    ''' text's '#' placeholder.
    ''' </summary>
    Protected Function GetAlaramMessage(ByVal AlarmCode As Integer, ByVal MessageKeyPrefix As String) As String

        Dim msgIndexStart As Integer
        Dim errNumber As String
        Dim errMessage As String

        ' Code 0 gets a fixed placeholder without any lookup. It has no '#', so it is returned as
        ' is.
        If (AlarmCode = 0) Then

            errMessage = "....."

        Else

            ' Str puts a leading space before a positive number and Trim removes it, so the key is
            ' the prefix plus digits. For example, code 773 (3 × 256 + 5) looks up the prefix
            ' followed by "5".
            errMessage = m_objAlarmLanguage(MessageKeyPrefix & Trim(Str(AlarmCode And 255)))

        End If


        msgIndexStart = InStr(errMessage, "#")

        ' The first '#' is replaced by the high byte, e.g. with 773 the text "Relay # on" becomes
        ' "Relay 3 on". With a zero high byte the '#' is simply dropped, and text without '#' is
        ' returned unchanged.
        If msgIndexStart > 0 Then

            errNumber = Left(errMessage, msgIndexStart - 1)

            If Fix(AlarmCode / 256) <> 0 Then

                errNumber = errNumber & (Fix(AlarmCode / 256))

            End If

            errNumber = errNumber & Right(errMessage, Len(errMessage) - msgIndexStart)

            errMessage = errNumber

        End If

        Return errMessage

    End Function

    ''' <summary>
    ''' Unlike alarms, the text comes from Language, the number arrives from the caller, and the '#'
    ''' is kept with a space before it.
    ''' </summary>
    Protected Function GetEventMessage(ByVal EventCode As Integer, ByVal Number As String, ByVal MessageKeyPrefix As String) As String

        Dim eventMessage As String

        eventMessage = Language(MessageKeyPrefix & Trim(EventCode.ToString))


        ' For codes 42 and 43, Number is shown as its two nibbles joined by a dot: "35" gives (35
        ' And 240) / 16 = 2 and 35 And 15 = 3, so "2.3". A non-numeric Number throws here.
        If (EventCode = 42 Or EventCode = 43) Then

            Number = (Number And 240) / 16 & "." & (Number And 15)

        End If

        Dim msgIndexStart As Integer
        Dim errEventMessage As String

        msgIndexStart = InStr(eventMessage, "#")

        ' The first '#' is replaced by " #" plus the number, e.g. "Version# set" with "2.3" gives
        ' "Version #2.3 set".
        If msgIndexStart > 0 Then

            errEventMessage = Left(eventMessage, msgIndexStart - 1)

            errEventMessage = errEventMessage & " #" & Number
            errEventMessage = errEventMessage & Right(eventMessage, Len(eventMessage) - msgIndexStart)

            eventMessage = errEventMessage

        End If

        Return eventMessage

    End Function

    ''' <summary>
    ''' Both lists are cleared before refilling, so repeated calls do not accumulate. The leading
    ''' empty entry leaves grid column 0 with a blank header, and the list is filed under the table
    ''' name.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add("")
        For rowIndex = 0 To m_strListTableColumnsHeaderKeys.Count - 1

            m_strListLanguageColumnsNames.Add(Language(m_strListTableColumnsHeaderKeys(rowIndex)))

        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    ''' <summary>
    ''' Each call accounts for one record. It moves both byte offsets forward one record, lowers the
    ''' pending count, numbers the record and queues it. When the pending count reaches zero, the PC
    ''' index is overwritten, and the PCTableIndex getter then stops recomputing it.
    ''' </summary>
    Protected Overrides Sub AdvancedOffsetsAndGrowthDay()

        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_intControllerBufferIndex += m_intRecordSize

        m_intRecordsCounter += 1

        m_objHistoryRecord.RecordIndex = m_intRecordsCounter

        If m_intTotalNofRecordsToComplete = 0 Then

            m_intCurrentPCIndex = m_intCurrentControllerIndex

        End If

        m_objRecordsQueue.Enqueue(m_objHistoryRecord)

    End Sub

    ''' <summary>
    ''' m_intTableTotalColumns comes from SetRowsAndColsNum, so that must run first. A column count
    ''' above the number of header names runs past the header list.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        For col_num = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns.Item(col_num).HeaderText = m_strListLanguageColumnsNames(col_num)

        Next

        dg_display.TheDataGrid.ReadOnly = True

        ' Set after the loop so that column 1's left alignment replaces the centring it got inside
        ' the loop.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft

        Return True

    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' DataTable.Copy builds a separate table with the same schema and rows, so whatever
        ' dg_table does with it leaves m_dtObjTableDB untouched.
        dg_table.Copy(m_dtObjTableDB.Copy)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' Both counts come straight from the database table, so it must be loaded before this
        ' call.
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count


    End Sub

End Class

''' <summary>
''' Controller state is held in plain properties with no checks beyond FeedInventory's Nothing test.
''' The grid overrides do nothing, and PrepareGridForDisplay returns the Boolean default False.
''' </summary>
Public Class cPlatinumTable
    Inherits cTable

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    ''' <summary>
    ''' Signature of the relay text lookup that is stored through SetRelayLanguageGetStringFunction
    ''' and invoked by the default property.
    ''' </summary>
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String

    Protected m_objDtForDownGrid As DataTable

    Protected m_enumVentMode As VentMode

    Protected m_intSetTemperature As Short

    Protected m_enumPressureCardFailed As YES_NO

    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single

    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single

    Protected m_enumArrayRelayStatus() As RelayStatus

    Protected m_arrayAnalogOutputs() As Object
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)

    Protected m_boolPlatinumVersion301AndUp As Boolean

    Protected m_boolArmControllerType As Boolean

    Protected _HumiditySensorsStatus() As EXIST_STATUS
    Protected _NofAnalogInputCards As Integer

    Protected _RelaysCardInfo As List(Of Object)

    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate

    'For Platinum 3.0
    Protected m_boolFeedCycleInCycle As Boolean

    Protected m_enumCurveSelector As Integer

    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As YES_NO
    Protected m_enumTunnelVentilation As YES_NO

    Protected m_enumLevelControl As Integer

    Protected m_intGrowingZone As Byte

    Protected m_intNumberOfSilos As Byte

    Protected m_boolSiloSelected As Boolean

    Protected m_enumListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)

    Protected m_boolRePaint As Boolean

    Public Property RePaint() As Boolean

        Get
            Return m_boolRePaint
        End Get
        Set(value As Boolean)
            m_boolRePaint = value
        End Set

    End Property

    Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)

        Get
            Return m_enumListRelaySwitchCardType
        End Get

        Set(value As List(Of SWITCHED_CARD_TYPE))
            m_enumListRelaySwitchCardType = value
        End Set

    End Property

    Public Property SiloSelected() As Boolean

        Get
            Return m_boolSiloSelected
        End Get
        Set(value As Boolean)
            m_boolSiloSelected = value
        End Set

    End Property

    Public Property NumberOfSilos() As Byte

        Get
            Return m_intNumberOfSilos
        End Get
        Set(value As Byte)
            m_intNumberOfSilos = value
        End Set

    End Property

    Public Property GrowingZone() As Byte

        Get
            Return m_intGrowingZone
        End Get
        Set(value As Byte)
            m_intGrowingZone = value
        End Set

    End Property

    Public Property LevelControl() As Integer

        Get
            Return m_enumLevelControl
        End Get
        Set(value As Integer)
            m_enumLevelControl = value
        End Set

    End Property

    Public Property MinimumVentilation() As YES_NO

        Get
            Return m_enumMinimumVentilation
        End Get
        Set(value As YES_NO)
            m_enumMinimumVentilation = value
        End Set

    End Property

    Public Property NaturalVentilation() As YES_NO

        Get
            Return m_enumNaturalVentilation
        End Get
        Set(value As YES_NO)
            m_enumNaturalVentilation = value
        End Set

    End Property

    Public Property TunnelVentilation() As YES_NO

        Get
            Return m_enumTunnelVentilation
        End Get
        Set(value As YES_NO)
            m_enumTunnelVentilation = value
        End Set


    End Property

    Public Property FeedCycleInCycle() As Boolean

        Get
            Return m_boolFeedCycleInCycle
        End Get
        Set(value As Boolean)
            m_boolFeedCycleInCycle = value
        End Set


    End Property

    Public Property CurveSelector() As Integer

        Get
            Return m_enumCurveSelector
        End Get
        Set(value As Integer)
            m_enumCurveSelector = value
        End Set


    End Property

    ''' <summary>
    ''' As the default property it lets callers write table(code). If no lookup has been assigned,
    ''' invoking the Nothing delegate throws NullReferenceException.
    ''' </summary>
    Default Public ReadOnly Property GetRelayLanguageString(ByVal RelayCode As Integer) As String

        Get
            Return _SetRelayLanguageGetStringFunction(RelayCode)
        End Get

    End Property

    Public Property SetRelayLanguageGetStringFunction() As GetRelayLanguageStringDelegate
        Set(value As GetRelayLanguageStringDelegate)
            _SetRelayLanguageGetStringFunction = value
        End Set

        Get
            Return _SetRelayLanguageGetStringFunction
        End Get
    End Property

    Public Property ArmControllerType() As Boolean

        Get
            Return m_boolArmControllerType
        End Get
        Set(value As Boolean)
            m_boolArmControllerType = value
        End Set

    End Property

    ''' <summary>
    ''' Typed Byte while the field is VentMode, so values convert implicitly both ways, and any Byte
    ''' is accepted whether or not it names a VentMode member.
    ''' </summary>
    Public Property VentMode() As Byte

        Get
            Return m_enumVentMode
        End Get
        Set(value As Byte)
            m_enumVentMode = value
        End Set

    End Property

    Public Property SetTemperature() As Short

        Get
            Return m_intSetTemperature
        End Get
        Set(value As Short)
            m_intSetTemperature = value
        End Set

    End Property

    Public Property PressureCardFailed() As YES_NO

        Get
            Return m_enumPressureCardFailed
        End Get
        Set(value As YES_NO)
            m_enumPressureCardFailed = value
        End Set

    End Property

    Public Property ZeroPressure() As Single

        Get
            Return m_snlZeroPressure
        End Get
        Set(value As Single)
            m_snlZeroPressure = value
        End Set

    End Property

    Public Overridable Property TargetPressure() As Single

        Get
            Return m_snlTargetPressure
        End Get
        Set(value As Single)
            m_snlTargetPressure = value
        End Set

    End Property

    ''' <summary>
    ''' The getter hands out the stored list itself, so a caller's Add or Remove changes this
    ''' table's state directly. The same holds for the other list and array properties.
    ''' </summary>
    Public Property TemperatureSensors() As List(Of Short)

        Get
            Return m_intArrayTemperatureSensors
        End Get
        Set(value As List(Of Short))
            m_intArrayTemperatureSensors = value
        End Set

    End Property

    Public Overridable Property FeedInventory() As Single()

        Get
            Return m_snlArrayFeedInventory
        End Get
        Set(value As Single())

            ' Assigning Nothing is ignored and the previous array is kept, so this property cannot
            ' be cleared that way.
            If IsNothing(value) Then
                Return
            End If

            m_snlArrayFeedInventory = value

        End Set

    End Property

    Public Property RelayStatus() As RelayStatus()

        Get
            Return m_enumArrayRelayStatus
        End Get
        Set(value As RelayStatus())
            m_enumArrayRelayStatus = value
        End Set

    End Property

    Public Property AnalogOutputs() As Object()

        Get
            Return m_arrayAnalogOutputs
        End Get
        Set(value As Object())
            m_arrayAnalogOutputs = value
        End Set

    End Property

    Public Overridable Property EmergencyCardSlotLocation() As List(Of Integer)

        Get
            Return m_intArrayEmergencyCardSlotLocation
        End Get
        Set(value As List(Of Integer))
            m_intArrayEmergencyCardSlotLocation = value
        End Set

    End Property

    ''' <summary>
    ''' The Object value is converted to Boolean on assignment, so a non-zero number gives True and
    ''' a value with no Boolean conversion throws. The getter returns the stored Boolean boxed as
    ''' Object.
    ''' </summary>
    Public Property PlatinumVersion301AndUp() As Object

        Set(value As Object)
            m_boolPlatinumVersion301AndUp = value
        End Set
        Get
            Return m_boolPlatinumVersion301AndUp
        End Get
    End Property

    Public Property HumiditySensorsStatus() As EXIST_STATUS()

        Get
            Return _HumiditySensorsStatus
        End Get
        Set(value As EXIST_STATUS())
            _HumiditySensorsStatus = value
        End Set
    End Property

    Public Property NofAnalogInputCards() As Integer

        Get
            Return _NofAnalogInputCards
        End Get
        Set(value As Integer)
            _NofAnalogInputCards = value
        End Set


    End Property

    Public Property RelaysCardInfo() As List(Of Object)

        Get
            Return _RelaysCardInfo
        End Get
        Set(value As List(Of Object))
            _RelaysCardInfo = value
        End Set


    End Property

    ''' <summary>
    ''' Parallel to m_arrayStrPressureDisplayFormat: both are indexed by the numeric value of
    ''' _PressureUnit. The two arrays must keep the same length and order, and a unit value of 6 or
    ''' more runs past their end.
    ''' </summary>
    Protected m_arraySngPressureFactor() As Single = {0.00999, _
                                                     0.0040147, _
                                                     1.0, _
                                                     0.010197, _
                                                     0.10197, _
                                                     0}

    Protected m_arrayStrPressureDisplayFormat() As String = {"{0:0.000}", _
                                                            "{0:0.000}", _
                                                            "{0:0}", _
                                                            "{0:0.000}", _
                                                            "{0:0.00}", _
                                                            "{0:0}"}

    ''' <summary>
    ''' The formatted string is converted back to Single, so the result is rounded to the
    ''' decimals in FractionFormat. For example, a viewed weight of 10 in LBS gives 10 / 2.2046
    ''' = 4.5360, returned as 4.54. A weight unit other than KG or LBS, or any other direction,
    ''' returns 0.
    ''' </summary>
    Protected Function AirWeightConvertor(ByVal value As Single,
                                          ByVal dataDirection As DataDirection,
                                          Optional ByVal FractionFormat As String = "{0:0.00}") As Single

        Dim returnValue As Single
        Dim weightValue As Single
        Select Case dataDirection

            Case dataDirection.DataToView

                weightValue = CapacityToView(value)

                Select Case weight_unit

                    Case WeightUnits.KG

                        ' Assigning the formatted String to a Single parses it back using the
                        ' current culture, the same culture String.Format used, and that round
                        ' trip is what does the rounding.
                        returnValue = String.Format(FractionFormat, weightValue)

                    Case WeightUnits.LBS

                        returnValue = String.Format(FractionFormat, weightValue / 2.2046)

                End Select

            Case dataDirection.DataToTransmit

                weightValue = CapacityToTransmit(value)

                Select Case weight_unit

                    Case WeightUnits.KG

                        returnValue = String.Format(FractionFormat, weightValue)

                    Case WeightUnits.LBS

                        returnValue = String.Format(FractionFormat, weightValue * 2.2046)

                End Select

        End Select

        Return returnValue

    End Function

    ''' <summary>
    ''' Scales between raw readings and the selected pressure unit using a per-unit factor and a
    ''' controller-dependent scale. Every branch ends in String.Format, so the Object returned is a
    ''' String.
    ''' </summary>
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, _
                                                  ByVal Zero_Press As Single, _
                                                  ByVal convert As Single) As Object

        Dim pressure_convert_factor As Single
        Dim mystr As String = "{0:0}"
        Dim zero As String = "0"
        ' The raw value bar_conv corresponds to 0.41 times the unit factor. Controllers flagged as
        ' ARM use 679 in its place.
        Dim bar_conv As Integer = 890
        Dim result As Object

        If (m_boolArmControllerType) Then
            bar_conv = 679
        End If

        ' A unit outside these five leaves the factor at 0 and keeps the whole-number format.
        Select Case _PressureUnit

            Case PressureUnits.MILIBAR

                pressure_convert_factor = 2.49
                mystr = "{0:0.000}"

            Case PressureUnits.INWC

                pressure_convert_factor = 1
                mystr = "{0:0.000}"

            Case PressureUnits.PASCAL

                pressure_convert_factor = 249.08
                mystr = "{0:0}"

            Case PressureUnits.CMWC

                pressure_convert_factor = 2.54
                mystr = "{0:0.000}"

            Case PressureUnits.MMWC

                pressure_convert_factor = 25.4
                mystr = "{0:0.00}"

        End Select

        ' Clamps the raw reading to 0 through 1023 − Zero_Press (Zero_Press 23 allows up to 1000)
        ' and then scales it. With unit INWC (factor 1) and scale 890, an input of 445 gives 445 ×
        ' 0.41 / 890 = 0.205, shown as "0.205".
        If (convert = 1) Then
            ' view to transmit
            If (Pressure < 0) Then
                Pressure = 0
            ElseIf Pressure > (1023 - Zero_Press) Then
                Pressure = 1023 - Zero_Press
            End If

            result = Pressure * 0.41 / bar_conv * pressure_convert_factor

        ElseIf (convert = 2) Then
            ' view to view
            result = Pressure
        Else
            'transmit to view
            If Pressure < 0 Then
                Pressure = 0
            ElseIf (Pressure / pressure_convert_factor) > 0.41 Then
                Pressure = 0.41 * pressure_convert_factor
            End If

            ' Reverse of the first branch after capping the value at 0.41 × factor. With unit INWC
            ' and scale 890, 0.205 gives 0.205 × 890 / 0.41 = 445, formatted as "445.000".
            result = (((Pressure / pressure_convert_factor) * bar_conv) / 0.41)
        End If

        ' The unchanged view-to-view value is also formatted with the unit's pattern, e.g. 12.3456
        ' with MMWC becomes "12.35".
        result = String.Format(mystr, result)

        Return result

    End Function

    ''' <summary>
    ''' Holds the unformatted result of the latest PressureToView or PressureToTransmit call, and
    ''' each call overwrites it.
    ''' </summary>
    Protected m_objConvertedValue As Object

    ''' <summary>
    ''' PressureToView multiplies by the unit factor and PressureToTransmit divides by it, so apart
    ''' from rounding they undo each other, and both use the display pattern. With unit value 4
    ''' (factor 0.10197, "{0:0.00}"), 100 views as "10.20" and 10.2 transmits as "100.03".
    ''' </summary>
    Public Overridable Overloads Function PressureToView(ByVal Pressure As Single) As Object

        m_objConvertedValue = Pressure * m_arraySngPressureFactor(_PressureUnit)

        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)

    End Function

    Public Overridable Overloads Function PressureToTransmit(ByVal Pressure As Single) As Object

        m_objConvertedValue = Pressure / m_arraySngPressureFactor(_PressureUnit)

        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)

    End Function

End Class

''' <summary>
''' Holds a subset of cPlatinumTable's fields on its own cTable base. Its grid overrides do nothing,
''' except that PrepareGridForDisplay returns True. Collect_CopyData is Overridable with an empty
''' body, so a derived class supplies its work.
''' </summary>
Public Class cRFS6Table
    Inherits cTable

    ''' <summary>
    ''' A delegate type separate from cPlatinumTable's despite the identical signature, so an
    ''' instance of one type cannot be stored in the other's field without wrapping.
    ''' </summary>
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String

    Protected m_intSetTemperature As Short

    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single

    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single

    Protected m_enumArrayRelayStatus() As RelayStatus

    Protected m_arrayAnalogOutputs() As Object

    Protected m_boolArmControllerType As Boolean

    Protected _NofAnalogInputCards As Integer

    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate

    'For Platinum 3.0
    Protected m_boolFeedCycleInCycle As Boolean

    Protected m_enumCurveSelector As Integer

    Public Overrides Sub CopyData(data_direction As DataDirection)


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

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub

End Class

''' <summary>
''' Mirrors cRFS6Table's fields and empty overrides, and adds two feed flags exposed as plain
''' Boolean properties.
''' </summary>
Public Class cRSW2Table

    Inherits cTable

    ''' <summary>
    ''' Distinct from the same-named delegate types in cPlatinumTable and cRFS6Table, so their
    ''' instances do not assign across classes without wrapping.
    ''' </summary>
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String

    Protected m_intSetTemperature As Short

    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single

    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single

    Protected m_enumArrayRelayStatus() As RelayStatus

    Protected m_arrayAnalogOutputs() As Object

    Protected m_boolArmControllerType As Boolean

    Protected _NofAnalogInputCards As Integer

    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate

    Protected m_boolRSW2Feed_By_Qty As Boolean
    Protected m_boolRSW2Feed_Cycle As Boolean

    Public Property RSW2Feed_By_Qty() As Boolean

        Get
            Return m_boolRSW2Feed_By_Qty
        End Get
        Set(value As Boolean)
            m_boolRSW2Feed_By_Qty = value
        End Set

    End Property

    Public Property RSW2Feed_Cycle() As Boolean

        Get
            Return m_boolRSW2Feed_Cycle
        End Get
        Set(value As Boolean)
            m_boolRSW2Feed_Cycle = value
        End Set

    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)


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

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub

End Class
