''' <summary>
''' The configuration commands a Platinum controller answers while the program loads a house
''' (cControl_PlatinumPro.ConfigurationLoad): its cards, its device groups and its device map. Each reads its
''' command like a table, and GetConfiguration hands the decoded lists to the configurator.
''' Record layout after the header byte: a count, then that many fixed records.
''' </summary>
Namespace Global.PlatinumPro

    Public MustInherit Class ConfigurationData
        Inherits cPlatinumProTable

        Public Enum ConfigurationType
            System
            Groups
            Inputs
            Outputs
        End Enum

        Protected m_intRecordBytes As Integer

        Protected Sub New(ByVal Command As Short, ByVal RecordBytes As Integer)
            m_intTableCommandID = Command
            m_intRecordBytes = RecordBytes
            ' A count and up to 64 records after the header byte.
            m_intTotalTableDataSize = 2 + 64 * RecordBytes
            m_intRecordSize = RecordBytes
        End Sub

        Public Overloads Sub CopyData()
            CopyData(DataDirection.DATA_TO_PC)
        End Sub

        ''' <summary>
        ''' The records the controller sent, each RecordBytes long.
        ''' </summary>
        Protected Iterator Function Records() As IEnumerable(Of Byte())
            Dim intCount As Integer = conv_buf(1)
            For i As Integer = 0 To intCount - 1
                Dim intStart As Integer = 2 + i * m_intRecordBytes
                If intStart + m_intRecordBytes > conv_buf.Length Then Exit Function
                Dim byteArrayRecord(m_intRecordBytes - 1) As Byte
                Array.Copy(conv_buf, intStart, byteArrayRecord, 0, m_intRecordBytes)
                Yield byteArrayRecord
            Next
        End Function

        Public MustOverride Function GetConfiguration(ByVal Type As ConfigurationType) As Object

    End Class

    ''' <summary>
    ''' The cards of the controller: kind, slot, box, channels, sub type, error per record.
    ''' </summary>
    Public Class ControllerSystemConfigurationCommand
        Inherits ConfigurationData

        Private m_objCards As New CardsConfigData

        Public Sub New()
            MyBase.New(230, 6)
            TableName = "SYSTEM CONFIGURATION"
        End Sub

        Protected Overrides Sub CopyDataForReceive()
            m_objCards = New CardsConfigData
            For Each byteArrayRecord As Byte() In Records()
                Dim objCard As New CardAttribute
                objCard.CardKind = CType(byteArrayRecord(0), CARD_KIND)
                objCard.CardSlotNumber = byteArrayRecord(1)
                objCard.CardBox = byteArrayRecord(2)
                objCard.CardTotalChannels = byteArrayRecord(3)
                objCard.CardSubType = CType(byteArrayRecord(4), RelayCardType)
                objCard.CardError = byteArrayRecord(5)
                objCard.CardEnumNum = CByte(m_objCards.CardsMap.Where(Function(x) x.CardKind = objCard.CardKind).Count)
                objCard.CardFirstAbsChannel = 1 + m_objCards.CardsMap.Where(Function(x) x.CardKind = objCard.CardKind).Sum(Function(x) CInt(x.CardTotalChannels))
                m_objCards.Add(objCard)
            Next
        End Sub

        Public Overrides Function GetConfiguration(ByVal Type As ConfigurationType) As Object
            Return m_objCards
        End Function

    End Class

    ''' <summary>
    ''' Device groups: group id, most devices, device type per record.
    ''' </summary>
    Public Class ControllerOutputDevicesGroupsDefinition
        Inherits ConfigurationData

        Protected m_listGroups As New List(Of DeviceGroupDefinition)

        Public Sub New()
            Me.New(231)
            TableName = "OUTPUT GROUPS DEFINITION"
        End Sub

        Protected Sub New(ByVal Command As Short)
            MyBase.New(Command, 3)
        End Sub

        Protected Overrides Sub CopyDataForReceive()
            m_listGroups = New List(Of DeviceGroupDefinition)
            For Each byteArrayRecord As Byte() In Records()
                Dim objGroup As New DeviceGroupDefinition
                objGroup.GroupID = byteArrayRecord(0)
                objGroup.MaxDevicesForGroup = byteArrayRecord(1)
                objGroup.DeviceTypeForOutputIs = CType(byteArrayRecord(2), OutputDeviceTypeIs)
                objGroup.DeviceTypeForInputIs = CType(byteArrayRecord(2), InputDeviceTypeIs)
                m_listGroups.Add(objGroup)
            Next
        End Sub

        Public Overrides Function GetConfiguration(ByVal Type As ConfigurationType) As Object
            Return m_listGroups
        End Function

    End Class

    Public Class ControllerInputDevicesGroupsDefinition
        Inherits ControllerOutputDevicesGroupsDefinition

        Public Sub New()
            MyBase.New(232)
            TableName = "INPUT GROUPS DEFINITION"
        End Sub

    End Class

    ''' <summary>
    ''' Device map: device id (group, number and IO type, 4 bytes as the tables give it), card kind,
    ''' absolute channel, slot, card number, box, normally close per record. Outputs and inputs are
    ''' told apart by the card kind; the id's IO type picks the group list the device joins.
    ''' </summary>
    Public Class ControllerOutputDeviceMap
        Inherits ConfigurationData

        Private m_listDevices As New List(Of DeviceConfigData)

        Public Sub New()
            Me.New(233)
            TableName = "OUTPUT DEVICES MAP"
        End Sub

        Protected Sub New(ByVal Command As Short)
            MyBase.New(Command, 10)
        End Sub

        Protected Overrides Sub CopyDataForReceive()
            m_listDevices = New List(Of DeviceConfigData)
            For Each byteArrayRecord As Byte() In Records()
                Dim objDevice As New DeviceConfigData
                objDevice.DeviceID.DeviceID = BitConverter.ToInt32(byteArrayRecord, 0)
                objDevice.CardKind = CType(byteArrayRecord(4), CARD_KIND)
                objDevice.AbsChannel = byteArrayRecord(5)
                objDevice.CardSlotNumber = byteArrayRecord(6)
                objDevice.CardNumber = byteArrayRecord(7)
                objDevice.BoxNumber = byteArrayRecord(8)
                objDevice.NormalyClose = byteArrayRecord(9)
                m_listDevices.Add(objDevice)
            Next
        End Sub

        Public Overrides Function GetConfiguration(ByVal Type As ConfigurationType) As Object
            Dim enumIO As TypeOfIO = If(Type = ConfigurationType.Inputs, TypeOfIO.Input, TypeOfIO.Output)
            Return m_listDevices.Where(Function(x) x.InputOrOutput = enumIO).ToList
        End Function

    End Class

    Public Class ControllerInputDevicesMap
        Inherits ControllerOutputDeviceMap

        Public Sub New()
            MyBase.New(234)
            TableName = "INPUT DEVICES MAP"
        End Sub

    End Class

    ''' <summary>
    ''' One signature byte per table of the controller, at the table's number: the cache check
    ''' (cControl_PlatinumPro.ReadCachTable) keeps them and sees which tables changed.
    ''' </summary>
    Public Class PlatinumTablesSignatures
        Inherits cPlatinumProTable

        Private m_listSignatures As New List(Of Short)

        Public Sub New()
            m_intTableCommandID = 236
            m_intTotalTableDataSize = 300
            m_intRecordSize = 1
            TableName = "TABLES SIGNATURES"
        End Sub

        Protected Overrides Sub CopyDataForReceive()
            m_listSignatures = conv_buf.Skip(1).Select(Function(x) CShort(x)).ToList
        End Sub

        Public Sub GetCurrentSigntures(ByRef Signatures As List(Of Short))
            Signatures = New List(Of Short)(m_listSignatures)
        End Sub

        Public Function CompareSignature(ByVal Index As Short, ByVal Signature As Short) As Boolean
            Return Index < m_listSignatures.Count AndAlso m_listSignatures(Index) = Signature
        End Function

    End Class

    ''' <summary>
    ''' The main screen of memory version 15 and later (command 121): the same live values as
    ''' MainScreen, and in the table's last two bytes the controller's temperature reminder flag
    ''' and its alarm flag, each changed by the controller when a new reminder is due or its active
    ''' alarms (command 7) change.
    ''' </summary>
    Public Class Dashboard
        Inherits MainScreen

        Private m_byteTempReminderFlag As Byte
        Private m_byteAlarmFlag As Byte
        ''' <summary>
        ''' The alarm flag last seen; none before the first read, so the alarms are read once at start.
        ''' </summary>
        Private m_intAlarmFlagReference As Integer = -1

        Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
            MyBase.CopyData(data_direction)
            m_byteTempReminderFlag = conv_buf(TableSize - 1)
            m_byteAlarmFlag = conv_buf(TableSize)
        End Sub

        Public ReadOnly Property TempReminderFlag As Byte
            Get
                Return m_byteTempReminderFlag
            End Get
        End Property

        ''' <summary>
        ''' True once each time the alarm flag changes.
        ''' </summary>
        Public ReadOnly Property AlarmFlagHasChange As Boolean
            Get
                If m_intAlarmFlagReference = m_byteAlarmFlag Then Return False
                m_intAlarmFlagReference = m_byteAlarmFlag
                Return True
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The status line of memory version 15 and later, read with the dashboard.
    ''' </summary>
    Public Class StatusBar
        Inherits cPlatinumProTable

        Public Sub New()
            m_intTableCommandID = 124
            TableName = "STATUS BAR"
        End Sub

    End Class

    ''' <summary>
    ''' The history settings of the alarms, events and daily (power) history; all behaviour comes
    ''' from HistoryPropertyBaseTable, as Controller406Tables's HistoryViewHistoryPropertyTable.
    ''' </summary>
    Public Class AlarmHistoryPropertyTable
        Inherits HistoryPropertyBaseTable

        Public Sub New()
            MyBase.New()
            m_intTableCommandID = 245
            m_strTableName = "AlarmTableProperty"
        End Sub

    End Class

    Public Class EventHistoryPropertyTable
        Inherits HistoryPropertyBaseTable

        Public Sub New()
            MyBase.New()
            m_intTableCommandID = 246
            m_strTableName = "EventTableProperty"
        End Sub

    End Class

    Public Class DailyHistoryPropertyTable
        Inherits HistoryPropertyBaseTable

        Public Sub New()
            MyBase.New()
            m_intTableCommandID = 248
            m_strTableName = "DailyTableProperty"
        End Sub

    End Class

    ''' <summary>
    ''' The history settings of the history view (command 249).
    ''' </summary>
    Public Class HistoryViewHistoryPropertyTable
        Inherits HistoryPropertyBaseTable

        Public Sub New()
            MyBase.New()
            m_intTableCommandID = 249
            m_strTableName = "HistoryViewTableProperty"
        End Sub

    End Class

End Namespace
