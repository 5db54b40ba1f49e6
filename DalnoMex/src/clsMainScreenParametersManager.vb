' Holds the ordered list of main-screen parameter rows for a grid, loaded from a comma- or
' tab-delimited text file with one name column per language, or copied from another list. Each
' row's relevancy text is checked against the current controller type and three-part version to
' mark it relevant, and each row also keeps a display flag, a grid index and a live value.
' SetMainScreenRowsDivision counts the displayed rows between the STATUS_START, SENSORS_START,
' RELAYS_START and END_PARAMS marker rows, then removes the markers and numbers the displayed,
' relevant rows for the grid. Lookups share search fields read by a FindIndex predicate, and
' updates take a row out and insert a changed copy at the same position.
Imports System.io
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Public Class clsMainScreenParametersManager

#Region " Private Containers "

	''' <summary>
	''' Group used by the ALL_P relevancy tag; the controller type's numeric value is looked up here
	''' as a RelevencyTypes value.
	''' </summary>
	Dim ALL_PLATINUMS As New List(Of RelevencyTypes)({RelevencyTypes.PLATINUM_PLUS, RelevencyTypes.PLATINUM_2_82})
	''' <summary>
	''' Group used by the AC relevancy tag; only Contains is called on it.
	''' </summary>
	Dim ALL_AC As New LinkedList(Of RelevencyTypes)({RelevencyTypes.AC2000_BREEDER, RelevencyTypes.AC2000_BREEDER, RelevencyTypes.AC2000_BROILER,
													 RelevencyTypes.AC2000_HP_BROILER, RelevencyTypes.AC2000_PLUS_BREEDER, RelevencyTypes.AC2000_PLUS_BROILER})
	''' <summary>
	''' Row order matters: file order defines the sections between marker keys, and positions are
	''' the indexes the ByIndex accessors take.
	''' </summary>
	Private m_structListMainScreenParamsDef As New List(Of MainScreenParameterExtendDefinition)
	''' <summary>
	''' Working copy filled by GetItem, changed by the update methods and then inserted back into
	''' the list.
	''' </summary>
	Private m_structItem As MainScreenParameterExtendDefinition
	Private m_strListMainScreenParamsNames As New List(Of String)
	Private m_strListAllwaysDisplayParamsNames As New List(Of String)
	Private m_enumListDisplayedItemsKeys As New List(Of MainScreenParametersKeys)
	Private m_enumListRelevantItemsKeys As New List(Of MainScreenParametersKeys)
	''' <summary>
	''' Key that FindItem compares against when m_strSearchItemBy is "Key".
	''' </summary>
	Private m_enumItemToSearch As MainScreenParametersKeys ' Changed to MainScreenParametersKeys type Was String
	Private m_strNameToSearch As String
	''' <summary>
	''' Either "Key" or "Name"; any other text makes FindItem match nothing, so FindIndex returns
	''' -1.
	''' </summary>
	Private m_strSearchItemBy As String
	''' <summary>
	''' m_intItemIndex is written by every lookup and is also the loop variable of the methods that
	''' apply a value to every row, and GetItem reads it, so a lookup between a search and GetItem
	''' changes which row is taken.
	''' </summary>
	Private m_intItemIndex, m_intItemIndexInGrid As Integer
	Private m_enumControllerType As ControllerType
	''' <summary>
	''' Version as major, minor and revision at positions MAJOR, MINOR and REVISION; CheckVersion
	''' reads all three.
	''' </summary>
	Private m_intControllerVersion As List(Of Integer) = New List(Of Integer)

	''' <summary>
	''' Displayed, relevant rows per grid section, set by SetMainScreenRowsDivision from the marker
	''' positions.
	''' </summary>
	Private m_intNOFStatusLinesInMainScreenGrid As Integer
	Private m_intNOFSensorsLinesInMainScreenGrid As Integer
	Private m_intNOFActiveLinesInMainScreenGrid As Integer
	''' <summary>
	''' Relevant rows per parameter type, recounted by UpdateParametersTypeCounters.
	''' </summary>
	Private m_intTotalStatusParameters As Integer
	Private m_intTotalSensorsParameters As Integer
	Private m_intTotalActivesParameters As Integer
	Private Const MAJOR As Integer = 0
	Private Const MINOR As Integer = 1
	Private Const REVISION As Integer = 2

	''' <summary>
	''' Chooses the field the update methods change; Key, AllLanguageNames and ParameterType have no
	''' case there, so passing one only takes the row out and puts it back unchanged.
	''' </summary>
	Private Enum MainScreenParameterDefinitionStructMembers
		[Key]
		Name
		AllLanguageNames
		DisplayStatus
		IndexInGrid
		value
		AllwayDisplay
		IsRelevent
		ParameterType
	End Enum

	''' <summary>
	''' Names parsed from the relevancy column. Negative values are group tags handled by name, and
	''' the others are compared by number with the ControllerType value, so the two enums must share
	''' numbers for a match.
	''' </summary>
	Public Enum RelevencyTypes
		ALL = -1
		ALL_P = -2
		AC = -3
		ALL_PP = -4

		AC2000_BROILER = 2
		AC2000_BREEDER = 3
		AC2000_HP_BROILER = 8
		COMM_N_SENS = 99
		AC2000_PLUS_BROILER = 31
		AC2000_PLUS_BREEDER = 30
		PLATINUM_2_21 = 20
		PLATINUM_2_32 = 21
		PLATINUM_PLUS = 23
		PLATINUM_2_24 = 24
		PLATINUM_2_61 = 22
		PLATINUM_2_82 = 28
		SMART = 61
		RFS6 = 5
		RSW2 = 4
	End Enum

	''' <summary>
	''' Values passed as the new display flag or always-display flag.
	''' </summary>
	Private Const SHOW_ITEM As Boolean = True
	Private Const HIDE_ITEM As Boolean = False

