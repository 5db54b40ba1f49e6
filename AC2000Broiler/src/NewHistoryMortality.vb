' Reads mortality history from the controller, where each 4-byte record holds a day's mortality
' count and culled count, and turns it into grid rows and a chart. CopyData converts each record
' from the byte buffer. SetCalculatedData then adds running totals, a mortality-plus-culled Total
' and percentages of the initial flock taken from the related InitiatePoultry object, and the
' record is queued. AddReceivedRecordToDB later dequeues the records and writes them as formatted
' strings into the table. Running totals live in fields shared across calls and restart only when
' the PC read index is back at 0, so records must be read in growth-day order from the start of
' the buffer.
Imports DalnoMex
Public Class NewHistoryMortality
    Inherits HistoryBaseClass
    ''' <summary>
    ''' One growth day's record: one MortalityHistoryData entry per MortalityTypes value, indexed by
    ''' that enum value.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As Integer
        Public MortalityData() As MortalityHistoryData
        ''' <summary>
        ''' ReDim takes the upper bound, so ArraySize 2 gives three entries, indices 0 to 2, for
        ''' Mortality, Culled and Total.
        ''' </summary>
        Sub New(ByVal ArraySize As Integer)
            ReDim MortalityData(ArraySize)
        End Sub

        ''' <summary>
        ''' Value arrives as Object and is converted on assignment to the field's type; any
        ''' exception, such as a value outside the UInt16 range, is swallowed and the field keeps
        ''' its earlier value.
        ''' </summary>
        Sub UpdateData(ByVal MortalityType As MortalityTypes, ByVal MemberToUpdate As StructMember, ByVal Value As Object)
            Try
                Select Case MemberToUpdate
                    Case StructMember.MortalityForDay
                        MortalityData(MortalityType).MortalityForDay = Value
                    Case StructMember.MortalityForDayPercent
                        MortalityData(MortalityType).MortalityForDayPercent = Value
                    Case StructMember.MortalityAccumulate
                        MortalityData(MortalityType).MortalityAccumulate = Value
                    Case StructMember.MortalityAccumulatePercent
                        MortalityData(MortalityType).MortalityAccumulatePercent = Value
                End Select
            Catch ex As Exception

            End Try


        End Sub

    End Structure

    Private Structure MortalityHistoryData
        Public MortalityForDay As UInt16
        Public MortalityForDayPercent As Single
        Public MortalityAccumulate As UInt16
        Public MortalityAccumulatePercent As Single
    End Structure

    Private Enum StructMember
        MortalityForDay
        MortalityForDayPercent
        MortalityAccumulate
        MortalityAccumulatePercent
    End Enum

    ''' <summary>
    ''' Running totals carried from one record to the next: index 0 is accumulated mortality, index
    ''' 1 is accumulated culled, and index 2 holds only the current day's Total.
    ''' </summary>
    Protected m_intAccumulateForDay(2) As Integer
    ''' <summary>
    ''' Accumulated Total across all days read so far; it becomes the Total entry's
    ''' MortalityAccumulate.
    ''' </summary>
    Protected m_intMortalitySum As Integer

    Protected m_objInitiatePoultry As InitiatePoultry
    Private m_boolAddToOffset As Boolean
    Sub New()
        _ShowColumnsHeader = True
        Me.struct_size = 4   'number of data bytes in one record
        m_strTableName = "Mortality"
        ' AddReceivedRecordToDB finds these columns by joining each MortalityTypes name to "#",
        ' "Percent", "Accumulate" or "AccumulatePercent", so the names must keep that pattern.
        m_strListDBTableColumnsNames.AddRange(New String() {"Mortality#", "MortalityPercent", "MortalityAccumulate", "MortalityAccumulatePercent", _
                                                            "Culled#", "CulledPercent", "CulledAccumulate", "CulledAccumulatePercent", _
                                                            "Total#", "TotalPercent", "TotalAccumulate", "TotalAccumulatePercent"})
        CreateHistoryDBTable()
        Me.select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 66
        m_boolAddToOffset = False
    End Sub

#Region " Properties "
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(ByVal value As Long)
            ' The assigned value is ignored; any assignment rewinds the PC index to 0, which also
            ' makes CopyData reset the running totals on its next record.
            m_intCurrentPCIndex = 0
        End Set
    End Property

    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(ByVal Value As Long)
            m_intCurrentControllerIndex = Value
        End Set
    End Property

    Public Overrides Property TableDB() As DataTable
        Get
            Return m_dtObjTableDB
        End Get
        Set(ByVal Value As DataTable)
            ' A null table or one without columns is ignored, and the current table is kept.
            If (Value IsNot Nothing) AndAlso (Value.Columns.Count > 0) Then
                If m_dtObjTableDB IsNot Nothing Then m_dtObjTableDB.Clear()
                Utilities.DisposeObject(m_dtObjTableDB)
                m_dtObjTableDB = Value
                m_boolAddToOffset = True
            End If
        End Set
    End Property

