' Packs the analog-input channel assignments into records for transmission to the controller.
' UpdateStruct rebuilds one record per configured analog input channel. Each record pairs a
' zero-based channel number with the device ID chosen for that channel. CopyDataForTransmit must
' run afterwards, because it reads the list by index up to the same channel total. It writes only
' the records that have a device, and logs each one it writes.
Imports DalnoMex

Public Class AnalogSensors
    Inherits cPlatinumProDevicesTableBaseClass


#Region "Fields"

    Private Structure structAnalogSensors
        Dim DeviceID As Integer
        Dim ChannelNumber As Short
    End Structure

    ''' <summary>
    ''' Scratch record reused by both UpdateStruct and CopyDataForTransmit; TableStructData returns
    ''' whatever it last held.
    ''' </summary>
    Private m_structAnalogSensor As structAnalogSensors
    Private m_listObjAnalogSensors As New List(Of structAnalogSensors)

#End Region

#Region "New"
    Public Sub New()
        Me.CardKind = CARD_KIND.ANALOG
        Me.IOType = DeviceIOType.AnalogInput
        Me.TypeOfIO = TypeOfIO.General
        m_intTableCommandID = 51
        m_intRecordSize = Len(m_structAnalogSensor)
    End Sub

#End Region

#Region "Initialize"

#End Region

#Region "DATAGRID and Table Sructure"
    Private Const MIN_VALUE_COLUMM As Byte = 3
    Private Const MAX_VALUE_COLUMM As Byte = 4


#Region "Calculation From DB To Structure And The Opposite"
    Protected Overrides Sub CopyDataForTransmit()
        MyBase.CopyDataForTransmit()
        ' Starts at 1 and is the same variable handed to every ElementConverterA call in the loop.
        Dim intPreparedDataArrayIndex As Integer = 1
        Dim strGroup As String
        Dim strGroupNumber As String
        For i = 0 To m_objConfigurator.TotalAnalogInChannels - 1
            m_structAnalogSensor = m_listObjAnalogSensors.Item(i)

            ' Channels with no device (ID 0 or the manager's NONE ID) are skipped entirely, so the
            ' packed data lists only assigned channels.
            If m_structAnalogSensor.DeviceID <> 0 And m_structAnalogSensor.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                strGroup = m_objDevicesGroupsManager.GroupKeyName(CInt(m_structAnalogSensor.DeviceID))
                strGroupNumber = m_objDevicesGroupsManager.DeviceNumber(m_structAnalogSensor.DeviceID)
                ElementConverterA(conv_buf, m_structAnalogSensor.DeviceID, DataDirection.StructToArray, intPreparedDataArrayIndex)    'DeviceID
                ElementConverterA(conv_buf, m_structAnalogSensor.ChannelNumber, DataDirection.StructToArray, intPreparedDataArrayIndex)    'ChannelNumber

                ' The logged channel is one-based again: stored ChannelNumber 0 is logged as
                ' "Channel: 1".
                WriteLoggerFile("AnalogSensor", "CopyDataForTransmit", CByte(m_intControllerID), 0, "[Group: " & strGroup & "],[Number: " & strGroupNumber.ToString & "],[Channel: " & (m_structAnalogSensor.ChannelNumber + 1).ToString & "]", , True)

            End If

        Next
    End Sub

#End Region

#Region "Table"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Cleared first so the list holds exactly TotalAnalogInChannels entries, matching the
        ' indexes CopyDataForTransmit reads.
        m_listObjAnalogSensors.Clear()

        For ChNUM = 1 To m_objConfigurator.TotalAnalogInChannels
            m_structAnalogSensor = New structAnalogSensors()

            m_intChannelNumber = CShort(ChNUM)
            ' Channels are counted from 1 here but stored zero-based, so channel 3 becomes
            ' ChannelNumber 2, while the device lookup below still uses the one-based number.
            m_structAnalogSensor.ChannelNumber = m_intChannelNumber - 1

            m_structAnalogSensor.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)

            m_listObjAnalogSensors.Add(m_structAnalogSensor)

        Next

    End Sub


#End Region

#End Region

    Protected Overrides Property CardKind As CARD_KIND

    Protected Overrides Property IOType As DeviceIOType

    ''' <summary>
    ''' The getter always returns Nothing and assignments are discarded.
    ''' </summary>
    Protected Overrides Property ListDeviceDataForCard As List(Of Object)
        Get
            Return Nothing
        End Get
        Set(value As List(Of Object))
        End Set
    End Property

    ''' <summary>
    ''' Returns a boxed copy of the scratch record; the setter ignores its value.
    ''' </summary>
    Protected Overrides Property TableStructData As Object
        Get
            Return m_structAnalogSensor
        End Get
        Set(value As Object)
        End Set
    End Property

    Protected Overrides Property TypeOfIO As TypeOfIO
End Class
