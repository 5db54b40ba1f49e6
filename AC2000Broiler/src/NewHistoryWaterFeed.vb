' Turns blocks of controller history records into rows of a daily water or feed table, and the
' table name decides which one. CopyData converts each record from conv_buf into a
' HistoryRecordData, adds its daily value to a running total, computes the percent change from the
' previous day and enqueues the record. AddReceivedRecordToDB later dequeues these records and
' formats them as DataTable rows. The running total and the previous value are class fields seeded
' from the last stored row when TableDB is assigned, so new blocks continue from existing history.
' InitializeTable must run before older-format water data is copied, since it supplies the pulse
' factor.
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Imports ZalviNo

Public Class NewHistoryWaterFeed
    Inherits HistoryBaseClass


    ''' <summary>
    ''' Record passed through the queue; UpdateData routes each StructMember to its field, so
    ''' GrowthDay and the daily values go into ControllerData while Accumulated and DiffPercent go
    ''' into CalculatedData.
    ''' </summary>
    Protected Structure HistoryRecordData
        Dim CalculatedData As CalculatedData
        Dim ControllerData As ControllerData

        ''' <summary>
        ''' Value arrives boxed; converting a Single to UInt16 rounds it and throws on results
        ''' outside 0 to 65535. Members not listed here are ignored.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As StructMember, ByVal Value As Object)
            Select Case MemberToUpdate
                Case StructMember.DailyValueWater
                    ControllerData.DailyValueWater = CType(Value, UInt16)
                Case StructMember.DailyValueFeed
                    ControllerData.DailyValueFeed = CType(Value, UInt16)
                Case StructMember.GrowthDay
                    ControllerData.GrowthDay = CType(Value, UInt16)
                Case StructMember.Accumulated
                    CalculatedData.Accumulated = CType(Value, Single)
                Case StructMember.DiffPercent
                    CalculatedData.DiffPercent = CType(Value, Single)

            End Select
        End Sub

    End Structure

    Protected Structure CalculatedData
        Dim GrowthDay As UInt16
        Dim Water As UInt16
        Dim Feed As UInt16
        Dim Accumulated As Single
        Dim DiffPercent As Single
    End Structure

    Protected Structure ControllerData
        Dim DailyValueWater As UInt16
        Dim DailyValueFeed As UInt16
        Dim GrowthDay As UInt16
    End Structure

    Protected Enum StructMember
        DailyValueWater
        DailyValueFeed
        Accumulated
        DiffPercent
        GrowthDay
    End Enum

    ''' <summary>
    ''' Daily value of the previous record, used as the reference for DiffPercent; zero gives a NaN
    ''' percent.
    ''' </summary>
    Protected m_sngPreviousValue As Single
    ''' <summary>
    ''' Running total of daily values over all records copied so far, continued from the stored
    ''' table.
    ''' </summary>
    Protected m_intAccumulated As Single
    Protected m_objHistoryWaterPulse As NewWaterPulse


    Public Sub New()

        MyBase.New()
        _ShowColumnsHeader = True
        ' Record size in the controller buffer; it scales both RecordIndex and the history buffer
        ' size.
        struct_size = 6
        Me.m_strTableName = "Water"
        Me.m_strListDBTableColumnsNames.AddRange(New String() {"WaterDaily", "Accumulated",
                                                         "DiffPercent"})
        Me.CreateHistoryDBTable()
        select_last_row = True
        Me.m_intRecordSize = struct_size
        Me.m_intTableCommandID = 61
        Me.m_sngPreviousValue = 0.0
        Me.m_intAccumulated = 0.0

    End Sub

    Public Overrides Property TableDB() As System.Data.DataTable
        Set(ByVal value As System.Data.DataTable)
            ' Nothing is ignored, and the table and the carried values stay unchanged.
            If Not value Is Nothing Then
                MyBase.TableDB = value

                ' An empty table leaves the carried values as they are, which is zero after
                ' construction.
                If Not Me.m_dtObjTableDB.Rows.Count = 0 Then
                    Dim last_row As DataRow = Me.m_dtObjTableDB.Rows(Me.m_dtObjTableDB.Rows.Count - 1)

                    If Me.m_strTableName = "Water" Then
                        ' Seeds the carried values from the last row, so the next block's first
                        ' percent compares against the last stored day and its total continues
                        ' from the stored total.
                        Me.m_sngPreviousValue = CSng(last_row.Item("WaterDaily"))
                    Else
                        Me.m_sngPreviousValue = CSng(last_row.Item("FeedDaily"))
                    End If
                    Me.m_intAccumulated = CSng(last_row.Item("Accumulated"))
                End If
            End If
        End Set
        Get
            Return MyBase.TableDB
        End Get
    End Property

    ''' <summary>
    ''' Serves both the water and the feed tables. A zero reference returns NaN, which
    ''' AddReceivedRecordToDB shows as the not-available text. Example: reference 200 and current
    ''' 250 give 25.
    ''' </summary>
    Protected Function CalulateWaterDiffData(ByVal ReferenceValue As Single, ByVal CurrentValue As Single) As Single
        If ReferenceValue = 0 Then
            Return Single.NaN
        Else
            Return ((CurrentValue - ReferenceValue) / ReferenceValue) * 100
        End If
    End Function

    Protected Sub SetWaterDiffData()
        ' The percent must be computed before the reference is overwritten below, because each
        ' record becomes the reference for the next one.
        Dim diff_percent As Single = Me.CalulateWaterDiffData(Me.m_sngPreviousValue, Me.m_objHistoryRecord.ControllerData.DailyValueWater)
        Me.m_objHistoryRecord.UpdateData(StructMember.DiffPercent, diff_percent)

        Me.m_sngPreviousValue = Me.m_objHistoryRecord.ControllerData.DailyValueWater
    End Sub

    Protected Sub SetFeedDiffData()
        Dim diff_percent As Single = Me.CalulateWaterDiffData(Me.m_sngPreviousValue, Me.m_objHistoryRecord.ControllerData.DailyValueFeed)
        Me.m_objHistoryRecord.UpdateData(StructMember.DiffPercent, diff_percent)

        Me.m_sngPreviousValue = Me.m_objHistoryRecord.ControllerData.DailyValueFeed
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue()
        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow()
        Me.m_objTableRecordToAdd.Item("GrowthDay") = Me.m_objQueueRecord.ControllerData.GrowthDay
        ' Growth day times record size; with size 6, day 10 gives 60. The same index is also
        ' recorded in m_intListAddedIndexes.
        Me.m_objTableRecordToAdd.Item("RecordIndex") = Me.m_objQueueRecord.ControllerData.GrowthDay * Me.m_intRecordSize
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd.Item("RecordIndex")))

        If Me.m_strTableName = "Water" Then
            Me.m_objTableRecordToAdd.Item("WaterDaily") = String.Format("{0:0}", Me.m_objQueueRecord.ControllerData.DailyValueWater)
        Else
            Me.m_objTableRecordToAdd.Item("FeedDaily") = String.Format("{0:0}", Me.m_objQueueRecord.ControllerData.DailyValueFeed)
        End If

        ' A total of -1 and a NaN percent are markers shown as the not-available text; otherwise
        ' the total has no decimals and the percent has one, so 25.04 shows as 25.0.
        Me.m_objTableRecordToAdd.Item("Accumulated") = IIf(Me.m_objQueueRecord.CalculatedData.Accumulated = -1, Me.Language("Ac2_COMMON_na"), String.Format("{0:0}", Me.m_objQueueRecord.CalculatedData.Accumulated))
        Me.m_objTableRecordToAdd.Item("DiffPercent") = IIf(Single.IsNaN(Me.m_objQueueRecord.CalculatedData.DiffPercent), Me.Language("Ac2_COMMON_na"), String.Format("{0:0.0}", Me.m_objQueueRecord.CalculatedData.DiffPercent))
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        DisposeObject(Me.m_objQueueRecord)
        DisposeObject(Me.m_objTableRecordToAdd)
    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()
        Me.m_strListLanguageColumnsNames.Clear()
        Me.m_strKeyListLanguageColumnsNames.Clear()
        Dim lng_key As String
        If Me.m_strTableName = "Feed" Then
            lng_key = "Ac2_FeedDialy_Col"
        Else
            lng_key = "Ac2_WaterDialy_Col"
        End If
        ' One caption for each column name except the last, read from keys ending in 0 up to two
        ' less than the number of names, such as Ac2_WaterDialy_Col0.
        For cnt As Integer = 0 To Me.m_strListDBTableColumnsNames.Count - 2
            Me.m_strListLanguageColumnsNames.Add(Me.Language(lng_key & cnt).ToString())
        Next
        ' Stored under the table name, so the water and feed captions are kept apart.
        Me.m_strKeyListLanguageColumnsNames.Add(Me.m_strTableName, Me.m_strListLanguageColumnsNames)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches on the exact runtime type name, so only an object whose type is named
        ' NewWaterPulse becomes the pulse source for older-format water records.
        For index As Integer = 0 To Me._RelatedObjects.Count - 1
            Select Case _RelatedObjects(index).GetType().Name
                Case "NewWaterPulse"
                    Me.m_objHistoryWaterPulse = CType(Me._RelatedObjects(index), NewWaterPulse)
            End Select
        Next

        ' With a record size of 6 this gives 1794 bytes.
        Me.m_intControllersHistoryBufferSizeInBytes = 299 * Me.m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Each ElementConverter call moves one element, so the fields are converted in the order
        ' written below.
        Dim ref_size As Integer = 1
        Dim daily_water As UInt16, daily_feed As UInt16, growth_day As UInt16, old_growth_day As UInt16
        Dim obj_value As Object
        For cnt As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Me.m_objHistoryRecord = New HistoryRecordData
            ' From version 3 each record holds growth day, feed and water. Both daily values are
            ' converted to keep the buffer position aligned, but only the one for this table is
            ' kept.
            If Me.Table_Version >= 3 Then
                ElementConverter(conv_buf, growth_day, data_direction, ref_size, IsBigEndian)
                Me.m_objHistoryRecord.UpdateData(StructMember.GrowthDay, growth_day)

                ElementConverter(conv_buf, daily_feed, data_direction, ref_size, IsBigEndian)
                ElementConverter(conv_buf, daily_water, data_direction, ref_size, IsBigEndian)
                If Me.m_strTableName = "Water" Then
                    obj_value = daily_water
                    Me.m_objHistoryRecord.UpdateData(StructMember.DailyValueWater, obj_value)
                Else
                    obj_value = daily_feed
                    Me.m_objHistoryRecord.UpdateData(StructMember.DailyValueFeed, obj_value)
                End If
            Else
                ' Before version 3, water records hold a count followed by the growth day, and the
                ' count is scaled by WaterPulse, so 40 times 2.5 gives 100. Feed records hold the
                ' growth day first.
                If Me.m_strTableName = "Water" Then
                    ElementConverter(conv_buf, daily_water, data_direction, ref_size, IsBigEndian)
                    obj_value = daily_water * Me.m_objHistoryWaterPulse.WaterPulse
                    Me.m_objHistoryRecord.UpdateData(StructMember.DailyValueWater, obj_value)

                    ElementConverter(conv_buf, old_growth_day, data_direction, ref_size, IsBigEndian)
                Else
                    ElementConverter(conv_buf, old_growth_day, data_direction, ref_size, IsBigEndian)
                    ElementConverter(conv_buf, daily_feed, data_direction, ref_size, IsBigEndian)
                    obj_value = daily_feed
                    Me.m_objHistoryRecord.UpdateData(StructMember.DailyValueFeed, obj_value)
                End If
                ' Applied to the record after the calculations below.
                growth_day = old_growth_day
            End If
            ' obj_value carries only this table's daily value, so the total sums water or feed
            ' alone; a total of 300 plus 100 gives 400.
            Me.m_intAccumulated += obj_value
            Me.m_objHistoryRecord.UpdateData(StructMember.Accumulated, Me.m_intAccumulated)
            If Me.m_strTableName = "Water" Then
                Me.SetWaterDiffData()
            Else
                Me.SetFeedDiffData()
            End If
            ' Advances the buffer index and counts down the records still expected.
            Me.m_intCurrentPCIndex += Me.m_intRecordSize
            Me.m_intTotalNofRecordsToComplete -= 1
            ' Set again so the older-format growth day is stored; for version 3 it repeats the
            ' same value.
            Me.m_objHistoryRecord.UpdateData(StructMember.GrowthDay, growth_day)
            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            DisposeObject(Me.m_objHistoryRecord)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.ReadOnly = True
            ' Expects one caption per displayed column; a shorter caption list throws, which is
            ' logged and returned as False.
            For column_indx As Integer = 0 To Me.m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(column_indx).HeaderText = Me.m_strListLanguageColumnsNames.Item(column_indx)
                dg_display.ColumnAlignment(column_indx) = DataGridViewContentAlignment.MiddleCenter
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("WaterHistory", "PrepareGridForDisplay", CByte(Me.m_intControllerID), CInt(Me.m_intTableCommandID), ex.ToString(), 0, False, "", False)
            Return False
        End Try
    End Function

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim ch_source As New DataTable
        ' The chart gets its own copy of the grid's rows, so changes to one do not reach the
        ' other.
        ch_source = dg_table.GetDataTable.Copy()

        Me.m_objChart = New Chart(ch_source, form_title, file_path, MyBase.TableCaption, 12, 0)
        Me.m_objChart.Language = MyBase.LangCollection
        Me.m_objChart.AllowUpdateChart = False
        Me.m_objChart.AxisYInterval = 0

        Me.m_objChart.InitializeChart()
        Me.m_objChart.ShowChart()
        Return True
    End Function


End Class