#End Region

#Region " Public Methods "

    Protected Overrides Sub CalculateOffsetAndByteToRead()
        MyBase.CalculateOffsetAndByteToRead()
        ' Me.ToString gives the runtime type name unless overridden, so these branches depend on
        ' the class name of the actual instance.
        If Me.ToString.Contains("Management") Then
            m_intOffset += 4 'always reads last 4 bytes of record(counters)
        End If
        If Me.ToString.Contains("History") Or Me.ToString.Contains("Count") Then
            m_intTotalNofRecords += 1
            ' The block grows by 4 only while under 252 bytes: for example, 248 becomes 252, but
            ' 252 stays 252.
            If m_intNofRecordsInBlockSizeInBytes < 252 Then
                m_intNofRecordsInBlockSizeInBytes += 4 'always reads last 4 bytes of record(counters)
            End If
        End If
    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        ' RecordIndex is the record's byte position: growth day 3 with 4-byte records gives 12.
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize

        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        Dim HistoryMortalityData As MortalityHistoryData
        For MortalityType As MortalityTypes = MortalityTypes.Mortality To MortalityTypes.Total
            Try
                HistoryMortalityData = CType(m_objQueueRecord.MortalityData(MortalityType), _
                                              MortalityHistoryData)
                ' Counts are stored without decimals and percentages with two, so 0.2 becomes
                ' "0.20".
                m_objTableRecordToAdd.Item(MortalityType.ToString & "#") = (String.Format("{0:0}", HistoryMortalityData.MortalityForDay))
                m_objTableRecordToAdd.Item(MortalityType.ToString & "Percent") = (String.Format("{0:0.00}", HistoryMortalityData.MortalityForDayPercent))
                m_objTableRecordToAdd.Item(MortalityType.ToString & "Accumulate") = (String.Format("{0:0}", HistoryMortalityData.MortalityAccumulate))
                m_objTableRecordToAdd.Item(MortalityType.ToString & "AccumulatePercent") = (String.Format("{0:0.00}", HistoryMortalityData.MortalityAccumulatePercent))
            Catch ex As Exception
                ' On any failure the queued record is disposed and the error is logged and
                ' rethrown, so the row is not added.
                Utilities.DisposeObject(m_objQueueRecord)
                Utilities.WriteErrorToFile("NewHistoryMortality", "AddReceivedRecordToDB", 0, 0, ex.ToString)
                Throw New Exception("IN NewHistoryMortality [BROILER]:" & vbCrLf & ex.ToString)
            End Try
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

#End Region

