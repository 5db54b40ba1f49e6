' Decodes blocks of controller feed history into rows of a "Feed" table, then labels, formats and
' charts that table. Each record holds a total and two feeder weights. CopyData reads each record
' into the nested structure. SetFeedDiffData then computes percentage changes against the previous
' record and carries the feeder values forward in two fields, which the TableDB setter also seeds.
' AddReceivedRecordToDB later dequeues records, converts the weights for display and shows a
' change of -1 as "not available" text. InitializeTable must find the "Time" object before the
' single-record change path can run.
Imports System.Windows.Forms
Imports DalnoMex
Imports ZalviNo

Public Class PlatinumHistoryFeed
	Inherits cPlatinumHistoryBaseClass

	#Region "History Data Structs"
	Private Structure FeedHistoryRecordData
		Dim GrowthDay As Short
		Dim RecordIndex As Long
		Dim CalculatedData As FeedCalculatedData
		Dim ControllerData As FeedControllerData

		''' <summary>
		''' Value arrives as Object and is converted implicitly to Single. Calling this on the
		''' m_objHistoryRecord field changes that field in place.
		''' </summary>
		Sub UpdateData(ByVal MemberToUpdate As FeedStructMember, ByVal Value As Object)
			Select Case MemberToUpdate
				Case FeedStructMember.FeederTotal : ControllerData.FeederTotal = Value
				Case FeedStructMember.Feeder_1 : ControllerData.Feeder_1 = Value
				Case FeedStructMember.Feeder_2 : ControllerData.Feeder_2 = Value
				Case FeedStructMember.ChangeFeeder_1 : CalculatedData.ChangeFeeder_1 = Value
				Case FeedStructMember.ChangeFeeder_2 : CalculatedData.ChangeFeeder_2 = Value
				Case FeedStructMember.ChangeTotal : CalculatedData.ChangeTotal = Value
			End Select
		End Sub
	End Structure

	Private Structure FeedCalculatedData
		Dim ChangeTotal As Single
		Dim ChangeFeeder_1 As Single
		Dim ChangeFeeder_2 As Single
	End Structure

	Private Structure FeedControllerData
		Dim FeederTotal As Single
		Dim Feeder_1 As Single
		Dim Feeder_2 As Single
	End Structure

	''' <summary>
	''' These numbers only select a target in UpdateData; they do not follow the buffer order or the
	''' column order.
	''' </summary>
	Friend Enum FeedStructMember As Integer
		Feeder_1 = 0
		Feeder_2 = 1
		ChangeTotal = 2
		ChangeFeeder_1 = 3
		ChangeFeeder_2 = 4
		FeederTotal = 5
	End Enum
	#End Region

	Public Overrides Property TableDB() As DataTable
		Get
			Return MyBase.TableDB
		End Get
		Set(ByVal Value As DataTable)
			MyBase.TableDB = Value

			' An empty table leaves the previous values as they are. Otherwise the last stored row
			' is converted back with WeightToTransmit so the next received record is compared with
			' it, using its rounded values.
			If Value.Rows.Count = 0 Then Exit Property

			With m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)
				m_sngPreviousFeed1 = WeightToTransmit(.Item("Feeder_1"))
				m_sngPreviousFeed2 = WeightToTransmit(.Item("Feeder_2"))
			End With
		End Set
	End Property

	Sub New()
		_ShowColumnsHeader = True
		m_objHistoryRecord = New FeedHistoryRecordData
		' The record size is the three Singles read per record in CopyData, and the controller
		' buffer below is sized for 80 such records.
		struct_size = sizeof(m_objHistoryRecord.ControllerData)

		m_strTableName = "Feed"
		'define DB structure
		m_strListDBTableColumnsNames.AddRange(New String() _
				{"FeederTotal", "ChangeTotal", "Feeder_1", "ChangeFeeder_1", "Feeder_2", "ChangeFeeder_2"})
		CreateHistoryDBTable()
		'if many records came in one block data then we need to add them one by one and in order to do it
		'we should start with the first and not the last entered
		select_last_row = True

		m_intRecordSize = struct_size 'History change
		m_intControllersHistoryBufferSizeInBytes = m_intRecordSize * 80

		m_sngPreviousFeed1 = 0
		m_sngPreviousFeed2 = 0
	End Sub

	#Region "Local Variables"
		Private m_sngPreviousFeed1 As Single
		Private m_sngPreviousFeed2 As Single
		Private m_objDeviceTime As Object
	#End Region

	Private Function CalulateFeedDiffData(ByVal ReferenceValue As Single, ByVal CurrentValue As Single) As Single
		' -1 marks "no reference"; AddReceivedRecordToDB turns it into the not-available text.
		If ReferenceValue = 0 Then Return -1

		Dim Temp As Single
		' With a single record to complete, the current value is scaled to a 1440-unit day using
		' the device time. For example, 500 at time 720 gives 1000, and against a reference of 800
		' that is 125% minus 100, or 25. A current value of 0 or less returns 0.
		If m_intTotalNofRecordsToComplete = 1 Then
			If CurrentValue > 0 Then
				Temp = (CurrentValue * 1440) / m_objDeviceTime.GetTime
				Temp = (Temp / ReferenceValue) * 100
				Temp = Temp - 100
			End If
		Else
			' Plain percent change, e.g. reference 200 and current 250 gives 25.
			Temp = ((CurrentValue - ReferenceValue) / ReferenceValue) * 100
		End If
		Return Temp
	End Function

	Private Sub SetFeedDiffData()
		' The first record only seeds the previous values; CopyData has already set its change
		' fields to -1.
		If m_intCurrentPCIndex = 1 Then
			m_sngPreviousFeed1 = m_objHistoryRecord.ControllerData.Feeder_1
			m_sngPreviousFeed2 = m_objHistoryRecord.ControllerData.Feeder_2
			Exit Sub
		End If
		Dim Temp As Single

		' Total change compares the sum of the two feeders, not the FeederTotal value read from
		' the buffer.
		Temp = CalulateFeedDiffData(m_sngPreviousFeed1 + m_sngPreviousFeed2, _
						m_objHistoryRecord.ControllerData.Feeder_1 + m_objHistoryRecord.ControllerData.Feeder_2)
		m_objHistoryRecord.UpdateData(FeedStructMember.ChangeTotal, Temp)

		Temp = CalulateFeedDiffData(m_sngPreviousFeed1, m_objHistoryRecord.ControllerData.Feeder_1)
		m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_1, Temp)

		Temp = CalulateFeedDiffData(m_sngPreviousFeed2, m_objHistoryRecord.ControllerData.Feeder_2)
		m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_2, Temp)

		m_sngPreviousFeed1 = m_objHistoryRecord.ControllerData.Feeder_1
		m_sngPreviousFeed2 = m_objHistoryRecord.ControllerData.Feeder_2
	End Sub

	#Region "Table Operations"
		Protected Overrides Sub AddReceivedRecordToDB()
			Try
				m_objQueueRecord = m_objRecordsQueue.Dequeue
				m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

				'add first columns
				m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
				m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

				'now add data columns
				m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

				' A change column holds either language text or a rounded, truncated number, so
				' the column is not purely numeric.
				m_objTableRecordToAdd("ChangeTotal") = 
											IIf(m_objQueueRecord.CalculatedData.ChangeTotal = -1, Language("PP_na"), Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeTotal, 0)))
				m_objTableRecordToAdd("ChangeFeeder_1") = 
											IIf(m_objQueueRecord.CalculatedData.ChangeFeeder_1 = -1, Language("PP_na"), Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeFeeder_1, 0)))
				m_objTableRecordToAdd("ChangeFeeder_2") = 
											IIf(m_objQueueRecord.CalculatedData.ChangeFeeder_2 = -1, Language("PP_na"), Fix(RoundNumber(m_objQueueRecord.CalculatedData.ChangeFeeder_2, 0)))

				m_objTableRecordToAdd("Feeder_1") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.ControllerData.Feeder_1), 0))
				m_objTableRecordToAdd("Feeder_2") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.ControllerData.Feeder_2), 0))
				' FeederTotal is stored as text formatted with no decimals, unlike the two feeder
				' columns.
				m_objTableRecordToAdd("FeederTotal") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.ControllerData.FeederTotal))

				m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
			Catch ex As Exception
				WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString)
			End Try
		End Sub

		Protected Overrides Sub SetLanguageColumnsNames()
			m_strListLanguageColumnsNames.Clear()
			m_strKeyListLanguageColumnsNames.Clear()

			m_strListLanguageColumnsNames.Add(Language("PP_Day"))

			Dim i As Integer
			' After the "PP_Day" header, header keys are numbered from 1 up to two less than the
			' column-name count.
			For i = 1 To m_strListDBTableColumnsNames.Count - 2
				m_strListLanguageColumnsNames.Add((Language("FeedHistoryColumnsHeader" & i)).ToString)
			Next

			m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
		End Sub

		Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
			MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

			Dim i As Integer
			' Only a related object whose type name is exactly "Time" is kept. If there is none,
			' m_objDeviceTime stays Nothing.
			For i = 0 To _RelatedObjects.Count - 1
				Select Case _RelatedObjects(i).GetType.Name
					Case "Time" : m_objDeviceTime = _RelatedObjects(i)
				End Select
			Next
		End Sub

		Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
			Dim Temp As Single, i As Integer
			' The reads for each record take total, feeder 1 and feeder 2 in that order through
			' BufferIndex, matching the three-Single ControllerData layout.
			Dim BufferIndex As Integer = 1
			For i = 0 To m_intNofRecordsInBlock - 1
				m_objHistoryRecord = New FeedHistoryRecordData
				ElementConverterA(conv_buf, Temp, data_direction, BufferIndex)
				m_objHistoryRecord.UpdateData(FeedStructMember.FeederTotal, Temp)
				ElementConverterA(conv_buf, Temp, data_direction, BufferIndex)
				m_objHistoryRecord.UpdateData(FeedStructMember.Feeder_1, Temp)
				ElementConverterA(conv_buf, Temp, data_direction, BufferIndex)
				m_objHistoryRecord.UpdateData(FeedStructMember.Feeder_2, Temp)

				' Marking the first record's changes as -1 makes them show as not available,
				' because SetFeedDiffData leaves them untouched for that index.
				If m_intCurrentPCIndex = 1 Then
					m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_1, -1)
					m_objHistoryRecord.UpdateData(FeedStructMember.ChangeFeeder_2, -1)
					m_objHistoryRecord.UpdateData(FeedStructMember.ChangeTotal, -1)
				End If
				SetFeedDiffData()
				AdvancedOffsetsAndGrowthDay()
			Next
		End Sub

		Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
			Try
				Dim i As Integer

				For i = 0 To m_intTableTotalColumns - 1
					dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
					dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
				Next

				dg_display.TheDataGrid.ReadOnly = True
				dg_display.TheDataGrid.Columns(0).Frozen = True

				' Columns are formatted in pairs from column 1; i + 1 reaches the last column only
				' when the column count is odd.
				For i = 1 To m_intTableTotalColumns - 1 Step 2
					dg_display.ColumnFormat(i) = "{0:0}"
					dg_display.ColumnFormat(i + 1) = "{0:0}"
				Next

				Return True
			Catch ex As Exception
				WriteErrorToFile("New Feed History", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString)
				Return False
			End Try
		End Function

		Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
			Dim temp_table As New DataTable

			temp_table = dg_table.GetDataTable.Copy

			'This part is about removing unwanted columns before charting
			temp_table.Columns.RemoveAt(2) 'Remove total change column
			temp_table.Columns.RemoveAt(3) 'Remove feeder 1 change column
			temp_table.Columns.RemoveAt(4) 'Remove feeder 2 change column
			m_objChart = New Chart(temp_table, form_title, file_path, TableCaption, 12, 0)
			m_objChart.Language = LangCollection
			m_objChart.AllowUpdateChart = False
			m_objChart.AxisYInterval = 0
			m_objChart.InitializeChart()
			m_objChart.ShowChart()

			Return True
		End Function
	#End Region

End Class
