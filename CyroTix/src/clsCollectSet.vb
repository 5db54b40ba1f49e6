' Keeps, per site and per house, which history tables are collected and which settings tables are
' saved to or loaded from a settings file, plus the debug flags, in serializable structures.
' CollectSetDefinition holds one SiteCollectDefinition per site, and each site holds
' HouseCollectSet entries with their CollectTablesDefinition rows. SitesSaveAndLoad_Settings holds
' SaveLoadSettings per site, and each holds HouseSaveAndLoadSetting entries. Every lookup first
' stores the searched value in Utilities.SearchedValue, then runs FindIndex with FindItemInArray
' and keeps the found position in an index field. The caller that follows reads that position, so
' a lookup must come right before the call that uses its index. Because the entries are
' structures, an edited entry is written back into its list, or removed and appended again.
Imports DalnoMex
''' <summary>
''' Root of the collect settings: one SiteCollectDefinition per site, found by FarmName.
''' </summary>
<Serializable()> _
Public Structure CollectSetDefinition
    ''' <summary>
    ''' Needs initialize before any other method, since every member uses this list without a
    ''' Nothing check.
    ''' </summary>
    Public SitesCollectSet As List(Of SiteCollectDefinition) 'Collect sets definitions - for each site
    ''' <summary>
    ''' Written by SiteExist on each lookup: the found position, or -1 when the site is missing.
    ''' </summary>
    Public indexOfCollectSet As Integer 'Pointer to current Collect Definition 
    Public Sub initialize()
        SitesCollectSet = New List(Of SiteCollectDefinition)
        indexOfCollectSet = 0
    End Sub
    ''' <summary>
    ''' Deep-copies each site through SiteCollectDefinition.copy_exist_set. A Nothing or empty
    ''' source leaves the current list as it is, not cleared.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As List(Of SiteCollectDefinition))
        Dim siteSet As SiteCollectDefinition
        Dim ctr As Integer
        If IsNothing(exist_set) Then
            Exit Sub
        ElseIf exist_set.Count = 0 Then
            Exit Sub
        End If
        Try
            ' An exception while copying is logged, and the sites copied before it stay in the
            ' list.
            SitesCollectSet.Clear()
            For ctr = 0 To exist_set.Count - 1
                siteSet = New SiteCollectDefinition
                siteSet.copy_exist_set(exist_set(ctr))
                SitesCollectSet.Add(siteSet)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsXML", "collect_his - copy_exit_set", , , ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' When the site is missing, returns a new initialized definition with only FarmName set, and
    ''' nothing is added to the list.
    ''' </summary>
    Public Function GetFarmCollectSet(FarmName As String) As SiteCollectDefinition
        GetFarmCollectSet = New SiteCollectDefinition
        GetFarmCollectSet.initialize()
        GetFarmCollectSet.FarmName = FarmName
        If SiteExist(FarmName) Then
            ' A structure copy of the stored entry, so field changes on the result don't reach the
            ' list, but its HouseCollectSet list is the same list object.
            GetFarmCollectSet = SitesCollectSet(indexOfCollectSet)
        End If
    End Function
    ''' <summary>
    ''' Replaces an entry with the same FarmName: the old one is removed and the new one is
    ''' appended, so the site moves to the end of the list.
    ''' </summary>
    Public Sub AddSite(SiteCollectSet As SiteCollectDefinition)
        If SiteExist(SiteCollectSet.FarmName) Then
            SitesCollectSet.RemoveAt(indexOfCollectSet)
        End If
        SitesCollectSet.Add(SiteCollectSet)
    End Sub
    ''' <summary>
    ''' Unlike the house lookups, SearchedValueParams is neither cleared nor set here.
    ''' </summary>
    Private Function SiteExist(FarmName As String) As Boolean
        Utilities.SearchedValue = FarmName
        indexOfCollectSet = SitesCollectSet.FindIndex(AddressOf FindItemInArray)
        If indexOfCollectSet <> -1 Then
            Return True
        End If
        Return False
    End Function

End Structure