#End Region

#Region " Ctors "

	Public Sub New()
		m_structListMainScreenParamsDef = New List(Of MainScreenParameterExtendDefinition)
	End Sub

	''' <summary>
	''' The Boolean result of the load is not kept, so a failed load shows only as fewer rows or
	''' none.
	''' </summary>
	Public Sub New(_MainScreenParamsFileName As String, DisplayLanguage As Lang)
		LoadMainScreenListFromFile(_MainScreenParamsFileName, DisplayLanguage)
	End Sub

	''' <summary>
	''' Use the NEW constructor to construct instance and then use the Data constructor to fill data
	''' </summary>
	''' <param name="ControllerType"></param>
	''' <param name="controllerVersion"></param>
	''' <param name="ParameterData"></param>
	''' <remarks></remarks>
	Public Sub New(ControllerType As ControllerType, controllerVersion() As Integer, ParameterData As List(Of MainScreenParameterExtendDefinition))
		' CopyData works out relevancy from the controller type and version, so these two must be
		' set before it runs.
		m_enumControllerType = ControllerType
		m_intControllerVersion.AddRange(controllerVersion)
		CopyData(ParameterData)
	End Sub

#End Region

#Region " Load from file "

	''' <summary>
	''' Guards the take-out-and-reinsert steps of the update methods; the lookups do not take it.
	''' </summary>
	Private m_objSyncLock As New Object()

	''' <summary>
	''' The first row is a header and is skipped. In each later row, column 0 is the key name, the
	''' column numbered by the language is the display name, each Lang value names a column, and
	''' column 25 holds the relevancy text. Returns False if the file is missing or any row fails to
	''' parse; rows added before the failing row stay in the list.
	''' </summary>
	Private Function LoadMainScreenListFromFile(_FileName As String, DisplayLanguage As Lang) As Boolean

		Dim Numbers As Boolean = False
		Dim strParams() As String
		Dim delimiter As String = ","
		Dim BoolExist As Boolean
		Dim fs As FileStream
		Dim intIndex As Integer = 0
		Dim structData As MainScreenParameterExtendDefinition
		Dim parameterType As ParameterType = ParameterType.Status ' set default value in case of error reading the value
		' Every Lang value is used as a column number below, so the enum values are also the
		' file's column positions.
		Dim AllLanguages() As Lang = CType([Enum].GetValues(DisplayLanguage.GetType), Lang())
		Dim enc As Encoding = Encoding.Default

		m_structListMainScreenParamsDef.Clear()

		''gets encoding
		fs = New System.IO.FileStream(_FileName, System.IO.FileMode.Open, FileAccess.Read, FileShare.Read)
		' Byte-order-mark check on the first bytes: the UTF-8, UTF-16 and UTF-32 big-endian marks
		' all select Encoding.Unicode, and anything else selects the system default code page.
		If fs.CanSeek() Then
			Dim data As [Byte]() = New [Byte](4) {}
			fs.Read(data, 0, 4)

			If (data(0) = &HEF And data(1) = &HBB And data(2) = &HBF) Or (data(0) = &HFF And data(1) = &HFE) Or (data(0) = &HFE And data(1) = &HFF) Or (data(0) = &H0 And data(1) = &H0 And data(2) = &HFE And data(3) = &HFF) Then
				enc = System.Text.Encoding.Unicode
			Else
				enc = System.Text.Encoding.Default
			End If
		End If
		fs.Close()

		''reads file
		Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(_FileName, enc)
			MyReader.SetDelimiters(delimiter)

			strParams = MyReader.ReadFields()

			If strParams.Length = 1 Then
				delimiter = vbTab
			End If
		End Using

		BoolExist = My.Computer.FileSystem.FileExists(_FileName)

		If BoolExist Then
			Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(_FileName, enc)
				MyReader.SetDelimiters(delimiter)

				' Header read again and skipped; a single field here means neither delimiter split
				' it.
				strParams = MyReader.ReadFields()

				If strParams.Length = 1 Then
					MessageBox.Show("There is a delimiter problem in the file")
				Else
					While Not MyReader.EndOfData
						Try
							strParams = MyReader.ReadFields()
							structData = Nothing
							' Enum.Parse throws on a key name that is not in
							' MainScreenParametersKeys; the Catch then ends the load with False.
							structData.Key = CType([Enum].Parse(structData.Key.GetType, strParams(0)), MainScreenParametersKeys)
							' A blank name for the chosen language falls back to column 1; for
							' example, with a language value of 3 and column 3 empty, column 1 is
							' shown.
							structData.Name = strParams(CInt(DisplayLanguage))
							If structData.Name = "" Then
								structData.Name = strParams(1)
							End If
							structData.AllLanguageNames = New List(Of String)
							For Index As Integer = 0 To AllLanguages.Length - 1
								structData.AllLanguageNames.Add(strParams(CInt(AllLanguages(Index))))
							Next

							structData.DisplayStatus = True

							' Starts as the row's position in the file, marker rows included;
							' UpdateItemsGridIndex renumbers it later.
							structData.IndexInGrid = intIndex
							structData.AllwayDisplay = False
							structData.ReleventInfo = strParams(25)
							' parameterType carries over from row to row: each marker row switches
							' it, and every row after that marker takes it until the next marker.
							' The marker row itself gets the new type, and rows before any marker
							' get Status.
							Select Case structData.Key
								Case MainScreenParametersKeys.STATUS_START
									parameterType = ParameterType.Status
								Case MainScreenParametersKeys.SENSORS_START
									parameterType = ParameterType.Sensor
								Case MainScreenParametersKeys.RELAYS_START
									parameterType = ParameterType.Active
							End Select
							' Every loaded row starts relevant; LoadSpecificTypes clears this for
							' rows that no loaded controller accepts.
							structData.IsRelevent = True
							structData.Type = parameterType
							intIndex += 1
							m_structListMainScreenParamsDef.Add(structData)

							m_strListMainScreenParamsNames.Add(structData.Name)
						Catch
							Return False
						End Try
					End While
				End If
			End Using
		Else
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Builds new rows from ParameterData. Relevancy is worked out again from this instance's
	''' controller type and version instead of being copied, while ReleventInfo is kept so it can be
	''' checked again later.
	''' </summary>
	Private Sub CopyData(ParameterData As List(Of MainScreenParameterExtendDefinition))
		Dim structData As MainScreenParameterExtendDefinition
		m_structListMainScreenParamsDef.Clear()
		For Index = 0 To ParameterData.Count - 1
			structData = Nothing
			structData.AllwayDisplay = ParameterData(Index).AllwayDisplay
			structData.DisplayStatus = ParameterData(Index).DisplayStatus
			structData.IndexInGrid = ParameterData(Index).IndexInGrid
			structData.IsRelevent = GetParameterRelevency(ParameterData(Index).ReleventInfo)
			structData.Key = ParameterData(Index).Key
			structData.Name = ParameterData(Index).Name
			structData.ReleventInfo = ParameterData(Index).ReleventInfo
			m_structListMainScreenParamsDef.Add(structData)
		Next
	End Sub

	''' <summary>
	''' Applies saved display flags by key name. Enum.Parse throws on a name that is not in the
	''' enum, while a parsed key with no row is ignored by UpdateItemData. Always-display entries
	''' are then set to shown.
	''' </summary>
	Private Sub SetDisplayStatus(ParameterList As List(Of MainScreenParameterDefinition))
		If m_structListMainScreenParamsDef.Count > 0 Then
			' Set Default parameters status
			For Each Param As MainScreenParameterDefinition In ParameterList
				UpdateItemsDisplayStatusByKey(CType([Enum].Parse(GetType(MainScreenParametersKeys), Param.ParameterKey), MainScreenParametersKeys), Param.ParameterIsDisplay)
			Next
		End If
		' Set ALLWAYS_DISPLAY items status
		If Not IsNothing(m_strListAllwaysDisplayParamsNames) Then
			For m_intItemIndex = 0 To m_strListAllwaysDisplayParamsNames.Count - 1
				UpdateItemsDisplayStatusByKey(CType(m_strListAllwaysDisplayParamsNames(m_intItemIndex), MainScreenParametersKeys))
			Next
		End If
	End Sub

	''' <summary>
	''' Once AllwayDisplay is set, later requests to set DisplayStatus to False are ignored for that
	''' row.
	''' </summary>
	Private Sub SetParamToAllwayDisplay(itemName As String)
		UpdateItemData(CType(itemName, MainScreenParametersKeys), MainScreenParameterDefinitionStructMembers.AllwayDisplay, SHOW_ITEM)
	End Sub

