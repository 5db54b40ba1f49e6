' Turns controller history blocks of daily water or feed values into display rows with a running
' total and a day-to-day percent change. CopyData decodes each record from conv_buf and enqueues
' it. Water records arrive as a pulse count scaled by the NewWaterPulse value, and feed records as
' a Single. AddReceivedRecordToDB later dequeues one record per call and formats it into a
' DataTable row. The running total and previous daily value persist across blocks and are reseeded
' from the last stored row when TableDB is assigned.
Imports DalnoMex
Public Class NewHistoryWater
   Inherits HistoryBaseClass
   ''' <summary>
   ''' Values worked out on the PC side: the growth day from the buffer index, the running total and
   ''' the percent change.
   ''' </summary>
   Protected Structure CalculatedData
      Public GrowthDay As Short
      Public Accumulated As Single
      Public DiffPercent As Single
   End Structure

   Protected Structure ControllerData
      Public DailyValue As Single
   End Structure

   Protected Enum StructMember
      DailyValue
      Accumulated
      DiffPercent
      GrowthDay
   End Enum

   Protected Structure HistoryRecordData

      Public CalculatedData As CalculatedData
      Public ControllerData As ControllerData
      '---------------------------------------------------------------
      Public Sub UpdateData(ByVal MemberToUpdate As StructMember, ByVal Value As Object)
         Select Case MemberToUpdate
            Case StructMember.DailyValue
               Me.ControllerData.DailyValue = CType(Value, Single)
            Case StructMember.GrowthDay
               Me.CalculatedData.GrowthDay = CType(Value, Short)
            Case StructMember.Accumulated
               Me.CalculatedData.Accumulated = CType(Value, Single)
            Case StructMember.DiffPercent
               Me.CalculatedData.DiffPercent = CType(Value, Single)
         End Select
      End Sub
   End Structure

   ''' <summary>
   ''' The reference for the next record's DiffPercent; it carries over between blocks and is
   ''' reseeded by the TableDB setter.
   ''' </summary>
   Protected m_sngPreviousValue As Single
   ''' <summary>
   ''' Running total of daily values, added to once per record in CopyData and reseeded from the
   ''' last row's Accumulated column.
   ''' </summary>
   Protected m_intAccumulated As Single
   Protected m_objHistoryWaterPulse As NewWaterPulse

   '----------------------------------------------------------------------
   Public Sub New()
      _ShowColumnsHeader = True

      ' Two bytes per record matches the UShort pulse count CopyData reads for the water table.
      struct_size = 2

      m_strTableName = "Water"

      m_strListDBTableColumnsNames.AddRange(New String() { _
                                                "WaterDaily", _
                                                "Accumulated", _
                                                "DiffPercent"})

      CreateHistoryDBTable()

      select_last_row = True
      m_intRecordSize = struct_size

      m_intTableCommandID = &H3C
      ' With a zero reference the first record's DiffPercent comes out NaN until TableDB seeds a
      ' stored value.
      m_sngPreviousValue = 0
      m_intAccumulated = 0

   End Sub

   '----------------------------------------------------------------------
   Public Overrides Property TableDB() As DataTable
      Get
         Return MyBase.TableDB
      End Get
      Set(ByVal Value As DataTable)
         If Not Value Is Nothing Then
            MyBase.TableDB = Value
            If m_dtObjTableDB.Rows.Count <> 0 Then  ' in case of "create Data Base"
               Dim drRow As DataRow
               drRow = m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)
               ' Feed tables keep the daily value under FeedDaily, so the seed column follows the
               ' table name; rows hold rounded text, so a stored "61" reseeds 61 even if the value
               ' was 60.6.
               If m_strTableName = "Water" Then
                  m_sngPreviousValue = CType(drRow("WaterDaily"), Single)
               Else
                  m_sngPreviousValue = CType(drRow("FeedDaily"), Single)
               End If
               m_intAccumulated = CType(drRow("Accumulated"), Single)
            End If  ' if <> 0
         End If
      End Set
   End Property

   '----------------------------------------------------------------------
   Protected Function CalulateWaterDiffData( _
            ByVal ReferenceValue As Single, _
            ByVal CurrentValue As Single _
            ) As Single
      ' A zero reference gives NaN, which AddReceivedRecordToDB shows as the "n/a" text. Example:
      ' 200 then 250 gives (250-200)/200*100 = 25.
      If ReferenceValue = 0 Then
         Return Single.NaN
      End If
      Return (CurrentValue - ReferenceValue) / ReferenceValue * 100
   End Function

   '----------------------------------------------------------------------
   Protected Sub SetWaterDiffData()
      Dim sngValue As Single
      ' Must run after DailyValue is set on the record, since both the diff and the new reference
      ' read it.
      sngValue = CalulateWaterDiffData(m_sngPreviousValue, m_objHistoryRecord.ControllerData.DailyValue)