''' <summary>
''' One site's collect setup: its houses, their tables and the site's collect preferences.
''' </summary>
Public Structure SiteCollectDefinition
    Public FarmName As String 'Usually the site's name as define in the grid's text tab
    Public HouseCollectSet As List(Of HouseCollectSet) 'Collect sets definitions - for each house
    ''' <summary>
    ''' Set by the HouseExist overloads and read right after them by the callers and by RemoveHouse.
    ''' </summary>
    Public indexOfCollectSet As Integer 'Pointer to current Collect Definition
    Public CollectPreferences As CollectPreferences

    Public Sub initialize()
        FarmName = ""
        HouseCollectSet = New List(Of HouseCollectSet)
        CollectPreferences = New CollectPreferences
        CollectPreferences.initialize()
    End Sub
    ''' <summary>
    ''' Expects HouseCollectSet already created or Nothing, and rebuilds it from the source.
    ''' FarmName is kept when has_valid_value rejects the source name.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As SiteCollectDefinition)
        Dim ctr As Integer
        Dim houseSet As HouseCollectSet
        If IsNothing(exist_set) Then
            Exit Sub
        End If
        If has_valid_value(exist_set.FarmName, , "") Then
            FarmName = exist_set.FarmName
        End If
        ' A structure made with New and not initialized has a Nothing list, which
        ' CollectSetDefinition.copy_exist_set relies on this line to create.
        If HouseCollectSet Is Nothing Then HouseCollectSet = New List(Of HouseCollectSet)
        HouseCollectSet.Clear()
        For ctr = 0 To exist_set.HouseCollectSet.Count - 1
            houseSet = New HouseCollectSet
            houseSet.initialize()
            houseSet.copy_exist_set(exist_set.HouseCollectSet(ctr))
            HouseCollectSet.Add(houseSet)
        Next
        CollectPreferences.copy_exist_set(exist_set.CollectPreferences)
    End Sub

    ''' <summary>
    ''' The whole list is returned when there is nothing to pick from, and a one-item list when the
    ''' house is found at LevelOfCheck. If it is not found at that level but is found by ID, that
    ''' stale entry is removed and an empty list is returned.
    ''' </summary>
    Public Function GetHouseCollectSet(HouseData As ControllerInfo, Optional LevelOfCheck As ControllerInfoCheckLevel = ControllerInfoCheckLevel.NoCheck) As List(Of HouseCollectSet)
        WriteLoggerFile("clsXML", "GetHouseCollectSet{1}", , , "Get Collect set of house: " & HouseData.ControllerID & " , " & HouseData.ControllerType & " , " & HouseData.ControllerVersionMajor & " , " & HouseData.ControllerVersionMinor & " , " & HouseData.ControllerVersionRevision & " (number of items exist:" & HouseCollectSet.Count.ToString & ")", , True)
        If HouseCollectSet.Count = 0 Then
            Return (HouseCollectSet)
        End If
        ' A single placeholder entry (ID 0, type "NONE") counts as "all houses" and is returned
        ' whole.
        If HouseCollectSet.Count = 1 And HouseCollectSet(0).HouseData.ControllerID = 0 And HouseCollectSet(0).HouseData.ControllerType = "NONE" Then
            Return (HouseCollectSet)
        End If
        ' A request for ID 0 or below also gets the whole list rather than one house.
        If HouseData.ControllerID <= 0 Then
            Return (HouseCollectSet)
        End If
        WriteLoggerFile("clsXML", "GetHouseCollectSet{1}", , , "Check if House data already exist", , True)

        If HouseExist(HouseData, LevelOfCheck) Then
            ' Wrapping the match in a new list means adding to or removing from the result doesn't
            ' change HouseCollectSet.
            Dim ReturnList(0) As HouseCollectSet
            ReturnList(0) = HouseCollectSet(indexOfCollectSet)
            Return New List(Of HouseCollectSet)(ReturnList)
        Else
            ' Example: stored ID 4 of another controller type fails the requested check but
            ' matches by ID alone, so that entry is dropped.
            If HouseExist(HouseData, ControllerInfoCheckLevel.ID) Then
                RemoveHouse(HouseData, ControllerInfoCheckLevel.ID)
            End If
        End If
        WriteLoggerFile("clsXML", "GetHouseCollectSet{1}", , , "NO DATA FOUND FORrequested House", , True)
        Return New List(Of HouseCollectSet)
    End Function
    ''' <summary>
    ''' Unlike the other overload, this returns Nothing, not an empty list, both when the set is
    ''' empty and when the ID is missing.
    ''' </summary>
    Public Function GetHouseCollectSet(HouseID As Integer) As List(Of HouseCollectSet)
        WriteLoggerFile("clsXML", "GetHouseCollectSet{2}", , , "Get Collect set of house: " & HouseID.ToString & " (number of items exist:" & HouseCollectSet.Count.ToString & ")", , True)
        If HouseCollectSet.Count = 0 Then
            Return Nothing
        End If
        ' -1 means all houses, and the stored list itself is returned, not a copy.
        If HouseID = -1 Then Return HouseCollectSet
        If HouseExist(HouseID) Then
            Dim ReturnList(0) As HouseCollectSet
            ReturnList(0) = HouseCollectSet(indexOfCollectSet)
            Return New List(Of HouseCollectSet)(ReturnList)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Any entry with the same type and ID is removed first, so one house has one entry.
    ''' </summary>
    Public Sub AddHouse(HouseCollectData As HouseCollectSet)
        If HouseExist(HouseCollectData.HouseData, ControllerInfoCheckLevel.TypeID) Then
            HouseCollectSet.RemoveAt(indexOfCollectSet)
        End If
        ' Inserts by ControllerID as a position: ID 3 with 5 entries goes to index 2, and ID 6
        ' with 5 entries goes to index 5, the end. ID 8 or ID 0 is appended.
        If HouseCollectData.HouseData.ControllerID >= 1 AndAlso HouseCollectData.HouseData.ControllerID - 1 <= HouseCollectSet.Count Then
            HouseCollectSet.Insert(HouseCollectData.HouseData.ControllerID - 1, HouseCollectData)
        Else
            HouseCollectSet.Add(HouseCollectData)
        End If
    End Sub
    ''' <summary>
    ''' Removes at indexOfCollectSet and ignores both arguments, so a HouseExist call that found the
    ''' entry must come right before it.
    ''' </summary>
    Private Sub RemoveHouse(HouseData As ControllerInfo, LevelOfCheck As ControllerInfoCheckLevel)
        HouseCollectSet.RemoveAt(indexOfCollectSet)
    End Sub
    ''' <summary>
    ''' Passes the ControllerInfo and the check level to FindItemInArray through the Utilities
    ''' shared fields.
    ''' </summary>
    Private Function HouseExist(HouseData As ControllerInfo, LevelOfCheck As ControllerInfoCheckLevel) As Boolean
        Utilities.SearchedValue = HouseData
        Utilities.SearchedValueParams.Clear()
        Utilities.SearchedValueParams.Add(LevelOfCheck)
        indexOfCollectSet = HouseCollectSet.FindIndex(AddressOf FindItemInArray)
        If indexOfCollectSet <> -1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds a ControllerInfo with only ControllerID set and searches at the ID level.
    ''' </summary>
    Private Function HouseExist(HouseID As Integer) As Boolean
        Dim houseInfo As ControllerInfo
        houseInfo.ControllerID = HouseID
        Utilities.SearchedValue = houseInfo
        Utilities.SearchedValueParams.Clear()
        Utilities.SearchedValueParams.Add(ControllerInfoCheckLevel.ID)
        indexOfCollectSet = HouseCollectSet.FindIndex(AddressOf FindItemInArray)
        If indexOfCollectSet <> -1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' An entry matches when its ControllerID equals HouseNumber and its HouseData passes IsEqual
    ''' at the NameID level against ControllerInfo.
    ''' </summary>
    Public Sub UpdateHouseSelectForCollectStatus(HouseNumber As Integer, NewCollectStatus As Boolean, ControllerInfo As ControllerInfo)
        Dim FoundCollector As Boolean = False
        Dim houseSet As HouseCollectSet
        Dim ctr As Integer
        For ctr = 0 To HouseCollectSet.Count - 1
            FoundCollector = HouseCollectSet(ctr).HouseData.IsEqual(ControllerInfo, ControllerInfoCheckLevel.NameID)
            ' An empty ControllerInfo (no type, no name, ID 0) matches any entry with the right
            ' house number.
            If ControllerInfo.ControllerType = "" And ControllerInfo.ControllerName = "" And ControllerInfo.ControllerID = 0 Then
                FoundCollector = True
            End If
            If HouseCollectSet(ctr).HouseData.ControllerID = HouseNumber And FoundCollector Then

                ' The entry is a structure, so it is removed, changed and appended, which moves it
                ' to the end of the list. The old flag is kept as the previous status first.
                houseSet = HouseCollectSet(ctr)
                HouseCollectSet.Remove(houseSet)
                houseSet.PreviousHouseSelectedForCollectStatus = houseSet.HouseSelectedForCollect
                houseSet.HouseSelectedForCollect = NewCollectStatus
                HouseCollectSet.Add(houseSet)
                ' Leaving here is needed because the list was just changed while it was being
                ' iterated.
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Finds the house by ControllerID only, replaces its table rows with the given list and
    ''' appends the entry again at the end.
    ''' </summary>
    Public Sub UpdateHouseTablesCollectStatus(HouseNumber As Integer, CollectTablesList As List(Of CollectTablesDefinition), ControllerInfo As ControllerInfo)
        Dim ctr As Integer = 0
        Dim houseSet As HouseCollectSet
        For ctr = 0 To HouseCollectSet.Count - 1
            If HouseNumber = HouseCollectSet(ctr).HouseData.ControllerID Then
                Exit For
            End If
        Next

        ' When no entry matched, the For loop leaves ctr equal to Count (0 for an empty list), so
        ' the method exits.
        If ctr >= HouseCollectSet.Count Then Exit Sub
        houseSet = HouseCollectSet(ctr)
        HouseCollectSet.Remove(houseSet)
        ' SelectedTables is a reference, so clearing it on the copy clears the same list the entry
        ' holds.
        houseSet.SelectedTables.Clear()
        houseSet.SelectedTables.AddRange(CollectTablesList.ToArray)
        HouseCollectSet.Add(houseSet)

    End Sub
    ''' <summary>
    ''' Marks every table row of the first house with this ControllerID as selected, then moves that
    ''' house to the end of the list.
    ''' </summary>
    Public Sub SelectAllTablesForCollect(HouseNumber As Integer)
        Dim houseSet As HouseCollectSet
        Dim table As CollectTablesDefinition
        Dim ctr As Integer
        For ctr = 0 To HouseCollectSet.Count - 1
            If HouseCollectSet(ctr).HouseData.ControllerID = HouseNumber Then
                houseSet = HouseCollectSet(ctr)
                HouseCollectSet.Remove(houseSet)
                For inner_ctr = 0 To houseSet.SelectedTables.Count - 1
                    ' The indexer gives a copy of the structure, so the changed row has to be
                    ' assigned back.
                    table = houseSet.SelectedTables(inner_ctr)
                    table.SelectedForCollect = True
                    houseSet.SelectedTables(inner_ctr) = table
                Next
                HouseCollectSet.Add(houseSet)
                Exit For
            End If
        Next
    End Sub
