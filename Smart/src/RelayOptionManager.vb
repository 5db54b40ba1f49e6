' Builds and queries, per relay and per smart type, the list of devices a relay can be assigned
' to. Each list is kept as two parallel lists of display text and DeviceID values, and entry 0 is
' the "none" choice. CreateRelayOptionForSmart fills three lookups together: options by relay and
' then by smart type, the relays registered for each smart type, and a header per smart type and
' relay. It also records hidden companion devices for paired entries. Queries first resolve a
' missing smart type to the value just below it through ConvertSmartType, then read those lookups.
' Several fields are shared scratch state: a search leaves its result in m_structRelayOption and
' m_enumRelay, and the calling method reads them right after, so calls are not independent.
Imports DalnoMex
Imports DeviceManager

Public Class RelayOptionManager
    ''' <summary>
    ''' Holds one relay's choices as two parallel lists: the text at an index describes the DeviceID
    ''' at the same index.
    ''' </summary>
    Private Structure RelayOptions
        Dim StringOptions As List(Of Object)
        Dim DevicesIDOptions As List(Of Object)
        ''' <summary>
        ''' The Byte argument is ignored; it only selects this constructor so that the lists get
        ''' allocated, since a structure's default value leaves both lists Nothing.
        ''' </summary>
        Sub New(ByVal dummy As Byte)
            StringOptions = New List(Of Object)
            DevicesIDOptions = New List(Of Object)
        End Sub
        ''' <summary>
        ''' Defaults to the DeviceID list; any other OptionType yields the strings.
        ''' </summary>
        Function GetList(Optional RequestedList As OptionType = OptionType._DEVICE_ID) As List(Of Object)
            If (RequestedList = OptionType._DEVICE_ID) Then Return Me.DevicesIDOptions
            Return Me.StringOptions
        End Function
    End Structure
    Private Enum OptionType
        _DEVICE_ID
        _STRING
    End Enum

    ''' <summary>
    ''' Scratch options, filled during creation and left behind by lookups; after a failed device
    ''' search it holds a default value whose lists are Nothing.
    ''' </summary>
    Private m_structRelayOption As RelayOptions
    Private m_objGetGroupStringByGroupID As Func(Of Byte, String)
    ''' <summary>
    ''' Also reused as scratch: ConvertSmartType and the lookups overwrite it with the map for the
    ''' relay they are working on.
    ''' </summary>
    Private m_listObjRelayStringOptionPerSmartType As New SortedList(Of SmartType, RelayOptions)
    ''' <summary>
    ''' Main store: relay, then smart type, then the options for that pair.
    ''' </summary>
    Private m_listObjRelayStringOptionPerRelayNumber As New SortedList(Of RelaysNames, SortedList(Of SmartType, RelayOptions))
    Private m_strGroupName As String
    Private m_structDeviceID As DeviceID
    ''' <summary>
    ''' Relays in the order they were registered for each smart type; a relay registered twice
    ''' appears twice.
    ''' </summary>
    Private m_listIntNumberOfRelaysForSmart As New SortedList(Of SmartType, List(Of RelaysNames))
    Private m_listStrRelaysHeaders As New SortedList(Of SmartType, SortedList(Of RelaysNames, String))
    Private m_strRelayMultiLanguageString As String
    ''' <summary>
    ''' Relay in which the latest search or by-number lookup found its result;
    ''' GetRelayHeaderForDevice reads it.
    ''' </summary>
    Private m_enumRelay As RelaysNames
    ''' <summary>
    ''' Maps a displayed DeviceID value to the DeviceID value of its hidden companion device.
    ''' </summary>
    Private m_listIntNoneDisplayedDevices As New SortedList(Of Integer, Integer)
    Sub New(ByVal GetGroupStringByGroupID As Func(Of Byte, String), ByVal RelayMultiLanguageString As String)
        m_objGetGroupStringByGroupID = GetGroupStringByGroupID
        m_strRelayMultiLanguageString = RelayMultiLanguageString
    End Sub
    Private Function DeviceIDBuilder(ByVal DeviceGroupID As Byte, ByVal DeviceNumber As Int16, ByVal DeviceIOType As enumIOType) As DeviceID
        DeviceIDBuilder.GroupID = DeviceGroupID
        DeviceIDBuilder.DeviceNumber = DeviceNumber
        DeviceIDBuilder.IOType = DeviceIOType
    End Function

    ''' <summary>
    ''' The header is the relay name with underscores turned into spaces and "Relay" replaced by the
    ''' translated word.
    ''' </summary>
    Private Sub SetRelayHeader(ByVal smartType As SmartType, ByVal relay As RelaysNames, ByVal DeviceNumber() As String)
        Dim relayHeader As String
        Dim listStrRelaysHeader As New SortedList(Of RelaysNames, String)
        ' The first relay of a smart type always gets the plain header; the combined "&" form
        ' below applies only to relays added later.
        If Not (m_listStrRelaysHeaders.ContainsKey(smartType)) Then
            relayHeader = relay.ToString.Replace("_", " ").Replace("Relay", m_strRelayMultiLanguageString)
            listStrRelaysHeader.Add(relay, relayHeader)
            m_listStrRelaysHeaders.Add(smartType, listStrRelaysHeader)
            Exit Sub
        End If
        ' Add on this inner map throws if the relay already has a header for this smart type.
        listStrRelaysHeader = m_listStrRelaysHeaders.Item(smartType)
        m_listStrRelaysHeaders.Remove(smartType)
        relayHeader = relay.ToString.Replace("_", " ").Replace("Relay", m_strRelayMultiLanguageString)
        For Each strRelayNumber As String In DeviceNumber
            ' Any paired device number makes the header name this relay and the next one, e.g.
            ' relay value 3 gives the translated word followed by "3 & 4".
            If strRelayNumber.Contains("&") Then
                relayHeader = m_strRelayMultiLanguageString & Val(relay).ToString & " & " & Val(relay + 1).ToString
            End If
        Next
        listStrRelaysHeader.Add(relay, relayHeader)
        m_listStrRelaysHeaders.Add(smartType, listStrRelaysHeader)
    End Sub
    ''' <summary>
    ''' Also points the shared per-smart-type map at Relay's entry. If SmartType has no options but
    ''' the value one below it has, SmartType is changed through ByRef: with only value 4
    ''' registered, 5 becomes 4 and returns True, while 6 stays 6 and returns False.
    ''' </summary>
    Function ConvertSmartType(ByVal Relay As RelaysNames, ByRef SmartType As SmartType) As Boolean
        If Not (m_listObjRelayStringOptionPerRelayNumber.ContainsKey(Relay)) Then Return False

        m_listObjRelayStringOptionPerSmartType = m_listObjRelayStringOptionPerRelayNumber.Item(Relay)
        If Not (m_listObjRelayStringOptionPerSmartType.Keys.Contains(SmartType)) Then
            If (m_listObjRelayStringOptionPerSmartType.Keys.Contains(CType(SmartType - 1, SmartType))) Then
                SmartType = CType(SmartType - 1, SmartType)
            End If
        End If

        Return m_listObjRelayStringOptionPerSmartType.Keys.Contains(SmartType)
    End Function
    ''' <summary>
    ''' Turns one-based text into a zero-based number: "5" gives 4, and "3&amp;4" gives 2 from the
    ''' part before "&amp;". ON_OFF_FAN drops 2 more, so "5" gives 2 there. The result must fit a
    ''' Byte, so text yielding less than 1 (less than 3 for ON_OFF_FAN) raises an overflow.
    ''' </summary>
    Private Function ParseDeviceNumber(ByVal StrDeviceNumber As String, ByVal groupID As DevicesGroups) As Int16
        If StrDeviceNumber = "" Then Return 0
        Dim byteDeviceNumber As Byte
        If StrDeviceNumber.Contains("&") Then
            byteDeviceNumber = Val(StrDeviceNumber.Substring(0, StrDeviceNumber.IndexOf("&"))) - 1
        Else
            byteDeviceNumber = Val(StrDeviceNumber) - 1
        End If
        If groupID = DevicesGroups.ON_OFF_FAN Then byteDeviceNumber -= 2
        Return byteDeviceNumber
    End Function
    ''' <summary>
    ''' Adds the group 0 entry with a DeviceID built from zeros. It is called right after the lists
    ''' are created, so this is index 0 of every option list.
    ''' </summary>
    Private Sub AddNoneOption()
        m_strGroupName = m_objGetGroupStringByGroupID(0)
        Me.m_structRelayOption.StringOptions.Add(Me.m_strGroupName)
        Me.m_structRelayOption.DevicesIDOptions.Add(DeviceIDBuilder(0, 0, 0))
    End Sub
    ''' <summary>
    ''' Resolves SmartType against Relay only, then scans every relay in ascending order. It stops
    ''' at the first relay whose options for that smart type contain ID, leaving those options in
    ''' m_structRelayOption and the relay in m_enumRelay. A relay lacking that smart type makes Item
    ''' throw.
    ''' </summary>
    Private Sub GetRelayOptionsByDeviceID(ByVal Relay As RelaysNames, ByVal ID As DeviceID, ByVal SmartType As SmartType)
        ConvertSmartType(Relay, SmartType)
        For intIndex = 0 To m_listObjRelayStringOptionPerRelayNumber.Count - 1
            Try
                m_listObjRelayStringOptionPerSmartType = m_listObjRelayStringOptionPerRelayNumber.Values.Item(intIndex)
            Catch ex As Exception

            End Try

            m_structRelayOption = m_listObjRelayStringOptionPerSmartType.Item(SmartType)
            If (CShort(m_structRelayOption.DevicesIDOptions.IndexOf(ID)) > -1) Then
                m_enumRelay = m_listObjRelayStringOptionPerRelayNumber.Keys.Item(intIndex)
                Return
            End If
        Next
        ' No relay held ID: reset to a default whose lists are Nothing, which callers test for.
        Me.m_structRelayOption = New RelayOptions()
    End Sub
    ''' <summary>
    ''' Paired numbers and CURTAIN_OPEN entries stand for two devices, and only the first is shown
    ''' as an option.
    ''' </summary>
    Private Function IsGroupNeedExtraHiddenDevice(ByVal DisplayString As String, ByVal deviceGroup As DevicesGroups) As Boolean
        If DisplayString.Contains("&") Or deviceGroup = DevicesGroups.CURTAIN_OPEN Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Call once per relay and smart type; a second call for the same pair throws when the header
    ''' or the options are added again. Entry i of DevicesNumber gives the device text for group i,
    ''' so it needs at least as many entries as RelayGroupsOptions.
    ''' </summary>
    Public Sub CreateRelayOptionForSmart(ByVal RelayNumber As RelaysNames, ByVal ForSmartType As SmartType, ByVal RelayGroupsOptions() As DevicesGroups, ByVal DevicesNumber() As String)
        Dim listIntRelayNumber As New List(Of RelaysNames)
        ' The relay's map is removed here and re-added at the end, since SortedList.Add throws on
        ' an existing key.
        If m_listObjRelayStringOptionPerRelayNumber.Keys.Contains(RelayNumber) Then
            m_listObjRelayStringOptionPerSmartType = m_listObjRelayStringOptionPerRelayNumber.Item(RelayNumber)
            m_listObjRelayStringOptionPerRelayNumber.Remove(RelayNumber)
        Else
            m_listObjRelayStringOptionPerSmartType = New SortedList(Of SmartType, RelayOptions)
        End If
        m_structRelayOption = New RelayOptions(1)

        SetRelayHeader(ForSmartType, RelayNumber, DevicesNumber)

        ' Adding "none" first makes option index i+1 match group i.
        AddNoneOption()
        If m_listIntNumberOfRelaysForSmart.ContainsKey(ForSmartType) Then
            listIntRelayNumber = m_listIntNumberOfRelaysForSmart.Item(ForSmartType)
            m_listIntNumberOfRelaysForSmart.Remove(ForSmartType)
        End If
        listIntRelayNumber.Add(RelayNumber)
        m_listIntNumberOfRelaysForSmart.Add(ForSmartType, listIntRelayNumber)
        ' Each option's text is the group name followed by the raw device text, stored at the same
        ' index as its DeviceID.
        For intIndex = 0 To RelayGroupsOptions.Length - 1
            m_strGroupName = m_objGetGroupStringByGroupID(RelayGroupsOptions(intIndex))
            m_structDeviceID.IOType = 0
            m_structDeviceID.GroupID = RelayGroupsOptions(intIndex)
            m_structDeviceID.DeviceNumber = ParseDeviceNumber(DevicesNumber(intIndex), RelayGroupsOptions(intIndex))
            Me.m_structRelayOption.StringOptions.Add(Me.m_strGroupName & " " & DevicesNumber(intIndex))
            Me.m_structRelayOption.DevicesIDOptions.Add(Me.m_structDeviceID)
            If (IsGroupNeedExtraHiddenDevice(DevicesNumber(intIndex), m_structDeviceID.GroupID)) Then
                Dim structDEviceID As DeviceID
                structDEviceID.IOType = 0
                structDEviceID.GroupID = RelayGroupsOptions(intIndex)
                ' The companion is the next device in the same group: for "3&4" the shown number
                ' is 2 and the hidden one is 3.
                structDEviceID.DeviceNumber = ParseDeviceNumber(DevicesNumber(intIndex), RelayGroupsOptions(intIndex)) + 1
                ' Group 5 instead maps to group 6 with the same device number.
                If (m_structDeviceID.GroupID = 5) Then
                    structDEviceID.DeviceNumber = ParseDeviceNumber(DevicesNumber(intIndex), RelayGroupsOptions(intIndex))
                    structDEviceID.GroupID = 6
                End If
                ' Only the first companion recorded for a displayed DeviceID is kept.
                If Not (m_listIntNoneDisplayedDevices.ContainsKey(m_structDeviceID.DeviceID)) Then
                    m_listIntNoneDisplayedDevices.Add(m_structDeviceID.DeviceID, structDEviceID.DeviceID)
                End If
            End If
        Next
        m_listObjRelayStringOptionPerSmartType.Add(ForSmartType, m_structRelayOption)
        m_listObjRelayStringOptionPerRelayNumber.Add(RelayNumber, m_listObjRelayStringOptionPerSmartType)
    End Sub
    ''' <summary>
    ''' Returns the stored list itself, so a caller who changes it changes the options. Returns
    ''' Nothing when the relay is unknown or no smart type resolves; gives strings by default and
    ''' DeviceIDs when GetDeviceID is True.
    ''' </summary>
    Public Function GetRelayOptionBYRelayNumber(ByVal RelayNumber As RelaysNames, ByVal SmartType As SmartType, Optional ByVal GetDeviceID As Boolean = False) As List(Of Object)
        If Not (m_listObjRelayStringOptionPerRelayNumber.Keys.Contains(RelayNumber)) Then Return Nothing
        m_listObjRelayStringOptionPerSmartType = Me.m_listObjRelayStringOptionPerRelayNumber.Item(RelayNumber)
        If Not (ConvertSmartType(RelayNumber, SmartType)) Then Return Nothing
        m_structRelayOption = m_listObjRelayStringOptionPerSmartType.Item(SmartType)
        Dim ListType As OptionType = OptionType._STRING
        If GetDeviceID Then ListType = OptionType._DEVICE_ID
        Dim listObjRelayOption As List(Of Object) = m_structRelayOption.GetList(ListType)
        m_enumRelay = RelayNumber
        Return listObjRelayOption
    End Function
    Public Function GetRelayOptionStringsBYDeviceID(ByVal Relay As RelaysNames, ByVal ID As DeviceID, ByVal SmartType As SmartType) As List(Of Object)
        ConvertSmartType(Relay, SmartType)
        GetRelayOptionsByDeviceID(Relay, ID, SmartType)
        ' When the search found nothing, the reset value's string list is Nothing, and that is
        ' what is returned.
        If IsNothing(Me.m_structRelayOption) Then Return Nothing
        Return Me.m_structRelayOption.GetList(OptionType._STRING)
    End Function
    Public Function GetRelaysListForSmartType(ByVal SmartType As SmartType) As List(Of String)
        ' Throws KeyNotFoundException for a smart type with no registered relays; the result
        ' follows registration order.
        Dim listIntRelayNumber As List(Of RelaysNames) = m_listIntNumberOfRelaysForSmart.Item(SmartType)
        Dim listStrRelayNumber As New List(Of String)
        For Each Relay As RelaysNames In listIntRelayNumber
            listStrRelayNumber.Add(Relay)
        Next
        Return listStrRelayNumber
    End Function
    ''' <summary>
    ''' Returns the value of the most recently registered relay rather than a count: relays 1, 2, 3
    ''' registered in that order give 3, but 3 then 1 give 1.
    ''' </summary>
    Public Function NumberOfRelaysForSmart(ByVal SmartType As SmartType) As Int16
        Dim listIntRelayNumber As List(Of RelaysNames) = m_listIntNumberOfRelaysForSmart.Item(SmartType)
        Return listIntRelayNumber.Item(listIntRelayNumber.Count - 1)
    End Function
    ''' <summary>
    ''' Index 0 is the none entry, and index i+1 is the device of the i-th group given at creation.
    ''' Throws if the relay or smart type does not resolve, since the list is then Nothing.
    ''' </summary>
    Public Function GetDeviceIDByIndex(ByVal Relay As RelaysNames, ByVal SmartType As SmartType, ByVal Index As Integer) As Integer
        Return CType(GetRelayOptionBYRelayNumber(Relay, SmartType, True).Item(Index), DeviceID).DeviceID
    End Function

    Public Function GetDeviceIDString(ByVal Relay As RelaysNames, ByVal ID As DeviceID, ByVal SmartType As SmartType) As String
        GetRelayOptionsByDeviceID(Relay, ID, SmartType)
        If (IsNothing(Me.m_structRelayOption.DevicesIDOptions)) Then Return ""
        ' The search leaves one relay's parallel lists, so the index of ID in the DeviceID list
        ' finds its text.
        Dim intIndex As Int16 = Me.m_structRelayOption.DevicesIDOptions.IndexOf(ID)
        If intIndex > -1 Then
            Return Me.m_structRelayOption.StringOptions.Item(intIndex)
        Else
            Return ""
        End If
    End Function
    Public Function GetRelayHeaderForDevice(ByVal Relay As RelaysNames, ByVal ID As DeviceID, ByVal SmartType As SmartType) As String
        GetRelayOptionsByDeviceID(Relay, ID, SmartType)
        If (IsNothing(Me.m_structRelayOption.DevicesIDOptions)) Then Return ""
        ' SmartType is resolved here as well, because the fallback inside the search changes
        ' only that method's copy.
        ConvertSmartType(Relay, SmartType)
        ' The header is taken for the relay where ID was found, which can differ from Relay.
        Return m_listStrRelaysHeaders.Item(SmartType).Item(m_enumRelay)
    End Function
    Public Function GetRelayHeaderForRelay(ByVal Relay As RelaysNames, ByVal SmartType As SmartType) As String
        ConvertSmartType(Relay, SmartType)
        ' Throws KeyNotFoundException when no header exists for the pair.
        Return m_listStrRelaysHeaders.Item(SmartType).Item(Relay)
    End Function
    Public Function RelayExist(ByVal Relay As RelaysNames, ByVal SmartType As SmartType) As Boolean
        ConvertSmartType(Relay, SmartType)
        If Not (m_listIntNumberOfRelaysForSmart.ContainsKey(SmartType)) Then Return False
        ' Compares against the value of the last registered relay, from NumberOfRelaysForSmart.
        If Relay > NumberOfRelaysForSmart(SmartType) Then Return False
        ' Checks the main store for Relay under any smart type.
        Return m_listObjRelayStringOptionPerRelayNumber.ContainsKey(Relay)
    End Function
    ''' <summary>
    ''' Relay is used only to resolve the smart type fallback; headers are scanned in ascending
    ''' relay order, and the first exact match wins.
    ''' </summary>
    Public Function GetRelayNumberByRelayHeader(ByVal Relay As RelaysNames, ByVal RelayHeader As String, ByVal SmartType As SmartType) As RelaysNames
        ConvertSmartType(Relay, SmartType)
        Dim listStrRelayHeader As SortedList(Of RelaysNames, String) = m_listStrRelaysHeaders.Item(SmartType)
        For Each enumRelay As RelaysNames In listStrRelayHeader.Keys
            If (listStrRelayHeader.Item(enumRelay) = RelayHeader) Then Return enumRelay
        Next
        Return RelaysNames.NONE_EXIST
    End Function

    Public Function GetHidenRelayDeviceID(ByVal DsplyRelayID As Integer) As Integer
        ' Keyed by the displayed DeviceID value; a device without a companion throws
        ' KeyNotFoundException.
        Return m_listIntNoneDisplayedDevices.Item(DsplyRelayID)
    End Function
End Class
