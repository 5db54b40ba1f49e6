' Turns scale history records from a controller buffer into rows of a DataTable, one row per
' growth day, and prepares that table for a grid and a chart. CopyData decodes each record into
' the Sacel1Female1 slot and advances the growth day. It then pulls the other scales' data for
' that day from the related objects, computes each scale's daily gain as the weight change since
' the previous record, and queues the result. AddReceivedRecordToDB later dequeues each record
' into a table row. InitializeTable runs first: it picks the scale range from the scale mode,
' builds the column list and header names, and resets the previous weights. Index changes made
' through the property setters are pushed to every related object so they read the same range.
Imports System.Windows.Forms
Imports DalnoMex
Imports ZalviNo
Public Class PlatinumScaleHistory : Inherits cPlatinumHistoryBaseClass
    ''' <summary>
    ''' Per-record data: one ScaleControllerData and one daily gain per scale slot, plus the growth
    ''' day and record index; the arrays are indexed by ScalesTypes values.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As Long
        Dim DailyGain() As Single
        Dim ScalesData() As ScaleControllerData
        ''' <summary>
        ''' ReDim takes an upper bound, so NofScales 4 gives five slots, 0 to 4.
        ''' </summary>
        Public Sub New(NofScales As Integer)
            ReDim ScalesData(NofScales)
            ReDim DailyGain(NofScales)
        End Sub
        ''' <summary>
        ''' Converts the boxed value to the field's own type (CByte, CShort or CSng) before storing
        ''' it; a member not listed is ignored.
        ''' </summary>
        Public Sub UpdateData(Scale As ScalesTypes, MemberToUpdate As ScaleStructMember, Value As Object)
            Select Case MemberToUpdate
                Case ScaleStructMember.CV
                    ScalesData(Scale).CV = CByte(Value)
                Case ScaleStructMember.NumOfWeights
                    ScalesData(Scale).NumOfWeights = CShort(Value)
                Case ScaleStructMember.StandardDev
                    ScalesData(Scale).StandardDev = CShort(Value)
                Case ScaleStructMember.Uniformity
                    ScalesData(Scale).Uniformity = CByte(Value)
                Case ScaleStructMember.Weight
                    ScalesData(Scale).Weight = CSng(Value)
            End Select
        End Sub
        Public Function Weight(Scale As ScalesTypes) As Single
            Return ScalesData(Scale).Weight
        End Function
        ''' <summary>
        ''' Daily gain is this record's weight minus the weight passed in, so 1.92 after 1.85 gives
        ''' 0.07; the caller supplies the previous record's weight.
        ''' </summary>
        Public Sub CalculateDailyGain(Scale As ScalesTypes, PrevDailyGainValue As Single)
            DailyGain(Scale) = ScalesData(Scale).Weight - PrevDailyGainValue
        End Sub
    End Structure
    ''' <summary>
    ''' Selects which property UpdateRelatedTable sets on the related objects.
    ''' </summary>
    Private Enum ScalesObjectPreferences
        PCIndex
        ControllerIndex
        GrowthDayAtControllerBufferFirstEntry
        NOFRecordsToRead
        CommandID
        ControllerIndexAtFirstBufferEntry
    End Enum
    ''' <summary>
    ''' Upper bound of the sexed-scale loops; InitializeTable sets it to Sacel2Male1, or to Male2 in
    ''' SEXED_ONE_SCALE mode.
    ''' </summary>
    Dim m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Shared loop variable: several methods iterate with this field, so its value after any of
    ''' them is wherever that loop stopped.
    ''' </summary>
    Dim m_enumScaleIndexer As ScalesTypes
    Dim m_listStruct As Object
    ''' <summary>
    ''' Column suffixes per scale, in the order the columns are created.
    ''' </summary>
    Dim m_listStrScaleTableColumnsSuffix As _
        New List(Of String)(New String() {"_Weight", "_NumOfWeights", "_StandardDev", _
                                          "_Uniformity", "_CV", "_DailyGain"})
    ''' <summary>
    ''' Previous record's weight per scale, indexed by ScalesTypes value; CalculateDailyGain
    ''' subtracts it and UpdateLastDailyGain refreshes it.
    ''' </summary>
    Dim m_ListSngLastDailyGainValue(4) As Single
    ''' <summary>
    ''' Language file key prefixes, indexed by the scale mode value; SetLanguageColumnsNames appends
    ''' a column number to each prefix to form a key.
    ''' </summary>
    Dim m_listStrMultiLanguageFileColumnsKey As _
        New List(Of String)(New String() {"ScaleHistoryColumnsHeader_Sexed", "ScaleHistoryColumnsHeader_Mixed"})
    ''' <summary>
    ''' Displayed column count per scale mode value: GrowthDay plus six columns per scale, giving 6
    ''' × 3 + 1 = 19 for three scales and 6 × 5 + 1 = 31 for five.
    ''' </summary>
    Dim m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

    Public Sub New(ByVal CommandID As Integer)
        m_intTableCommandID = CommandID
        ' Five slots, so every ScalesTypes value up to Common has a place.
        m_objHistoryRecord = New ScaleHistoryRecordData(4)
        ' One controller record is one ScaleControllerData, so the record size is that structure's
        ' size.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ScalesData(0))
        m_intRecordSize = struct_size
        m_strTableName = "Scale History"
        _ShowColumnsHeader = True
        select_last_row = True
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 3 + 1)
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 5 + 1)

        ' Room for 80 records in the controller history buffer.
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
    End Sub
    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As System.Data.DataTable)
            MyBase.TableDB = value
            ' CheckAndAddDailyGainColumns reads the first and last rows, so it is skipped for an
            ' empty table.
            If value.Rows.Count = 0 Then
            Else
                CheckAndAddDailyGainColumns()
            End If

        End Set
    End Property
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(ByVal value As Long)
            ' Converts a one-based record number to a byte offset: record 5 with a 10-byte record
            ' gives (5 - 1) × 10 = 40.
            m_intCurrentPCIndex = value * m_intRecordSize - m_intRecordSize
            ' The remaining count is computed only when none are pending, so a read already in
            ' progress keeps its count.
            If m_intTotalNofRecordsToComplete = 0 _
                Then CalcTotalRecordsToRead()
            ' Related objects receive the byte offset and the remaining count so they read the
            ' same range.
            UpdateRelatedTable(ScalesObjectPreferences.PCIndex, m_intCurrentPCIndex)
            UpdateRelatedTable(ScalesObjectPreferences.NOFRecordsToRead, m_intTotalNofRecordsToComplete)

        End Set
    End Property
    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return MyBase.CurrentControllerTableIndex
        End Get
        Set(ByVal value As Long)
            MyBase.CurrentControllerTableIndex() = value
            ' The byte offset is divided by the record size, so related objects receive a record
            ' number here.
            UpdateRelatedTable(ScalesObjectPreferences.PCIndex, m_intCurrentPCIndex / m_intRecordSize)
            UpdateRelatedTable(ScalesObjectPreferences.NOFRecordsToRead, m_intTotalNofRecordsToComplete)
            UpdateRelatedTable(ScalesObjectPreferences.ControllerIndex, value)
            UpdateRelatedTable(ScalesObjectPreferences.GrowthDayAtControllerBufferFirstEntry, _
                               m_intCalcGrowthDayAtControllerBufferFirstEntry)
            UpdateRelatedTable(ScalesObjectPreferences.ControllerIndexAtFirstBufferEntry, _
                               m_intControllerIndexAtFirstBufferEntry)
        End Set
    End Property
    ''' <summary>
    ''' Moves both offsets one record forward and derives the growth day from the new offset: with a
    ''' 10-byte record and m_intCalcIndexA going from 20 to 30, GrowthDay becomes 3, and RecordIndex
    ''' takes the same value. When no records remain, m_intCurrentPCIndex is set to the byte offset
    ''' that matches that growth day.
    ''' </summary>
    Protected Overrides Sub AdvancedOffsetsAndGrowthDay()
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_objHistoryRecord.GrowthDay = m_intCalcIndexA / m_intRecordSize
        m_intControllerBufferIndex += m_intRecordSize
        m_objHistoryRecord.RecordIndex = m_objHistoryRecord.GrowthDay
        If m_intTotalNofRecordsToComplete = 0 Then m_intCurrentPCIndex = m_objHistoryRecord.GrowthDay * m_intRecordSize

    End Sub
    ''' <summary>
    ''' Sets the chosen property on each related object through late binding, so each object must
    ''' expose that property at run time; an empty list makes this do nothing.
    ''' </summary>
    Private Sub UpdateRelatedTable(ByVal PreferenceToUpdate As ScalesObjectPreferences, ByVal Value As Object)
        For RelatedObjectsCounter As Integer = 0 To _RelatedObjects.Count - 1
            Select Case PreferenceToUpdate
                Case ScalesObjectPreferences.PCIndex
                    _RelatedObjects(RelatedObjectsCounter).PCIndex = Value
                Case ScalesObjectPreferences.ControllerIndex
                    _RelatedObjects(RelatedObjectsCounter).ControllerIndex = Value
                Case ScalesObjectPreferences.GrowthDayAtControllerBufferFirstEntry
                    _RelatedObjects(RelatedObjectsCounter).CalcGrowthDayAtControllerBufferFirstEntry = Value
                Case ScalesObjectPreferences.CommandID
                    _RelatedObjects(RelatedObjectsCounter).TableCmd = Value
                Case ScalesObjectPreferences.NOFRecordsToRead
                    _RelatedObjects(RelatedObjectsCounter).NOFRecordsToRead = Value
                Case ScalesObjectPreferences.ControllerIndexAtFirstBufferEntry
                    _RelatedObjects(RelatedObjectsCounter).ControllerIndexAtFirstBufferEntry = Value
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Must run after AdvancedOffsetsAndGrowthDay, because each related object is asked for its
    ''' scale data at the current GrowthDay; the data lands in the slot named by that object's
    ''' ScaleType.
    ''' </summary>
    Private Sub GetRestScaleData()
        Dim currScaleData As ScaleControllerData
        For counter As Integer = 0 To _RelatedObjects.Count - 1
            currScaleData = _RelatedObjects(counter).ScaleData(m_objHistoryRecord.GrowthDay)
            m_objHistoryRecord.UpdateData(_RelatedObjects(counter).ScaleType, _
                                          ScaleStructMember.CV, currScaleData.CV)
            m_objHistoryRecord.UpdateData(_RelatedObjects(counter).ScaleType, _
                                          ScaleStructMember.Uniformity, currScaleData.Uniformity)
            m_objHistoryRecord.UpdateData(_RelatedObjects(counter).ScaleType, _
                                          ScaleStructMember.NumOfWeights, currScaleData.NumOfWeights)
            m_objHistoryRecord.UpdateData(_RelatedObjects(counter).ScaleType, _
                                                ScaleStructMember.StandardDev, currScaleData.StandardDev)
            m_objHistoryRecord.UpdateData(_RelatedObjects(counter).ScaleType, _
                                                ScaleStructMember.Weight, currScaleData.Weight)

        Next
    End Sub
    ''' <summary>
    ''' Turns one queued record into one table row: the Common scale is written first, then the
    ''' sexed scales up to m_enumToScale, so the columns filled are those InitializeTable created.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Val turns the stored RecordIndex into a number for the list of added indexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        Dim currentScaleData As ScaleControllerData

        For m_enumScaleIndexer = ScalesTypes.Common To ScalesTypes.Common
            currentScaleData = m_objQueueRecord.ScalesData(m_enumScaleIndexer)
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_CV") = currentScaleData.CV
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_Uniformity") = currentScaleData.Uniformity
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_NumOfWeights") = currentScaleData.NumOfWeights
            ' StandardDev is divided by 1000 before display conversion, so a raw 1234 becomes
            ' 1.234, while Weight is converted as it is; all three values are stored as text with
            ' three decimals.
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_StandardDev") _
                = String.Format("{0:0.000}", _
                                WeightToViewNoFormat(currentScaleData.StandardDev / 1000))
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_Weight") _
                = String.Format("{0:0.000}", _
                                WeightToViewNoFormat(currentScaleData.Weight))
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_DailyGain") _
               = String.Format("{0:0.000}", _
                               WeightToViewNoFormat(CSng(m_objQueueRecord.DailyGain(m_enumScaleIndexer))))
            If m_enumScaleMode = ScaleMode.SEXED_THREE_SCALES And _
              m_enumScaleIndexer = ScalesTypes.Sacel2Male1 Then _
               m_enumScaleIndexer = ScalesTypes.Male2
        Next

        For m_enumScaleIndexer = ScalesTypes.Sacel1Female1 To m_enumToScale
            currentScaleData = m_objQueueRecord.ScalesData(m_enumScaleIndexer)
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_CV") = currentScaleData.CV
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_Uniformity") = currentScaleData.Uniformity
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_NumOfWeights") = currentScaleData.NumOfWeights
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_StandardDev") = String.Format("{0:0.000}", _
                                                                                             WeightToViewNoFormat(currentScaleData.StandardDev / 1000))
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_Weight") = String.Format("{0:0.000}", _
                                                                                        WeightToViewNoFormat(currentScaleData.Weight))
            m_objTableRecordToAdd(m_enumScaleIndexer.ToString() & "_DailyGain") _
               = String.Format("{0:0.000}", _
                               WeightToViewNoFormat(CSng(m_objQueueRecord.DailyGain(m_enumScaleIndexer))))
            ' In three-scale mode the index is moved to Male2 after Sacel2Male1, so Next steps
            ' past a bound of Sacel2Male1 or Male2 and the loop ends.
            If m_enumScaleMode = ScaleMode.SEXED_THREE_SCALES And _
              m_enumScaleIndexer = ScalesTypes.Sacel2Male1 Then _
               m_enumScaleIndexer = ScalesTypes.Male2
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


    End Sub
    ''' <summary>
    ''' Reads CV, Uniformity, NumOfWeights, StandardDev and Weight in that order from conv_buf;
    ''' Index is ByRef, so the position reached by the converter calls carries into the next record.
    ''' </summary>
    Private Function GetScaleDataFromBuffer(ByRef Index As Integer) As ScaleControllerData
        Dim inst_scale_data As ScaleControllerData
        Utilities.ElementConverterA(conv_buf, inst_scale_data.CV, DataDirection.FromBufferToStruct, Index)
        Utilities.ElementConverterA(conv_buf, inst_scale_data.Uniformity, DataDirection.FromBufferToStruct, Index)
        Utilities.ElementConverterA(conv_buf, inst_scale_data.NumOfWeights, DataDirection.FromBufferToStruct, Index)
        Utilities.ElementConverterA(conv_buf, inst_scale_data.StandardDev, DataDirection.FromBufferToStruct, Index)
        Utilities.ElementConverterA(conv_buf, inst_scale_data.Weight, DataDirection.FromBufferToStruct, Index)
        Return inst_scale_data


    End Function
    ''' <summary>
    ''' In MIXED_ALL_SCALES mode the lists are only cleared. In other modes each header comes from
    ''' the language file under the mode's key prefix plus the column number; for mode value 0 the
    ''' keys run from ScaleHistoryColumnsHeader_Sexed0 to ScaleHistoryColumnsHeader_Sexed18.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        If m_enumScaleMode = ScaleMode.MIXED_ALL_SCALES Then

        Else
            For counter As Integer = 0 To m_listIntNOFColumnsPerScaleMode(m_enumScaleMode) - 1
                m_strListLanguageColumnsNames.Add(CStr(Language(m_listStrMultiLanguageFileColumnsKey(m_enumScaleMode) _
                        & counter)))
            Next
            ' The finished name list is registered under the table name.
            m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

        End If

    End Sub
    ''' <summary>
    ''' Must run before UpdateLastDailyGain in CopyData; in the other order each gain would be taken
    ''' against the current weight and come out zero.
    ''' </summary>
    Private Sub CalculateDailyGain()
        For scale_indexer As ScalesTypes = ScalesTypes.Sacel1Female1 To ScalesTypes.Common
            m_objHistoryRecord.CalculateDailyGain(scale_indexer, m_ListSngLastDailyGainValue(scale_indexer))
        Next
    End Sub
    ''' <summary>
    ''' Keeps this record's weights as the baseline for the next record's daily gain.
    ''' </summary>
    Private Sub UpdateLastDailyGain()
        For scale_indexer As ScalesTypes = ScalesTypes.Sacel1Female1 To ScalesTypes.Common
            m_ListSngLastDailyGainValue(scale_indexer) = m_objHistoryRecord.Weight(scale_indexer)
        Next
    End Sub
    ''' <summary>
    ''' Adds any missing Female2 through Male2 column for every suffix. If at least one column was
    ''' added, every existing row gets 0 in the CV, Uniformity, NumOfWeights, StandardDev and Weight
    ''' columns of those scales, while their DailyGain is left unset.
    ''' </summary>
    Private Sub CheckAndAddMIXEDColumns()
        Dim new_table_created As Boolean = False
        For m_enumScaleIndexer = ScalesTypes.Female2 To ScalesTypes.Male2
            For counter As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                If Not m_dtObjTableDB.Columns.Contains(m_enumScaleIndexer.ToString() _
                                                       & m_listStrScaleTableColumnsSuffix.Item(counter)) Then
                    new_table_created = True
                    m_dtObjTableDB.Columns.Add(m_enumScaleIndexer.ToString() _
                                               & m_listStrScaleTableColumnsSuffix.Item(counter))

                End If
            Next

        Next
        If new_table_created Then
            For counter As Integer = 0 To m_dtObjTableDB.Rows.Count - 1
                For scale_indexer As ScalesTypes = ScalesTypes.Female2 To ScalesTypes.Male2
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_CV") = 0
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_Uniformity") = 0
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_NumOfWeights") = 0
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_StandardDev") = 0
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_Weight") = 0
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Existing DailyGain columns only reload the last row's weight; missing ones are inserted right
    ''' after that scale's _CV column and filled from row-to-row weight differences.
    ''' </summary>
    Private Sub CheckAndAddDailyGainColumns()
        Dim new_table_created As Boolean = False
        ' Previous row's weight per scale, indexed by ScalesTypes value; the five entries cover
        ' Sacel1Female1 through Common.
        Dim MixedGrowthDayData As New List(Of Single)(New Single() {0, 0, 0, 0, 0})
        Dim mixed_last_db_row As DataRow
        ' The last row supplies the baseline weights for scales whose DailyGain column already
        ' exists.
        mixed_last_db_row = m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)

        For m_enumScaleIndexer = 0 To ScalesTypes.Common
            ' A three-scale table holds no Female2 or Male2 columns.
            If Not m_dtObjTableDB.Columns.Contains(m_enumScaleIndexer.ToString() & "_Weight") Then Continue For
            If m_dtObjTableDB.Columns.Contains(m_enumScaleIndexer.ToString() & "_DailyGain") Then
                ' A DBNull weight leaves that scale's baseline unchanged. Weights were stored
                ' through WeightToViewNoFormat, and they pass through WeightToTransmit here before
                ' becoming the baseline for the next computed gain.
                If mixed_last_db_row(m_enumScaleIndexer.ToString() & "_Weight") _
                    IsNot DBNull.Value _
                    Then
                    m_ListSngLastDailyGainValue(m_enumScaleIndexer) = _
                         WeightToTransmit(mixed_last_db_row(m_enumScaleIndexer.ToString() & "_Weight"))

                End If
            Else
                new_table_created = True
                ' If the scale has no _CV column, IndexOf returns -1 and the new column moves to
                ' position 0.
                m_dtObjTableDB.Columns.Add(m_enumScaleIndexer.ToString() & "_DailyGain").SetOrdinal( _
                    m_dtObjTableDB.Columns.IndexOf(m_enumScaleIndexer.ToString() & "_CV") + 1)
            End If
        Next
        ' Rebuilds gains from the stored weights: row 0 seeds the baseline and gets no gain, and
        ' each later row gets its weight minus the previous row's, so 1.850 followed by 1.920
        ' gives "0.070".
        If new_table_created Then
            Dim LastDailyGain As Single
            MixedGrowthDayData(0) = m_dtObjTableDB.Rows(0)(ScalesTypes.Sacel1Female1.ToString() & "_Weight")
            MixedGrowthDayData(1) = m_dtObjTableDB.Rows(0)(ScalesTypes.Sacel2Male1.ToString() & "_Weight")
            MixedGrowthDayData(2) = m_dtObjTableDB.Rows(0)(ScalesTypes.Female2.ToString() & "_Weight")
            MixedGrowthDayData(3) = m_dtObjTableDB.Rows(0)(ScalesTypes.Male2.ToString() & "_Weight")
            MixedGrowthDayData(4) = m_dtObjTableDB.Rows(0)(ScalesTypes.Common.ToString() & "_Weight")


            For counter As Integer = 1 To m_dtObjTableDB.Rows.Count - 1
                For scale_indexer As ScalesTypes = ScalesTypes.Sacel1Female1 To ScalesTypes.Common
                    LastDailyGain = CSng(m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_Weight") - _
                           MixedGrowthDayData(scale_indexer))
                    m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_DailyGain") = String.Format("{0:0.000}", LastDailyGain)
                    MixedGrowthDayData(scale_indexer) = _
                        m_dtObjTableDB.Rows(counter)(scale_indexer.ToString() & "_Weight")
                Next
            Next
        End If

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_enumToScale = ScalesTypes.Sacel2Male1
        If m_enumScaleMode = DalnoMex.ScaleMode.SEXED_ONE_SCALE Then _
                    m_enumToScale = ScalesTypes.Male2

        UpdateRelatedTable(ScalesObjectPreferences.CommandID, m_intTableCommandID)
        m_strListDBTableColumnsNames.Clear()
        'GrowthDay  RecordIndex
        m_strListDBTableColumnsNames.AddRange(New String() {"GrowthDay", "RecordIndex"})
        ' Common's columns come first, each scale adding its six suffixes in list order; resetting
        ' the baseline to 0 makes the first record's gain equal to its full weight.
        For m_enumScaleIndexer = ScalesTypes.Common To ScalesTypes.Common
            m_ListSngLastDailyGainValue(m_enumScaleIndexer) = 0
            For counter As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                m_strListDBTableColumnsNames.Add(m_enumScaleIndexer.ToString() & m_listStrScaleTableColumnsSuffix(counter))
                '_Weight  _NumOfWeights  _StandardDev  _Uniformity  _CV _DailyGain
            Next
        Next

        ' With Common plus two sexed scales the list holds 2 + 3 × 6 = 20 names; dropping
        ' RecordIndex for display leaves 19, the first entry of m_listIntNOFColumnsPerScaleMode.
        For m_enumScaleIndexer = ScalesTypes.Sacel1Female1 To m_enumToScale
            m_ListSngLastDailyGainValue(m_enumScaleIndexer) = 0
            For counter As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                m_strListDBTableColumnsNames.Add(m_enumScaleIndexer.ToString() & m_listStrScaleTableColumnsSuffix(counter))
                '_Weight  _NumOfWeights  _StandardDev  _Uniformity  _CV _DailyGain
            Next
        Next
        CreateHistoryDBTable()

        SetLanguageColumnsNames()


    End Sub

    ''' <summary>
    ''' Each record of the block is decoded, completed from the related objects and queued for
    ''' AddReceivedRecordToDB. A fresh record is created on each pass because its arrays are
    ''' reference types; reusing one would make every queued record share the same arrays. An
    ''' exception is logged and only that record is skipped, but offset changes made before the
    ''' failure remain.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' Decoding starts at position 1 of conv_buf.
        Dim buffer_index As Integer = 1
        Dim scale_data As ScaleControllerData
        For block_buffer_counter As Integer = 0 To m_intNofRecordsInBlock - 1
            Try
                m_objHistoryRecord = New ScaleHistoryRecordData(4)

                scale_data = GetScaleDataFromBuffer(buffer_index)
                m_objHistoryRecord.UpdateData(ScalesTypes.Sacel1Female1, _
                                              ScaleStructMember.CV, scale_data.CV)
                m_objHistoryRecord.UpdateData(ScalesTypes.Sacel1Female1, _
                                              ScaleStructMember.Uniformity, scale_data.Uniformity)
                m_objHistoryRecord.UpdateData(ScalesTypes.Sacel1Female1, _
                                              ScaleStructMember.NumOfWeights, scale_data.NumOfWeights)
                m_objHistoryRecord.UpdateData(ScalesTypes.Sacel1Female1, _
                                              ScaleStructMember.StandardDev, scale_data.StandardDev)
                m_objHistoryRecord.UpdateData(ScalesTypes.Sacel1Female1, _
                                              ScaleStructMember.Weight, scale_data.Weight)
                ' The growth day must advance before GetRestScaleData, which reads the related
                ' objects at that day.
                AdvancedOffsetsAndGrowthDay()
                GetRestScaleData()
                CalculateDailyGain()
                UpdateLastDailyGain()
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                DalnoMex.Utilities.WriteErrorToFile("HistoryScale", _
                                                         "CopyData", m_intControllerID, m_intTableCommandID, _
                                                         ex.ToString, 0, False, "")

            End Try

        Next


    End Sub


    ''' <summary>
    ''' The column count comes from the scale mode, not from the table, and must match the header
    ''' names built by SetLanguageColumnsNames.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = m_listIntNOFColumnsPerScaleMode.Item(m_enumScaleMode)
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count()

    End Sub
    ''' <summary>
    ''' Works on a copy, so RecordIndex and any removed columns stay in m_dtObjTableDB. In
    ''' three-scale mode any Female2 or Male2 columns, such as those CheckAndAddMIXEDColumns adds,
    ''' are dropped from the view.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim temp_table As DataTable = m_dtObjTableDB.Copy
        temp_table.Columns.Remove("RecordIndex")
        If m_enumScaleMode = ScaleMode.SEXED_THREE_SCALES Then
            For scale_indexer As ScalesTypes = ScalesTypes.Female2 To ScalesTypes.Male2
                For counter As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                    If temp_table.Columns.Contains(scale_indexer.ToString() _
                                                       & m_listStrScaleTableColumnsSuffix.Item(counter)) _
                       Then
                        temp_table.Columns.Remove(scale_indexer.ToString() _
                                                   & m_listStrScaleTableColumnsSuffix.Item(counter))

                    End If
                Next
            Next
        End If
        dg_table.Copy(temp_table.Copy())


    End Sub
    ''' <summary>
    ''' Headers are taken by position from the language list for m_intTableTotalColumns columns, so
    ''' SetRowsAndColsNum must have run and the grid must hold at least that many columns; any
    ''' exception is shown in a message box and returns False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            For counter As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid().Columns(counter).HeaderText = m_strListLanguageColumnsNames(counter)

            Next
            dg_display.TheDataGrid().ReadOnly = True
            ' Column 0 is GrowthDay once RecordIndex is removed; freezing it keeps the day visible
            ' while scrolling.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Scale History::DisplayDataGridVer1")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The chart is built from a copy of the grid's table, not from m_dtObjTableDB, so it shows
    ''' only the display columns. Chart updates are turned off and the Y interval is set to 0 before
    ''' the chart is initialized and shown, and the function always returns True.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, _
                                        ByVal form_title As String) As Boolean
        Dim db_table As New DataTable
        db_table = dg_table.GetDataTable.Copy()
        m_objChart = New ZalviNo.Chart(db_table, form_title, file_path, TableCaption, table_index.ScaleHistory, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
End Class