End Structure

''' <summary>
''' One table row of a house: its name and whether it is collected.
''' </summary>
Public Structure CollectTablesDefinition
    Public TableName As String
    Public SelectedForCollect As Boolean
    ''' <summary>
    ''' Each field is taken only when has_valid_value accepts the source value, and otherwise the
    ''' current value stays.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As CollectTablesDefinition)
        If has_valid_value(exist_set.TableName, , "") Then
            TableName = exist_set.TableName
        End If
        If has_valid_value(exist_set.SelectedForCollect, , True) Then
            SelectedForCollect = exist_set.SelectedForCollect
        End If
    End Sub
End Structure

''' <summary>
''' Save and load settings for every site, with helpers that read or write a controller's chosen
''' tables through a settings file.
''' </summary>
<Serializable()> _
Public Structure SitesSaveAndLoad_Settings
    Private SiteIndex As Integer
    Private SiteSaveLoadData As List(Of SaveLoadSettings)
    Public Sub Initialize()
        SiteSaveLoadData = New List(Of SaveLoadSettings)
    End Sub
    ''' <summary>
    ''' Rebuilds the site list from the source. A source without a list leaves this one unchanged,
    ''' and an exception keeps the sites copied so far.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As SitesSaveAndLoad_Settings)
        Try
            If IsNothing(exist_set) Then
                Exit Sub
            End If
            If exist_set.SiteSaveLoadData Is Nothing Then Exit Sub
            Dim nI_ctr As Integer
            Dim siteSetting As SaveLoadSettings
            If SiteSaveLoadData Is Nothing Then SiteSaveLoadData = New List(Of SaveLoadSettings)
            SiteSaveLoadData.Clear()
            For nI_ctr = 0 To exist_set.SiteSaveLoadData.Count - 1
                siteSetting = New SaveLoadSettings
                siteSetting.initialize()
                siteSetting.copy_exist_set(exist_set.SiteSaveLoadData(nI_ctr))
                SiteSaveLoadData.Add(siteSetting)
            Next

        Catch ex As Exception
            WriteErrorToFile("clsXML", "SaveAndLoad_Settings - copy_exit_set", , , ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Creates the site entry if it is missing. SiteIndex then points to it either way, because
    ''' SiteExist found it or because it was just appended.
    ''' </summary>
    Public Sub AddHouseToSite(FarmName As String, HouseControllerInfo As ControllerInfo)
        If Not SiteExist(FarmName) Then
            Dim siteSetting As New SaveLoadSettings
            siteSetting.initialize()
            siteSetting.FarmName = FarmName
            SiteSaveLoadData.Add(siteSetting)
            SiteIndex = SiteSaveLoadData.Count - 1
        End If
        ' The indexer returns a copy, but its house list is the same object, so a house added to
        ' it is kept in the stored site.
        SiteSaveLoadData(SiteIndex).AddHouse(HouseControllerInfo)
    End Sub
    ''' <summary>
    ''' One entry per table of the house's settings tables list, nonzero for a table chosen for the
    ''' settings file.
    ''' </summary>
    Public Sub AddSelectedTablesToHouse(FarmName As String, HouseControllerInfo As ControllerInfo, SelectedTable As List(Of Integer))
        ' The list returned is the one the house entry holds, so it is refilled in place with
        ' nothing stored back. A missing site or house makes this a silent no-op.
        Dim listSelected As List(Of Boolean) = GetHouseSelectedTables(FarmName, HouseControllerInfo)
        If listSelected Is Nothing Then Exit Sub
        listSelected.Clear()
        ' Example: {0, 3, 1} becomes {False, True, True}.
        listSelected.AddRange(SelectedTable.Select(Function(value) value <> 0))
    End Sub

    ''' <summary>
    ''' Writes the house's chosen tables, read from its controller, into the settings file (made
    ''' when missing) under the house's own Controller element.
    ''' </summary>
    Public Function SaveHouseSettingFile(FarmName As String, Controller As cController, FileName As String) As Boolean
        Dim tables() As SolnoLio.cTable = Nothing
        ' Fails at once when the site or house has no save entry.
        Dim listSelected As List(Of Boolean) = GetHouseSelectedTables(FarmName, Controller.ControllerInfo)
        If listSelected Is Nothing Then Return False
        Controller.DownloadControllerSettings_CreateTablesList(tables)
        ' A missing file is first created with an empty Settings root element.
        If Not IO.File.Exists(FileName) Then Call New XDocument(New XElement("Settings")).Save(FileName)
        If Not Utilities.AddControllerToSettingFile(FileName, Controller.ControllerInfo) Then Return False
        ' Only positions covered by both lists are visited: 10 tables and 6 flags means tables 0
        ' to 5.
        For i As Integer = 0 To Math.Min(tables.Length, listSelected.Count) - 1
            If listSelected(i) Then
                ' Each chosen table is read from the controller and then written to the file. The
                ' first failure returns False, and the tables written before it stay in the file.
                If Not tables(i).ReadData(CByte(Controller.ControlNumber), CUShort(0)) Then Return False
                If Not tables(i).UpdateXmlSettingsFile(FileName, Controller.ControllerInfo) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sends the house's chosen tables, as the settings file holds them for house FileHouseNumber
    ''' (of the same controller type and version), to the house's controller.
    ''' </summary>
    Public Function LoadHouseSettingFile(FarmName As String, Controller As cController, FileName As String, FileHouseNumber As Integer) As Boolean
        Dim tables() As SolnoLio.cTable = Nothing
        Dim objHouseSetting As Object = Nothing
        Dim listSelected As List(Of Boolean) = GetHouseSelectedTables(FarmName, Controller.ControllerInfo)
        If listSelected Is Nothing Then Return False
        ' The house entry in the file is loaded before the controller's table list is built, and a
        ' failed load stops here.
        If Not Utilities.LoadHouseSettingFromFile(FileName, FileHouseNumber, objHouseSetting, Controller.ControllerInfo) Then Return False
        Controller.DownloadControllerSettings_CreateTablesList(tables)
        For i As Integer = 0 To Math.Min(tables.Length, listSelected.Count) - 1
            If listSelected(i) Then
                ' The stored hex text is looked up by the table's command, version and size, and
                ' empty text counts as failure.
                Dim strData As String = Utilities.ReadDataTagValue(CByte(tables(i).TableCmd), CType(tables(i).Table_Version, TableVersion), tables(i).TableSize, objHouseSetting)
                If strData = "" Then Return False
                tables(i).ConvertSettingHexStringToByteBuffer(strData)
                ' The tables before the failing one have already been sent to the controller, and
                ' there is no rollback.
                If Not tables(i).TransmitData(CByte(Controller.ControlNumber), CUShort(0)) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the stored list itself (not a copy), or Nothing when the site or house is missing.
    ''' </summary>
    Public Function GetHouseSelectedTables(FarmName As String, HouseControllerInfo As ControllerInfo) As List(Of Boolean)
        If SiteExist(FarmName) Then
            Return (SiteSaveLoadData(SiteIndex).GetHouseSelectedTables(HouseControllerInfo))
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives "" for a missing site, but Nothing for a missing house, so callers should treat both
    ''' as "no folder".
    ''' </summary>
    Public Function GetHouseTargetFolderForSettingFile(FarmName As String, HouseControllerInfo As ControllerInfo) As String
        If SiteExist(FarmName) Then
            Return SiteSaveLoadData(SiteIndex).TargetFolderForSaveSettingFile(HouseControllerInfo)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Does nothing when the site or house is missing.
    ''' </summary>
    Public Sub SetHouseTargetFolderForSettingFile(FarmName As String, HouseControllerInfo As ControllerInfo, Folder As String)
        If SiteExist(FarmName) Then
            SiteSaveLoadData(SiteIndex).SetTargetFolderForSaveSettingFile(HouseControllerInfo, Folder)
        End If
    End Sub
    ''' <summary>
    ''' Sets SiteIndex, which the callers read right after this returns.
    ''' </summary>
    Private Function SiteExist(FarmName As String) As Boolean
        Utilities.SearchedValue = FarmName
        SiteIndex = SiteSaveLoadData.FindIndex(AddressOf FindItemInArray)
        If SiteIndex <> -1 Then
            Return True
        End If
        Return False
    End Function