#Region " Private Methods "

    Private Sub SetCalculatedData()
        Try
            Dim ObjValue As Object
            ' Day 1 example, with InitPoultry 20000, mortality 30 and culled 10: Mortality
            ' accumulate 30, Culled accumulate 10, Total 40, m_intMortalitySum 40; Mortality
            ' 0.15%, Culled 0.05%, Total 0.2%. If day 2 has 20 and 5, the results are 50, 15, day
            ' Total 25 and accumulated Total 65.
            ObjValue = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + CType(m_intAccumulateForDay(0), UInt16)
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityAccumulate, ObjValue)
            m_intAccumulateForDay(0) = CType(ObjValue, Integer)
            '================================================================================
            ObjValue = (m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay + CType(m_intAccumulateForDay(1), UInt16))
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityAccumulate, ObjValue)
            m_intAccumulateForDay(1) = CType(ObjValue, Integer)
            '================================================================================
            ObjValue = m_objHistoryRecord.MortalityData(MortalityTypes.Mortality).MortalityForDay + m_objHistoryRecord.MortalityData(MortalityTypes.Culled).MortalityForDay
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityForDay, ObjValue)
            m_intAccumulateForDay(2) = CType(ObjValue, Integer)
            m_intMortalitySum += m_intAccumulateForDay(2)
            m_objHistoryRecord.UpdateData(MortalityTypes.Total, StructMember.MortalityAccumulate, m_intMortalitySum)
            '================================================================================
            For MortalityType As MortalityTypes = MortalityTypes.Mortality To MortalityTypes.Total
                ' Percentages are computed only after every count and accumulation above is set,
                ' because they read those fields back.
                ObjValue = CalcPercent(MortalityType)
                m_objHistoryRecord.UpdateData(MortalityType, StructMember.MortalityForDayPercent, ObjValue)
                ObjValue = CalcAccumulatePercent(MortalityType)
                m_objHistoryRecord.UpdateData(MortalityType, StructMember.MortalityAccumulatePercent, ObjValue)
            Next
        Catch ex As Exception
            ' Any exception here, for example a running total too large for UInt16, is logged, and
            ' the remaining fields of the record keep their defaults.
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try
    End Sub


    Private Function CalcPercent(ByVal MortalityType As MortalityTypes) As Single
        ' Returns 0 when the count or the initial flock is zero, so there is no division by zero;
        ' otherwise 30 of 20000 gives 0.15.
        If (m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay = 0) Or (m_objInitiatePoultry.InitPoultry = 0) Then
            Return 0
        End If
        Return CType(((m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay / m_objInitiatePoultry.InitPoultry) * 100), Single)
    End Function

    Private Function CalcAccumulatePercent(ByVal MortalityType As MortalityTypes) As Single
        If (m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate = 0) Or (m_objInitiatePoultry.InitPoultry = 0) Then
            Return 0
        End If
        Return CType(((m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate / m_objInitiatePoultry.InitPoultry) * 100), Single)
    End Function

    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' One caption is fetched per index 0 through Count-2, from the language key
        ' "Ac2_MortalityHistory_Col" followed by the index, and the list is stored under the table
        ' name.
        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add((Language("Ac2_MortalityHistory_Col" & i)).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim ClassName As String
        ' Picks up the InitiatePoultry object, if one is passed, by its type name; the percentage
        ' calculations read InitPoultry from it.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ClassName = _RelatedObjects(i).GetType.Name
            Select Case ClassName
                Case "InitiatePoultry" : m_objInitiatePoultry = CType(_RelatedObjects(i), InitiatePoultry)
            End Select
        Next

        Select Case Me.Table_Version
            ' The buffer holds a fixed number of records per table version: 500, 360 or 299
            ' records times 4 bytes, that is 2000, 1440 or 1196 bytes.
            Case 1 : m_intControllersHistoryBufferSizeInBytes = 500L * m_intRecordSize
            Case 2 : m_intControllersHistoryBufferSizeInBytes = 360L * m_intRecordSize
            Case Else : m_intControllersHistoryBufferSizeInBytes = 299L * m_intRecordSize
        End Select
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim number_of_columns As Integer = 1

        ' Version 1 tables of any class except NewManagementMortality pass 5 instead of 1 to
        ' ElementConverter.
        If m_enumTableVersion = 1 AndAlso Not TypeOf Me Is NewManagementMortality Then
            number_of_columns = 5
        End If
        Dim tempMortality, tempCulled As Short
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' A fresh record with three entries is built for every record in the block, so no
            ' values carry over between days except through the running-total fields.
            m_objHistoryRecord = New MortalityHistoryRecordData(2)
            If m_intCurrentPCIndex = 0 Then
                Array.Clear(m_intAccumulateForDay, 0, m_intAccumulateForDay.Length)
                m_intMortalitySum = 0
            End If

            ' The two 16-bit values are read in order, mortality first and then culled, which
            ' fills the 4 bytes of one record.
            Utilities.ElementConverter(conv_buf, tempMortality, data_direction, number_of_columns, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypes.Mortality, StructMember.MortalityForDay, tempMortality)
            Utilities.ElementConverter(conv_buf, tempCulled, data_direction, number_of_columns, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypes.Culled, StructMember.MortalityForDay, tempCulled)

            SetCalculatedData()

            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            ' The index is advanced before GrowthDay is derived, so the record at byte 0 becomes
            ' growth day 1 (4 / 4).
            m_objHistoryRecord.GrowthDay = m_intCurrentPCIndex / m_intRecordSize
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.ReadOnly = True
            ' Header text comes from the language list by position, so that list must have at
            ' least m_intTableTotalColumns entries, or the error is shown and False is returned.
            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames.Item(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::PrepareGridForDisplay")
            Return False
        End Try
    End Function
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String,
                                          ByVal form_title As String) As Boolean
        Dim dt As New DataTable
        ' The chart works on a copy, so removing columns does not change the grid's table.
        dt = dg_table.GetDataTable.Copy
        Dim ColDeleteList As New List(Of String)
        ' Names of columns containing "Percent" are collected first and removed afterwards,
        ' because removing them while looping by index would shift the later columns; only count
        ' columns reach the chart.
        For col As Integer = 0 To dt.Columns.Count - 1
            If dt.Columns.Item(col).ColumnName.Contains("Percent") Then
                ColDeleteList.Add(dt.Columns.Item(col).ColumnName)
            End If
        Next
        For i As Integer = 0 To ColDeleteList.Count - 1
            dt.Columns.Remove(ColDeleteList(i))
        Next
        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, Me.TableCaption, 9, 0)
        m_objChart.Language = DirectCast(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()

        m_objChart.ShowChart()
        Return True
    End Function
#End Region
End Class