#End Region

#Region " Load list "

#End Region

#Region " Manage Parameters "

#Region " Find Parameter "

	''' <summary>
	''' Predicate for List.FindIndex. The value to match and the field to compare come through
	''' m_enumItemToSearch (a key) or m_strNameToSearch (a name) and m_strSearchItemBy, so both
	''' must be set just before each search.
	''' </summary>
	Private Function FindItem(item As MainScreenParameterExtendDefinition) As Boolean
		If IsNothing(item) Then
			Return False
		End If
		' The search mode and value come from fields, not arguments, because the FindIndex
		' predicate takes only the item.
		Select Case m_strSearchItemBy
			Case "Key"
				If item.Key = m_enumItemToSearch Then
					Return True
				End If
			Case "Name"
				If item.Name = m_strNameToSearch Then
					Return True
				End If
		End Select
		Return False
	End Function

#End Region

#Region " Item List functions "

	''' <summary>
	''' Leaves the found position in m_intItemIndex for GetItem or a direct read, or -1 when the key
	''' is absent.
	''' </summary>
	Private Function ItemExist(ItemKey As MainScreenParametersKeys) As Boolean
		m_structItem = Nothing
		m_enumItemToSearch = ItemKey
		m_strSearchItemBy = "Key"
		m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
		If m_intItemIndex < 0 Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Retrieve the requested item and remove it from the list
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetItem(Optional RemoveTheItem As Boolean = True) As Boolean
		' No bounds check here; m_intItemIndex must already point at a row, as ItemExist or the
		' caller's loop ensures.
		m_structItem = m_structListMainScreenParamsDef(m_intItemIndex)
		If RemoveTheItem Then
			m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex)
		End If
		Return True
	End Function

#End Region

#End Region

#Region " Methods "

	''' <summary>
	''' Finds the row by key, takes it out, changes one field on the working copy and inserts it
	''' back at the same index, so the row keeps its position. An unknown key returns without any
	''' change.
	''' </summary>
	Private Sub UpdateItemData(ItemKey As MainScreenParametersKeys, DataToUpdate As MainScreenParameterDefinitionStructMembers, value As Object)
		SyncLock m_objSyncLock
			If Not ItemExist(ItemKey) Then
				Return
			End If
			GetItem()
			Select Case DataToUpdate
				Case MainScreenParameterDefinitionStructMembers.Name
					m_structItem.Name = CStr(value)
				Case MainScreenParameterDefinitionStructMembers.IndexInGrid
					m_structItem.IndexInGrid = CInt(value)
				Case MainScreenParameterDefinitionStructMembers.DisplayStatus
					' A False request is refused when the row is marked always-display; a True
					' request is always applied. For example, AllwayDisplay True with value False
					' leaves DisplayStatus as it was.
					If Not (m_structItem.AllwayDisplay And value = False) Then
						m_structItem.DisplayStatus = CBool(value)
					End If
				Case MainScreenParameterDefinitionStructMembers.value
					m_structItem.value = value
				Case MainScreenParameterDefinitionStructMembers.AllwayDisplay
					m_structItem.AllwayDisplay = CBool(value)

				Case MainScreenParameterDefinitionStructMembers.IsRelevent
					m_structItem.IsRelevent = CBool(value)
			End Select
			' Insert parameter NEW data
			m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem)
		End SyncLock
	End Sub

	''' <summary>
	''' Works on the row at m_intItemIndex with no search, so callers set that field, usually as
	''' their loop variable, before each call.
	''' </summary>
	Private Sub SetMemberDefaultValuesToAllItems(MemberToUpdate As MainScreenParameterDefinitionStructMembers, value As Object)
		SyncLock m_objSyncLock
			GetItem()
			Select Case MemberToUpdate
				Case MainScreenParameterDefinitionStructMembers.Name
					' Set the requested language as item NAME
					If m_structItem.AllLanguageNames(CInt(value)) <> "" Then
						m_structItem.Name = m_structItem.AllLanguageNames(CInt(value))
					Else
						' if the name for the required language doesnt exist , load english one
						m_structItem.Name = m_structItem.AllLanguageNames(1)
					End If
				Case MainScreenParameterDefinitionStructMembers.IndexInGrid
					m_structItem.IndexInGrid = CInt(value)
				Case MainScreenParameterDefinitionStructMembers.DisplayStatus
					If Not (m_structItem.AllwayDisplay And value = False) Then
						m_structItem.DisplayStatus = CBool(value)
					End If
				Case MainScreenParameterDefinitionStructMembers.value
					m_structItem.value = value
				Case MainScreenParameterDefinitionStructMembers.AllwayDisplay
					m_structItem.AllwayDisplay = CBool(value)
				Case MainScreenParameterDefinitionStructMembers.IsRelevent
					m_structItem.IsRelevent = CBool(value)
			End Select
			' Insert parameter NEW data
			m_structListMainScreenParamsDef.Insert(m_intItemIndex, m_structItem)
		End SyncLock
	End Sub

	''' <summary>
	''' Relevancy text has the form "[types],[versions]". Types are separated by ';', and the Nth
	''' version belongs to the Nth type. "#" or "" means not relevant. Example:
	''' "[PLATINUM_PLUS;SMART],[xx;2.1.0]" with a controller whose value is 61: PLATINUM_PLUS (23)
	''' does not match, SMART (61) does, and CheckVersion(1, ...) compares the controller version
	''' with 2.1.0.
	''' </summary>
	Private Function GetParameterRelevency(_Relevency As String) As Boolean
		Dim LocalIsCodeRelevant As Boolean
		Dim LocalIsTypeRelevant As Boolean
		Dim RelevantString As String
		Dim RelevantTypes() As String
		Dim RelevantVersions As String
		Dim RelevencyType As RelevencyTypes

		If _Relevency = "#" Or _Relevency = "" Then
			Return False
		End If

		' The text must contain a comma; the part before it holds the types and the part after it
		' holds the versions.
		RelevantString = _Relevency.Split(",")(0)
		RelevantVersions = _Relevency.Split(",")(1)

		RelevantString = RelevantString.Replace("[", "").Replace("]", "")
		RelevantVersions = RelevantVersions.Replace("[", "").Replace("]", "")

		RelevantTypes = RelevantString.Split(";")
		For Index As Integer = 0 To RelevantTypes.Length - 1
			' Enum.Parse takes a name or a number; an unknown entry throws to the caller.
			RelevencyType = CType([Enum].Parse(RelevencyType.GetType, RelevantTypes(Index)), RelevencyTypes)
			Select Case RelevencyType
				Case RelevencyTypes.ALL
					Return True
				Case RelevencyTypes.ALL_P
					' Val gives the controller type's number, so ALL_P matches only controllers
					' numbered 23 or 28.
					LocalIsTypeRelevant = ALL_PLATINUMS.Contains(CType(Val(m_enumControllerType), RelevencyTypes))
					If LocalIsTypeRelevant Then
						Return True
					End If
				Case RelevencyTypes.ALL_PP
					' ALL_PP settles the result at once, so types listed after it are never
					' checked.
					If m_enumControllerType = DalnoMex.ControllerType.PLATINUM_PLUS Then
						Return True
					End If
					Return False
				Case RelevencyTypes.AC
					LocalIsTypeRelevant = ALL_AC.Contains(CType(Val(m_enumControllerType), RelevencyTypes))
					If LocalIsTypeRelevant Then
						Return True
					End If
				Case Else
					LocalIsTypeRelevant = Val(RelevencyType) = Val(m_enumControllerType)
					If LocalIsTypeRelevant Then
						'At this point check against Controller version
						If RelevantVersions = "" Then
							Return True
						End If
						If CheckVersion(Index, RelevantVersions) Then
							Return True
						End If
					End If
			End Select
		Next

		Return False
	End Function

	''' <summary>
	''' "xx" at any level accepts the rest. The controller version must be at least the listed one: a
	''' higher major accepts any minor and revision, a higher minor any revision, and with major and
	''' minor equal the revision must be equal. Example: controller 3.5.0 against "3.4.1" gives true
	''' because 5&gt;4, and 4.0.0 against "3.5.xx" gives true because 4&gt;3. The controller
	''' version needs three numbers, and the entry needs three dot-separated parts unless an earlier
	''' part is "xx".
	''' </summary>
	Private Function CheckVersion(index As Integer, VersionsParts As String) As Boolean
		' index is the position of the matched type, so the version entry in the same position is
		' used.
		Dim versions() As String = VersionsParts.Split(";")
		' Check if the version if for all versions
		If versions(index) = "xx" Then
			Return True
		End If
		Dim Version() As String = versions(index).Split(".")

		If m_intControllerVersion(MAJOR) >= Val(Version(MAJOR)) Then
			If Version(MINOR) = "xx" OrElse m_intControllerVersion(MAJOR) > Val(Version(MAJOR)) Then
				Return True
			End If
			If m_intControllerVersion(MINOR) >= Val(Version(MINOR)) Then
				If Version(REVISION) = "xx" OrElse m_intControllerVersion(MINOR) > Val(Version(MINOR)) Then
					Return True
				End If
				If m_intControllerVersion(REVISION) = Val(Version(REVISION)) Then
					Return True
				End If
				Return False
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Counts only relevant rows, grouped by their Type; marker rows still in the list are counted
	''' too, so SetMainScreenRowsDivision removes them first.
	''' </summary>
	Private Sub UpdateParametersTypeCounters()

		m_intTotalActivesParameters = 0
		m_intTotalSensorsParameters = 0
		m_intTotalStatusParameters = 0

		For ParamIndex As Integer = 0 To m_structListMainScreenParamsDef.Count - 1
			If m_structListMainScreenParamsDef(ParamIndex).IsRelevent Then
				Select Case m_structListMainScreenParamsDef(ParamIndex).Type
					Case ParameterType.Active
						m_intTotalActivesParameters += 1
					Case ParameterType.Status
						m_intTotalStatusParameters += 1
					Case ParameterType.Sensor
						m_intTotalSensorsParameters += 1
				End Select
			End If
		Next

	End Sub

#End Region

#Region " Properties "

	Public ReadOnly Property TotalMainScreenStatusParameters() As Integer
		Get
			Return m_intTotalStatusParameters
		End Get
	End Property

	Public ReadOnly Property TotalMainScreenSensorsParameters() As Integer
		Get
			Return m_intTotalSensorsParameters
		End Get
	End Property

	Public ReadOnly Property TotalMainScreenActivesParameters() As Integer
		Get
			Return m_intTotalActivesParameters
		End Get
	End Property

	Public ReadOnly Property NOFStatusLinesInMainScreenGrid() As Integer
		Get
			Return m_intNOFStatusLinesInMainScreenGrid
		End Get
	End Property

	Public ReadOnly Property NOFSensorsLinesInMainScreenGrid() As Integer
		Get
			Return m_intNOFSensorsLinesInMainScreenGrid
		End Get
	End Property

	Public ReadOnly Property NOFActiveLinesInMainScreenGrid() As Integer
		Get
			Return m_intNOFActiveLinesInMainScreenGrid
		End Get
	End Property

	Public ReadOnly Property NumberOfItems() As Integer
		Get
			Return m_structListMainScreenParamsDef.Count
		End Get
	End Property

	''' <summary>
	''' A row counts as displayed only when it is both shown and relevant; NumberOfHiddenItems
	''' counts all other rows, irrelevant ones included.
	''' </summary>
	Public ReadOnly Property NumberOfDisplayedItems() As Integer
		Get
			Dim Count As Integer = 0
			For Each itm As MainScreenParameterExtendDefinition In m_structListMainScreenParamsDef
				If itm.DisplayStatus And itm.IsRelevent Then
					Count = Count + 1
				End If
			Next
			Return Count
		End Get
	End Property

	Public ReadOnly Property NumberOfHiddenItems() As Integer
		Get
			Return NumberOfItems - NumberOfDisplayedItems
		End Get
	End Property

	''' <summary>
	''' Returns the live list, so changes made through it act on this instance directly.
	''' </summary>
	Public ReadOnly Property MainScreenExtendParameters() As List(Of MainScreenParameterExtendDefinition)
		Get
			Return m_structListMainScreenParamsDef
		End Get
	End Property

	''' <summary>
	''' Get skips marker rows. With DisplayedItemsOnly True it filters on the display flag only, and
	''' with False it filters on relevance only. Set applies each entry's display flag by key name,
	''' and each name must parse as a key.
	''' </summary>
	Public Property MainScreenParameters(Optional DisplayedItemsOnly As Boolean = False) As List(Of MainScreenParameterDefinition)
		Get
			Dim tmplist As New List(Of MainScreenParameterDefinition)
			Dim itm As MainScreenParameterDefinition
			Dim ReleventSections As New List(Of MainScreenParametersKeys)({MainScreenParametersKeys.SENSORS_START, MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys.RELAYS_START, MainScreenParametersKeys.END_PARAMS})

			For ParamIndex As Integer = 0 To m_structListMainScreenParamsDef.Count - 1
				If Not ReleventSections.Contains(m_structListMainScreenParamsDef(ParamIndex).Key) Then
					itm.ParameterKey = m_structListMainScreenParamsDef(ParamIndex).Key.ToString
					itm.ParameterIsDisplay = m_structListMainScreenParamsDef(ParamIndex).DisplayStatus
					itm.ParameterName = m_structListMainScreenParamsDef(ParamIndex).Name.ToString
					itm.IsRelevant = m_structListMainScreenParamsDef(ParamIndex).IsRelevent
					If DisplayedItemsOnly Then
						' Add only if the current entry type is display enabled
						If itm.ParameterIsDisplay Then
							tmplist.Add(itm)
						End If
					Else
						If itm.IsRelevant Then
							tmplist.Add(itm)
						End If
					End If
				End If
			Next

			Return tmplist
		End Get
		Set(value As List(Of MainScreenParameterDefinition))
			Dim ItemKey As MainScreenParametersKeys

			For index As Integer = 0 To value.Count - 1
				ItemKey = CType([Enum].Parse(ItemKey.GetType, value(index).ParameterKey), MainScreenParametersKeys)
				UpdateItemsDisplayStatusByKey(ItemKey, value(index).ParameterIsDisplay)
			Next
		End Set
	End Property

	''' <summary>
	''' Filled only during the file load, with one name per loaded row, marker rows included; later
	''' removals from the main list do not change it.
	''' </summary>
	Public ReadOnly Property ParametersNames() As List(Of String)
		Get
			Return m_strListMainScreenParamsNames
		End Get
	End Property

	''' <summary>
	''' Rebuilt by UpdateItemsGridIndex in list order.
	''' </summary>
	Public ReadOnly Property DisplayedItemsKeys() As List(Of MainScreenParametersKeys)
		Get
			Return m_enumListDisplayedItemsKeys
		End Get
	End Property

	Public ReadOnly Property RelevantItemsKeys() As List(Of MainScreenParametersKeys)
		Get
			Return m_enumListRelevantItemsKeys
		End Get
	End Property