End Structure
''' <summary>
''' One site's save and load entries, one per house, matched by comparing all ControllerInfo fields.
''' </summary>
<Serializable()> _
Public Structure SaveLoadSettings
    Public FarmName As String
    ''' <summary>
    ''' Written by the HouseExist overloads and read right after them.
    ''' </summary>
    Public HouseIndex As Integer
    Public HousesSaveAndLoadSetting As List(Of HouseSaveAndLoadSetting)
    Public Sub initialize()
        HousesSaveAndLoadSetting = New List(Of HouseSaveAndLoadSetting)
    End Sub
    ''' <summary>
    ''' FarmName is copied only when valid. A source with no house list leaves this entry's list
    ''' unchanged.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As SaveLoadSettings)
        Dim nI_ctr As Integer
        Try
            If has_valid_value(exist_set.FarmName, , "") Then
                FarmName = exist_set.FarmName
            End If
            If exist_set.HousesSaveAndLoadSetting Is Nothing Then Exit Sub
            Dim houseSetting As HouseSaveAndLoadSetting
            If HousesSaveAndLoadSetting Is Nothing Then HousesSaveAndLoadSetting = New List(Of HouseSaveAndLoadSetting)
            HousesSaveAndLoadSetting.Clear()
            For nI_ctr = 0 To exist_set.HousesSaveAndLoadSetting.Count - 1
                houseSetting = New HouseSaveAndLoadSetting
                houseSetting.Initialize()
                houseSetting.copy_exist_set(exist_set.HousesSaveAndLoadSetting(nI_ctr))
                HousesSaveAndLoadSetting.Add(houseSetting)
            Next

        Catch ex As Exception
            WriteErrorToFile("clsXML", "SaveLoadSettings - copy_exit_set", , , ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a new entry only when no house matches on all fields, so a house whose ControllerInfo
    ''' changes in any field gets a second entry.
    ''' </summary>
    Public Sub AddHouse(HouseData As ControllerInfo)
        If Not HouseExist(HouseData, ControllerInfoCheckLevel.AllFields) Then
            Dim houseSetting As HouseSaveAndLoadSetting
            houseSetting = New HouseSaveAndLoadSetting
            houseSetting.Initialize()
            houseSetting.HouseData = HouseData
            HousesSaveAndLoadSetting.Add(houseSetting)
        End If
    End Sub
    Public Function GetHouseSelectedTables(HouseControllerInfo As ControllerInfo) As List(Of Boolean)
        If HouseExist(HouseControllerInfo, ControllerInfoCheckLevel.AllFields) Then
            Return HousesSaveAndLoadSetting(HouseIndex).TablesSelectedForSave
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The entry is copied out, changed and assigned back, because the list holds structures.
    ''' </summary>
    Public Sub SetTargetFolderForSaveSettingFile(HouseControllerInfo As ControllerInfo, value As String)
        If HouseExist(HouseControllerInfo, ControllerInfoCheckLevel.AllFields) Then
            Dim houseSetting As HouseSaveAndLoadSetting = HousesSaveAndLoadSetting(HouseIndex)
            houseSetting.SetTargetFolderForSaveSettingFile(value)
            HousesSaveAndLoadSetting(HouseIndex) = houseSetting
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing both for a missing house and for a house with no folder set.
    ''' </summary>
    Public Function TargetFolderForSaveSettingFile(HouseControllerInfo As ControllerInfo) As String
        If HouseExist(HouseControllerInfo, ControllerInfoCheckLevel.AllFields) Then
            Return HousesSaveAndLoadSetting(HouseIndex).TargetFolderForSaveSettingFile
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' All public lookups in this structure use the AllFields level.
    ''' </summary>
    Private Function HouseExist(HouseData As ControllerInfo, LevelOfCheck As ControllerInfoCheckLevel) As Boolean
        Utilities.SearchedValue = HouseData
        Utilities.SearchedValueParams.Clear()
        Utilities.SearchedValueParams.Add(LevelOfCheck)
        HouseIndex = HousesSaveAndLoadSetting.FindIndex(AddressOf FindItemInArray)
        If HouseIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    Private Function HouseExist(HouseID As Integer) As Boolean
        Dim houseInfo As ControllerInfo
        houseInfo.ControllerID = HouseID
        Utilities.SearchedValue = houseInfo
        Utilities.SearchedValueParams.Clear()
        Utilities.SearchedValueParams.Add(ControllerInfoCheckLevel.ID)
        HouseIndex = HousesSaveAndLoadSetting.FindIndex(AddressOf FindItemInArray)
        If HouseIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
