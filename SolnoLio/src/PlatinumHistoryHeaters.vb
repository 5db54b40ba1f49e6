' Keeps history for eight heaters, each with a Low value and, in dual-heater mode, a High value.
' It moves that history between a raw device buffer, a DataTable, a grid and a chart. The
' constructors fix the record layout and the Low_n/High_n column names. CopyData unpacks each
' record of a block from conv_buf into a fresh HeatersHistoryRecordData, and AddReceivedRecordToDB
' turns one record taken from m_objRecordsQueue into a table row. SetLanguageColumnsNames builds
' the headers that PrepareGridForDisplay applies by column position, and m_boolDuelHeater must
' agree across all of these because it decides which columns exist and how many values are read
' per heater.
Option Explicit On
Imports VelvonoConstants
Imports DalnoMex
Imports System.Windows.Forms

Public Class PlatinumHistoryHeaters
	Inherits cPlatinumHistoryBaseClass
	Protected Structure HeatersControllerData
		Public Low() As Int16
		Public High() As Int16

		Public Sub New(ByVal NofHeaters As Integer)
			' ReDim takes an upper bound, not a count, so callers pass TOTAL_HEATERS - 1: 8 - 1 =
			' 7 gives eight elements, indices 0 to 7.
			ReDim Low(NofHeaters), High(NofHeaters)
		End Sub
	End Structure

	Protected Structure HeatersHistoryRecordData
		Public GrowthDay As Int16
		Public RecordIndex As Int64
		Public ControllerData As HeatersControllerData

		''' <summary>
		''' Value arrives as Object and is narrowed to Int16; index must lie within the arrays'
		''' bounds (0 to 7 here), or the array access throws.
		''' </summary>
		Public Sub UpdateData(ByVal MemberToUpdate As HeatersStructMember,
							  ByVal Value As Object,
							  ByVal index As Integer)
			Select Case MemberToUpdate
				Case HeatersStructMember.Low
					ControllerData.Low(index) = CType(Value, Int16)
				Case HeatersStructMember.High
					ControllerData.High(index) = CType(Value, Int16)
			End Select

		End Sub
	End Structure

	Protected Enum HeatersStructMember
		Low
		High
	End Enum

	Protected TOTAL_HEATERS As Byte = 8
	Protected m_boolDuelHeater As Boolean = True

	Public Sub New()
		MyBase.New()
		' The arrays must exist before sizeof measures ControllerData, so the record is built
		' first and the size is taken from it.
		m_objHistoryRecord = New HeatersHistoryRecordData With {.ControllerData = New HeatersControllerData(TOTAL_HEATERS - 1)}
		struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)

		m_strTableName = "Heaters"
		For i As Integer = 1 To TOTAL_HEATERS
			m_strListDBTableColumnsNames.Add("Low_" + i.ToString)
			m_strListDBTableColumnsNames.Add("High_" + i.ToString)
		Next

		CreateHistoryDBTable()
		m_intRecordSize = struct_size
		' The history buffer holds 80 records; with a 32-byte record, for example, that is 2560
		' bytes.
		m_intControllersHistoryBufferSizeInBytes = CInt(80 * m_intRecordSize)
		select_last_row = True
	End Sub

	Public Sub New(ByVal TableName As String,
				   Optional ByVal DuelHeater As Boolean = True)
		m_boolDuelHeater = DuelHeater
		m_objHistoryRecord = New HeatersHistoryRecordData With {.ControllerData = New HeatersControllerData(TOTAL_HEATERS - 1)}
		' The size is measured on the full structure, which always holds both the Low and High
		' arrays, so it does not change when DuelHeater is False.
		struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)

		m_strTableName = TableName
		For i As Integer = 1 To TOTAL_HEATERS
			m_strListDBTableColumnsNames.Add("Low_" + i.ToString)
			' In single mode only Low_1 to Low_8 are registered, so the table has no High columns
			' at all.
			If DuelHeater Then m_strListDBTableColumnsNames.Add("High_" + i.ToString)
		Next
		CreateHistoryDBTable()
		m_intRecordSize = struct_size
		m_intControllersHistoryBufferSizeInBytes = CInt(80 * m_intRecordSize)
		select_last_row = True
	End Sub

	Protected Overrides Sub AddReceivedRecordToDB()
		m_objQueueRecord = m_objRecordsQueue.Dequeue
		m_objTableRecordToAdd = m_dtObjTableDB.NewRow

		m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
		m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
		' The row's RecordIndex is read back through Val so the added-index list gets the numeric
		' value just stored.
		m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

		For i As Integer = 0 To TOTAL_HEATERS - 1
			' Array index i maps to column i + 1, so heater 0 fills Low_1; High is written only in
			' dual mode, because only then does the column exist.
			m_objTableRecordToAdd.Item("Low_" + (i + 1).ToString) = Utilities.FromNumToTime(m_objQueueRecord.ControllerData.Low(i))
			If m_boolDuelHeater Then m_objTableRecordToAdd.Item("High_" + (i + 1).ToString) = Utilities.FromNumToTime(m_objQueueRecord.ControllerData.High(i))
		Next
		m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
	End Sub ' AddReceivedRecordToDB

	Protected Overrides Sub SetLanguageColumnsNames()
		m_strListLanguageColumnsNames.Clear()
		m_strKeyListLanguageColumnsNames.Clear()
		Dim index As Integer = 1

		m_strListLanguageColumnsNames.Add(CType(Language("PP_Day"), String))
		' The loop runs Count - 2 times, starting at 1.
		For i As Integer = 1 To m_strListDBTableColumnsNames.Count - 2
			If m_boolDuelHeater Then
				' In dual mode only odd i emits headers, and it emits a Low/High pair numbered by
				' index, so every two passes yield one heater; with Count = 18 the passes 1, 3, …,
				' 15 give eight pairs.
				If i Mod 2 Then
					m_strListLanguageColumnsNames.Add(CType(Language("RadHeatersColumnHeaderLow") & index, String))
					m_strListLanguageColumnsNames.Add(CType(Language("RadHeatersColumnHeaderHigh") & index, String))
					index += 1
				End If
			Else
				' Without High columns, each pass simply uses its loop number as the header text.
				m_strListLanguageColumnsNames.Add(i.ToString)
			End If
		Next
		' Both lists were cleared at the start, so this leaves a single entry under the table name
		' even when the method runs again.
		Me.m_strKeyListLanguageColumnsNames.Add(Me.m_strTableName, Me.m_strListLanguageColumnsNames)
	End Sub

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
	End Sub

	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		Dim index As Short, ColumnIndex As Integer = 1

		For i As Integer = 0 To Me.m_intNofRecordsInBlock - 1
			' A new record with its own arrays is made for every pass; arrays are reference types,
			' so reusing one would let earlier copies of the structure share and see the
			' overwritten values.
			Dim SavedArray As New HeatersHistoryRecordData With {.ControllerData = New HeatersControllerData(Me.TOTAL_HEATERS - 1)}
			m_objHistoryRecord = SavedArray
			For j As Integer = 0 To Me.TOTAL_HEATERS - 1
				' ColumnIndex starts at 1 and is never reset, so conversions run on across all
				' records of the block; in dual mode each heater's Low is read just before its
				' High.
				Call Utilities.ElementConverterA(Me.conv_buf, index, data_direction, ColumnIndex)
				m_objHistoryRecord.UpdateData(HeatersStructMember.Low, index, j)
				If m_boolDuelHeater Then
					Call Utilities.ElementConverterA(Me.conv_buf, index, data_direction, ColumnIndex)
					m_objHistoryRecord.UpdateData(HeatersStructMember.High, index, j)
				End If
			Next

			' Runs once per record, after all heaters of that record are filled.
			Call AdvancedOffsetsAndGrowthDay()
		Next
	End Sub

	Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
		Dim j As Integer

		Try
			For j = 0 To Me.m_intTableTotalColumns - 1
				' Headers are taken by position, so the language list needs at least
				' m_intTableTotalColumns entries; a shorter list throws here, and the catch shows
				' the message and returns False.
				dg_display.TheDataGrid.Columns.Item(j).HeaderText = CStr(m_strListLanguageColumnsNames.Item(j))
				dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
			Next

			dg_display.TheDataGrid.ReadOnly = True
			' Freezing the first column keeps the day header visible during horizontal scrolling.
			dg_display.TheDataGrid.Columns.Item(0).Frozen = True
			dg_display.TheDataGrid.Columns.Item(0).DividerWidth = 3

			Return True

		Catch ex As Exception
			MessageBox.Show(ex.Message, "HistoryHeaters::PrepareGridForDisplay")
			Return False

		End Try
	End Function
	Public Overrides Function LoadChart(ByRef dg_table As datagridTable,
										ByVal file_path As String,
										ByVal form_title As String) As Boolean
		Dim ChartTable As New DataTable

		' The chart gets a copy, so nothing it does to its table reaches the grid's data.
		ChartTable = dg_table.GetDataTable.Copy
		m_objChart = New ZalviNo.Chart(ChartTable, form_title, file_path, Me.TableCaption, 11, 0)
		m_objChart.Language = Me.LangCollection
		' Updates are turned off before InitializeChart and ShowChart; the function returns True
		' whenever no exception escapes.
		m_objChart.AllowUpdateChart = False
		m_objChart.InitializeChart()
		m_objChart.ShowChart()

		Return True
	End Function

End Class
