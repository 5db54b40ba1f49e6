' Front end that splits devices between an analog-output sub-manager and a relay sub-manager and
' merges their answers. CreateDevicesDB registers groups first, then ConnectDeviceToIO or
' ConnectDevicesToIOs bind device IDs to IO numbers, routed by the IO type parsed from each ID.
' State, mode and active-count queries go to the relay side only, while maps, IO numbers and group
' existence combine both sides. The OFF and ON texts given to the constructor are indexed by
' IO_STATE to render relay states as strings.
Public Partial Class clsDeviceManager
    Private m_listIntExistGroupIds As New List(Of Integer)
    Private m_objRelaysManager As New clsRelayDeviceManager
    Private m_objAnalogOutManager As New clsAnalogDeviceManager

    Private m_listIntDevicesID As New List(Of Integer)

    Private m_objDeviceInfo As structDeviceAttibute
    ''' <summary>
    ''' Holds the distinct IO numbers passed to ConnectDeviceToIO for either device type, and its
    ''' count is what TotalRelays returns.
    ''' </summary>
    Private m_intTotalRelaysIO As New List(Of Integer)

    Private m_intTotalAnalogsOutIO As Integer

    Private m_listStrOnOff As New List(Of String)

    Private m_objGroupIDsTranslator As Func(Of Byte, String)

    Sub New(TotalAnalogs As Integer, OFF_str As String, ON_Str As String)

        m_intTotalAnalogsOutIO = TotalAnalogs
        ' Index 0 holds the OFF text and index 1 the ON text, so IO_Off and IO_On index this list
        ' directly.
        m_listStrOnOff.AddRange(New String() {OFF_str, ON_Str})

    End Sub

    ReadOnly Property TotalRelays As Integer
        Get
            Return m_intTotalRelaysIO.Count
        End Get
    End Property
    Property TotalAnalogOutputs As Integer
        Get
            Return m_intTotalAnalogsOutIO
        End Get
        Set(value As Integer)
            m_intTotalAnalogsOutIO = value
        End Set
    End Property
    Property DevicesGroupIDsTranslator As Func(Of Byte, String)
        Get
            Return m_objGroupIDsTranslator
        End Get
        Set(ByVal value As Func(Of Byte, String))
            m_objGroupIDsTranslator = value

            ' Both sub-managers get the same translator, so group names agree across their maps.
            m_objRelaysManager.DevicesGroupIDsTranslator = value
            m_objAnalogOutManager.DevicesGroupIDsTranslator = value

        End Set
    End Property

    Private Sub AddDeviceGroup()


        ' Keeps the group list free of duplicates, so m_objDevice's group is added only once.
        If Not m_listIntExistGroupIds.Contains(m_objDevice.GroupID) Then
            m_listIntExistGroupIds.Add(m_objDevice.GroupID)
        End If
    End Sub
    Sub CreateDevicesDB(DevicesGroupsID As List(Of Byte), TotalDevicesInGroups As List(Of Integer), DevicesGroupsIOTypes As List(Of enumIOType))


        For I = 0 To DevicesGroupsID.Count - 1
            Dim GroupInfo As New structDeviceGroupAttribute(DevicesGroupsID(I), TotalDevicesInGroups(I), DevicesGroupsIOTypes(I))

            If GroupInfo.GroupIOType = enumIOType.AnalogOutput Then
                m_objAnalogOutManager.AddGroup(GroupInfo)
            Else
                ' Any type other than AnalogOutput, including ALL, goes to the relay side, and a
                ' group whose AddGroup throws is skipped while the loop continues.
                Try
                    m_objRelaysManager.AddGroup(GroupInfo)
                Catch ex As Exception

                End Try

            End If

        Next

    End Sub
    Sub DisconnectIOFromDevice(IONumber As Short)
        ' The IO number may belong to either side, so both managers are asked to release it.
        m_objAnalogOutManager.DisconnectIOFromDevice(IONumber)
        m_objRelaysManager.DisconnectIOFromDevice(IONumber)
    End Sub

    Sub ConnectDeviceToIO(DeviceID As Integer, IONumber As Integer, Optional IOState As IO_STATE = IO_STATE.IO_Off)
        ' IDs whose parsed group is GROUP_NONE, or that equal NOT_EXIST_IO, are ignored entirely.
        If (DeviceIDParser(DeviceID).GroupID <> GROUP_NONE) AndAlso DeviceID <> NOT_EXIST_IO Then

            If Not m_intTotalRelaysIO.Contains(IONumber) Then
                m_intTotalRelaysIO.Add(IONumber)
            End If
            If DeviceIDParser(DeviceID).IOType = DalnoMex.DeviceIOType.AnalogOutput Then
                ' The analog side takes a Short IO number, so values above 32767 throw on CShort.
                m_objAnalogOutManager.ConnectDeviceToIO(DeviceID, CShort(IONumber))
            Else
                m_objRelaysManager.ConnectDeviceToRelay(DeviceID, IONumber, IOState)
            End If
        End If
    End Sub
    Sub ConnectDevicesToIOs(IOsDevicesID As List(Of Integer))

        ' List positions map to 1-based IO numbers: element 0 connects to IO 1 and element 2 to IO
        ' 3, all with the default IO_Off state.
        For I = 1 To IOsDevicesID.Count

            ConnectDeviceToIO(IOsDevicesID(I - 1), I)

        Next

    End Sub
    Sub DisconnectDeviceFromIO(DeviceID As Integer)
        If DeviceIDParser(DeviceID).IOType = DalnoMex.DeviceIOType.AnalogOutput Then
            m_objAnalogOutManager.DisconnectDeviceFromIO(DeviceID)
        Else
            m_objRelaysManager.DisconnectDeviceFromIO(DeviceID)
        End If

    End Sub

    Function DeviceGroupExist(DeviceGroupID As Byte, Optional DeviceNumber As Short = -1) As Boolean
        ' A DeviceNumber of -1 means only the group is checked, and the non-short-circuit Or
        ' queries both managers in either branch.
        If DeviceNumber = -1 Then
            Return m_objAnalogOutManager.GroupExist(DeviceGroupID) Or m_objRelaysManager.GroupExist(DeviceGroupID)
        Else
            Return (Me.m_objAnalogOutManager(DeviceGroupID, DeviceNumber) Or Me.m_objRelaysManager(DeviceGroupID, DeviceNumber))
        End If

    End Function
    Sub UpdateDeviceRelayState(DeviceID As Integer, Status As IO_STATE)
        m_objRelaysManager.UpdateDeviceRelayState(DeviceID, Status)
    End Sub
    Sub UpdateDeviceRelayMode(DeviceID As Integer, Mode As RELAY_MODE)
        m_objRelaysManager.UpdateDeviceRelayMode(DeviceID, Mode)
    End Sub
    Function NumberOFActiveDevices(DeviceGroupID As Integer) As Integer
        Return m_objRelaysManager.NumberOfActiveRelays(DeviceGroupID)
    End Function
    Function GetIONumberByDeviceID(DeviceID As Integer) As Integer

        ' Sums both managers' answers, so the result is the device's IO number only when the
        ' manager that does not hold the device contributes 0.
        Return (m_objAnalogOutManager.GetDeviceIONumber(DeviceID) + m_objRelaysManager.GetDeviceIONumber(DeviceID))

    End Function
    Function NumberOFActiveDevicesString(DeviceGroupID As Byte) As String
        If Me.DeviceGroupExist(DeviceGroupID) = False Then
            Return "- - -"
        Else
            ' Only relay counts are used here, and a zero count shows the OFF text instead of 0.
            Return If(Me.NumberOFActiveDevices(DeviceGroupID) > 0, Me.NumberOFActiveDevices(DeviceGroupID).ToString, m_listStrOnOff(IO_STATE.IO_Off))
        End If

    End Function


    Function GetRelayStatusByDeviceID(DeviceID As Integer) As IO_STATE
        Return (m_objRelaysManager(DeviceID))
    End Function
    Function GetRelayStrStatusByDeviceID(DeviceID As Integer) As String
        ' IO_NotConnect (2) has no entry in the two-element text list, so it is caught here before
        ' indexing.
        If Me.DeviceGroupExist(DeviceIDParser(DeviceID).GroupID) = False OrElse m_objRelaysManager(DeviceID) = IO_STATE.IO_NotConnect Then
            Return "- - -"
        Else
            Return (m_listStrOnOff(m_objRelaysManager(DeviceID)))


        End If
    End Function

    Function DeviceMap(Optional IOType As enumIOType = enumIOType.ALL) As List(Of structIOAttribute)

        Dim listDevicesAttributes As New List(Of structIOAttribute)

        Select Case IOType

            Case enumIOType.ALL
                ' ALL recurses into both types, so analog-output entries come before relay entries
                ' in the result.
                listDevicesAttributes.AddRange(Me.DeviceMap(enumIOType.AnalogOutput).ToArray)
                listDevicesAttributes.AddRange(Me.DeviceMap(enumIOType.Relay).ToArray)
            Case enumIOType.AnalogOutput
                listDevicesAttributes.AddRange(m_objAnalogOutManager.DeviceMap.ToArray)
            Case enumIOType.Relay
                listDevicesAttributes.AddRange(Me.m_objRelaysManager.DeviceMap.ToArray)

        End Select


        Return listDevicesAttributes


    End Function

    Function IOMap(Optional IOType As enumIOType = enumIOType.ALL) As SortedList(Of Integer, structIOAttribute)
        Dim mapOfIO As New SortedList(Of Integer, structIOAttribute)

        Select Case IOType
            Case enumIOType.ALL
                ' Both managers fill the same SortedList keyed by IO number, so the merged map
                ' comes out in ascending IO order.
                m_objAnalogOutManager.IOMap(mapOfIO)
                m_objRelaysManager.IOMap(mapOfIO)
            Case enumIOType.AnalogOutput
                m_objAnalogOutManager.IOMap(mapOfIO)
            Case enumIOType.Relay
                m_objRelaysManager.IOMap(mapOfIO)


        End Select
        Return mapOfIO

    End Function
End Class