End Structure

''' <summary>
''' One house's settings-file choices: its target folder and a flag per table of its settings table
''' list.
''' </summary>
Public Structure HouseSaveAndLoadSetting
    Public HouseData As ControllerInfo
    Public TargetFolderForSaveSettingFile As String
    Public TablesSelectedForSave As List(Of Boolean)
    Public Sub Initialize()
        TablesSelectedForSave = New List(Of Boolean)
    End Sub
    ''' <summary>
    ''' Appends to TablesSelectedForSave, so Initialize must run first.
    ''' SaveLoadSettings.copy_exist_set does that.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As HouseSaveAndLoadSetting)
        HouseData.copy_exist_set(exist_set.HouseData)
        If has_valid_value(exist_set.TargetFolderForSaveSettingFile) Then
            TargetFolderForSaveSettingFile = exist_set.TargetFolderForSaveSettingFile
        End If
        If Not exist_set.TablesSelectedForSave Is Nothing Then
            ' Booleans are copied by value, so the new list doesn't share entries with the source.
            TablesSelectedForSave.AddRange(exist_set.TablesSelectedForSave.ToArray)
        End If
    End Sub
    Public Sub SetTargetFolderForSaveSettingFile(value As String)
        TargetFolderForSaveSettingFile = value
    End Sub
    ''' <summary>
    ''' Stores the given list reference without copying it.
    ''' </summary>
    Public Sub SetTablesSelectedForSave(value As List(Of Boolean))
        TablesSelectedForSave = value
    End Sub