#End Region

#Region " Accessors "

	''' <summary>
	''' Returns the first row whose current display name matches, or -1.
	''' </summary>
	Public Function GetItemListIndex(ItemName As String) As Integer
		m_strNameToSearch = ItemName
		m_strSearchItemBy = "Name"
		m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
		If m_intItemIndex < 0 Then
			Return -1
		Else
			Return m_intItemIndex
		End If
	End Function

	''' <summary>
	''' IndexInGrid is the grid row only after UpdateItemsGridIndex has numbered the rows.
	''' </summary>
	Public Function GetItemIndexInGrid(ItemKey As MainScreenParametersKeys) As Integer
		If ItemExist(ItemKey) Then
			Return m_structListMainScreenParamsDef(m_intItemIndex).IndexInGrid
		End If
	End Function

	Public Function GetItemIndex(ItemKey As MainScreenParametersKeys) As Integer
		m_enumItemToSearch = ItemKey
		m_strSearchItemBy = "Key"
		m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
		If m_intItemIndex < 0 Then
			Return -1
		Else
			Return m_intItemIndex
		End If
	End Function

	''' <summary>
	''' A missing key gives "" rather than Nothing.
	''' </summary>
	Public Function GetItemValueByKey(ItemKey As MainScreenParametersKeys) As Object
		If ItemExist(ItemKey) Then
			Return m_structListMainScreenParamsDef(m_intItemIndex).value
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' A negative index gives ""; an index at or past Count throws.
	''' </summary>
	Public Function GetItemValueByIndex(ItemIndex As Integer) As Object
		m_intItemIndex = ItemIndex
		Dim Result As Object = Nothing

		If m_intItemIndex > -1 Then
			Result = m_structListMainScreenParamsDef(m_intItemIndex).value
			Return Result
		Else
			Return ""
		End If
	End Function

	Public Function GetItemNameByKey(ItemKey As MainScreenParametersKeys) As String
		Try
			m_enumItemToSearch = ItemKey
			m_strSearchItemBy = "Key"
			m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
			If m_intItemIndex < 0 Then
				Return ""
			End If
			Return m_structListMainScreenParamsDef(m_intItemIndex).Name
		Catch ex As Exception