'----------------------------------------------------------
      m_objHistoryRecord.UpdateData(StructMember.DiffPercent, sngValue)
'------------------------------------------------------------
      m_sngPreviousValue = m_objHistoryRecord.ControllerData.DailyValue
   End Sub

   '----------------------------------------------------------------------
   Protected Overrides Sub AddReceivedRecordToDB()
      ' Exactly one queued record is consumed per call, so the caller decides how many rows get
      ' added.
      m_objQueueRecord = m_objRecordsQueue.Dequeue
      m_objTableRecordToAdd = m_dtObjTableDB.NewRow

      m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.CalculatedData.GrowthDay

      ' RecordIndex recovers the buffer position: with 2-byte records, growth day 7 gives index
      ' 14.
      m_objTableRecordToAdd("RecordIndex") = _
                  m_objQueueRecord.CalculatedData.GrowthDay * m_intRecordSize
      m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

      ' Daily values are stored as text rounded to whole units, e.g. 60.6 becomes "61".
      If m_strTableName = "Water" Then
         m_objTableRecordToAdd("WaterDaily") = _
                  String.Format("{0:0}", m_objQueueRecord.ControllerData.DailyValue)
      Else
         m_objTableRecordToAdd("FeedDaily") = _
                  String.Format("{0:0}", m_objQueueRecord.ControllerData.DailyValue)
      End If

      ' An Accumulated of -1 shows the localized n/a text instead of a number.
      m_objTableRecordToAdd("Accumulated") = _
               IIf(m_objQueueRecord.CalculatedData.Accumulated = -1, Language("Ac2_COMMON_na"), _
               String.Format("{0:0}", m_objQueueRecord.CalculatedData.Accumulated))

      ' The percent keeps one decimal, so a 12.345 change shows as "12.3".
      m_objTableRecordToAdd("DiffPercent") = _
               IIf(Single.IsNaN(m_objQueueRecord.CalculatedData.DiffPercent), Language("Ac2_COMMON_na"), _
               String.Format("{0:0.0}", m_objQueueRecord.CalculatedData.DiffPercent))

      m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

      Utilities.DisposeObject(m_objQueueRecord)
      Utilities.DisposeObject(m_objTableRecordToAdd)

   End Sub

   '----------------------------------------------------------------------
   Protected Overrides Sub SetLanguageColumnsNames()
      Dim i As Integer
      Dim strColumnName As String

      m_strListLanguageColumnsNames.Clear()
      m_strKeyListLanguageColumnsNames.Clear()
      ' Keys are this prefix plus a column number, and the loop stops one short of the column
      ' count; with the five Feed columns it reads Ac2_FeedDialy_Col0 to Col3.
      strColumnName = "Ac2_WaterDialy_Col"

      If m_strTableName = "Feed" Then
         strColumnName = "Ac2_FeedDialy_Col"
      End If

      For i = 0 To m_strListDBTableColumnsNames.Count - 2
         m_strListLanguageColumnsNames.Add(Language(strColumnName & CStr(i)).ToString())
      Next i
      ' Stored under the table name, so lookups key on "Water" or "Feed".
      m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
   End Sub

   '----------------------------------------------------------------------
   Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
      MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

      ' Related objects are matched by type name; if several NewWaterPulse objects are given, the
      ' last one is kept. CopyData on the water table needs this reference.
      For i As Integer = 0 To Me._RelatedObjects.Count - 1
         Select Case Me._RelatedObjects(i).GetType().Name
            Case "NewWaterPulse"
               m_objHistoryWaterPulse = CType(_RelatedObjects(i), NewWaterPulse)
         End Select
      Next

      ' The buffer size is a per-version record count times the record size; version 2 water with
      ' 2-byte records gives 360 * 2 = 720 bytes.
      Select Case Me.Table_Version
         Case 1
            Me.m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
         Case 2
            Me.m_intControllersHistoryBufferSizeInBytes = 360 * m_intRecordSize
         Case Else
            Me.m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
      End Select

   End Sub

   '----------------------------------------------------------------------
   Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
      ' The read offset starts at 1 and is not reset between records.
      Dim index As Integer = 1
      Dim intWater As UShort
      Dim sngFeed As Single
      Dim varDaily As Object
      Dim i As Integer

      For i = 0 To Me.m_intNofRecordsInBlock - 1
         ' A fresh record each iteration starts every field at zero before it is filled.
         Me.m_objHistoryRecord = New HistoryRecordData
         If Me.m_strTableName = "Water" Then
            Utilities.ElementConverter(Me.conv_buf, intWater, data_direction, index, Me.IsBigEndian)
            ' Daily water is the pulse count times the pulse size, e.g. 120 pulses at 0.5 gives
            ' 60.
            varDaily = intWater * m_objHistoryWaterPulse.WaterPulse
         Else
            Utilities.ElementConverter(Me.conv_buf, sngFeed, data_direction, index, Me.IsBigEndian)
            varDaily = sngFeed
         End If

         m_objHistoryRecord.UpdateData(StructMember.DailyValue, varDaily)
         ' The total carries across blocks: a prior total of 500 plus 60 stores 560.
         m_intAccumulated += varDaily
         m_objHistoryRecord.UpdateData(StructMember.Accumulated, m_intAccumulated)
         SetWaterDiffData()

         ' GrowthDay is the advanced buffer index divided by record size: with 4-byte feed
         ' records, an index moving from 8 to 12 gives day 3.
         m_intCurrentPCIndex += m_intRecordSize
         m_intTotalNofRecordsToComplete -= 1
         m_objHistoryRecord.UpdateData(StructMember.GrowthDay, m_intCurrentPCIndex / m_intRecordSize)
         m_objRecordsQueue.Enqueue(m_objHistoryRecord)
         Utilities.DisposeObject(m_objHistoryRecord)
      Next

   End Sub

   '----------------------------------------------------------------------
   Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) _
            As Boolean
      Dim i As Integer
      Try
         dg_display.TheDataGrid.ReadOnly = True
         ' Headers are taken by position from the localized names. Any exception, such as a column
         ' count beyond that list, is logged with the controller and command IDs and the method
         ' returns False.
         For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Me.m_strListLanguageColumnsNames(i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
         Next

         Return True

      Catch e As Exception
         Utilities.WriteErrorToFile(Me.GetType().Name, _
                                    "PrepareGridForDisplay", _
                                    Me.m_intControllerID, _
                                    Me.m_intTableCommandID, _
                                    e.ToString())
         Return False
      End Try
   End Function

   '----------------------------------------------------------------------
   Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, _
            ByVal file_path As String, ByVal form_title As String) As Boolean
      Dim table As New DataTable
      ' The chart gets a copy of the grid's table, so later changes to the grid's data don't reach
      ' it.
      table = dg_table.GetDataTable.Copy

      Me.m_objChart = New ZalviNo.Chart(table, form_title, file_path, TableCaption, 12, 0)
      Me.m_objChart.Language = Me.LangCollection
      Me.m_objChart.AllowUpdateChart = False
      Me.m_objChart.AxisYInterval = 0
      Me.m_objChart.InitializeChart()

      Me.m_objChart.ShowChart()

      Return True

   End Function

End Class

'--------------------------------------------------------------------------------------------
'--------------------------------------- NewWaterPulse ------------------------------------------
'--------------------------------------------------------------------------------------------
Public Class NewWaterPulse
      Inherits SolnoLio.cEmptyTable

   Private m_intWaterPulse As Single

   ''' <summary>
   ''' Command 27 supplies the pulse size that NewHistoryWater multiplies each water pulse count by.
   ''' </summary>
   Public Sub New()

      m_intTableCommandID = 27

      m_strTableName = "NewWaterPulse"

   End Sub

   '----------------------------------------------------------------------
   Public ReadOnly Property WaterPulse() As Single
      Get
         Return m_intWaterPulse
      End Get
   End Property

   '----------------------------------------------------------------------
   Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
      Dim index As Integer = 1

      ' A single Single is read at offset 1 of conv_buf into the field that WaterPulse returns.
      Utilities.ElementConverter(Me.conv_buf, Me.m_intWaterPulse, data_direction, index, Me.IsBigEndian)

   End Sub

End Class