End Structure
''' <summary>
''' Debug and logging switches, cleared by Initialize and partly restored by copy_exist_set.
''' </summary>
<Serializable()> _
Public Structure Debug_Parameters
    Public show_hex As Boolean
    Public show_main_screen_data_transportion_in_logger As Boolean
    Public save_controller_buffer As Boolean
    Public keep_saving_main_screen As Boolean
    Public internet_debug_mode As Boolean
    Public internet_debug_IP As String
    Public internet_debug_Port As String
    Public delete_logger_file_at_app_startup As Boolean
    Public show_serial_comm_event_handler_in_logger As Boolean
    Public log_application_start_sequence As Boolean
    Public log_device_scan As Boolean
    Public log_modem_test As Boolean
    Public log_main_screen_threads As Boolean
    Public log_fast_history_loading_and_validating As Boolean
    Public logHistoryReadProcess As Boolean 'When in True value the log information concerning loading history files from the controller are logging to a dedicated file

    ''' <summary>
    ''' Read-only names for two of the flags below.
    ''' </summary>
    Public ReadOnly Property LogMainScreenThread() As Boolean
        Get
            Return log_main_screen_threads
        End Get
    End Property
    Public ReadOnly Property LogScanProcess() As Boolean
        Get
            Return log_device_scan
        End Get
    End Property

    Public Sub Initialize()
        show_hex = False
        show_main_screen_data_transportion_in_logger = False
        logHistoryReadProcess = False
        save_controller_buffer = False
        keep_saving_main_screen = False
        internet_debug_mode = False
        delete_logger_file_at_app_startup = False
        show_serial_comm_event_handler_in_logger = False
        internet_debug_IP = ""
        internet_debug_Port = ""
        log_application_start_sequence = False
        log_device_scan = False
        log_modem_test = False
        log_main_screen_threads = False
        log_fast_history_loading_and_validating = False
    End Sub
    ''' <summary>
    ''' Copies the kept flags when has_valid_value accepts them. The flags set to False below always
    ''' restart off, whatever the source holds.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As Debug_Parameters)
        Try
            If has_valid_value(exist_set.log_application_start_sequence) Then
                log_application_start_sequence = exist_set.log_application_start_sequence
            End If
            If has_valid_value(exist_set.internet_debug_IP) Then
                internet_debug_IP = exist_set.internet_debug_IP
            End If
            If has_valid_value(exist_set.delete_logger_file_at_app_startup) Then
                delete_logger_file_at_app_startup = exist_set.delete_logger_file_at_app_startup
            End If
            If has_valid_value(exist_set.logHistoryReadProcess, , False) Then
                logHistoryReadProcess = exist_set.logHistoryReadProcess
            End If
            save_controller_buffer = False
            keep_saving_main_screen = False
            show_serial_comm_event_handler_in_logger = False
            If has_valid_value(exist_set.internet_debug_mode) Then
                internet_debug_mode = exist_set.internet_debug_mode
            End If
            If has_valid_value(exist_set.internet_debug_Port) Then
                internet_debug_Port = exist_set.internet_debug_Port
            End If
            If has_valid_value(exist_set.show_hex) Then
                show_hex = exist_set.show_hex
            End If
            show_main_screen_data_transportion_in_logger = False
            ' Cleared first, so it ends False when has_valid_value rejects the source value.
            log_device_scan = False
            If has_valid_value(exist_set.log_device_scan, , False) Then
                log_device_scan = exist_set.log_device_scan
            End If
            If has_valid_value(exist_set.log_modem_test, , False) Then
                log_modem_test = exist_set.log_modem_test
            End If
            If has_valid_value(exist_set.log_main_screen_threads, , False) Then
                log_main_screen_threads = exist_set.log_main_screen_threads
            End If
            ' logHistoryReadProcess is copied above, but this history-loading flag is always
            ' reset.
            log_fast_history_loading_and_validating = False
        Catch ex As Exception
            WriteErrorToFile("clsXML", "Debug_Parameters - copy_exit_set", , , ex.ToString)
        End Try
    End Sub
End Structure

''' <summary>
''' One house's collect choice: the house, its tables and whether it is collected (and was before).
''' </summary>
<Serializable()> _
Public Structure HouseCollectSet
    Public HouseData As ControllerInfo
    Public SelectedTables As List(Of CollectTablesDefinition)
    Public HouseSelectedForCollect As Boolean
    Public PreviousHouseSelectedForCollectStatus As Boolean
    ''' <summary>
    ''' Also gives SelectedTables a list, which copy_exist_set needs before it can add rows.
    ''' </summary>
    Public Sub initialize()
        HouseData.initialize()
        SelectedTables = New List(Of CollectTablesDefinition)
        HouseSelectedForCollect = False
        PreviousHouseSelectedForCollectStatus = False
    End Sub
    ''' <summary>
    ''' Appends copies of the source rows to SelectedTables, so without a Clear first a second copy
    ''' doubles them.
    ''' </summary>
    Public Sub copy_exist_set(exist_set As HouseCollectSet)
        HouseData.copy_exist_set(exist_set.HouseData)
        If exist_set.SelectedTables IsNot Nothing Then
            For Each table As CollectTablesDefinition In exist_set.SelectedTables
                Dim tableSet As New CollectTablesDefinition
                tableSet.copy_exist_set(table)
                SelectedTables.Add(tableSet)
            Next
        End If
        ' Both collect flags are copied with no validity check.
        HouseSelectedForCollect = exist_set.HouseSelectedForCollect
        PreviousHouseSelectedForCollectStatus = exist_set.PreviousHouseSelectedForCollectStatus
    End Sub
End Structure

''' <summary>
''' How a site's history is collected: where the files go and how often.
''' </summary>
<Serializable()> _
Public Structure CollectPreferences
    Public TargetFolder As String
    Public CollectInterval As COLLECT_RESULOTION
    Public Sub initialize()
        TargetFolder = ""
        ' Nothing resets the enum to its default (zero) value.
        CollectInterval = Nothing
    End Sub
    Public Sub copy_exist_set(exist_set As CollectPreferences)
        If has_valid_value(exist_set.TargetFolder, , "") Then
            TargetFolder = exist_set.TargetFolder
        End If
        ' The interval is copied with no check. The folder is copied only when has_valid_value
        ' accepts it.
        CollectInterval = exist_set.CollectInterval
    End Sub
End Structure
