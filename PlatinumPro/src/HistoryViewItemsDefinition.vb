' Keeps the history view's per-item settings: for each name in m_listStrHistoryViewItems, a
' selected flag and a type group, exchanged with the controller as two bytes per item. Received
' bytes fill a sorted map of every item keyed by name, plus three parallel lists (definitions,
' names, display names) that hold only the selected items. The map is mirrored into a single-row
' DataTable whose columns are the item names and whose cells hold YES_NO names. The grid shows one
' checkbox row per item, and UpdateStruct copies confirmed checkbox changes back into the map, the
' table row and the saved database. Transmit then writes the map out in list order, using the
' column names and record size that InitializeTable sets up.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Imports Controller_406_Tables

Public Class HistoryViewItemsDefinition
	Inherits cPlatinumProHistoryTable

	''' <summary>
	''' Every item, keyed by item name. It is filled on receive or from the stored table and feeds
	''' transmit, the grid and the table row. SortedList.Add throws on a duplicate name.
	''' </summary>
	Private m_objHistoryViewItemsDefinition As New SortedList(Of String, HistoryViewItemsDefinition_Struct)
	''' <summary>
	''' Only the items whose flag is Yes, in list order. The default Item property and the convertor
	''' setters index into this list, not into the full map.
	''' </summary>
	Private m_objHistoryViewSelectedItems As New List(Of HistoryViewItemsDefinition_Struct)
	''' <summary>
	''' These run parallel to the selected list: the raw item names and, at the same index, their
	''' language display names.
	''' </summary>
	Private m_strHistoryViewSelectedItemsNames As New List(Of String)
	Private m_strHistoryViewSelectedItemsLanguageNames As New List(Of String)
	''' <summary>
	''' Set by UpdateStruct when any checkbox differs from the stored flag.
	''' </summary>
	Private m_boolSettingChanged As Boolean = False
	Private m_objLanguge As LanguageCollection

	Public Sub New()
		_ShowColumnsHeader = True
		select_last_row = True
		m_intTableCommandID = 45
		m_boolUseGraph = False
		m_boolReadTableSizeFromController = True
	End Sub
   
	''' <summary>
	''' The index counts selected items only, so index 0 is the first item whose flag is Yes, not
	''' the first item in the name list.
	''' </summary>
	Default Property Item(ByVal index As Integer) As HistoryViewItemsDefinition_Struct
		Set(ByVal value As HistoryViewItemsDefinition_Struct)
		End Set
		Get
			Item = m_objHistoryViewSelectedItems(index)
		End Get
	End Property

	Public Overrides Property TableDB() As DataTable
		Set(ByVal value As DataTable)
			' A Nothing table is ignored. Otherwise the map is rebuilt from row 0 of the new
			' table, so that table must have at least one row.
			If value IsNot Nothing Then
				MyBase.TableDB = value
				ConvertDBToDataStructure()
			End If
		End Set
		Get
			TableDB = MyBase.TableDB
		End Get
	End Property

	Public ReadOnly Property SelectedItemsDefinitionList() As List(Of HistoryViewItemsDefinition_Struct)
		Get
			Return m_objHistoryViewSelectedItems
		End Get
	End Property
	''' <summary>
	''' forDisplay picks the translated names instead of the raw item names; both lists are in the
	''' same order.
	''' </summary>
	ReadOnly Property SelectedItemsNamseList(Optional ByVal forDisplay As Boolean = False) As List(Of String)
		Get
			If forDisplay Then Return m_strHistoryViewSelectedItemsLanguageNames
			Return m_strHistoryViewSelectedItemsNames
		End Get
	End Property

	WriteOnly Property TempConvertor() As Controller_406_Tables.modConsts.ValueConvertor
		Set(ByVal value As Controller_406_Tables.modConsts.ValueConvertor)
			Dim table_Struct_temp As HistoryViewItemsDefinition_Struct
			' Each selected item of the temperature group gets the convertor. The element is
			' copied out, changed and put back at the same index, so order and count stay the
			' same, and the full map is not touched. The Feed, Time and WOD setters below do the
			' same for their groups.
			For k As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
				Select Case m_objHistoryViewSelectedItems(k).ItemTypeGroup
					Case Controller_406_Tables.modConsts.HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
						table_Struct_temp = m_objHistoryViewSelectedItems(k)
						table_Struct_temp.SetConvertor(value)
						m_objHistoryViewSelectedItems.RemoveAt(k)
						m_objHistoryViewSelectedItems.Insert(k, table_Struct_temp)
				End Select
			Next
		End Set
	End Property

	WriteOnly Property FeedConvertor() As Controller_406_Tables.modConsts.ValueConvertor
		Set(ByVal value As Controller_406_Tables.modConsts.ValueConvertor)
			Dim table_Struct_temp As HistoryViewItemsDefinition_Struct
			For k As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
				Select Case m_objHistoryViewSelectedItems(k).ItemTypeGroup
					Case Controller_406_Tables.modConsts.HISTORY_VIEW_ITEMS_GROUP.FEED
						table_Struct_temp = m_objHistoryViewSelectedItems(k)
						table_Struct_temp.SetConvertor(value)
						m_objHistoryViewSelectedItems.RemoveAt(k)
						m_objHistoryViewSelectedItems.Insert(k, table_Struct_temp)
				End Select
			Next
		End Set
	End Property

	WriteOnly Property TimeConvertor() As Controller_406_Tables.modConsts.ValueConvertor
		Set(ByVal value As Controller_406_Tables.modConsts.ValueConvertor)
			Dim table_Struct_temp As HistoryViewItemsDefinition_Struct
			For k As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
				Select Case m_objHistoryViewSelectedItems(k).ItemTypeGroup
					Case Controller_406_Tables.modConsts.HISTORY_VIEW_ITEMS_GROUP.TIME
						table_Struct_temp = m_objHistoryViewSelectedItems(k)
						table_Struct_temp.SetConvertor(value)
						m_objHistoryViewSelectedItems.RemoveAt(k)
						m_objHistoryViewSelectedItems.Insert(k, table_Struct_temp)
				End Select
			Next
		End Set
	End Property

	WriteOnly Property WODConvertor() As Controller_406_Tables.modConsts.ValueConvertor
		Set(ByVal value As Controller_406_Tables.modConsts.ValueConvertor)
			Dim table_Struct_temp As HistoryViewItemsDefinition_Struct
			For k As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
				Select Case m_objHistoryViewSelectedItems(k).ItemTypeGroup
					Case Controller_406_Tables.modConsts.HISTORY_VIEW_ITEMS_GROUP.WOD
						table_Struct_temp = m_objHistoryViewSelectedItems(k)
						table_Struct_temp.SetConvertor(value)
						m_objHistoryViewSelectedItems.RemoveAt(k)
						m_objHistoryViewSelectedItems.Insert(k, table_Struct_temp)
				End Select
			Next
		End Set
	End Property

	Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
		MyBase.IsHistoryTable = False  'not all items can be selected, for view from display we are not using history view, only for selecting the fields for collect data list

		m_objLanguge = [Language]
		m_objLanguge.CurrentSelectedLanguage = Lang.heb

		' Each item takes two bytes in the record, selected flag then type group, so 40 items give
		' an 80-byte record.
		struct_size = m_listStrHistoryViewItems.Count * 2
		m_strTableName = "History Setup"
		m_strListDBTableColumnsNames.Clear()
		' The table columns are exactly the item names, in the same order, which the receive,
		' table and language code rely on.
		m_strListDBTableColumnsNames.AddRange(m_listStrHistoryViewItems)
		CreateHistoryDBTable()
		m_intRecordSize = struct_size
		'now set the total table Data Size 
		m_intTotalTableDataSize = CInt(m_intRecordSize)

	End Sub

	Overrides Sub CopyData(ByVal data_direction As DataDirection)
		If data_direction = DataDirection.Receive Then
			CopyData_ForReceive()
		Else
			CopyData_ForTransmit()
		End If
	End Sub

	Private Sub CopyData_ForReceive()
		Dim temp_selected_item As Byte
		Dim temp_selected_item_group As Byte
		' Both converter calls share this index, which starts at 1, for reading the buffer.
		Dim index As Integer = 1
		Dim tempString As String = ""
		Dim i As Short = 0
		' cnnt is the number of the temperature sensor currently expected in the name list.
		Dim cnnt As Integer = 1

		Dim currentSelectedStringList() As String = New String() {"MIN", "AVG", "MAX"}


		m_boolReadingInProcess = False

		' All four collections are rebuilt from scratch on each receive.
		m_objHistoryViewSelectedItems.Clear()
		m_objHistoryViewItemsDefinition.Clear()
		m_strHistoryViewSelectedItemsNames.Clear()
		m_strHistoryViewSelectedItemsLanguageNames.Clear()

		Try
			For i = 0 To m_listStrHistoryViewItems.Count - 1
				m_objHistoryRecord = New HistoryViewItemsDefinition_Struct

				ElementConverterA(conv_buf, temp_selected_item, DataDirection.Receive, index)
				ElementConverterA(conv_buf, temp_selected_item_group, DataDirection.Receive, index)
				tempString = m_listStrHistoryViewItems(i)
				' Temperature names share one language entry per statistic: for TEMP_1_AVG the key
				' is HistoryViewItem_TEMP_SENSOR_AVG and its '#' becomes 1. The counter moves on
				' only after the MAX entry, so each sensor's entries must come together with MAX
				' last. Otherwise later sensors stop matching and fall to the plain lookup.
				If m_listStrHistoryViewItems(i).Contains(String.Format("TEMP_{0}_", cnnt)) Then
					tempString = "TEMP_SENSOR_" & m_listStrHistoryViewItems(i).Substring(m_listStrHistoryViewItems(i).LastIndexOf("_") + 1)
					m_objHistoryRecord.ItemLanguageName = [Language]("HistoryViewItem_" & tempString).ToString.Replace("#", cnnt)
					If tempString.Contains("MAX") Then
						cnnt += 1
					End If
				Else
					m_objHistoryRecord.ItemLanguageName = [Language]("HistoryViewItem_" & tempString)
				End If

				m_objHistoryRecord.ItemName = m_listStrHistoryViewItems(i)
				m_objHistoryRecord.ItemSelected = temp_selected_item
				m_objHistoryRecord.ItemTypeGroup = temp_selected_item_group
				m_objHistoryRecord.SetDivider()

				' Only selected items go to the three parallel lists, but every item goes into the
				' map.
				If m_objHistoryRecord.ItemSelected = YES_NO.Yes Then
					m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemName)
					m_strHistoryViewSelectedItemsLanguageNames.Add(m_objHistoryRecord.ItemLanguageName)
					m_objHistoryViewSelectedItems.Add(m_objHistoryRecord)
				End If
				m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems(i), m_objHistoryRecord)
			Next

			' The map is complete here, so the table row can be built from it by column name.
			AddReceivedRecordToDB()
			DisposeObject(m_objHistoryRecord)
		Catch ex As Exception
			DisposeObject(m_objHistoryRecord)
			' The error is wrapped with this method's name; a duplicate item name ends up here
			' through SortedList.Add.
			Throw New Exception("Error On CopyData_ForReceive: " & ex.Message)
		End Try

	End Sub

	Private Sub CopyData_ForTransmit()
		Dim int_num As Short
		Dim temp_selected_item As Byte
		Dim temp_selected_item_group As Byte
		Dim index As Integer = 1
		Try
			m_boolReadingInProcess = False

			' Writes two bytes per item in list order, the same layout the receive path reads, so
			' the map must hold an entry for every name.
			For int_num = 0 To m_listStrHistoryViewItems.Count - 1
				temp_selected_item = m_objHistoryViewItemsDefinition.Item(m_listStrHistoryViewItems(int_num)).ItemSelected
				temp_selected_item_group = m_objHistoryViewItemsDefinition.Item(m_listStrHistoryViewItems(int_num)).ItemTypeGroup


				ElementConverterA(conv_buf, temp_selected_item, DataDirection.Send, index)
				ElementConverterA(conv_buf, temp_selected_item_group, DataDirection.Send, index)

			Next
		Catch ex As Exception
			Throw New Exception("Error On CopyData_ForTransmit: " & ex.Message)
		End Try

	End Sub

	Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


		dg_display.TheDataGrid.Columns(0).HeaderText = [Language]("PP_DataToCollect")
		dg_display.TheDataGrid.Columns(1).HeaderText = [Language]("PP_Select")
		dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
		dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
		dg_display.TheDataGrid.Columns(0).ReadOnly = True
		' Column 1 is shown as a checkbox; column 0, the item name, cannot be edited.
		dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell
		Return True

	End Function

	Protected Overrides Sub SetLanguageColumns()
		m_strListLanguageColumnsNames.Clear()
		m_strKeyListLanguageColumnsNames.Clear()
		Dim pre_column_Name As String = ""
		Dim column_Name As String = ""
		Dim number As String = ""
		For k As Integer = 0 To m_strListDBTableColumnsNames.Count - 1
			number = ""
			pre_column_Name = m_strListDBTableColumnsNames(k)
			' Unlike receive, the sensor number comes from the name itself: TEMP_3_MAX gives
			' number 3 and key HistoryViewItem_TEMP_SENSOR_MAX. For other names the number stays
			' empty, so any '#' in the text is removed.
			If pre_column_Name.Contains("TEMP_") Then
				If (IsNumeric(pre_column_Name.Split("_"c)(1))) Then
					number = pre_column_Name.Split("_"c)(1)
					pre_column_Name = "TEMP_SENSOR_" & m_strListDBTableColumnsNames(k).Substring(m_strListDBTableColumnsNames(k).LastIndexOf("_") + 1)
				End If
			End If

			column_Name = ([Language]("HistoryViewItem_" & pre_column_Name).ToString).Replace("#", number)
			m_strListLanguageColumnsNames.Add(column_Name)
		Next
		' The list is stored under the table name; an empty name leaves the key list empty.
		If Not String.IsNullOrEmpty(m_strTableName) Then
			m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
		End If

	End Sub

	Overrides Sub SetRowsAndColsNum()
		m_intTableTotalRows = m_listStrHistoryViewItems.Count
		m_intTableTotalColumns = 2

	End Sub

	Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

		dg_table.GetDataTable.AcceptChanges()
		' With no stored row yet, one is first built from the map so the checkbox column has
		' something to read.
		If m_dtObjTableDB.Rows.Count = 0 Then UpdateDBChanges()
		For int_num As Short = 0 To m_listStrHistoryViewItems.Count - 1
			m_objHistoryRecord = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(int_num))

			dg_table(int_num, 0) = m_objHistoryRecord.ItemLanguageName
			' The checkbox value comes from the stored table row, not the map: a cell holding the
			' Yes name shows as 1, anything else as 0.
			dg_table(int_num, 1) = IIf([Enum].Parse(GetType(YES_NO), m_dtObjTableDB.Rows(0).Item(int_num)) = YES_NO.Yes, 1, 0)
		Next

	End Sub

	Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
		Dim int_num As Short
		Dim message_Caption As String = [Language]("PP_History_Setup_Msg0") + vbCrLf + [Language]("PP_History_Setup_Msg1")
		Dim title_Caption As String = [Language]("Menu_Item_57")
		Dim select_state As YES_NO

		Try
			m_boolSettingChanged = False
			Dim tempStruct As HistoryViewItemsDefinition_Struct
			' This first pass only compares each checkbox with the stored flag to learn whether
			' anything changed.
			For int_num = 0 To m_listStrHistoryViewItems.Count - 1
				tempStruct = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(int_num))
				select_state = tempStruct.ItemSelected

				If dg_table(int_num, 1).ToString = "True" Then
					tempStruct.ItemSelected = YES_NO.Yes
				Else
					tempStruct.ItemSelected = YES_NO.NO
				End If

				If (select_state <> tempStruct.ItemSelected) And Not m_boolSettingChanged Then m_boolSettingChanged = True
			Next


			If m_boolSettingChanged Then
				' Declining restores the grid from the stored data and cancels the transmit.
				If MessageBox.Show(message_Caption, title_Caption, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
					AbortTransmit = True
					ConvertDataFromStructureToDataTable(dg_table)
					PrepareGridForDisplay(dg_display)
				Else
					' Each entry is removed and re-added with the new flag, so the changed copy
					' replaces the old one in the map. Then the table row and the saved database
					' are refreshed.
					For int_num = 0 To m_listStrHistoryViewItems.Count - 1
						tempStruct = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(int_num))
						select_state = tempStruct.ItemSelected
						m_objHistoryViewItemsDefinition.Remove(m_listStrHistoryViewItems(int_num))

						If dg_table(int_num, 1).ToString = "True" Then
							tempStruct.ItemSelected = YES_NO.Yes
						Else
							tempStruct.ItemSelected = YES_NO.NO
						End If

						If (select_state <> tempStruct.ItemSelected) And Not m_boolSettingChanged Then m_boolSettingChanged = True
						m_objHistoryViewItemsDefinition.Add(m_listStrHistoryViewItems(int_num), tempStruct)

					Next
					UpdateDBChanges()
					SaveHistoryTableDatabase()
				End If
			Else
				' Nothing changed, so there is nothing to send.
				AbortTransmit = True
			End If

		Catch ex As Exception
			' Any error cancels the transmit and is not passed on.
			AbortTransmit = True
		End Try


	End Sub

	Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)
		Dim number_of_marked_items As Short = 0
		' Counts checked rows across the whole grid, not only the edited cell.
		For item_num As Short = 0 To m_listStrHistoryViewItems.Count - 1
			Dim selectedGrid As HistoryViewItemsDefinition_Struct = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(item_num))
			If dg_table(item_num, 1).ToString = "True" Then
				number_of_marked_items += 1
			End If
		Next
		' The limit is 125 checked items; at 126 the user is told and a cell in column 1 is set
		' back to No.
		If (number_of_marked_items > 125) Then
			MessageBox.Show("You have Marked " & CInt(number_of_marked_items) & " Fields , Max Fields Allowed 125")
			dg_table(col_num, 1) = YES_NO.NO

		End If

	End Sub

	Private Sub UpdateDBChanges()
		Dim obj_db_row As DataRow = m_dtObjTableDB.NewRow()
		Dim tempStruct As HistoryViewItemsDefinition_Struct


		' The table keeps a single row: the old one is dropped and a new one is built from the
		' map, each cell holding a YES_NO name such as Yes.
		If m_dtObjTableDB.Rows.Count > 0 Then
			m_dtObjTableDB.Rows.RemoveAt(0)
		End If

		For int_num As Short = 0 To m_listStrHistoryViewItems.Count - 1

			tempStruct = m_objHistoryViewItemsDefinition(m_listStrHistoryViewItems(int_num))

			obj_db_row(m_listStrHistoryViewItems(int_num)) = tempStruct.ItemSelected.ToString
		Next
		m_dtObjTableDB.Rows.Add(obj_db_row)
	End Sub

	Protected Overrides Sub AddReceivedRecordToDB()

		' Unlike UpdateDBChanges, this clears all rows. Lookups are by column name, so every
		' column must have a map entry.
		m_dtObjTableDB.Clear()
		m_objTableRecordToAdd = m_dtObjTableDB.NewRow
		Dim int_num As Short
		Dim tempStruct As HistoryViewItemsDefinition_Struct
		For int_num = 0 To m_strListDBTableColumnsNames.Count - 1
			tempStruct = m_objHistoryViewItemsDefinition(m_strListDBTableColumnsNames(int_num))
			m_objTableRecordToAdd(m_strListDBTableColumnsNames(int_num)) = tempStruct.ItemSelected.ToString
		Next
		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
		DisposeObject(m_objTableRecordToAdd)

	End Sub

	Private Sub ConvertDBToDataStructure()
		m_objHistoryViewItemsDefinition.Clear()
		' Keys come from m_strListDBTableColumnsNames by position while ItemName comes from the
		' table column, so both must be in the same order. Only the name and the flag are
		' restored, with the stored enum name parsed back to its numeric value. The language name
		' and type group stay unset until the next receive.
		For int_num As Integer = 0 To m_dtObjTableDB.Columns.Count - 1
			m_objHistoryRecord = New HistoryViewItemsDefinition_Struct

			m_objHistoryRecord.ItemName = m_dtObjTableDB.Columns(int_num).ColumnName
			m_objHistoryRecord.ItemSelected = Val(System.Enum.Parse(GetType(YES_NO), m_dtObjTableDB.Rows(0).Item(int_num)))
			m_objHistoryViewItemsDefinition.Add(m_strListDBTableColumnsNames(int_num), m_objHistoryRecord)
			DisposeObject(m_objHistoryRecord)
		Next

	End Sub

End Class