#If DEBUG Then
			Debug.WriteLine("Requested key: {0}", ItemKey)
#End If
			Return ""
		End Try

	End Function

	Public Function GetItemNameByIndex(ItemIndex As Integer) As String
		Return m_structListMainScreenParamsDef(ItemIndex).Name
	End Function

	''' <summary>
	''' The key comes as its enum name; an unknown name throws from Enum.Parse, and a known key with
	''' no row gives False.
	''' </summary>
	Public Function GetItemDisplayStatusByKey(ItemKey As String) As Boolean
		m_enumItemToSearch = CType([Enum].Parse(m_enumItemToSearch.GetType, ItemKey), MainScreenParametersKeys)
		m_strSearchItemBy = "Key"
		m_intItemIndex = m_structListMainScreenParamsDef.FindIndex(AddressOf FindItem)
		If m_intItemIndex < 0 Then
			Return False  ' In case that the parameter isnt in the list return Non Displayed
		Else
			Return GetItemDisplayStatusByIndex(m_intItemIndex)
		End If
	End Function

	Public Function GetItemDisplayStatusByIndex(ItemIndex As Integer) As Boolean
		Return m_structListMainScreenParamsDef(ItemIndex).DisplayStatus
	End Function

	Public Function ItemRelevant(ItemIndex As Integer) As Boolean
		Return m_structListMainScreenParamsDef(ItemIndex).IsRelevent
	End Function

	Public Function ItemRelevant(ItemKey As MainScreenParametersKeys) As Boolean
		If Not ItemExist(ItemKey) Then ' In case that theres no such item , return False
			Return False

		Else
			Return m_structListMainScreenParamsDef(m_intItemIndex).IsRelevent
		End If
	End Function

	''' <summary>
	''' Counts rows in the half-open range from StartIndex to StopIndex. Example: with rows
	''' [STATUS_START, A, B, SENSORS_START, C] and the markers as defaults, StartIndex is 1,
	''' StopIndex is 3, and A and B are counted if they are shown and relevant. STATUS_START is
	''' taken to be row 0 without a search.
	''' </summary>
	Public Function GetNumberOfItemInRange(Optional StartItem As MainScreenParametersKeys = MainScreenParametersKeys.STATUS_START, Optional StopItem As MainScreenParametersKeys = MainScreenParametersKeys.END_PARAMS, Optional IncludeStartItem As Boolean = False, Optional IncludeStopItem As Boolean = False, Optional CountDisplayedItemOnly As Boolean = True) As Integer
		Dim NOFelements As Integer
		Dim StartIndex As Integer
		Dim StopIndex As Integer

		If StartItem = MainScreenParametersKeys.STATUS_START Then
			StartIndex = 1	 ' Exclude the 'STATUS_START' key item
		Else
			StartIndex = GetItemIndex(StartItem)
			If Not IncludeStartItem Then
				StartIndex += 1
			End If
		End If

		If StopItem = MainScreenParametersKeys.END_PARAMS Then
			StopIndex = m_structListMainScreenParamsDef.Count
		Else
			StopIndex = GetItemIndex(StopItem)
			If IncludeStopItem Then
				StopIndex += 1
			End If
		End If

		If CountDisplayedItemOnly Then
			For index As Integer = StartIndex To StopIndex - 1
				If m_structListMainScreenParamsDef(index).DisplayStatus And m_structListMainScreenParamsDef(index).IsRelevent Then
					NOFelements += 1
				End If
			Next
		Else
			NOFelements = StopIndex - StartIndex
		End If

		Return NOFelements
	End Function
