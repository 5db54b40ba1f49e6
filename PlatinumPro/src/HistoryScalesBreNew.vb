' Unpacks scale history records from a controller buffer into a DataTable, one row per record.
' Each row holds weight, uniformity and weight count for six scales: Female, Male and Scale1 to
' Scale4. InitializeTable must run first, because it names the scale columns, creates the table
' and builds the localized headers. CopyData reads each record and queues it.
' AddReceivedRecordToDB then dequeues one record per call and fills a row. For display, the table
' is copied without RecordIndex, headers and freezing are applied to the grid, and LoadChart draws
' the grid's data.
Imports DalnoMex
Imports ZalviNo

Public Class HistoryScalesBreNew
	Inherits cPlatinumProHistoryTable

	Private Structure ControllerScaleHistoryData

		Public Uniformity As UInt16
		Public NumOfWeights As UInt16
		Public Weight As UInt16
		Public DailyGain As Int16

	End Structure

	''' <summary>
	''' The array gets upper bound NofScales. The callers pass TotalScales - 1 (5), giving six
	''' elements indexed directly by the ScalesTypes values Female through Scale4.
	''' </summary>
	Private Structure ScaleHistoryRecordData

		Public GrowthDay As Int16
		Public RecordIndex As UInt16
		Public ControllerScaleData() As ControllerScaleHistoryData

		Sub New(ByVal NofScales As Integer)
			ControllerScaleData = New ControllerScaleHistoryData(NofScales) {}
		End Sub

	End Structure

	''' <summary>
	''' The values index ControllerScaleData and prefix the column names. TotalScales (6) is a
	''' count, not a scale.
	''' </summary>
	Private Enum ScalesTypes
		Female
		Male
		Scale1
		Scale2
		Scale3
		Scale4
		TotalScales
	End Enum

	Private m_enumToScale As ScalesTypes
	''' <summary>
	''' These suffixes are the per-scale columns. DailyGain is read from the buffer but has no
	''' column.
	''' </summary>
	Private m_listStrScaleTableColumnsSuffix As New List(Of String) From {"_Weight", "_Uniformity", "_NumOfWeights"}
	Private m_listStrMultiLanguageFileColumnsKey As New List(Of String) From {"ScaleHistoryColumnsHeader_BreNew"}
	''' <summary>
	''' Holds a single entry at index 0: 3 suffixes × 6 scales + 1 = 19, the number of localized
	''' header keys SetLanguageColumns reads.
	''' </summary>
	Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

	Public Sub New()
		_ShowColumnsHeader = True
		m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)
		struct_size = Utilities.Sizeof(m_objHistoryRecord)
		m_strTableName = "Scale History"
		select_last_row = True
		m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)
		m_intRecordSize = struct_size
		m_intTableCommandID = 309

		Utilities.DisposeObject(m_objHistoryRecord)
	End Sub

	Public Overrides Property TableDB As DataTable
		Get
			Return MyBase.TableDB
		End Get
		Set(ByVal value As DataTable)
			MyBase.TableDB = value

			If (value IsNot Nothing) Then
				Dim intCurrentRowsNum = value.Rows.Count
			End If

		End Set
	End Property

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

		' Appends 18 names in enum order, from Female_Weight, Female_Uniformity,
		' Female_NumOfWeights through Scale4_NumOfWeights.
		For enumScaleType As ScalesTypes = ScalesTypes.Female To ScalesTypes.TotalScales - 1

			For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
				m_strListDBTableColumnsNames.Add(enumScaleType.ToString() & m_listStrScaleTableColumnsSuffix(i))
			Next
		Next

		' The count is cleared before re-adding, so index 0 holds the value for the current call.
		m_listIntNOFColumnsPerScaleMode.Clear()

		m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)

		m_strListOrganiseColumnsToIgnore.AddRange({"GROWTHDAY"})

		' The column names must be complete before the table is created, and the headers are built
		' afterwards from the same count.
		CreateHistoryDBTable()

		SetLanguageColumns()

	End Sub

	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		Dim i As Integer = 0

		For j As Integer = 0 To m_intNofRecordsInBlock - 1

			Try
				' A new record is created on each pass, so every queued record gets its own scale
				' array instead of sharing one.
				m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)

				ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, i)
				ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, i)

				' The buffer holds Scale1 to Scale4 first, then Male, then Female. The reads
				' follow that layout rather than the enum order.
				Dim enumScaleType As ScalesTypes = ScalesTypes.Scale1

				Do While enumScaleType <= ScalesTypes.TotalScales - 1
					GetScaleData(m_objHistoryRecord.ControllerScaleData(enumScaleType), i)
					enumScaleType += 1
				Loop

				GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypes.Male), i)
				GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypes.Female), i)

			Catch ex As Exception
				WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0)
			End Try

			Try
				m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
				' Each queued record is later consumed by exactly one AddReceivedRecordToDB call.
				m_objRecordsQueue.Enqueue(m_objHistoryRecord)

			Catch ex As Exception
				DisposeObject(m_objHistoryRecord)
				WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0)

				' Rethrowing stops the loop, so later records in the block are not read.
				Throw New Exception(ex.ToString)

			End Try
			DisposeObject(m_objHistoryRecord)

		Next
	End Sub

	''' <summary>
	''' index is passed ByRef so each call moves the shared buffer position. The four fields are
	''' always unloaded in this order, whatever direction CopyData received. Errors are logged and
	''' not rethrown.
	''' </summary>
	Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
		Try

			ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.UnloadElement, index)
			ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.UnloadElement, index)
			ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.UnloadElement, index)
			ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.UnloadElement, index)

		Catch ex As Exception
			WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString, 0)
		End Try

	End Sub

	''' <summary>
	''' The column count comes from the 19 localized headers, matching the grid table that
	''' ConvertDataFromStructureToDataTable produces without RecordIndex.
	''' </summary>
	Public Overrides Sub SetRowsAndColsNum()
		m_intTableTotalColumns = m_strListLanguageColumnsNames.Count
		m_intTableTotalRows = m_dtObjTableDB.Rows.Count
	End Sub

	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
		Dim dt As DataTable = m_dtObjTableDB.Copy()
		' RecordIndex is removed only from the copy, so the stored table keeps it.
		dt.Columns.Remove("RecordIndex")
		dg_table.Copy(dt.Copy())
	End Sub

	Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

		Try

			' Headers are matched by position, so grid column i must correspond to localized name
			' i.
			For i2 As Integer = 0 To m_intTableTotalColumns - 1
				dg_display.TheDataGrid.Columns(i2).HeaderText = m_strListLanguageColumnsNames(i2)
				dg_display.ColumnAlignment(i2) = DataGridViewContentAlignment.MiddleCenter
			Next
			dg_display.TheDataGrid.ReadOnly = True
			' Freezing the first column keeps it visible while the scale columns scroll sideways.
			dg_display.TheDataGrid.Columns(0).Frozen = True
			dg_display.TheDataGrid.Columns(0).DividerWidth = 3
			Return True

		Catch ex As Exception
			MessageBox.Show(ex.Message, "Scale History::DisplayDataGridVer1")
			Return False
		End Try

	End Function

	Protected Overrides Sub SetLanguageColumns()

		m_strListLanguageColumnsNames.Clear()
		m_strKeyListLanguageColumnsNames.Clear()

		For i As Integer = 0 To m_listIntNOFColumnsPerScaleMode(0) - 1
			m_strListLanguageColumnsNames.Add(Language(m_listStrMultiLanguageFileColumnsKey(0) & i))
		Next

		m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

	End Sub

	Protected Overrides Sub AddReceivedRecordToDB()

		' Each call consumes one record queued by CopyData, so calls must not outnumber queued
		' records.
		m_objQueueRecord = m_objRecordsQueue.Dequeue()

		m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
		m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
		m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

		' Weights are stored as formatted strings. For example, a raw 2350 becomes 2.35, is
		' converted to the view unit and is written with three decimals, or two for LB_OZ.
		Dim strWeightFormat = "{0:0.000}"
		If Me.weight_unit = WeightUnits.LB_OZ Then
			strWeightFormat = "{0:0.00}"
		End If
		' Columns are addressed by enum name, so Female and Male being written before Scale1 to
		' Scale4 does not affect the column layout.
		Dim objScaleData As ControllerScaleHistoryData = m_objQueueRecord.ControllerScaleData(ScalesTypes.Female)

		m_objTableRecordToAdd.Item(ScalesTypes.Female.ToString() & "_Weight") = String.Format(strWeightFormat, WeightToViewNoFormat(objScaleData.Weight / 1000))
		m_objTableRecordToAdd.Item(ScalesTypes.Female.ToString() & "_Uniformity") = objScaleData.Uniformity
		m_objTableRecordToAdd.Item(ScalesTypes.Female.ToString & "_NumOfWeights") = objScaleData.NumOfWeights

		objScaleData = m_objQueueRecord.ControllerScaleData(ScalesTypes.Male)
		m_objTableRecordToAdd.Item(ScalesTypes.Male.ToString & "_Weight") = String.Format(strWeightFormat, WeightToViewNoFormat(objScaleData.Weight / 1000))
		m_objTableRecordToAdd.Item(ScalesTypes.Male.ToString & "_Uniformity") = objScaleData.Uniformity
		m_objTableRecordToAdd.Item(ScalesTypes.Male.ToString & "_NumOfWeights") = objScaleData.NumOfWeights

		Dim enumScaleType As ScalesTypes = ScalesTypes.Scale1

		Do While enumScaleType <= ScalesTypes.TotalScales - 1
			objScaleData = m_objQueueRecord.ControllerScaleData(enumScaleType)
			m_objTableRecordToAdd.Item(enumScaleType.ToString() & "_Weight") = String.Format(strWeightFormat, WeightToViewNoFormat(objScaleData.Weight / 1000))
			m_objTableRecordToAdd.Item(enumScaleType.ToString() & "_Uniformity") = objScaleData.Uniformity
			m_objTableRecordToAdd.Item(enumScaleType.ToString() & "_NumOfWeights") = objScaleData.NumOfWeights
			enumScaleType += 1
		Loop

		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

		DisposeObject(m_objQueueRecord)
		DisposeObject(m_objTableRecordToAdd)
	End Sub

	Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

		Dim charts_data_table As New DataTable

		charts_data_table = dg_table.GetDataTable.Copy()
		m_objChart = New Chart(charts_data_table, form_title, file_path, Me.TableCaption, 15, 0)

		m_objChart.Language = Me.LangCollection
		m_objChart.AllowUpdateChart = False
		m_objChart.AxisYInterval = 0
		m_objChart.InitializeChart()

		m_objChart.ShowChart()
		' The six indices are three apart, one per scale, matching the three columns each scale
		' contributes.
		m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, 1, 4, 7, 10, 13, 16)

		Return True

	End Function

End Class
