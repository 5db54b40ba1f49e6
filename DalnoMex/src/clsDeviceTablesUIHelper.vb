' Tracks which existing channels of a device table are assigned to a device group and device
' number, and which are free. The constructor copies the group data and marks every existing
' channel as unassigned. The assign, unassign and replace methods then keep four shared structures
' in step: the per-channel rows, each group's set of selected numbers, each group's sorted list of
' available numbers, and the unassigned-channel map. Option Compare Text makes the string
' comparisons below case-insensitive, so display names that differ only in case count as equal.
Option Compare Text

Public Class clsDeviceTablesUIHelper


    Private m_objRowData As RowStruct
    ''' <summary>
    ''' Maps channel number to its assigned row. Positional reads in Channel() follow the ascending
    ''' key order of the SortedList.
    ''' </summary>
    Private m_listStructRow As New SortedList(Of Short, RowStruct)
    Private m_listGroupsData As Dictionary(Of String, GroupDataForDisplay)
    Public Property AllGroupsName As List(Of String)

    ''' <summary>
    ''' Maps group key name to the device numbers currently taken in that group.
    ''' ReplaceChannelDeviceNumber and DeviceNumberOfGroupIsAvailable use it for duplicate checks.
    ''' </summary>
    Public m_listIntNumbersSelected As New SortedList(Of String, SortedSet(Of Short))
    Private m_enumIOType As DeviceIOType
    Private m_enumLanguageForDisplay As Lang
    ''' <summary>
    ''' Maps each unassigned channel to its row number in the table.
    ''' </summary>
    Private m_listIntUnAssignChannels As New SortedList(Of Short, Short)
    ''' <summary>
    ''' Holds channels that were assigned from configuration and later unassigned.
    ''' SelectedDeviceIDByChannel reports them as NONE_DEVICE_ID.
    ''' </summary>
    Private m_listIntFreedChannels As New SortedSet(Of Short)
    Private m_listIntOriginalAssignChannels As New SortedSet(Of Short)
    Private NONE_DEVICE_ID As Integer
    Private m_intExtansionFirstChannelNumber As Short


    ''' <summary>
    ''' Negative codes that share the Short return value with real device numbers, so callers can
    ''' tell an error from a number.
    ''' </summary>
    Private Enum ValidationError
        NO_ERROR = -1
        NO_FREE_NUMBER_AVAILABLE = -2
        MAX_NUMBER_OF_GROUP_VIOLATION = -3
        SELECTED_NUMBER_ALREADY_OCCUPIED = -4
    End Enum
    Public Sub New(ByVal GroupsData As Dictionary(Of String, GroupDataForDisplay),
                   ByVal IOType As DeviceIOType,
                   ByVal LanguageForDisplay As Lang,
                   ByVal NoneDeviceID As Integer,
                   ByVal FirstExistChannel As Integer,
                   ByVal LastExistChannel As Integer,
                   ByVal NotExistRelays As List(Of Integer))
        ' Works on a private copy, so removing available numbers here leaves the caller's lists
        ' unchanged.
        CopyGroupDataForDisplay(GroupsData)
        m_enumIOType = IOType

        Dim intChannelCounter As Integer = 0
        m_enumLanguageForDisplay = LanguageForDisplay
        ' Group key names are ordered by GroupID, not by dictionary order.
        AllGroupsName = (From x As GroupDataForDisplay In (m_listGroupsData.Values.OrderBy(Function(x) x.GroupID))
                        Select x.GroupKeyName).ToList()

        intChannelCounter = 0
        ' Row numbers count only existing channels. For example, First=1, Last=5 and
        ' NotExistRelays={3} give {1:0, 2:1, 4:2, 5:3}.
        For intIndex = FirstExistChannel To LastExistChannel
            If NotExistRelays.Contains(intIndex) Then ' if not in existing list of relays
                Continue For
            End If
            m_listIntUnAssignChannels.Add(intIndex, intChannelCounter)
            intChannelCounter += 1
        Next

        NONE_DEVICE_ID = NoneDeviceID
    End Sub
    Private Sub CopyGroupDataForDisplay(ByVal GroupsData As Dictionary(Of String, GroupDataForDisplay))
        m_listGroupsData = New Dictionary(Of String, GroupDataForDisplay)
        For Each objPair In GroupsData
            Dim objData As New GroupDataForDisplay
            ' AddRange fills a new list, so the available numbers and names are not shared with
            ' the source group.
            objData.GroupAvialableNumbersForConnect.AddRange(objPair.Value.GroupAvialableNumbersForConnect)
            objData.GroupID = objPair.Value.GroupID
            objData.GroupKeyName = objPair.Value.GroupKeyName
            objData.GroupLangaugeNames.AddRange(objPair.Value.GroupLangaugeNames)
            objData.GroupMaxDevices = objPair.Value.GroupMaxDevices
            m_listGroupsData.Add(objPair.Key, objData)
        Next
    End Sub
    ''' <summary>
    ''' Records the channel under GroupName with DeviceNumber without checking availability.
    ''' SortedList.Add throws if the channel already has a row. FromConfig marks a channel that came
    ''' from the saved configuration.
    ''' </summary>
    Public Sub AssignChannel(ByVal Channel As Integer,
                             ByVal GroupName As String,
                             ByVal DeviceNumber As Short,
                             ByVal RowNumber As Short,
                             Optional FromConfig As Boolean = False)
        m_objRowData = New RowStruct
        If m_listIntNumbersSelected.ContainsKey(GroupName) Then
            m_listIntNumbersSelected(GroupName).Add(DeviceNumber)
        Else
            m_listIntNumbersSelected.Add(GroupName, New SortedSet(Of Short)({DeviceNumber}))
        End If
        m_listGroupsData(GroupName).GroupAvialableNumbersForConnect.Remove(DeviceNumber)
        ' If this group has no name for the display language, the field switches to KEY. That
        ' change also affects every later call and GetGroupKeyNameByGroupDisplayName.
        If m_listGroupsData(GroupName).GroupLangaugeNames.Count <= m_enumLanguageForDisplay Then
            m_enumLanguageForDisplay = Lang.KEY
        End If
        m_objRowData.DisplayedGroupName = m_listGroupsData(GroupName).GroupLangaugeNames.Item(m_enumLanguageForDisplay)
        ' An empty translated name falls back to the name at index 0.
        If m_objRowData.DisplayedGroupName = "" Then
            m_objRowData.DisplayedGroupName = m_listGroupsData(GroupName).GroupLangaugeNames.Item(0)
        End If
        m_objRowData.KeyName = GroupName
        m_objRowData.ChannelNumber = Channel
        m_objRowData.RowNumber = RowNumber
        m_objRowData.SelectedDeviceNumber = DeviceNumber
        m_objRowData.SetDeviceID(m_listGroupsData(GroupName).GroupID, m_enumIOType)
        m_listStructRow.Add(Channel, m_objRowData)
        ' Remove on a channel that is not in the map does nothing.
        m_listIntUnAssignChannels.Remove(Channel)

        If FromConfig Then
            m_listIntOriginalAssignChannels.Add(Channel)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the channel has no row. Otherwise it gives the device number back to its
    ''' group and returns the channel to the unassigned map under its row number.
    ''' </summary>
    Public Function UnAssignChannel(ByVal Channel As Integer) As Boolean

        Dim str_GroupName As String
        Dim shrAvailableNumber As Short = 0


        If m_listStructRow.ContainsKey(Channel) Then
            str_GroupName = m_listStructRow(Channel).KeyName
            ' Adding 1 undoes the minus one in SetDeviceID. For example, a selected number 3 is
            ' stored as 2 and comes back as 3.
            shrAvailableNumber = m_listStructRow(Channel).DeviceID.DeviceNumber + 1
            m_listGroupsData(str_GroupName).GroupAvialableNumbersForConnect.Add(shrAvailableNumber)
            m_listIntNumbersSelected(str_GroupName).Remove(shrAvailableNumber)
            ' Re-sorting keeps the smallest free number at index 0 for
            ' GetGroupNextAvailableDeviceNumber.
            m_listGroupsData(str_GroupName).GroupAvialableNumbersForConnect.Sort()
            m_listIntUnAssignChannels.Add(Channel, m_listStructRow(Channel).RowNumber)
            If m_listIntOriginalAssignChannels.Contains(Channel) Then
                m_listIntFreedChannels.Add(Channel)
            End If
            m_listStructRow.Remove(Channel)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the newly assigned device number, or a negative ValidationError. If the channel
    ''' already belongs to the requested group, it returns NO_ERROR (-1) and changes nothing.
    ''' </summary>
    Public Function AssignChannelAndGetNextDeviceNumber(ByVal RequestedChannel As Short, ByVal DisplayedGroupName As String, ByVal RowNumber As Integer) As Short

        Dim GroupDeviceNumber As Short = 0
        Dim KeyGroupName As String

        If m_listStructRow.ContainsKey(RequestedChannel) Then
            KeyGroupName = m_listStructRow(RequestedChannel).KeyName
        Else
            KeyGroupName = GetGroupKeyNameByGroupDisplayName(DisplayedGroupName)
        End If

        ' Under Option Compare Text this compares the key name with the display name. When they
        ' differ, the key is looked up again from the display name.
        If KeyGroupName <> DisplayedGroupName Then
            KeyGroupName = GetGroupKeyNameByGroupDisplayName(DisplayedGroupName)
        End If

        ' This check runs before the in-use check. A full group therefore yields
        ' NO_FREE_NUMBER_AVAILABLE even for a channel already in that group.
        If m_listGroupsData(KeyGroupName).GroupAvialableNumbersForConnect.Count = 0 Then

            Return ValidationError.NO_FREE_NUMBER_AVAILABLE


        Else
            If ChannelInuse(RequestedChannel) Then
                'IF CHANNEL IN USE AND WITH SAME GROUP THEN WE WANT TO CHANGE DEVICE NUMBER 
                m_objRowData = m_listStructRow(RequestedChannel)
                If m_objRowData.DisplayedGroupName = DisplayedGroupName Then
                    Return ValidationError.NO_ERROR
                Else
                    'IF CHANNEL IN USE AND GROUP IS NOT THE SAME THEN WE WANT TO CHANGE GROUP NAME 
                    'AND CHANGE DEVICE NUMBER
                    UnAssignChannel(RequestedChannel)
                End If
            End If
            ' Takes the smallest free number. For example, available {2,5} assigns 2 and leaves
            ' {5}.
            GroupDeviceNumber = GetGroupNextAvailableDeviceNumber(KeyGroupName)

            AssignChannel(RequestedChannel, KeyGroupName, GroupDeviceNumber, RowNumber)

            Return GroupDeviceNumber
        End If

    End Function

    ''' <summary>
    ''' NewDeviceNumber arrives as text and is converted to Short in each comparison. The order of
    ''' checks is: already selected in the group (-4), then above GroupMaxDevices (-3). For example,
    ''' with a maximum of 8, "8" passes and "9" returns -3.
    ''' </summary>
    Public Function ReplaceChannelDeviceNumber(Channel As Short, NewDeviceNumber As String) As Short

        m_objRowData = m_listStructRow(Channel)

        If m_listIntNumbersSelected(m_objRowData.KeyName).Contains(NewDeviceNumber) Then
            Return ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED
        End If


        If Not DeviceNumberOfGroupIsAvailable(m_objRowData.KeyName, NewDeviceNumber) Then
            Return ValidationError.SELECTED_NUMBER_ALREADY_OCCUPIED
        End If

        If m_listGroupsData(m_objRowData.KeyName).GroupMaxDevices < CDbl(NewDeviceNumber) Then
            Return ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION
        End If

        ' The row is re-added after the swap. The old number returns to the group's sorted
        ' available list and the new number leaves it.
        m_listStructRow.Remove(Channel)

        m_listIntNumbersSelected(m_objRowData.KeyName).Add(CType(NewDeviceNumber, Short))
        m_listIntNumbersSelected(m_objRowData.KeyName).Remove(m_objRowData.SelectedDeviceNumber)
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Remove(CType(NewDeviceNumber, Short))
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Add(m_objRowData.SelectedDeviceNumber)
        m_listGroupsData(m_objRowData.KeyName).GroupAvialableNumbersForConnect.Sort()
        m_objRowData.SelectedDeviceNumber = CType(NewDeviceNumber, Short)
        ' Keeps the group and IO type and recomputes only the zero-based device number.
        m_objRowData.SetDeviceID(m_objRowData.DeviceID.GroupID, m_objRowData.DeviceID.IOType)
        m_listStructRow.Add(Channel, m_objRowData)

        Return ValidationError.NO_ERROR
    End Function
    Public Function GetGroupNextAvailableDeviceNumber(GroupName As String) As Short
        ' Index 0 is the smallest free number because every path that adds numbers re-sorts the
        ' list. An empty list throws here, so callers check Count first.
        Return m_listGroupsData(GroupName).GroupAvialableNumbersForConnect(0)
    End Function
    Public Function ChannelInuse(ByVal Channel As Short) As Boolean
        Return m_listStructRow.Keys.Contains(Channel)
    End Function

    Public Function GroupMaxDevices(ByVal GroupName As String) As Short
        Return m_listGroupsData(GroupName).GroupMaxDevices
    End Function

    Public Function GroupMaxDevices(ByVal Channel As Short) As Short
        Return m_listGroupsData(m_listStructRow(Channel).KeyName).GroupMaxDevices
    End Function

    Public Function SelectedGroupNameByChennel(ByVal Channel As Short) As String
        Return m_listStructRow(Channel).DisplayedGroupName
    End Function


    Public Function SelectedDeviceNumberByChannel(ByVal Channel As Short) As Short
        Return m_listStructRow(Channel).SelectedDeviceNumber
    End Function
    ''' <summary>
    ''' Returns the row's DeviceID from GetDeviceIDByMyEndianess, or NONE_DEVICE_ID for a freed
    ''' configuration channel. In any other case VB returns the Integer default, 0.
    ''' </summary>
    Public Function SelectedDeviceIDByChannel(ByVal Channel As Short) As Integer

        If m_listStructRow.ContainsKey(Channel) Then

            Return m_listStructRow(Channel).DeviceID.GetDeviceIDByMyEndianess

        ElseIf m_listIntFreedChannels.Contains(Channel) Then

            Return NONE_DEVICE_ID

        End If

    End Function

    Public Function SelectedRelayNCValueByChannel(Channel As Short) As Byte

    End Function

    Public Function NumberOfConnectedChannels() As Short
        Return m_listStructRow.Count
    End Function
    Public Function ConnectedChannels() As SortedSet(Of Short)
        Return New SortedSet(Of Short)(m_listStructRow.Keys)
    End Function
    Public Function Channel(ByVal Index As Short) As Short
        ' Index is a position in ascending channel order, not a channel number.
        Return m_listStructRow.Keys(Index)
    End Function
    Public Function ChannelRowNumber(ByVal Channel As Short) As Short
        Return m_listStructRow(Channel).RowNumber
    End Function

    ''' <summary>
    ''' Returns True when the group has no selected numbers yet or does not hold DeviceNumber.
    ''' </summary>
    Public Function DeviceNumberOfGroupIsAvailable(ByVal GroupName As String,
                                                   ByVal DeviceNumber As Short) As Boolean
        If Not m_listIntNumbersSelected.ContainsKey(GroupName) Then
            Return True
        End If

        If Not m_listIntNumbersSelected(GroupName).Contains(DeviceNumber) Then
            Return True
        End If

        Return False
    End Function
    Public Function GetGroupKeyNameByGroupDisplayName(ByVal GroupDisplayName As String) As String
        ' Matches first in the current display language, considering only groups that have a name
        ' in that language. It then falls back to English. It returns an empty string when neither
        ' matches.
        Dim objProject As GroupDataForDisplay = (From x As GroupDataForDisplay In m_listGroupsData.Values
                                       Where x.GroupLangaugeNames.Count > m_enumLanguageForDisplay AndAlso x.GroupLangaugeNames(m_enumLanguageForDisplay) = GroupDisplayName).FirstOrDefault()
        If IsNothing(objProject) Then
            objProject = (From x As GroupDataForDisplay In m_listGroupsData.Values
                                       Where x.GroupLangaugeNames(Lang.ENG) = GroupDisplayName).FirstOrDefault()
        End If
        If IsNothing(objProject) Then
            Return ""
        Else
            Return objProject.GroupKeyName
        End If

    End Function

    Public Function GetUnAssignChannels() As SortedSet(Of Short)
        Return New SortedSet(Of Short)(m_listIntUnAssignChannels.Keys)
    End Function

    Public Function GetUnAssignChannelRowNumber(ByVal channel As Short) As Short
        Return m_listIntUnAssignChannels(channel)
    End Function


    ''' <summary>
    ''' Holds one assigned channel. SelectedDeviceNumber is one-based as shown in the table, and
    ''' DeviceID.DeviceNumber is the zero-based copy.
    ''' </summary>
    Private Class RowStruct
        Public ChannelNumber As Short
        Public SelectedDeviceNumber As Short 'Before Plus Plus Because 0 is invalid device number
        Public DisplayedGroupName As String
        Public DeviceID As DeviceID
        Public KeyName As String
        Public RowNumber As Integer

        ''' <summary>
        ''' Must be called after SelectedDeviceNumber is set, because it derives
        ''' DeviceID.DeviceNumber from that field.
        ''' </summary>
        Public Sub SetDeviceID(GroupID As Short, IOType As DeviceIOType)
            Me.DeviceID.GroupID = GroupID
            Me.DeviceID.IOType = IOType
            Me.DeviceID.DeviceNumber = SelectedDeviceNumber - 1 'DEVICE NUMBER ON STRUCT IS NOT ZERO BASE
        End Sub

    End Class

End Class
