' Reads scale history (CV, uniformity, weight count, standard deviation and weight per growth day)
' for one scale type out of a shared device buffer and keys it by growth day. Callers set the
' write-only indexes first, then call ReadData, which caps the record count at an 800-byte window
' and works out the byte offset through CalculateOffsetAndByteToRead. CopyData then unpacks that
' many records from conv_buf into m_listStructScaleData, and the default ScaleData property reads
' them back. The PC index, the controller index and m_intNOFRecordsToRead are the state these
' steps share, and ReadData overwrites any count set through NOFRecordsToRead.
Option Explicit On
Imports VelvonoConstants
Imports DalnoMex

Public Class ScaleBaseClass
	Inherits cEmptyTable

	Protected m_enumScaleType As ScalesTypes
	Protected m_intScaleBufferOffset As Integer
	Protected m_listStructScaleData As New SortedList(Of Integer, ScaleControllerData)
	Private m_structScaleHistoryData As ScaleControllerData
	Protected m_intOffset As Integer
	Private m_intScaleDataBuffer As Integer = 800
	Private m_intCurrentPCIndex As Integer
	Private m_intCurrentControllerIndex As Integer
	Private m_intNOFRecordsToRead As Integer
	Private m_intCalcGrowthDayAtControllerBufferFirstEntry As Integer
	Private m_intControllerIndexAtFirstBufferEntry As Integer

	Protected Sub New(ByVal ScaleType As ScalesTypes,
					  ByVal CommandID As Integer)
		m_intTableCommandID = CType(CommandID, Byte)
		m_enumScaleType = ScaleType
		struct_size = Utilities.sizeof(m_structScaleHistoryData)
		m_intRecordSize = struct_size
		' Each scale type owns its own 80-record region in the buffer, for example type 2 with a
		' 20-byte record starts at 2 × 20 × 80 = 3200.
		m_intScaleBufferOffset = CType(m_enumScaleType * m_intRecordSize * 80, Int32)
		m_intOffset = m_intScaleBufferOffset
	End Sub ' New

	''' <summary>
	''' Leaves the scale type and record size at zero.
	''' </summary>
	Public Sub New()
	End Sub

	Default Public ReadOnly Property ScaleData(ByVal GrowthDay As Integer) As ScaleControllerData
		Get
			Try
				' A missing growth day makes SortedList throw KeyNotFoundException, which is
				' rethrown unchanged.
				Return m_listStructScaleData(GrowthDay)
			Catch ex As Exception
				Throw
			End Try
		End Get
	End Property ' ScaleData
	Public ReadOnly Property ScaleType() As ScalesTypes
		Get
			Return m_enumScaleType
		End Get
	End Property ' ScaleType
	Public WriteOnly Property PCIndex() As Integer
		Set(ByVal Value As Integer)
			m_intCurrentPCIndex = Value
		End Set
	End Property ' PCIndex
	Public WriteOnly Property CalcGrowthDayAtControllerBufferFirstEntry() As Integer
		Set(ByVal Value As Integer)
			m_intCalcGrowthDayAtControllerBufferFirstEntry = Value
		End Set
	End Property ' CalcGrowthDayAtControllerBufferFirstEntry
	Public WriteOnly Property ControllerIndexAtFirstBufferEntry() As Integer
		Set(ByVal Value As Integer)
			m_intControllerIndexAtFirstBufferEntry = Value
		End Set
	End Property ' ControllerIndexAtFirstBufferEntry
	Public WriteOnly Property ControllerIndex() As Integer
		Set(ByVal Value As Integer)
			m_intCurrentControllerIndex = Value
		End Set
	End Property ' ControllerIndex
	Public WriteOnly Property NOFRecordsToRead() As Integer
		Set(ByVal Value As Integer)
			m_intNOFRecordsToRead = Value
		End Set
	End Property ' NOFRecordsToRead

	Protected Function CalculateOffsetAndByteToRead(ByVal CurrentControllerRecordsIndex As Integer,
													ByVal NumberOfRecordsInDB As Integer,
													Optional ByVal DeviceDBSize As Integer = 0) As Integer
		'----------------- Calculate the offset to start reading --------------
		Dim offset As Integer = 0

		Debug.WriteLine("index at buffer start is {0}", m_intControllerIndexAtFirstBufferEntry)
		' Counts records in the DB that lie past the controller's first buffer entry. For example,
		' first entry 10, DB 25, controller 30 and a 20-byte struct give offset 15, bytes read (30
		' − 25) × 20 = 100, and a return of 15 × 20 = 300.
		offset = NumberOfRecordsInDB - m_intControllerIndexAtFirstBufferEntry
		If offset < 0 Or NumberOfRecordsInDB > CurrentControllerRecordsIndex Then
			' rare condition when the scale just finished registration
			offset = 0
			' Any value outside the UShort range makes CType throw OverflowException.
			_BytesToRead = CType(DeviceDBSize, UShort)
			If m_intControllerIndexAtFirstBufferEntry = 0 Then
				_BytesToRead = CType(CurrentControllerRecordsIndex * struct_size, UShort)
			End If
		Else
			_BytesToRead = CType(CurrentControllerRecordsIndex - offset, UShort)
			If m_intControllerIndexAtFirstBufferEntry > 0 Then
				_BytesToRead = CType((CurrentControllerRecordsIndex - NumberOfRecordsInDB) * struct_size, UShort)
				' Even when the DB has caught up with the controller, at least one record is read.
				If _BytesToRead = 0 Then _BytesToRead = CType(struct_size, UShort)
			End If
		End If
		Call Utilities.WriteLoggerFile("CommNsense - History",
							 "Efficiency_CalculateOffset",
							 CType(m_intControllerID, Byte),
							 m_intTableCommandID,
								  vbTab + "CurrentControllerRecordsIndex = " + CStr(CurrentControllerRecordsIndex) +
								  vbNewLine + vbTab + "Me.NumberOfRecordsInDB = " + CStr(NumberOfRecordsInDB) +
								  vbNewLine + vbTab + "offset = " + CStr(offset) +
								  vbNewLine + vbTab + "Me._bytesToRead = " + CStr(_BytesToRead),
							 0, True, True, "", False, False)

		' The offset is counted in records and returned in bytes.
		Return CType(offset * m_intRecordSize, Int32)
	End Function ' CalculateOffsetAndByteToRead

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

		' The controller's current index takes the growth day set by the base initialization, so
		' record indexes are counted in growth days.
		m_intCurrentControllerIndex = m_intGrowthDay
	End Sub ' InitializeTable
	Public Overrides Function ReadData(ByVal Primary As Byte,
									   ByVal Secondery As Byte,
									   ByVal offset As UShort) As Boolean
		' take care of ten days lack in data sending
		If ((m_intCurrentControllerIndex - m_intCurrentPCIndex) * m_intRecordSize) > m_intScaleDataBuffer Then
			m_intNOFRecordsToRead = CType(m_intScaleDataBuffer / m_intRecordSize, Int32)
		Else
			m_intNOFRecordsToRead = m_intCurrentControllerIndex - m_intCurrentPCIndex
		End If
		' The incoming offset is recomputed here, with the PC index used as the DB record count
		' and the 800-byte window as the device size.
		offset = CType(CalculateOffsetAndByteToRead(m_intCurrentControllerIndex, m_intCurrentPCIndex, m_intScaleDataBuffer), UShort)
		m_intOffset = m_intScaleBufferOffset + offset
		If MyBase.ReadData(conv_buf,
					Primary,
					m_intTableCommandID,
					CType(m_intRecordSize * m_intNOFRecordsToRead, UInt16),
					CType(m_intOffset, UInt16),
					Table_Version) Then Return True Else Return False
	End Function ' ReadData
	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		Dim ColumnIndex As Integer = 1, GrowthDay As Integer

		' An empty PC history starts from the calculated growth day at the buffer's first entry;
		' otherwise it continues from the PC index.
		GrowthDay = CType(IIf(m_intCurrentPCIndex = 0, _
							  m_intCalcGrowthDayAtControllerBufferFirstEntry, _
							  m_intCurrentPCIndex), Int32)

		Try
			m_listStructScaleData.Clear()
			For i As Integer = 0 To m_intNOFRecordsToRead - 1
				' Resets every field to its default, so no value is carried over from the previous
				' record.
				m_structScaleHistoryData = Nothing
				' The day is advanced before storing, so with PC index 40 three records get keys
				' 41, 42 and 43; keys only rise and the list was cleared, so Add never meets a
				' duplicate.
				GrowthDay += 1
				' The five reads must stay in this order because they follow the buffer layout,
				' and ColumnIndex carries the position from one read to the next. They always read
				' from buffer to member, whatever data_direction says.
				Utilities.ElementConverterA(conv_buf, m_structScaleHistoryData.CV, DataDirection.FromBufferToMember, ColumnIndex)
				Utilities.ElementConverterA(conv_buf, m_structScaleHistoryData.Uniformity, DataDirection.FromBufferToMember, ColumnIndex)
				Utilities.ElementConverterA(conv_buf, m_structScaleHistoryData.NumOfWeights, DataDirection.FromBufferToMember, ColumnIndex)
				Utilities.ElementConverterA(conv_buf, m_structScaleHistoryData.StandardDev, DataDirection.FromBufferToMember, ColumnIndex)
				Utilities.ElementConverterA(conv_buf, m_structScaleHistoryData.Weight, DataDirection.FromBufferToMember, ColumnIndex)
				m_listStructScaleData.Add(GrowthDay, m_structScaleHistoryData)

				' The For limit was fixed when the loop started, so this decrement does not
				' shorten the loop; it brings the count to zero once all records are read.
				m_intNOFRecordsToRead -= 1
			Next
		Catch ex As Exception
			' A failure is logged and swallowed, leaving the list with the records read before it.
			Utilities.WriteErrorToFile("HistoryScale", _
									   "GetScaleData", _
									   CType(m_intControllerID, Byte), _
									   m_intTableCommandID, _
									   ex.ToString, _
									   0, _
									   False, _
									   "")
		End Try
	End Sub ' CopyData

End Class
