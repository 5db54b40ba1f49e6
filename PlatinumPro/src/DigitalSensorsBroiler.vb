' Builds and packs the digital-input (event sensor) channel assignments for transmission.
' UpdateStruct makes one record per configured digital input channel, holding its zero-based
' channel number and selected device ID. CopyDataForTransmit needs that list filled first, and it
' serializes only the records that have a real device.
Imports ControllerConfiguration
Imports ControllerConfiguration.clsControllerConfiguratorManager
Imports DalnoMex
Imports GenericsHelper2_23.GenericsHelper2_23
Imports DevicesGroupsManager

Public Class DigitalSensorsBroiler
    Inherits cPlatinumProDevicesTableBaseClass

#Region "Fields"
    Protected Structure structDigitalSensors
        Dim DeviceID As Integer
        Dim Channel As Short
    End Structure
    ''' <summary>
    ''' Filled by UpdateStruct, one entry per digital input channel, in channel order.
    ''' </summary>
    Protected m_listStructDigitalSensorsData As New List(Of structDigitalSensors)
    Protected m_structDigitalSensorsData As structDigitalSensors
    Protected m_intTotalDevicesInstalled As Byte

#End Region

#Region "New"
    Public Sub New()
        Me.CardKind = CARD_KIND.DigitalInput
        Me.IOType = DeviceIOType.EventSensor
        Me.TypeOfIO = TypeOfIO.General
        m_intTableCommandID = 52
        MyBase._ShowColumnsHeader = True
        m_intRecordSize = sizeof(m_structDigitalSensorsData)
    End Sub
#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

#Region "Calculation From DB To Structure And The Opposite"

    Protected Overrides Sub CopyDataForTransmit()
        Dim intPreparedDataArrayIndex As Integer = 1
        ' Indexes the list up to TotalDigitalInChannels, so UpdateStruct must already have run
        ' with the same channel total, or List.Item throws ArgumentOutOfRangeException.
        For i = 0 To m_objConfigurator.TotalDigitalInChannels - 1
            m_structDigitalSensorsData = m_listStructDigitalSensorsData.Item(i)
            ' A device ID of 0 or NONE_DEVICE_ID marks an empty channel, and no record is written
            ' for it.
            If ((m_structDigitalSensorsData.DeviceID <> 0) And (m_structDigitalSensorsData.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID)) Then
                ElementConverterA(conv_buf, m_structDigitalSensorsData.DeviceID, DataDirection.StructToArray, intPreparedDataArrayIndex)    'DeviceID
                ElementConverterA(conv_buf, m_structDigitalSensorsData.Channel, DataDirection.StructToArray, intPreparedDataArrayIndex)    'ChannelNumber

            End If

        Next
    End Sub

#End Region

#Region "Table and Grid"

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Cleared first so a rebuild replaces the records instead of appending to them.
        m_listStructDigitalSensorsData.Clear()

        For ChNUM = 1 To m_objConfigurator.TotalDigitalInChannels
            m_structDigitalSensorsData = New structDigitalSensors()

            m_intChannelNumber = CShort(ChNUM)
            ' Stored zero-based, so input 1 is sent as Channel 0; the one-based number stays in
            ' m_intChannelNumber for the device lookup.
            m_structDigitalSensorsData.Channel = m_intChannelNumber - 1

            m_structDigitalSensorsData.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)

            m_listStructDigitalSensorsData.Add(m_structDigitalSensorsData)

        Next
    End Sub

#End Region

    Protected Overrides Property CardKind As CARD_KIND

    Protected Overrides Property IOType As DeviceIOType

    ''' <summary>
    ''' Auto-implemented overrides; this class never assigns ListDeviceDataForCard or
    ''' TableStructData itself.
    ''' </summary>
    Protected Overrides Property ListDeviceDataForCard As List(Of Object)

    Protected Overrides Property TableStructData As Object

    Protected Overrides Property TypeOfIO As TypeOfIO
End Class