#End Region

#Region " Mutators "

	Public Sub UpdateItemValueByKey(ItemKey As MainScreenParametersKeys, value As Object)
		UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.value, value)
	End Sub

	''' <summary>
	''' The form the controller classes of CyroTix call; each controller has its own manager.
	''' </summary>
	Public Sub UpdateItemValueByKey(ItemKey As MainScreenParametersKeys, value As Object, ControllerNumber As Integer)
		' ControllerNumber is not used; the update goes to this instance's list.
		UpdateItemValueByKey(ItemKey, value)
	End Sub

	Public Sub UpdateItemNameByKey(ItemKey As MainScreenParametersKeys, value As Object)
		UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.Name, value)
	End Sub

	''' <summary>
	''' This functions gives indexes that determines the order of the parameter in the grid
	''' Note that only parameters that are to be displayed will receive an index. Any other parameter will remain with -1 index.
	''' </summary>
	''' <remarks></remarks>
	Public Sub UpdateItemsGridIndex()
		Dim ItemKey As MainScreenParametersKeys
		Dim CurrentIndex As Integer = 0

		' Both key lists are rebuilt from scratch on each call.
		m_enumListDisplayedItemsKeys.Clear()
		m_enumListRelevantItemsKeys.Clear()
		' set the index in the grid
		For ParamIndex As Integer = 0 To m_structListMainScreenParamsDef.Count - 1
			If m_structListMainScreenParamsDef(ParamIndex).DisplayStatus And
				m_structListMainScreenParamsDef(ParamIndex).IsRelevent Then
				ItemKey = m_structListMainScreenParamsDef(ParamIndex).Key
				' Add only if the current entry type is display enabled
				m_enumListDisplayedItemsKeys.Add(ItemKey)
				' UpdateItemData reinserts at the same index, so ParamIndex still points at this
				' row on the next pass. Example: rows flagged shown and relevant, hidden and
				' relevant, then shown and relevant get grid indexes 0 and 1 on the first and
				' third rows.
				UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.IndexInGrid, CurrentIndex)
				CurrentIndex += 1
			End If
			If m_structListMainScreenParamsDef(ParamIndex).IsRelevent Then
				m_enumListRelevantItemsKeys.Add(m_structListMainScreenParamsDef(ParamIndex).Key)
			End If
		Next
	End Sub

	Public Sub UpdateItemsDisplayStatusByKey(ItemKey As MainScreenParametersKeys, Optional NewDisplayStatus As Boolean = True)
		UpdateItemData(ItemKey, MainScreenParameterDefinitionStructMembers.DisplayStatus, NewDisplayStatus)
	End Sub

	''' <summary>
	''' The loop variable is the shared m_intItemIndex, which SetMemberDefaultValuesToAllItems reads
	''' as the row to change.
	''' </summary>
	Public Sub SetAllParametersDisplayStatusToDisplay()
		For m_intItemIndex = 0 To m_structListMainScreenParamsDef.Count - 1
			SetMemberDefaultValuesToAllItems(MainScreenParameterDefinitionStructMembers.DisplayStatus, SHOW_ITEM)
		Next
	End Sub

	''' <summary>
	''' Sets every row's value to ""; ControllerNumber is not used.
	''' </summary>
	Public Sub ResetAllParametersValues(Optional ByVal ControllerNumber As Integer = 0)
		For m_intItemIndex = 0 To m_structListMainScreenParamsDef.Count - 1
			SetMemberDefaultValuesToAllItems(MainScreenParameterDefinitionStructMembers.value, "")
		Next
	End Sub

	''' <summary>
	''' Removes the first row with this key; an absent key does nothing.
	''' </summary>
	Public Sub RemoveItem(ItemKey As MainScreenParametersKeys)
		m_intItemIndex = GetItemIndex(ItemKey)
		If m_intItemIndex > -1 Then
			m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex)
		End If
	End Sub

	Public Sub RemoveItems(ParamArray ItemsKeyslist() As MainScreenParametersKeys)
		For Each ItemKey As MainScreenParametersKeys In ItemsKeyslist
			m_intItemIndex = GetItemIndex(ItemKey)
			If m_intItemIndex > -1 Then
				m_structListMainScreenParamsDef.RemoveAt(m_intItemIndex)
			End If
		Next
	End Sub

	Public Sub ShowRelevantTypeOnly()
	End Sub

	''' <summary>
	''' Each entry is indexed as (0) controller type and (1) to (3) major, minor and revision. A row
	''' stays relevant if any entry accepts it; every other row is hidden and marked irrelevant. The
	''' controller type and version are left at the last entry's values. Exceptions are only written
	''' to debug output, so a failure can leave part of the work done.
	''' </summary>
	Public Sub LoadSpecificTypes(TypeToLoad As List(Of Object))
		Dim RelevantTypes As New List(Of Integer)
		Dim TotRelevants As New List(Of MainScreenParametersKeys)
		Try
			For Index = 0 To TypeToLoad.Count - 1
				' Loads the actual controller with device type
				m_enumControllerType = CType(TypeToLoad(Index)(0), ControllerType)

				m_intControllerVersion.Clear()
				m_intControllerVersion.Add(CInt(TypeToLoad(Index)(1)))
				m_intControllerVersion.Add(CInt(TypeToLoad(Index)(2)))
				m_intControllerVersion.Add(CInt(TypeToLoad(Index)(3)))

				For ParamIndex = 0 To m_structListMainScreenParamsDef.Count - 1
					If GetParameterRelevency(m_structListMainScreenParamsDef(ParamIndex).ReleventInfo) Then
						' RelevantTypes holds key numbers, so a row is added once even when
						' several controllers accept it.
						If Not RelevantTypes.Contains(CInt(m_structListMainScreenParamsDef(ParamIndex).Key)) Then
							RelevantTypes.Add(CInt(m_structListMainScreenParamsDef(ParamIndex).Key))
						End If
					End If
				Next
			Next

			For ParamIndex = 0 To m_structListMainScreenParamsDef.Count - 1
				If Not RelevantTypes.Contains(CInt(m_structListMainScreenParamsDef(ParamIndex).Key)) Then
					TotRelevants.Add(m_structListMainScreenParamsDef(ParamIndex).Key)
				End If
			Next

			For I = 0 To TotRelevants.Count - 1
				UpdateItemData(CType(TotRelevants(I), MainScreenParametersKeys), MainScreenParameterDefinitionStructMembers.DisplayStatus, False)
				UpdateItemData(CType(TotRelevants(I), MainScreenParametersKeys), MainScreenParameterDefinitionStructMembers.IsRelevent, False)
			Next
			UpdateParametersTypeCounters()
		Catch ex As Exception
			Debug.WriteLine(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Order matters: the section counts need the marker rows, the markers are then removed, and
	''' only then are grid indexes and type totals worked out from the remaining rows.
	''' </summary>
	Public Sub SetMainScreenRowsDivision()
		m_intNOFStatusLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys.SENSORS_START, False, False, True)
		m_intNOFSensorsLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.SENSORS_START, MainScreenParametersKeys.RELAYS_START, False, False, True)
		m_intNOFActiveLinesInMainScreenGrid = GetNumberOfItemInRange(MainScreenParametersKeys.RELAYS_START, MainScreenParametersKeys.END_PARAMS, False, False, True)
		RemoveItems(MainScreenParametersKeys.STATUS_START, MainScreenParametersKeys.SENSORS_START, MainScreenParametersKeys.RELAYS_START, MainScreenParametersKeys.END_PARAMS)
		UpdateItemsGridIndex()
		UpdateParametersTypeCounters()
	End Sub

	''' <summary>
	''' The loop variable is the shared m_intItemIndex, which tells SetMemberDefaultValuesToAllItems
	''' which row gets the name in the new language.
	''' </summary>
	Public Sub SetLanguage(NewLanguage As Lang)
		For m_intItemIndex = 0 To m_structListMainScreenParamsDef.Count - 1
			SetMemberDefaultValuesToAllItems(MainScreenParameterDefinitionStructMembers.Name, NewLanguage)
		Next
	End Sub


#End Region


End Class
