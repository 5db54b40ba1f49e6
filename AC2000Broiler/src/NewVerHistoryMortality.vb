''' <summary>
''' Turns raw mortality history records into table rows. CopyData reads each record's growth day,
''' mortality count and culled count from conv_buf. SetCalculatedData then fills in accumulated
''' counts, the combined Total and percentages of the initial flock, and the record is queued.
''' AddReceivedRecordToDB later dequeues one record per call and writes its twelve formatted values
''' into a new DataTable row. Running totals live in fields shared across records and are reset
''' whenever m_intCurrentPCIndex is zero, which setting PCTableIndex forces. InitializeTable must
''' run first so the InitiatePoultry object used for percentages is known.
''' </summary>
Public Class NewVerHistoryMortality
    Inherits HistoryBaseClass
    ''' <summary>
    ''' Selects which of the four per-type fields UpdateData writes.
    ''' </summary>
    Private Enum StructMember
        MortalityForDay
        MortalityForDayPercent
        MortalityAccumulate
        MortalityAccumulatePercent
    End Enum
    ''' <summary>
    ''' One decoded record; MortalityData is indexed by MortalityTypesNew, so the Mortality, Culled
    ''' and Total members serve as array positions.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As Integer
        Public MortalityData() As MortalityHistoryData
        ''' <summary>
        ''' ReDim takes the upper bound, so New(2) as called from CopyData yields three entries,
        ''' indexes 0 to 2.
        ''' </summary>
        Sub New(ArraySize As Integer)
            ReDim MortalityData(ArraySize)
        End Sub
        ''' <summary>
        ''' Value arrives as Object and is converted to the target field's type on assignment. A
        ''' conversion that overflows, such as a sum above 65535 into a UShort field, throws, as
        ''' does an index outside the array. In either case the empty Catch leaves the field as it
        ''' was.
        ''' </summary>
        Sub UpdateData(MortalityType As MortalityTypesNew, MemberToUpdate As StructMember, Value As Object)
            Try
                With MemberToUpdate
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
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' Counts are unsigned 16-bit and percentages Single, with one instance per mortality type.
    ''' </summary>
    Private Structure MortalityHistoryData
        Public MortalityForDay As UShort
        Public MortalityForDayPercent As Single
        Public MortalityAccumulate As UShort
        Public MortalityAccumulatePercent As Single
    End Structure

    ''' <summary>
    ''' Running values carried from one record to the next: the Mortality and Culled slots hold
    ''' accumulated counts, while the Total slot holds only the latest day's combined count.
    ''' </summary>
    Protected m_intAccumulateForDay() As Integer = New Integer(2) {}
    ''' <summary>
    ''' Sum of the daily totals so far, written as the Total type's accumulated count.
    ''' </summary>
    Protected m_intMortalitySum As Integer
    Protected m_objInitiatePoultry As InitiatePoultry
    Private m_boolAddToOffset As Boolean

    Sub New()
        _ShowColumnsHeader = True
        ' Eight bytes matches the four 2-byte Short values CopyData reads per record.
        struct_size = 8

        m_strTableName = "Mortality"
        ' Twelve names, four per mortality type. AddReceivedRecordToDB builds the same names from
        ' the type name plus #, Percent, Accumulate and AccumulatePercent, so the two must stay in
        ' step.
        m_strListDBTableColumnsNames.AddRange(New String() {"Mortality#",
                                                           "MortalityPercent",
                                                           "MortalityAccumulate",
                                                           "MortalityAccumulatePercent",
                                                           "Culled#",
                                                           "CulledPercent",
                                                           "CulledAccumulate",
                                                           "CulledAccumulatePercent",
                                                           "Total#",
                                                           "TotalPercent",
                                                           "TotalAccumulate",
                                                           "TotalAccumulatePercent"})
        CreateHistoryDBTable()

        select_last_row = True

        m_intRecordSize = struct_size
        m_intTableCommandID = 66

        m_boolAddToOffset = False


    End Sub
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(value As Long)
            ' The assigned value is ignored: any assignment resets the read position to 0, so the
            ' next CopyData clears the running totals and starts accumulating from that record.
            m_intCurrentPCIndex = 0
        End Set
    End Property
    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(value As Long)
            m_intCurrentControllerIndex = value
        End Set
    End Property
    Public Overrides Property TableDB As DataTable
        Get
            Return m_dtObjTableDB
        End Get
        Set(value As DataTable)
            ' Only a non-null table with at least one column replaces the current one; otherwise
            ' the existing table stays. The old table is cleared and disposed before the reference
            ' is swapped.
            If (value IsNot Nothing) Then

                If (value.Columns.Count > 0) Then
                    If (m_dtObjTableDB IsNot Nothing) Then
                        m_dtObjTableDB.Clear()
                    End If
                    DalnoMex.Utilities.DisposeObject(m_dtObjTableDB)
                    m_dtObjTableDB = value
                    m_boolAddToOffset = True
                End If
            End If
        End Set
    End Property
    Protected Overrides Sub CalculateOffsetAndByteToRead()
        ' The base result is adjusted by matching text returned by ToString for the runtime
        ' object. Management text moves the offset by 4 bytes. History or Count text adds one
        ' record and grows the block size by 4 bytes while it is below 252.
        MyBase.CalculateOffsetAndByteToRead()


        ' changes: count of bytes to read
        If (ToString.Contains("Management")) Then
            m_intOffset += 4
        End If
        If (ToString.Contains("History") Or ToString.Contains("Count")) Then
            m_intTotalNofRecords += 1

            ' For example, 248 becomes 252, while 252 or more is left unchanged, so one addition
            ' can reach at most 255.
            If (m_intNofRecordsInBlockSizeInBytes < 252) Then

                m_intNofRecordsInBlockSizeInBytes += 2 + 2

            End If
        End If
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()

        ' Takes one record per call from the queue that CopyData fills.
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' RecordIndex is the day's byte position: growth day 5 with 8-byte records gives 40, which
        ' is also recorded in m_intListAddedIndexes.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        Dim CurrentMortalityData As MortalityHistoryData
        ' m_objTableRecordToAdd IS compatible with ROW DEFINITION

        For Counter As MortalityTypesNew = MortalityTypesNew.Mortality To MortalityTypesNew.Total
            Try
                With m_objQueueRecord
                    CurrentMortalityData = .MortalityData(Counter)
                End With
                ' Counts are written with no decimals and percentages with two, so 1.234 is stored
                ' as the text 1.23.
                m_objTableRecordToAdd(Counter.tostring & "#") = String.Format("{0:0}", CurrentMortalityData.MortalityForDay)
                m_objTableRecordToAdd(Counter.tostring & "Percent") = String.Format("{0:0.00}", CurrentMortalityData.MortalityForDayPercent)
                m_objTableRecordToAdd(Counter.tostring & "Accumulate") = String.Format("{0:0}", CurrentMortalityData.MortalityAccumulate)
                m_objTableRecordToAdd(Counter.tostring & "AccumulatePercent") = String.Format("{0:0.00}", CurrentMortalityData.MortalityAccumulatePercent)
            Catch ex As Exception
                ' On failure the record is released and the error logged, then rethrown wrapped,
                ' so the row is never added to the table.
                DalnoMex.Utilities.DisposeObject(m_objQueueRecord)
                DalnoMex.Utilities.WriteErrorToFile("NewHistoryMortality", "AddReceivedRecordToDB", 0, 0, ex.ToString)
                Throw New Exception("IN NewHistoryMortality [BROILER]:" + vbNewLine + ex.ToString)
            End Try
        Next
        ' The row is added before both objects are released.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DalnoMex.Utilities.DisposeObject(m_objQueueRecord)
        DalnoMex.Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub
    Private Sub SetCalculatedData()
        Dim value
        Try

            ' ACCUMULATE is the accumulated value for that day
            value = m_objHistoryRecord.MortalityData(MortalityTypesNew.Mortality).MortalityForDay
            ' Each accumulated count is today's count plus the carried value, which is then
            ' carried forward. For example, Mortality of 3 on one day and 2 on the next gives
            ' accumulates of 3 then 5.
            value = value + m_intAccumulateForDay(MortalityTypesNew.Mortality)

            m_objHistoryRecord.UpdateData(MortalityTypesNew.Mortality, StructMember.MortalityAccumulate, value)
            m_intAccumulateForDay(MortalityTypesNew.Mortality) = value

            value = m_objHistoryRecord.MortalityData(MortalityTypesNew.Culled).MortalityForDay
            value = value + m_intAccumulateForDay(MortalityTypesNew.Culled)
            m_objHistoryRecord.UpdateData(MortalityTypesNew.Culled, StructMember.MortalityAccumulate, value)
            m_intAccumulateForDay(MortalityTypesNew.Culled) = value

            ' The day's Total is Mortality plus Culled, e.g. 3 + 1 = 4. The sum below then
            ' accumulates these totals, giving 4 then 6 if the next day has 2 and 0.
            value = m_objHistoryRecord.MortalityData(MortalityTypesNew.Mortality).MortalityForDay + m_objHistoryRecord.MortalityData(MortalityTypesNew.Culled).MortalityForDay
            m_objHistoryRecord.UpdateData(MortalityTypesNew.Total, StructMember.MortalityForDay, value)
            m_intAccumulateForDay(MortalityTypesNew.Total) = value

            ' add to sum, so newest day adds the last day
            m_intMortalitySum += m_intAccumulateForDay(MortalityTypesNew.Total)
            m_objHistoryRecord.UpdateData(MortalityTypesNew.Total, StructMember.MortalityAccumulate, m_intMortalitySum)


            ' Percentages are computed last because CalcAccumulatePercent reads the accumulated
            ' counts set above.
            For Counter As MortalityTypesNew = MortalityTypesNew.Mortality To MortalityTypesNew.Total
                value = CalcPercent(Counter)
                m_objHistoryRecord.UpdateData(Counter, StructMember.MortalityForDayPercent, value)

                value = CalcAccumulatePercent(Counter)
                m_objHistoryRecord.UpdateData(Counter, StructMember.MortalityAccumulatePercent, value)

                ' for each type of mortality set the percent 

                ' and accumulate percent here
            Next

        Catch ex As Exception
            ' Any failure, including an InitiatePoultry field that is Nothing, is logged. Fields
            ' not yet set keep their defaults, which for a new record means 0.
            DalnoMex.Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    Private Function CalcPercent(MortalityType As MortalityTypesNew) As Single
        ' Returns 0 when the day's count or the initial poultry count is 0, which avoids dividing
        ' by zero; otherwise, for example, 5 of 1000 gives 0.5. Or evaluates both sides, so
        ' InitPoultry is read even when the count is 0.
        If ((m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay = 0) Or (m_objInitiatePoultry.InitPoultry = 0)) Then

            ' '/ in this case, set to 0
            Return 0
        Else
            ' /// a / b = 50% !!!! p is %
            Return m_objHistoryRecord.MortalityData(MortalityType).MortalityForDay / m_objInitiatePoultry.InitPoultry * 100
        End If
    End Function
    Private Function CalcAccumulatePercent(MortalityType As MortalityTypesNew) As Single
        ' Same rule applied to the accumulated count: 30 accumulated of 1000 gives 3.
        If ((m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate = 0) Or (m_objInitiatePoultry.InitPoultry = 0)) Then

            ' '/ in this case, set to 0
            Return 0
        Else
            ' /// a / b = 50% !!!! p is %
            Return m_objHistoryRecord.MortalityData(MortalityType).MortalityAccumulate / m_objInitiatePoultry.InitPoultry * 100
        End If
    End Function

    Protected Overrides Sub SetLanguageColumnsNames()

        ' Both lists are cleared first so that repeated calls rebuild rather than append.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' The loop stops at Count - 2, so for N column names it looks up keys Col0 through
        ' Col(N-2) under the Ac2_MortalityHistory_Col prefix.
        For index = 0 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add(Language("Ac2_MortalityHistory_Col" & index).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim currentClassName As String
        ' Scans _RelatedObjects after the base call and keeps the object whose runtime type name
        ' is exactly InitiatePoultry; if several match, the last one wins.
        For Counter As Integer = 0 To _RelatedObjects.Count - 1
            currentClassName = _RelatedObjects(Counter).GetType.Name
            Select Case currentClassName
                Case "InitiatePoultry"
                    m_objInitiatePoultry = _RelatedObjects(Counter)
            End Select
        Next
        ' With 8-byte records this gives 299 × 8 = 2392 bytes.
        m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim size As Integer
        Dim currentRecordSize As Integer
        Dim GrowthDay As Short
        Dim CBF As Short, CBN As Short, AVS As Short

        size = 1
        currentRecordSize = 0
        ' Each pass decodes one record from conv_buf in the order growth day, mortality count,
        ' culled count, then a fourth Short.
        For recordIndex As Integer = currentRecordSize To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New MortalityHistoryRecordData(2)
            ' True only for the first record after a reset, since the index advances by the record
            ' size after every record. It clears the carried counts and the total sum.
            If m_intCurrentPCIndex = 0 Then
                Array.Clear(m_intAccumulateForDay, 0, m_intAccumulateForDay.Length)
                m_intMortalitySum = 0
            End If
            DalnoMex.Utilities.ElementConverter(conv_buf, GrowthDay, data_direction, size, IsBigEndian)
            m_objHistoryRecord.GrowthDay = GrowthDay
            DalnoMex.Utilities.ElementConverter(conv_buf, CBF, data_direction, size, IsBigEndian)
            ' A negative Short cannot convert to the UShort field, so UpdateData leaves that count
            ' at 0.
            m_objHistoryRecord.UpdateData(MortalityTypesNew.Mortality, StructMember.MortalityForDay, CBF)
            DalnoMex.Utilities.ElementConverter(conv_buf, CBN, data_direction, size, IsBigEndian)
            m_objHistoryRecord.UpdateData(MortalityTypesNew.Culled, StructMember.MortalityForDay, CBN)
            DalnoMex.Utilities.ElementConverter(conv_buf, AVS, data_direction, size, IsBigEndian)

            ' Must run after both counts are stored and before the record is queued, since it
            ' fills the derived fields of m_objHistoryRecord in place.
            SetCalculatedData()
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DalnoMex.Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.ReadOnly = True
            ' Headers come from the language list by position. If that list has fewer than
            ' m_intTableTotalColumns entries, the index error is caught, shown in a message box,
            ' and False is returned.
            For counter As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(counter).HeaderText = m_strListLanguageColumnsNames(counter)
                dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter
            Next
            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::PrepareGridForDisplay")
            Return False
        End Try
    End Function

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, file_path As String, form_title As String) As Boolean
        Dim table As New DataTable

        ' Works on a copy so that removing columns does not alter the grid's own table.
        table = dg_table.GetDataTable.Copy

        Dim result As List(Of String) = New List(Of String)

        ' Names are gathered first and removed in a second loop, because removing by index inside
        ' this loop would shift later columns and skip some.
        For counter As Integer = 0 To table.Columns.Count - 1

            If (table.Columns(counter).ColumnName.Contains("Percent")) Then
                result.Add(table.Columns(counter).ColumnName)
            End If

        Next
        For counter As Integer = 0 To result.Count - 1
            table.Columns.Remove(result(counter))
        Next


        m_objChart = New ZalviNo.Chart(table, form_title, file_path, TableCaption, 9, 0)

        ' Settings are applied before InitializeChart, which in turn precedes ShowChart.
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
