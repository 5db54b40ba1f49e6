' Keeps the controller's device groups in two lists, one for inputs and one for outputs, and
' answers questions about them: connection state, active state, maximum sizes, display names,
' device IDs and connected totals. The constructor loads the group definitions from an XML file.
' LoadDevicesGroupsDefinition then adds or overwrites sizes, device types and multi-language names
' from the controller's map, and saves a per-signature copy. LoadIOMap then connects the mapped
' devices. Almost every query first points the shared working list at the input or output list,
' chosen from an IO type, a card kind or the IO part of a device ID. It then reads or changes that
' group, so calls on one instance depend on the working list and the shared device ID parser that
' the previous call left behind.
Imports DalnoMex
Imports System.IO

Public Class cDevicesGroupsManager
    Implements IDisposable
    ''' <summary>
    ''' Index into the three cached totals arrays. Slot 0 counts only groups flagged
    ''' DisplayOutsideLayoutScreen, and slot 1 (FOR_TOTAL) counts every group.
    ''' </summary>
    Const FOR_DISPLAY As Short = 0
    Const FOR_TOTAL As Short = 1
    ''' <summary>
    ''' Two slots indexed by TypeOfIO, input at 0 and output at 1. The constructor fills them with
    ''' the same objects held in m_objInputGroupList and m_objOutputGroupList, so a change made
    ''' through either field is seen through the working list.
    ''' </summary>
    Dim m_arrayObjDeviceGroupLists(1) As cDevicesGroupsList
    Dim m_objOutputGroupList As cDevicesGroupsList
    Dim m_objInputGroupList As cDevicesGroupsList
    ''' <summary>
    ''' Shared cursor onto one of the two lists. Most public members reset it before use.
    ''' ConnectDevice by ID, both ConnectedDeviceNumber overloads and the private ForDisplay totals
    ''' called without SetList act on whatever list the previous call selected.
    ''' </summary>
    Dim m_objWorkingList As cDevicesGroupsList
    Dim m_objGroup As cDeviceGroup
    Dim m_enumControllerType As ControllerType
    Dim m_strConfigFile As FileInfo
    Dim m_strConfigPath As DirectoryInfo
    Dim m_objDevice As cDevice
    Dim m_enumRequestIOType As TypeOfIO
    ''' <summary>
    ''' Shared encoder and decoder for device IDs. SetWorkingList(DeviceID), ToDeviceID and several
    ''' lookups write to it, and their callers read GroupID, DeviceNumber and IOType back from it,
    ''' so any intervening call on this instance overwrites those values.
    ''' </summary>
    Dim m_objDeviceIDParser As DeviceID
    Dim m_objIOMap As IOMap
    ''' <summary>
    ''' True when no per-signature groups file was found at construction. It decides which XML
    ''' fields the loader expects, and whether LoadDevicesGroupsDefinition writes the extra elements
    ''' and saves the file.
    ''' </summary>
    Dim m_boolNewGroupDefinition As Boolean
    Dim m_enumSelectedLanguageForDisplay As Lang = Lang.English
    ''' <summary>
    ''' Maps zone ID to zone key name, read from the TemperatureZone section. It stays Nothing if
    ''' that section is missing or fails to parse, and the zone name loops then fail into their
    ''' Catch.
    ''' </summary>
    Dim m_listTemperatureZoneKeyName As Dictionary(Of Byte, String)
    ''' <summary>
    ''' Filled only by the two multi-language setters, keyed by zone ID. Each value list is indexed
    ''' by the language enum in ZoneDisplayName.
    ''' </summary>
    Dim m_listTemperatureZoneMultiLanguageNames As New Dictionary(Of Byte, List(Of String))
    ''' <summary>
    ''' These three totals arrays are cached once per LoadIOMap. Later connects and disconnects do
    ''' not update them, so TotalOutputDevicesConnectedForDisplay reflects the last map load.
    ''' </summary>
    Dim m_listIntTotalConnectedRelays(1) As Int16
    Dim m_listIntTotalConnectedAnalogOut(1) As Int16
    Dim m_listIntTotalConnectedVirtual(1) As Int16
    Dim m_boolGroupFileDefinitionExist As Boolean = False
    Public Sub New(ControlType As ControllerType,
                   FarmName As String,
                   HouseInfo As ControllerInfo,
                   ConfigPath As String,
                   ConfigFileName As String,
                   Signature As String)
        ' The whole constructor sits in one Try. A failure anywhere leaves the lists and the array
        ' slots Nothing, and later members then throw or return their failure value.
        Try
            m_enumControllerType = ControlType
            ' Starts as True and is cleared only when the signature file is found below.
            m_boolNewGroupDefinition = True ' New Version file for group definition is not found so set to True

            ' House folder under the settings root: Farm_<FarmName>\House_<ControllerID>\.
            m_strConfigPath = New System.IO.DirectoryInfo(SettingFolder + "Farm_" + FarmName + "\" + "House_" & HouseInfo.ControllerID & "\")
            'Check if file is exist in config folder
            If File.Exists(SettingFolder + "Farm_" + FarmName + "\" + "House_" & HouseInfo.ControllerID & "\" & ConfigFileName.Replace("Groups.db", "Groups_" + Signature + ".db")) Then
                m_boolNewGroupDefinition = False ' Set new definition to false becasue the new version of groups is found
                ' The per-signature file already holds sizes, device types and names, so the
                ' loader reads the full element set from it.
                m_strConfigFile = New FileInfo(m_strConfigPath.FullName + ConfigFileName.Replace("Groups.db", "Groups_" + Signature + ".db"))

            Else
                'Xml file 
                m_strConfigFile = New System.IO.FileInfo(DBFolder + ConfigFileName)
                ' The house folder must exist before LoadDevicesGroupsDefinition saves the
                ' per-signature file into it.
                If Not Directory.Exists(m_strConfigPath.FullName) Then ' if not create the folder in settings location
                    m_strConfigPath = New System.IO.DirectoryInfo(SettingFolder + "Farm_" + FarmName + "\" + "House_" & HouseInfo.ControllerID & "\")
                    Directory.CreateDirectory(m_strConfigPath.FullName) 'Create Path

                End If
            End If
            ' Reads whichever file was chosen above. A False result, for a missing or unreadable
            ' file, leaves both lists Nothing.
            LoadControllerDevicesGroupListFromFile()
            ' From here on the per-signature path is the target, so the later save writes there
            ' even when the groups came from the base file.
            m_strConfigFile = New FileInfo(m_strConfigPath.FullName + ConfigFileName.Replace("Groups.db", "Groups_" + Signature + ".db"))
            ' Must run after the path is set to the per-signature file, because DeleteOldFiles
            ' keeps only the file that equals m_strConfigFile.
            DeleteOldFiles(m_strConfigPath)
            ' These two slots are what every SetWorkingList overload indexes.
            m_arrayObjDeviceGroupLists(0) = m_objInputGroupList
            m_arrayObjDeviceGroupLists(1) = m_objOutputGroupList


        Catch ex As Exception

        End Try
    End Sub

    Private Sub DeleteOldFiles(m_objConfigFolder As DirectoryInfo)
        Try
            ' Only the text before the first underscore in this constant is used as the match
            ' pattern.
            Dim m_strFileToDelete As String = "ControllersDevicesGroups_"
            ' Lists every file in the house folder. A missing folder throws, and the empty Catch
            ' below deletes nothing.
            Dim filePaths As String() = Directory.GetFiles(m_objConfigFolder.FullName)
            ' The match text is the part before the first underscore,
            ' "ControllersDevicesGroups". It is searched in the full path that GetFiles
            ' returns, ignoring case. The file of the current signature stays: the next start
            ' (or Open offline) with this signature takes its groups from it, reading none.
            Dim FileToRemoveFromList As String = m_strFileToDelete.Substring(0, m_strFileToDelete.IndexOf("_"))
            For Each filename As String In filePaths
                ' Matching is case-insensitive on the full path. The exclusion compares exact
                ' strings, so the current file survives only if its path is spelled exactly like
                ' m_strConfigFile.FullName.
                If filename.ToUpper.Contains(FileToRemoveFromList.ToUpper) AndAlso filename <> m_strConfigFile.FullName Then
                    ' A file that cannot be deleted throws, and the Catch then skips every later
                    ' file in the list.
                    File.Delete(filename)
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    Public WriteOnly Property SelectedLanguageForDisplay As Lang
        Set(value As Lang)
            ' Language used by every GroupNameForDisplay overload and by ZoneDisplayName. It
            ' defaults to English.
            m_enumSelectedLanguageForDisplay = value
        End Set
    End Property
    Public ReadOnly Property IOMap As IOMap
        Get
            ' Nothing until LoadIOMap stores a map. GetNumberOfDevicesWithoutCard reads it through
            ' this property.
            Return m_objIOMap
        End Get
    End Property
    Public ReadOnly Property NONE_DEVICE_ID As Integer
        Get
            ' This is the device ID that GroupNameForDisplay and GroupIDByDeviceID treat as "no
            ' device", answering "" and 0 without touching any list.
            Return &HFFFF00
        End Get
    End Property


    Public ReadOnly Property NewDBFileExist As Boolean
        Get
            ' True once the per-signature file exists, either because it was found at construction
            ' or because LoadDevicesGroupsDefinition has saved it.
            Return Not m_boolNewGroupDefinition
        End Get
    End Property

    ''' <summary>
    ''' Parses m_strConfigFile into the output and input lists and the zone name dictionary. It
    ''' returns False on a missing file, an XML load failure or a failure in either group query; a
    ''' zone parse failure alone still returns True.
    ''' </summary>
    Private Function LoadControllerDevicesGroupListFromFile(Optional Signature As String = "") As Boolean
        Try
            If (Not File.Exists(m_strConfigFile.FullName)) Then
                Return False
            End If

            'Try to load database document from file
            Try
                ' The parsed document is kept in AllTypesElement, because
                ' LoadDevicesGroupsDefinition later edits and saves this same tree.
                AllTypesElement = XElement.Load(m_strConfigFile.FullName)
            Catch e As Exception
                Return False
            End Try
            ' Generate the multi language temperature zone dictionary
            Try
                ' Each child of TemperatureZone needs a ZoneID that fits a byte and a ZoneName. A
                ' duplicate ID or a missing element throws inside ToDictionary and leaves the
                ' dictionary unset.
                m_listTemperatureZoneKeyName = AllTypesElement.Element("TemperatureZone").Elements().ToDictionary(Function(x) CByte(x.Element("ZoneID").Value), Function(x) x.Element("ZoneName").Value)

            Catch ex As Exception
            End Try
            Dim GroupListCollection As List(Of cDeviceGroup)

            Try

                ' Base file format: each group carries only GroupName, DisplayOutsideLayoutScreen
                ' and GroupID.
                If m_boolNewGroupDefinition Then
                    GroupListCollection = (From el In AllTypesElement.Elements("OutputDevicesGroups").Elements
                                           Select New cDeviceGroup With
                                              {
                                                  .KeyName = el.Element("GroupName").Value,
                                                  .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                                  .GroupID = CByte(el.Element("GroupID").Value)
                                           }).ToList
                Else
                    ' Per-signature format: it also needs MaxDevicesForGroup, the device type enum
                    ' name and a comma-separated MuliLangNames. A missing element or an unknown
                    ' enum name throws and makes the whole load return False.
                    GroupListCollection = (From el In AllTypesElement.Elements("OutputDevicesGroups").Elements
                                           Select
                                                   New cDeviceGroup With
                                              {
                                                   .KeyName = el.Element("GroupName").Value,
                                                   .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                                   .GroupMaxDevices = CShort(el.Element("MaxDevicesForGroup").Value),
                                                   .OutputDeviceTypeIs = [Enum].Parse(GetType(OutputDeviceTypeIs), el.Element("OutputDeviceTypeIs").Value),
                                                   .MuliLangNames = el.Element("MuliLangNames").Value.Split(",").ToList(),
                                                   .GroupID = CByte(el.Element("GroupID").Value)
                                              }).ToList
                End If


                ' The output list must be built before the input query reuses GroupListCollection.
                m_objOutputGroupList = New cDevicesGroupsList(GroupListCollection)

                If m_boolNewGroupDefinition Then
                    GroupListCollection = (From el In AllTypesElement.Elements("InputDevicesGroups").Elements
                                           Select New cDeviceGroup With
                                              {
                                                  .KeyName = el.Element("GroupName").Value,
                                                  .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                                  .GroupID = CByte(el.Element("GroupID").Value)
                                           }).ToList
                Else
                    GroupListCollection = (From el In AllTypesElement.Elements("InputDevicesGroups").Elements
                                           Select
                                                   New cDeviceGroup With
                                              {
                                                   .KeyName = el.Element("GroupName").Value,
                                                   .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                                   .GroupMaxDevices = CShort(el.Element("MaxDevicesForGroup").Value),
                                                   .InputDeviceTypeIs = [Enum].Parse(GetType(InputDeviceTypeIs), el.Element("InputDeviceTypeIs").Value),
                                                   .MuliLangNames = el.Element("MuliLangNames").Value.Split(",").ToList(),
                                                   .GroupID = CByte(el.Element("GroupID").Value)
                                              }).ToList
                End If

                ' If the input query throws, the output list is already built but the input list
                ' stays Nothing.
                m_objInputGroupList = New cDevicesGroupsList(GroupListCollection)


            Catch e As Exception
                Return False
            End Try

            Return True


        Catch e As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Needs m_objDevice and the working list to be set beforehand. m_objDevice is disposed at the
    ''' end, so it must be set again before another call.
    ''' </summary>
    Private Sub UpdateDeviceActiveStatus(ActiveOrNot As Boolean)
        m_objWorkingList(m_objDevice.GroupID).DeviceActive(CShort(m_objDevice.ID)) = ActiveOrNot
        Utilities.DisposeObject(m_objDevice)
    End Sub

    'Xml Dom Variable
    Dim AllTypesElement As XElement
    ''' <summary>
    ''' Enum values above Output are folded into Output, so the array index stays within its two
    ''' slots.
    ''' </summary>
    Private Sub SetWorkingList(IOType As TypeOfIO)
        ' Virtual devices (no IO, as the Platinum silos) are kept with the outputs.
        If IOType > TypeOfIO.Output Then IOType = TypeOfIO.Output
        ' Index 0 selects the input list and index 1 the output list.
        m_objWorkingList = m_arrayObjDeviceGroupLists(IOType)

    End Sub
    ''' <summary>
    ''' A bank (FirstBank, SecondBank) is no list: the group is looked up in its own list.
    ''' </summary>
    Private Sub SetWorkingList(GroupName As String, IOType As TypeOfIO)
        ' For FirstBank the list is found by looking the group name up (output first). Any other
        ' IO type goes straight to the numeric overload.
        SetWorkingList(If(IOType = TypeOfIO.FirstBank, GroupTypeOfIO(GroupName), IOType))
    End Sub
    Private Sub SetWorkingList(CardKind As CARD_KIND)
        ' The card kind decides the list: analog output, zone emergency and sync cards pick
        ' output, and every other card kind picks input.
        Dim m_enumTypeOfIO As TypeOfIO = GetTypeOfIOFromCardKind(CardKind)
        m_objWorkingList = m_arrayObjDeviceGroupLists(m_enumTypeOfIO)

    End Sub
    Private Sub SetWorkingList(DeviceID As UInt32)
        ' Besides choosing the list, this loads the parser so callers can read GroupID and
        ' DeviceNumber for this same ID.
        m_objDeviceIDParser.DeviceID = DeviceID
        ' The list comes from the group IO type part of the ID itself, not from any argument.
        m_objWorkingList = m_arrayObjDeviceGroupLists(cDevice.ParseDeviceID(DeviceID, DeviceIDParts.GroupTypeOfIO))

    End Sub
    ''' <summary>
    ''' Lists the device type codes that a group may have to appear for a card kind. They are
    ''' compared against the input or output type enum of each group. A card kind not listed here
    ''' yields an empty list, so the name and display queries return nothing for it.
    ''' </summary>
    Private Function DeviceTypeIs(CardKind As CARD_KIND) As List(Of Byte)
        Dim lisbyteEnumType As New List(Of Byte)
        If CardKind = CARD_KIND.NORMAL_RELAY_CARD Then lisbyteEnumType.AddRange({2})
        If CardKind = CARD_KIND.Add_8Dry_Contact_Card Then lisbyteEnumType.AddRange({1})
        If CardKind = CARD_KIND.Analog_8_output_Card Then lisbyteEnumType.AddRange({3, 5, 6, 7})
        If CardKind = CARD_KIND.ZONES_EMERGENCY_CARD Then lisbyteEnumType.AddRange({2, 5, 7})
        If CardKind = CARD_KIND.Outdoor_Analog Then lisbyteEnumType.AddRange({3})
        If CardKind = CARD_KIND.SYNC_CARD Then lisbyteEnumType.AddRange({7, 6})
        Return lisbyteEnumType
    End Function

    Private Sub AddElementToGroup(GroupsElements As XElement, device As DeviceGroupDefinition, MuliLangNames As List(Of String), TypeOfIO As TypeOfIO)
        'Check if group is already exist to update the device added to group

        If m_boolNewGroupDefinition Then
            ' Runs only while the base format is being upgraded. The group element is found by
            ' numeric GroupID and gets the size, the type and the names appended, so the saved
            ' file matches the per-signature format the loader expects.
            Dim groupitems = (From el In GroupsElements.Elements
                              Where CDbl(el.Elements("GroupID").Value) = device.GroupID
                              Select el).ElementAtOrDefault(0)
            groupitems.Add(New XElement("MaxDevicesForGroup", device.MaxDevicesForGroup))
            If TypeOfIO = TypeOfIO.Input Then
                groupitems.Add(New XElement("InputDeviceTypeIs", device.DeviceTypeForInputIs))
            Else
                groupitems.Add(New XElement("OutputDeviceTypeIs", device.DeviceTypeForOutputIs))
            End If

            ' The list's strings become adjacent text nodes. Because each name already ends in a
            ' comma, the saved value reads, for example, "DeviceGroup_Fans,Fans," and the loader
            ' later splits it on commas.
            groupitems.Add(New XElement("MuliLangNames", MuliLangNames))
        End If

    End Sub
    ''' <summary>
    ''' Must stay consistent with DeviceTypeIs and NumberOfDevicesConnectedInCardByGroup, which pick
    ''' the list by the same three output card kinds.
    ''' </summary>
    Private Function GetTypeOfIOFromCardKind(CardKind As CARD_KIND) As TypeOfIO
        If CardKind = CARD_KIND.Analog_8_output_Card Or CardKind = CARD_KIND.ZONES_EMERGENCY_CARD Or CardKind = CARD_KIND.SYNC_CARD Then
            Return TypeOfIO.Output
        Else
            Return TypeOfIO.Input
        End If
    End Function
    Private Function GetTypeOfIOFromDeviceIOType(DeviceIOType As DeviceIOType) As TypeOfIO
        ' Same rule expressed with device IO types: plain output, outdoor analog output and
        ' outside sync are outputs, and everything else is an input.
        If DeviceIOType = DeviceIOType.Output Or DeviceIOType = DeviceIOType.OutdoorActionAnalogOutput Or DeviceIOType = DeviceIOType.OutsideSync Then
            Return TypeOfIO.Output
        Else
            Return TypeOfIO.Input
        End If
    End Function
    ''' <summary>
    ''' Merges the controller's group map into both lists. Groups the map does not carry are dropped
    ''' from memory and from the XML. Each mapped group gets its size, device type and language
    ''' names. The first call after a base-file load also writes these into the XML and saves it as
    ''' the per-signature file. It returns False only if something outside the per-group Try blocks
    ''' throws.
    ''' </summary>
    Public Function LoadDevicesGroupsDefinition(DevicesGroupMap As DevicesGroup, GroupsMultiLangaugeNames As List(Of List(Of String))) As Boolean
        Try
            SetWorkingList(TypeOfIO.Output)
            For Each objGroup As cDeviceGroup In m_objWorkingList
                ' A group whose ID the map does not carry gets a matching entry GroupID of 0 and
                ' is removed, both from the list and from the XML tree that will be saved.
                If DevicesGroupMap.OutputDevicesGroupMap.FirstOrDefault(Function(x) x.GroupID = objGroup.GroupID).GroupID = 0 Then
                    m_objWorkingList.Remove(CShort(objGroup.GroupID))
                    Dim groupitems = (From el In AllTypesElement.Element("OutputDevicesGroups").Elements
                                      Where CDbl(el.Elements("GroupID").Value) = objGroup.GroupID
                                      Select el).ElementAtOrDefault(0)
                    groupitems.Remove()
                End If
            Next
            For Each device In DevicesGroupMap.OutputDevicesGroupMap
                ' Map entries with GroupID 0 are placeholders and are skipped.
                If device.GroupID > 0 Then
                    Try
                        ' Names are matched by the first entry of each inner list, which must
                        ' equal "DeviceGroup_" followed by the group's key name.
                        Dim GroupMultiLangNames = GroupsMultiLangaugeNames.FirstOrDefault(Function(x) x(0) = "DeviceGroup_" + m_objWorkingList(device.GroupID).KeyName)
                        If GroupMultiLangNames IsNot Nothing Then
                            m_objWorkingList(device.GroupID).SetMuliLangNames(GroupMultiLangNames)
                        Else
                            ' With no translations, the key name stands in for both the key entry
                            ' and the display entry. This list is written to the XML only; the
                            ' in-memory group keeps its previous names.
                            GroupMultiLangNames = New List(Of String)({m_objWorkingList(device.GroupID).KeyName, m_objWorkingList(device.GroupID).KeyName})
                        End If

                        m_objWorkingList(device.GroupID).GroupMaxDevices = device.MaxDevicesForGroup
                        m_objWorkingList(device.GroupID).OutputDeviceTypeIs = device.DeviceTypeForOutputIs
                        ' Appends a comma to every name so that the concatenated XML text splits
                        ' back into the same entries.
                        GroupMultiLangNames = (From el In GroupMultiLangNames
                                               Select New String(el + ",")).OfType(Of String).ToList
                        ' Any failure for one group, such as an ID missing from the list, is
                        ' swallowed, and the loop continues with the next entry.
                        AddElementToGroup(AllTypesElement.Element("OutputDevicesGroups"), device, GroupMultiLangNames, TypeOfIO.Output)
                    Catch ex As Exception

                    End Try

                End If
            Next
            SetWorkingList(TypeOfIO.Input)
            For Each objGroup As cDeviceGroup In m_objWorkingList
                ' Same pruning as for outputs, applied to the input map and the InputDevicesGroups
                ' section.
                If DevicesGroupMap.InoutDevicesGroupMap.FirstOrDefault(Function(x) x.GroupID = objGroup.GroupID).GroupID = 0 Then
                    m_objWorkingList.Remove(CShort(objGroup.GroupID))
                    Dim groupitems = (From el In AllTypesElement.Element("InputDevicesGroups").Elements
                                      Where CDbl(el.Elements("GroupID").Value) = objGroup.GroupID
                                      Select el).ElementAtOrDefault(0)
                    groupitems.Remove()
                End If
            Next
            ' Same merge as the output pass, but it writes InputDeviceTypeIs and uses the
            ' InputDevicesGroups section.
            For Each device In DevicesGroupMap.InoutDevicesGroupMap
                If device.GroupID > 0 Then
                    Try
                        Dim GroupMultiLangNames = GroupsMultiLangaugeNames.FirstOrDefault(Function(x) x(0) = "DeviceGroup_" + m_objWorkingList(device.GroupID).KeyName)
                        If GroupMultiLangNames IsNot Nothing Then
                            m_objWorkingList(device.GroupID).SetMuliLangNames(GroupMultiLangNames)
                        Else
                            GroupMultiLangNames = New List(Of String)({m_objWorkingList(device.GroupID).KeyName, m_objWorkingList(device.GroupID).KeyName})
                        End If

                        m_objWorkingList(device.GroupID).GroupMaxDevices = device.MaxDevicesForGroup
                        m_objWorkingList(device.GroupID).InputDeviceTypeIs = device.DeviceTypeForInputIs

                        If GroupMultiLangNames IsNot Nothing Then
                            GroupMultiLangNames = (From el In GroupMultiLangNames
                                                   Select New String(el + ",")).OfType(Of String).ToList
                        End If
                        AddElementToGroup(AllTypesElement.Element("InputDevicesGroups"), device, GroupMultiLangNames, TypeOfIO.Input)
                    Catch ex As Exception

                    End Try

                End If
            Next
            ' The save happens only once per upgrade. Clearing the flag stops later calls from
            ' appending duplicate elements, and NewDBFileExist turns True.
            If m_boolNewGroupDefinition Then
                AllTypesElement.Save(m_strConfigFile.FullName)
                m_boolNewGroupDefinition = False 'Change to false since the new definitions is loaded to xml file
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the connection state from a controller IO map. It clears every group, connects
    ''' outputs, caches the output totals, then connects inputs. It returns False only if the
    ''' clearing or the caching throws. A failure while connecting one device ends that loop
    ''' silently, leaving the later devices of that direction unconnected.
    ''' </summary>
    Public Function LoadIOMap(IOMap As IOMap) As Boolean
        Try

            'Clear old mapping data
            m_objInputGroupList.ClearGroupsData()
            ' Clearing both lists first makes the load a full replacement rather than a merge.
            m_objOutputGroupList.ClearGroupsData()
            SetWorkingList(TypeOfIO.Output)
            ' Stored before the loops, so IOMap and GetNumberOfDevicesWithoutCard see this map
            ' even if a connect fails.
            m_objIOMap = IOMap
            Try
                For Each OutputDevice In m_objIOMap.OutputDevicesMap
                    ' GroupKeyName selects the working list from this ID's own IO part.
                    ' ConnectDevice(DeviceID) writes into whatever list is current, so this call
                    ' has to come first.
                    Dim m_strGroupName As String = GroupKeyName(CUInt(OutputDevice.DeviceID.DeviceID))
                    Dim sNumber As Int16 = OutputDevice.DeviceID.DeviceNumber + 1
                    ConnectDevice(CUInt(OutputDevice.DeviceID.DeviceID), OutputDevice)
                Next
            Catch ex As Exception

            End Try
            ' The display totals are called without SetList, so they count whatever list is
            ' current after the output loop. The full totals select the output list themselves.
            m_listIntTotalConnectedRelays(0) = TotalRelaysConnectedForDisplay() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            m_listIntTotalConnectedRelays(1) = TotalRelaysConnected() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            m_listIntTotalConnectedAnalogOut(0) = TotalAnalogOutConnectedForDisplay() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            m_listIntTotalConnectedAnalogOut(1) = TotalAnalogOutConnected() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            m_listIntTotalConnectedVirtual(0) = TotalVirtualConnectedForDisplay() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            m_listIntTotalConnectedVirtual(1) = TotalVirtualConnected() ' Assign it to refresh the group check total connect devices (Controller Definition First Time )
            SetWorkingList(TypeOfIO.Input)

            Try
                ' Each input device ID selects its list the same way, through GroupKeyName, before
                ' being connected.
                For Each InputDevice In m_objIOMap.InoutDevicesMap
                    Dim m_strGroupName As String = GroupKeyName(CUInt(InputDevice.DeviceID.DeviceID))
                    Dim sNumber As Int16 = InputDevice.DeviceID.DeviceNumber + 1
                    ConnectDevice(CUInt(InputDevice.DeviceID.DeviceID), InputDevice)
                Next
            Catch ex As Exception

            End Try

            Return True

        Catch e As Exception

            Return False
        End Try
    End Function

    Public Sub ConnectDevice(DeviceGroupName As String, DeviceNumber As Int16, ConfigData As DeviceConfigData)
        ' The list comes from the config data's direction, and the group is looked up by key name;
        ' an unknown name throws to the caller.
        SetWorkingList(ConfigData.InputOrOutput)
        m_objWorkingList(DeviceGroupName).ConnectDevice(DeviceNumber, ConfigData)
    End Sub

    Public Sub ConnectDevice(DeviceGroupID As Byte, DeviceNumber As Int16, ConfigData As DeviceConfigData)
        SetWorkingList(ConfigData.InputOrOutput)
        m_objWorkingList(CShort(DeviceGroupID)).ConnectDevice(DeviceNumber, ConfigData)
    End Sub

    ''' <summary>
    ''' Does not select a list. The working list must already be the one this ID belongs to, as
    ''' LoadIOMap arranges through GroupKeyName.
    ''' </summary>
    Public Sub ConnectDevice(DeviceID As UInt32, ConfigData As DeviceConfigData)
        m_objDeviceIDParser.DeviceID = DeviceID
        ' Device numbers in IDs are zero-based and groups use one-based numbers. For example, an
        ' encoded number of 4 connects device 5.
        m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).ConnectDevice(m_objDeviceIDParser.DeviceNumber + 1, ConfigData)
        ' Records the ID's IO type on the same one-based slot that was just connected.
        m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).GroupIOType(m_objDeviceIDParser.DeviceNumber + 1) = m_objDeviceIDParser.IOType
    End Sub

    Public Sub DisconnectDevice(DeviceGroupName As String, DeviceNumber As Int16, TypeOfIO As TypeOfIO)
        SetWorkingList(TypeOfIO)
        m_objWorkingList(DeviceGroupName).DisconnectDevice(DeviceNumber)
    End Sub

    Public Sub DisconnectDevice(DeviceGroupID As Byte, DeviceNumber As Int16, TypeOfIO As TypeOfIO)
        SetWorkingList(TypeOfIO)
        m_objWorkingList(CShort(DeviceGroupID)).DisconnectDevice(DeviceNumber)
    End Sub

    ''' <summary>
    ''' The list comes from the card attribute, while the group and number come from the ID. The
    ''' nested overload selects the same list again.
    ''' </summary>
    Public Sub DisconnectDevice(DeviceID As UInt32, CardAttrib As CardAttribute)
        SetWorkingList(CardAttrib.InputOrOutput)
        m_objDeviceIDParser.DeviceID = DeviceID
        DisconnectDevice(m_objDeviceIDParser.GroupID, CShort(m_objDeviceIDParser.DeviceNumber + 1), CardAttrib.InputOrOutput)
    End Sub

    ''' <summary>
    ''' An unknown group name returns False instead of throwing.
    ''' </summary>
    Public Function IsDeviceConnected(DeviceGroupName As String, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As Boolean
        SetWorkingList(TypeOfIO)
        If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then Return False

        Return m_objWorkingList(DeviceGroupName).IsDeviceConnect(DeviceNumber)
    End Function

    Public Function IsDeviceConnected(DeviceGroupID As Int16, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As Boolean
        SetWorkingList(TypeOfIO)
        If Not m_objWorkingList.ContainsGroup(DeviceGroupID) Then Return False
        Return m_objWorkingList(DeviceGroupID).IsDeviceConnect(DeviceNumber)
    End Function

    ''' <summary>
    ''' No group check here: an ID whose group is absent from its list throws to the caller.
    ''' </summary>
    Public Function IsDeviceConnected(DeviceID As UInt32) As Boolean
        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).IsDeviceConnect(m_objDeviceIDParser.DeviceNumber + 1)
    End Function

    ''' <summary>
    ''' Builds an ID by writing the three parts into the shared parser and reading back the packed
    ''' value. Device number 1 is stored as 0. The result must be taken before any other member
    ''' reuses the parser.
    ''' </summary>
    Public Function ToDeviceID(DeviceGroupID As Int16, DeviceNumber As Int16, DeviceIOType As DeviceIOType) As Long
        m_objDeviceIDParser.DeviceNumber = DeviceNumber - 1
        m_objDeviceIDParser.GroupID = DeviceGroupID
        m_objDeviceIDParser.IOType = DeviceIOType
        Return m_objDeviceIDParser.DeviceID

    End Function

    Public Function ToDeviceID(DeviceGroupName As String, DeviceNumber As Int16, DeviceIOType As DeviceIOType) As Long
        m_objDeviceIDParser.DeviceNumber = DeviceNumber - 1
        m_objDeviceIDParser.IOType = DeviceIOType
        ' The group ID is looked up by name in the list that the device IO type implies; an
        ' unknown name throws.
        m_objDeviceIDParser.GroupID = GetGroupID(DeviceGroupName, GetTypeOfIOFromDeviceIOType(DeviceIOType))
        Return m_objDeviceIDParser.DeviceID

    End Function

    ''' <summary>
    ''' Adds translations for each known zone whose key matches "TemperatureZone_" followed by the
    ''' zone name. A zone already present makes Add throw, and the Catch ends the loop, so a repeat
    ''' call adds nothing new. With no zone dictionary loaded, nothing is added.
    ''' </summary>
    Public Sub SetDevicesMultiLanguageNames(DevicesMultiLanguageNames As List(Of List(Of String)))
        Try
            For x As Integer = 0 To m_listTemperatureZoneKeyName.Count - 1
                Dim GroupMultiLangNames = DevicesMultiLanguageNames.FirstOrDefault(Function(y) y(0) = "TemperatureZone_" + m_listTemperatureZoneKeyName.Values(x))
                If GroupMultiLangNames IsNot Nothing Then
                    m_listTemperatureZoneMultiLanguageNames.Add(m_listTemperatureZoneKeyName.Keys(x), GroupMultiLangNames)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns False for a group missing from the chosen list, and also on any exception from the
    ''' group.
    ''' </summary>
    Public Function UpdateDeviceActiveStatus(DeviceGroupID As Int16, DeviceNumber As Int16, ActiveOrNot As Boolean, TypeOfIO As TypeOfIO) As Boolean
        Try
            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupID) Then Return False
            m_objWorkingList(DeviceGroupID).DeviceActive(DeviceNumber) = ActiveOrNot
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function UpdateDeviceActiveStatus(DeviceGroupName As String, DeviceNumber As Int16, ActiveOrNot As Boolean, TypeOfIO As TypeOfIO) As Boolean
        Try


            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then Return False
            m_objWorkingList(DeviceGroupName).DeviceActive(DeviceNumber) = ActiveOrNot
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' An unknown group name reads as inactive.
    ''' </summary>
    Public Function IsDeviceActive(DeviceGroupName As String, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As Boolean
        SetWorkingList(TypeOfIO)
        If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then Return False
        Return m_objWorkingList(DeviceGroupName).DeviceActive(DeviceNumber)

    End Function
    Public Function IsDeviceActive(DeviceGroupID As Int16, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As Boolean
        SetWorkingList(TypeOfIO)

        If Not m_objWorkingList.ContainsGroup(DeviceGroupID) Then Return False
        Return m_objWorkingList(DeviceGroupID).DeviceActive(DeviceNumber)

    End Function
    ''' <summary>
    ''' The device is looked up inside its group by the full ID, not by its device number.
    ''' </summary>
    Public Function RelayNumberByDeviceID(DeviceID As UInt32) As Int16
        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).Device(CInt(DeviceID)).DeviceChannel
    End Function
    Public Function RelayCardTypeByDeviceID(DeviceID As UInt32) As RelayCardType

        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).Device(CInt(DeviceID)).ConfigData.CardType
    End Function
    Public Function RelayCardSlotNumberDeviceID(DeviceID As UInt32) As RelayCardType

        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).Device(DeviceID).ConfigData.CardSlotNumber
    End Function


    ''' <summary>
    ''' Scans the groups of the chosen list in list order, and within each group the devices on the
    ''' given card kind, returning the ID of the first device on that channel. It returns 0 when
    ''' none matches or when a lookup throws.
    ''' </summary>
    Public Function GetDeviceIDByChannel(TypeOfIO As TypeOfIO, CardKind As CARD_KIND, ChannelNumber As Int16) As Integer
        Dim DevicesLists As New List(Of List(Of cDevice))
        SetWorkingList(TypeOfIO)
        Try
            DevicesLists = (From el As cDeviceGroup In m_objWorkingList
                            Where el.DevicesByCardType(CardKind).Count > 0
                            Select el.DevicesByCardType(CardKind)).ToList
            Dim SelectedDevice As cDevice
            For x As Integer = 0 To DevicesLists.Count - 1
                SelectedDevice = (From dev As cDevice In DevicesLists(x) Where dev.DeviceChannel = ChannelNumber).FirstOrDefault
                If SelectedDevice IsNot Nothing Then
                    Return SelectedDevice.ID
                End If
            Next
        Catch ex As Exception

        End Try

        Return 0

    End Function
    ''' <summary>
    ''' Also leaves the working list and the parser set to this ID's group, which LoadIOMap depends
    ''' on.
    ''' </summary>
    Public Function GroupKeyName(DeviceID As UInt32) As String
        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).KeyName
    End Function

    ''' <summary>
    ''' Uses the selected language and falls back to index 1 when that name is empty.
    ''' </summary>
    Public Function GroupNameForDisplay(DeviceID As UInt32) As String
        If DeviceID = &HFFFF00 Then Return ""
        SetWorkingList(DeviceID)
        Dim RetVal = m_objWorkingList(CShort(m_objDeviceIDParser.GroupID))(m_enumSelectedLanguageForDisplay)
        If RetVal = "" Then
            RetVal = m_objWorkingList(CShort(m_objDeviceIDParser.GroupID))(1) 'English name
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Empty for a group the house does not define, as MaxDevicesInGroup gives it no devices.
    ''' </summary>
    Public Function GroupNameForDisplay(GroupKeyName As String, TypeOfIO As TypeOfIO) As String
        SetWorkingList(TypeOfIO)
        If Not m_objWorkingList.ContainsGroup(GroupKeyName) Then Return ""
        Dim RetVal = m_objWorkingList(GroupKeyName)(m_enumSelectedLanguageForDisplay)
        If RetVal = "" Then
            RetVal = m_objWorkingList(GroupKeyName)(1) 'English name
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Unlike the IO type overload, an unknown group name here throws to the caller.
    ''' </summary>
    Public Function GroupNameForDisplay(GroupKeyName As String, CardKind As CARD_KIND) As String
        SetWorkingList(CardKind)
        Dim RetVal = m_objWorkingList(GroupKeyName)(m_enumSelectedLanguageForDisplay)
        If RetVal = "" Then
            RetVal = m_objWorkingList(GroupKeyName)(1) 'English name
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads the group part of the ID without checking that the group exists in the list.
    ''' </summary>
    Public Function GroupIDByDeviceID(DeviceID As UInt32) As Integer
        If DeviceID = &HFFFF00 Then Return 0
        SetWorkingList(DeviceID)
        Return m_objDeviceIDParser.GroupID
    End Function

    ''' <summary>
    ''' Returns the one-based device number; an encoded 0 gives 1.
    ''' </summary>
    Public Function DeviceNumber(DeviceID As Int32) As Short
        m_objDeviceIDParser.DeviceID = DeviceID
        Return m_objDeviceIDParser.DeviceNumber + 1
    End Function

    Public Function GroupIOType(DeviceID As Int32) As DeviceIOType
        m_objDeviceIDParser.DeviceID = DeviceID
        Return m_objDeviceIDParser.IOType
    End Function


    ''' <summary>
    ''' An unknown name throws to the caller, as does calling this before a list is loaded.
    ''' </summary>
    Public Function GetGroupID(GroupName As String, TypeOfIO As TypeOfIO) As Short

        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupName).GroupID
    End Function

    ''' <summary>
    ''' Counts only devices on the given card kind, so a group with devices on other cards still
    ''' answers False.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(DeviceGroupName As String, TypeOfIO As TypeOfIO, CardKind As CARD_KIND) As Boolean
        Try

            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then Return False
            Return m_objWorkingList(DeviceGroupName).TotalConnectedDevices(CardKind) > 0
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Counts devices on any card. The name also decides the list when the IO type is FirstBank.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(DeviceGroupName As String, Optional TypeOfIO As TypeOfIO = DalnoMex.TypeOfIO.Output) As Boolean
        Try

            SetWorkingList(DeviceGroupName, TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then Return False
            Return m_objWorkingList(DeviceGroupName).TotalConnectedDevices > 0
        Catch ex As Exception
            Return False
        End Try


    End Function
    Public Function AtLeastOneDeviceInGroupIsConnected(DeviceGroupID As Int16, TypeOfIO As TypeOfIO) As Boolean
        Try

            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupID) Then Return False
            Return m_objWorkingList(DeviceGroupID).TotalConnectedDevices > 0
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns 0 rather than throwing for a name absent from the selected list.
    ''' </summary>
    Public Function MaxDevicesInGroup(GroupName As String, TypeOfIO As TypeOfIO) As Int16
        SetWorkingList(GroupName, TypeOfIO)
        If Not m_objWorkingList.ContainsGroup(GroupName) Then Return 0
        Return m_objWorkingList(GroupName).GroupMaxDevices
    End Function

    ''' <summary>
    ''' Forms the PlatinumPro tables call without the list, or on a bank (FirstBank,
    ''' SecondBank): the group's own list (output first, then input) is used.
    ''' </summary>
    Public Function MaxDevicesInGroup(GroupName As String) As Int16
        Return MaxDevicesInGroup(GroupName, GroupTypeOfIO(GroupName))
    End Function
    ''' <summary>
    ''' Output wins when a name exists in both lists. A name in neither list still maps to Input.
    ''' </summary>
    Private Function GroupTypeOfIO(GroupName As String) As TypeOfIO
        Return If(m_arrayObjDeviceGroupLists(TypeOfIO.Output).ContainsGroup(GroupName), TypeOfIO.Output, TypeOfIO.Input)
    End Function

    Public Function MaxDevicesInGroup(GroupID As Int16, TypeOfIO As TypeOfIO) As Int16
        SetWorkingList(TypeOfIO)

        If Not m_objWorkingList.ContainsGroup(GroupID) Then Return 0
        Return m_objWorkingList(GroupID).GroupMaxDevices

    End Function

    ''' <summary>
    ''' A missing group throws inside the Try and counts as 0.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInGroup(GroupName As String, TypeOfIO As TypeOfIO) As Short
        Try
            SetWorkingList(GroupName, TypeOfIO)
            Return m_objWorkingList(GroupName).TotalConnectedDevices
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Counts the input map entries whose card kind differs from the one given. For example, 10
    ''' inputs with 3 on that card kind give 7. Before LoadIOMap the map is Nothing and the result
    ''' is 0.
    ''' </summary>
    Public Function GetNumberOfDevicesWithoutCard(CardKind As CARD_KIND) As Int16
        Try
            Dim WithOutCardList As Integer = IOMap.InoutDevicesMap.Count
            For x As Int16 = 0 To IOMap.InoutDevicesMap.Count - 1
                If IOMap.InoutDevicesMap(x).CardKind = CardKind Then WithOutCardList -= 1
            Next
            Return WithOutCardList
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Works on the current working list without selecting one, so the caller's previous call
    ''' decides which list is searched.
    ''' </summary>
    Public Function ConnectedDeviceNumber(GroupName) As Int16
        Try
            Return m_objWorkingList.ConnectedDeviceNumber(CStr(GroupName))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function ConnectedDeviceNumber(GroupName, OrderNumber) As Int16
        Try
            Return m_objWorkingList.ConnectedDeviceNumber(CStr(GroupName), CShort(OrderNumber))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Groups are matched by their English display name, not their key name. A name that matches no
    ''' group throws, and the loop stops, returning the total so far.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInGroups(TypeOfIO As TypeOfIO, CardKind As CARD_KIND, ParamArray GroupsNames() As String) As Int16
        Dim total As Integer = 0
        Try
            SetWorkingList(TypeOfIO)
            For Each section As String In GroupsNames
                total = total + m_objWorkingList.FirstOrDefault(Function(y) y(Lang.English) = section).TotalConnectedDevices(CardKind)
            Next section
        Catch ex As Exception

        End Try
        Return total
    End Function


    Public Function NumberOfDevicesConnectedInGroup(GroupID As Int16, TypeOfIO As TypeOfIO) As Short
        Try
            SetWorkingList(TypeOfIO)
            Return m_objWorkingList(GroupID).TotalConnectedDevices
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Zone emergency card devices count as relays. A sum above the Short range throws and yields
    ''' 0.
    ''' </summary>
    Private Function TotalRelaysConnected() As Short
        Try
            SetWorkingList(TypeOfIO.Output)
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.ZONES_EMERGENCY_CARD) > 0).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.ZONES_EMERGENCY_CARD)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function TotalAnalogOutConnected() As Short
        Try
            SetWorkingList(TypeOfIO.Output)
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.Analog_8_output_Card) > 0).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.Analog_8_output_Card)))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Private Function TotalVirtualConnected() As Short
        Try
            SetWorkingList(TypeOfIO.Output)
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.SYNC_CARD) > 0).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.SYNC_CARD)))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Relays plus analog outputs; sync card devices are not included in either case.
    ''' </summary>
    Public Function TotalOutputDevicesConnected(Optional RelaysOnly As Boolean = False) As Short
        Try
            SetWorkingList(TypeOfIO.Output)
            Dim count = TotalRelaysConnected()
            If Not RelaysOnly Then
                count += TotalAnalogOutConnected()
            End If
            Return count
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Unlike TotalRelaysConnected, this counts the current working list unless SetList is True,
    ''' and only groups flagged for display outside the layout screen.
    ''' </summary>
    Private Function TotalRelaysConnectedForDisplay(Optional SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.Output)
            End If
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.ZONES_EMERGENCY_CARD) > 0 And x.DisplayOutsideLayoutScreen).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.ZONES_EMERGENCY_CARD)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function TotalAnalogOutConnectedForDisplay(Optional SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.Output)
            End If
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.Analog_8_output_Card) > 0 And x.DisplayOutsideLayoutScreen).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.Analog_8_output_Card)))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Private Function TotalVirtualConnectedForDisplay(Optional SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.Output)
            End If
            Return CShort(m_objWorkingList.Where(Function(x) x.TotalConnectedDevices(CARD_KIND.SYNC_CARD) > 0 And x.DisplayOutsideLayoutScreen).Sum(Function(x) x.TotalConnectedDevices(CARD_KIND.SYNC_CARD)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads the three slot-0 caches filled by the last LoadIOMap rather than recounting.
    ''' </summary>
    Public Function TotalOutputDevicesConnectedForDisplay() As Short
        Try
            Return CShort(m_listIntTotalConnectedAnalogOut(FOR_DISPLAY) + m_listIntTotalConnectedRelays(FOR_DISPLAY) + m_listIntTotalConnectedVirtual(FOR_DISPLAY))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns an empty list on failure (a group the house does not define), as the other list getters do.
    ''' </summary>
    Public Function GroupDevicesIDs(GroupName As String, TypeOfIO As TypeOfIO, Optional ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        Try
            SetWorkingList(TypeOfIO)
            If ConnectedDeviceOnly Then
                ' The Catch returns a new empty list, so callers cannot tell an unknown group from
                ' a group with no devices.
                Return m_objWorkingList(GroupName).ConnectedDevicesIDs
            Else
                Return m_objWorkingList(GroupName).GroupDevicesIDs
            End If
        Catch ex As Exception
            Return New List(Of Integer)
        End Try
    End Function

    Public Function GroupDevicesIDs(GroupID As Int16, TypeOfIO As TypeOfIO, Optional ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        Dim RetVal = New List(Of Integer)
        Try
            Return RetVal
        Catch ex As Exception
            Return RetVal
        End Try

    End Function

    Public Function GroupDevicesNumbers(GroupName As String, CardKind As CARD_KIND, Optional ConnectedDeviceOnly As Boolean = True) As List(Of Int16)
        Dim DeviceNumbers As New List(Of Int16)
        Try
            ' The card kind alone picks the list, and the result holds only connected device
            ' numbers on that card.
            SetWorkingList(GetTypeOfIOFromCardKind(CardKind))
            DeviceNumbers = m_objWorkingList(GroupName).ConnectedDevicesNumbers(CardKind)
            Return DeviceNumbers
        Catch ex As Exception
            Return DeviceNumbers
        End Try
    End Function

    Public Function GroupDevicesNumbers(GroupID As Int16, TypeOfIO As TypeOfIO, Optional ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        Dim RetVal = New List(Of Integer)
        Try
            Return RetVal
        Catch ex As Exception
            Return RetVal
        End Try

    End Function
    ''' <summary>
    ''' Collects the zone emergency card devices that sit on Relay8 cards and keys their channel,
    ''' number, group and slot by card slot. Two such devices on one slot make ToDictionary throw,
    ''' and the result is then Nothing, not an empty dictionary.
    ''' </summary>
    Public Function EmergencyCardDevices() As Dictionary(Of Int16, EmergencyDevicesData)
        SetWorkingList(TypeOfIO.Output)
        Dim DevicesByCardOrderList As List(Of cDevice)
        Dim EmergencyFields As New List(Of EmergencyDevicesData)
        Try
            DevicesByCardOrderList = (From el As cDeviceGroup In m_objWorkingList Where el.DevicesByCardType(CARD_KIND.ZONES_EMERGENCY_CARD).Count > 0 Select el.DevicesByCardType(CARD_KIND.ZONES_EMERGENCY_CARD)).SelectMany(Function(x) x).Where(Function(x) x.ConfigData.CardType = RelayCardType.Relay8).ToList
            EmergencyFields.AddRange((From el As cDevice In DevicesByCardOrderList Select New EmergencyDevicesData With {.Channel = el.ConfigData.AbsChannel, .DeviceNumber = el.DeviceNumber, .GroupKeyName = el.DeviceGroupKeyName, .SlotNumber = el.ConfigData.CardSlotNumber}))
            Return EmergencyFields.ToDictionary(Function(x) x.SlotNumber, Function(y) y)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Unlike the query overloads, the FirstDeviceID, LastDeviceID and DeviceID lookups below do no
    ''' group check, so an unknown group throws to the caller.
    ''' </summary>
    Public Function GroupFirstDeviceID(GroupID As Int16, TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupID).FirstDeviceID
    End Function
    Public Function GroupFirstDeviceID(GroupName As String, TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupName).FirstDeviceID
    End Function
    Public Function GroupDeviceIDByDeviceNumber(GroupID As Int16, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As UInt32
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupID).DeviceID(DeviceNumber)
    End Function
    Public Function GroupDeviceIDByDeviceNumber(GroupName As String, DeviceNumber As Int16, TypeOfIO As TypeOfIO) As UInt32
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupName).DeviceID(DeviceNumber)
    End Function

    Public Function GroupLastDeviceID(GroupID As Int16, TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupID).LastDeviceID
    End Function
    Public Function GroupLastDeviceID(GroupName As String, TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList(GroupName).LastDeviceID
    End Function

    Public Function NumberOfDevicesConnectedInCard(card As CARD_KIND) As Short
        Try
            Dim ptypeOfIO = TypeOfIO.Input
            If (card = CARD_KIND.ZONES_EMERGENCY_CARD Or card = CARD_KIND.Analog_8_output_Card) Then
                ptypeOfIO = TypeOfIO.Output
            End If
            SetWorkingList(ptypeOfIO)
        Catch ex As Exception
            Return 0
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Counts the group's devices on the given card, with the list picked by the same three output
    ''' card kinds as GetTypeOfIOFromCardKind. An unknown group gives 0.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInCardByGroup(GroupName As String, card As CARD_KIND) As Short
        Try
            Dim ptypeOfIO = TypeOfIO.Input
            If (card = CARD_KIND.ZONES_EMERGENCY_CARD Or card = CARD_KIND.Analog_8_output_Card Or card = CARD_KIND.SYNC_CARD) Then
                ptypeOfIO = TypeOfIO.Output
            End If
            SetWorkingList(ptypeOfIO)

            Return CShort(m_objWorkingList(GroupName).DevicesByCardType(card).Count)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetDeviceCardType(DeviceGroupName As String, DeviceNumber As Int16, typeofIO As TypeOfIO) As CARD_KIND
        SetWorkingList(typeofIO)
        Return m_objWorkingList(DeviceGroupName).DeviceCardType(DeviceNumber)
    End Function
    Public Function GetDeviceCardType(DeviceGroupID As Byte, DeviceNumber As Int16, typeofIO As TypeOfIO) As CARD_KIND
        SetWorkingList(typeofIO)
        Return m_objWorkingList(CShort(DeviceGroupID)).DeviceCardType(DeviceNumber)
    End Function
    ''' <summary>
    ''' Both the list and the one-based device number come from the ID through the shared parser.
    ''' </summary>
    Public Function GetDeviceCardType(DeviceID As UInt32) As CARD_KIND
        SetWorkingList(DeviceID)
        Return m_objWorkingList(CShort(m_objDeviceIDParser.GroupID)).DeviceCardType(m_objDeviceIDParser.DeviceNumber + 1)
    End Function
    ''' <summary>
    ''' Names are grouped by type code in the order DeviceTypeIs lists them, and sorted by GroupID
    ''' within each code. An IO type other than Input or Output returns an empty list.
    ''' </summary>
    Public Function GetGroupsNamesByCardKind(TypeOfIO As TypeOfIO, lang As DalnoMex.Lang, CardKind As CARD_KIND, Optional DisplayOnly As Boolean = False) As List(Of String)
        Dim GroupsNames As New List(Of String)
        Dim lisbyteEnumType As List(Of Byte) = DeviceTypeIs(CardKind)
        Try
            SetWorkingList(TypeOfIO)
            If TypeOfIO = TypeOfIO.Input Then
                For Each objTypeOfDevice In lisbyteEnumType
                    ' A group matching two of the card's type codes would be listed once per
                    ' match; each group has a single type, so it appears once.
                    GroupsNames.AddRange((From el In m_objWorkingList Where el.InputDeviceTypeIs = CType(objTypeOfDevice, InputDeviceTypeIs) Order By el.GroupID Select el(lang)).ToList)
                Next
            End If
            If TypeOfIO = TypeOfIO.Output Then
                For Each objTypeOfDevice In lisbyteEnumType
                    If DisplayOnly Then
                        GroupsNames.AddRange((From el In m_objWorkingList Where el.OutputDeviceTypeIs = CType(objTypeOfDevice, OutputDeviceTypeIs) And el.DisplayOutsideLayoutScreen Order By el.GroupID Select el(lang)).ToList)
                    Else
                        GroupsNames.AddRange((From el In m_objWorkingList Where el.OutputDeviceTypeIs = CType(objTypeOfDevice, OutputDeviceTypeIs) Order By el.GroupID Select el(lang)).ToList)

                    End If

                Next
            End If
        Catch ex As Exception

        End Try
        Return GroupsNames
    End Function
    ''' <summary>
    ''' Returns the first group, by type code order and then list order, that reports the channel
    ''' assigned; "" when none does.
    ''' </summary>
    Public Function GetGroupsNamesByChannelNumber(TypeOfIO As TypeOfIO, lang As DalnoMex.Lang, CardKind As CARD_KIND, ChannelNumber As Int16) As String
        Dim lisbyteEnumType As List(Of Byte) = DeviceTypeIs(CardKind)
        Try

            SetWorkingList(TypeOfIO)
            If TypeOfIO = TypeOfIO.Input Then
                For Each objTypeOfDevice In lisbyteEnumType
                    Dim selectedGroup = m_objWorkingList.FirstOrDefault(Function(x) x.InputDeviceTypeIs = CType(objTypeOfDevice, InputDeviceTypeIs) And x.IsChannelAssign(ChannelNumber, lang))
                    If selectedGroup IsNot Nothing Then
                        Return selectedGroup(lang)
                    End If
                Next
            End If
            If TypeOfIO = TypeOfIO.Output Then
                For Each objTypeOfDevice In lisbyteEnumType
                    Dim selectedGroup = m_objWorkingList.FirstOrDefault(Function(x) x.OutputDeviceTypeIs = CType(objTypeOfDevice, OutputDeviceTypeIs) And x.IsChannelAssign(ChannelNumber, lang))
                    If selectedGroup IsNot Nothing Then
                        Return selectedGroup(lang)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Builds per-group size, names and free device numbers for the groups whose type suits the
    ''' card kind. Any IO type other than Input is treated as output.
    ''' </summary>
    Public Function GetGroupsDataForDisplayByCardKind(TypeOfIO As TypeOfIO, CardKind As CARD_KIND) As Dictionary(Of String, GroupDataForDisplay)
        Dim RetValue As Dictionary(Of String, GroupDataForDisplay) = Nothing
        Dim GroupsNamesList As New List(Of GroupDataForDisplay)
        Dim lisbyteEnumType As List(Of Byte) = DeviceTypeIs(CardKind)
        SetWorkingList(TypeOfIO)
        Try

            If TypeOfIO = TypeOfIO.Input Then
                For Each objTypeOfDevice In lisbyteEnumType
                    GroupsNamesList.AddRange((From el In m_objWorkingList Where el.InputDeviceTypeIs = CType(objTypeOfDevice, InputDeviceTypeIs) Select New GroupDataForDisplay With
                              {
                                  .GroupKeyName = el.KeyName,
                                  .GroupLangaugeNames = el.MuliLangNames,
                                  .GroupMaxDevices = el.GroupMaxDevices,
                                  .GroupID = el.GroupID,
                                  .GroupAvialableNumbersForConnect = el.FreeDevicesNumbers
                              }).ToList)

                Next
            Else

                For Each objTypeOfDevice In lisbyteEnumType

                    GroupsNamesList.AddRange((From el In m_objWorkingList
                                              Where el.OutputDeviceTypeIs = CType(objTypeOfDevice, OutputDeviceTypeIs)
                                              Select New GroupDataForDisplay With
                                              {
                                                  .GroupKeyName = el.KeyName,
                                                  .GroupLangaugeNames = el.MuliLangNames,
                                                  .GroupMaxDevices = el.GroupMaxDevices,
                                                  .GroupID = el.GroupID,
                                                  .GroupAvialableNumbersForConnect = el.FreeDevicesNumbers
                                              }).ToList)

                Next
            End If


            ' Sorting by GroupID before building the dictionary puts the entries in ID order.
            GroupsNamesList = (From el As GroupDataForDisplay In GroupsNamesList
                               Order By el.GroupID).ToList

            ' Keyed by group key name. Duplicate key names make ToDictionary throw, and the method
            ' then returns Nothing.
            RetValue = (From el As GroupDataForDisplay In GroupsNamesList Select el).ToDictionary(Function(x) x.GroupKeyName, Function(y) y)
        Catch ex As Exception

        End Try
        Return RetValue

    End Function

    ''' <summary>
    ''' Output groups come first, then input groups. GetAllGroupID and GetAllGroupTypeOfIO use the
    ''' same order, so equal indexes in the three lists describe the same group.
    ''' </summary>
    Public Function GetAllGroupsMaxDevices() As List(Of Short)
        Dim groupsmaxdevices As New List(Of Short)
        Try

            groupsmaxdevices = (From el As cDeviceGroup In m_objOutputGroupList Select el.GroupMaxDevices).OfType(Of Short).ToList
            groupsmaxdevices.AddRange((From el As cDeviceGroup In m_objInputGroupList Select el.GroupMaxDevices).OfType(Of Short).ToList)
        Catch ex As Exception

        End Try
        Return groupsmaxdevices
    End Function

    Public Function GetAllGroupID() As List(Of Byte)
        Dim GroupID As New List(Of Byte)
        Try

            GroupID = (From el As cDeviceGroup In m_objOutputGroupList Select id = el.GroupID).OfType(Of Byte).ToList
            GroupID.AddRange((From el As cDeviceGroup In m_objInputGroupList Select id = el.GroupID).OfType(Of Byte).ToList)
        Catch ex As Exception

        End Try
        Return GroupID
    End Function

    Public Function GetAllGroupTypeOfIO() As List(Of TypeOfIO)
        Dim GroupTypeOfIO As New List(Of TypeOfIO)
        Try

            GroupTypeOfIO = (From el As cDeviceGroup In m_objOutputGroupList Select el.TypeOfIO).OfType(Of TypeOfIO).ToList
            GroupTypeOfIO.AddRange((From el As cDeviceGroup In m_objInputGroupList Select el.TypeOfIO).OfType(Of TypeOfIO).ToList)
        Catch ex As Exception

        End Try
        Return GroupTypeOfIO
    End Function

    ''' <summary>
    ''' Checks only the ID's own fields: a nonzero group part and an IO type other than None. It
    ''' does not check that either list holds that group.
    ''' </summary>
    Public Function IsGroupExist(DeviceID As Int32) As Boolean
        m_objDeviceIDParser.DeviceID = DeviceID
        If m_objDeviceIDParser.GroupID = 0 Then
            Return False
        End If
        If m_objDeviceIDParser.IOType = DeviceIOType.None Then
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Same matching as SetDevicesMultiLanguageNames, writing into the same zone dictionary, so
    ''' calling both with the same zones makes the second stop at its first duplicate key.
    ''' </summary>
    Public Sub SetZoneMultiLanguageNames(ZoneMultiLanguageNames As List(Of List(Of String)))
        Try
            For x As Integer = 0 To m_listTemperatureZoneKeyName.Count - 1
                Dim GroupMultiLangNames = ZoneMultiLanguageNames.FirstOrDefault(Function(y) y(0) = "TemperatureZone_" + m_listTemperatureZoneKeyName.Values(x))
                If GroupMultiLangNames IsNot Nothing Then
                    m_listTemperatureZoneMultiLanguageNames.Add(m_listTemperatureZoneKeyName.Keys(x), GroupMultiLangNames)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Function ZoneKeyName(ZoneID As Int32) As String
        Try
            ' A zone ID above 255 fails the byte conversion and an unknown ID fails the lookup;
            ' both return "".
            Return m_listTemperatureZoneKeyName(CByte(ZoneID))
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Function ZoneDisplayName(ZoneID As Int32) As String
        Try
            ' The language enum value indexes the zone's name list. Zones never given translations
            ' return "".
            Return m_listTemperatureZoneMultiLanguageNames(CByte(ZoneID))(m_enumSelectedLanguageForDisplay)

        Catch ex As Exception
            Return ""
        End Try
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Runs the release only once per instance; later calls find disposedValue set and do
        ' nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(m_objOutputGroupList)
                Utilities.DisposeObject(m_objInputGroupList)
                Utilities.DisposeObject(m_objWorkingList)
                Utilities.DisposeObject(m_arrayObjDeviceGroupLists)
                Utilities.DisposeObject(m_objGroup)
                Utilities.DisposeObject(m_strConfigFile)
                Utilities.DisposeObject(m_strConfigPath)
                Utilities.DisposeObject(m_objDevice)
                Utilities.DisposeObject(m_objIOMap)
                Utilities.DisposeObject(m_listTemperatureZoneKeyName)
                Utilities.DisposeObject(m_listTemperatureZoneMultiLanguageNames)
                Utilities.DisposeObject(m_listIntTotalConnectedRelays)
                Utilities.DisposeObject(m_listIntTotalConnectedRelays)
            End If

        End If
        ' Set even when disposing is False, so a later Dispose(True) releases nothing.
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Suppressing finalization is harmless here, as the class declares no finalizer of its
        ' own.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
