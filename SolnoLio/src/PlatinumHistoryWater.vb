' Turns blocks of water-history records read from a controller into rows of the "Water" table,
' then shows them in a grid and a chart. CopyData reads Cooling, Water_1 and Water_2 as three
' singles for each record and adds them into TotalDrink. SetWaterDiffData then works out
' percentage changes against the previous record, using the m_sngPreviousWater1/2 state.
' AddReceivedRecordToDB later dequeues finished records and formats them into table columns.
' InitializeTable must supply the "Time" object before a single-record block is calculated, and
' the TableDB setter seeds the previous values from rows already loaded.
Imports DalnoMex

Public Class PlatinumHistoryWater
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Holds one record: the raw controller values in a late-bound object, plus the derived totals
    ''' and changes in a nested structure.
    ''' </summary>
    Protected Structure WaterHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As Long
        Dim CalculatedData As WaterCalculatedData
        Dim ControllerData As Object

        Sub New(objWaterControllerData As Object)
            ControllerData = objWaterControllerData
        End Sub

        ''' <summary>
        ''' Routes a value by enum member. Members 0 to 4 are written to the late-bound
        ''' ControllerData, and the rest go to the CalculatedData structure held in this record.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As WaterStructMember, ByVal Value As Object)

            Select Case MemberToUpdate
                Case WaterStructMember.Water_1 : ControllerData.Water_1 = Value
                Case WaterStructMember.Water_2 : ControllerData.Water_2 = Value
                Case WaterStructMember.Cooling : ControllerData.Cooling = Value
                Case WaterStructMember.Fogger : ControllerData.Fogger = Value
                Case WaterStructMember.Flushing : ControllerData.Flushing = Value
                Case WaterStructMember.ChangeTotalDrink : CalculatedData.ChangeTotalDrink = Value
                Case WaterStructMember.ChangeWater_1 : CalculatedData.ChangeWater_1 = Value
                Case WaterStructMember.ChangeWater_2 : CalculatedData.ChangeWater_2 = Value
                Case WaterStructMember.TotalDrink : CalculatedData.TotalDrink = Value
                Case WaterStructMember.TotalWater : CalculatedData.TotalWater = Value
            End Select

        End Sub

    End Structure

    Protected Class WaterControllerData
        Public Water_1 As Single
        Public Water_2 As Single
        Public Cooling As Single
    End Class

    ''' <summary>
    ''' The alias members below share numeric values with the earlier names, so Select Case in
    ''' UpdateData treats them the same way; for example, Flowmeter_1 equals Cooling, which is 2.
    ''' </summary>
    Protected Enum WaterStructMember
        Water_1 = 0
        Water_2
        Cooling
        Fogger
        Flushing
        ChangeTotalDrink
        ChangeWater_1
        ChangeWater_2
        TotalDrink
        TotalWater
        ' Names of Ralsator NewHistoryWater, whose record reads the three flowmeters into these fields.
        Flowmeter_1 = Cooling
        Flowmeter_2 = Fogger
        Flowmeter_1_Old = Flushing
        CalculatedTotalDrink = TotalDrink
        CalculatedTotalWater = TotalWater
    End Enum

    Protected Structure WaterCalculatedData
        Dim ChangeTotalDrink As Single
        Dim ChangeWater_1 As Single
        Dim ChangeWater_2 As Single
        Dim TotalDrink As Single
        Dim TotalWater As Single
    End Structure

    Private m_sngPreviousWater1 As Single
    Private m_sngPreviousWater2 As Single
    Private m_objDeviceTime As Object

    Public Sub New()
        MyBase.New()

        _ShowColumnsHeader = True

        m_objHistoryRecord = New WaterHistoryRecordData(New WaterControllerData)
        ' The record size is measured from the controller part only, which holds three singles,
        ' not from the calculated fields.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)

        m_strTableName = "Water"

        m_strListDBTableColumnsNames.AddRange(New String() {"TotalDrinkDaily", "TotalDrinkChange", "Water_1Daily", _
                        "Water_1Change", "Water_2Daily", "Water_2Change", "Coolpad"})

        select_last_row = True

        m_intRecordSize = struct_size
        ' The controller buffer is sized to hold 80 records.
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize

        m_sngPreviousWater1 = 0
        m_sngPreviousWater2 = 0

    End Sub

    Public Overrides Property TableDB() As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value

            ' An empty table leaves the previous values as they were, so the first record of the
            ' next block seeds them again.
            If value.Rows.Count = 0 Then Exit Property

            ' Takes the last row's daily values as the baseline, so changes continue across
            ' separately loaded blocks.
            With m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)
                m_sngPreviousWater1 = .Item("Water_1Daily")
                m_sngPreviousWater2 = .Item("Water_2Daily")
            End With

        End Set
    End Property

    ''' <summary>
    ''' Returns the percentage change of CurrentValue against ReferenceValue, with -1 used as a
    ''' marker that is shown as "n/a" when a zero reference makes the change impossible.
    ''' </summary>
    Private Function CalulateWaterDiffData(ByVal ReferenceValue As Single, ByVal CurrentValue As Single) As Single

        If ReferenceValue = 0 Then Return -1

        ' For a single-record block, the current value is first scaled by 1440 divided by the
        ' device time. With current 50, time 720 and reference 100, this gives 50*1440/720 = 100,
        ' then 100/100*100 - 100 = 0.
        If m_intTotalNofRecordsToComplete = 1 Then
            If CurrentValue > 0 Then
                CalulateWaterDiffData = CurrentValue * 1440 / m_objDeviceTime.GetTime
                CalulateWaterDiffData = CalulateWaterDiffData / ReferenceValue * 100
                CalulateWaterDiffData = CalulateWaterDiffData - 100
            Else
                ' A zero or negative current value in a single-record block reports no change
                ' rather than -100.
                Return 0
            End If
        Else
            ' The normal case: with reference 100 and current 120, the result is (120-100)/100*100
            ' = 20.
            CalulateWaterDiffData = (CurrentValue - ReferenceValue) / ReferenceValue * 100
        End If

    End Function

    Protected Sub SetWaterDiffData()

        Dim sngTempDiff As Single

        ' The first record of a calculation run only seeds the baselines, so its change fields
        ' keep their default of 0.
        If m_intCalcIndexA = 0 Then
            m_sngPreviousWater1 = m_objHistoryRecord.ControllerData.Water_1
            m_sngPreviousWater2 = m_objHistoryRecord.ControllerData.Water_2
        Else
            ' The total-drink change compares the sum of both water lines with the previous sum,
            ' so it is only "n/a" when both previous values are zero.
            sngTempDiff = CalulateWaterDiffData(m_sngPreviousWater1 + m_sngPreviousWater2, m_objHistoryRecord.ControllerData.Water_1 + m_objHistoryRecord.ControllerData.Water_2)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeTotalDrink, sngTempDiff)
            sngTempDiff = CalulateWaterDiffData(m_sngPreviousWater1, m_objHistoryRecord.ControllerData.Water_1)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeWater_1, sngTempDiff)
            sngTempDiff = CalulateWaterDiffData(m_sngPreviousWater2, m_objHistoryRecord.ControllerData.Water_2)
            m_objHistoryRecord.UpdateData(WaterStructMember.ChangeWater_2, sngTempDiff)

            ' The baselines roll forward after every record, so each change is measured against
            ' the record just before it.
            m_sngPreviousWater1 = m_objHistoryRecord.ControllerData.Water_1
            m_sngPreviousWater2 = m_objHistoryRecord.ControllerData.Water_2

        End If

    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        ' Each call takes exactly one queued record and appends one row.
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Keeps the record index of each added row in a list.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' The -1 marker from CalulateWaterDiffData becomes the localized "n/a" text, and other
        ' changes are rounded to whole percents.
        m_objTableRecordToAdd("TotalDrinkChange") = IIf(m_objQueueRecord.CalculatedData.ChangeTotalDrink = -1, Language("PP_na"), _
                                        RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeTotalDrink, 0))
        m_objTableRecordToAdd("Water_1Change") = IIf(m_objQueueRecord.CalculatedData.ChangeWater_1 = -1, Language("PP_na"), _
                                       RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeWater_1, 0))
        m_objTableRecordToAdd("Water_2Change") = IIf(m_objQueueRecord.CalculatedData.ChangeWater_2 = -1, Language("PP_na"), _
                                        RoundNumberForDisplay(m_objQueueRecord.CalculatedData.ChangeWater_2, 0))

        ' The "{0:0}" format rounds to a whole number, so 12.6 is stored as "13".
        m_objTableRecordToAdd("Water_1Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_1)
        m_objTableRecordToAdd("Water_2Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_2)

        m_objTableRecordToAdd("TotalDrinkDaily") = String.Format("{0:0}", m_objQueueRecord.CalculatedData.TotalDrink)

        m_objTableRecordToAdd("Coolpad") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Cooling)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        ' The loop stops at Count - 2, so with the seven listed columns it loads keys
        ' PPE_His_Water0 to PPE_His_Water5.
        For intCounter As Integer = 0 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add(Language("PPE_His_Water" & intCounter).ToString)
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The related object whose type name is "Time" becomes the device time used by the
        ' single-record scaling. If several match, the last one wins.
        For intRelatedObjectCounter As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(intRelatedObjectCounter).GetType.Name
                Case "Time"
                    m_objDeviceTime = _RelatedObjects(intRelatedObjectCounter)
            End Select
        Next


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        'this function uses in his logic the fact that the only class that 
        'uses it is the water class. it is not suited for any other sturcture 
        'since it uses csng etc...

        Dim sngSingleBuffer As Single
        Dim intArraySize As Integer = 1

        ' For each record, the three singles are read in a fixed order: Cooling, Water_1, then
        ' Water_2. Changing this order would shift every value into the wrong field.
        For intRecordCounter As Integer = 0 To m_intNofRecordsInBlock - 1

            ' A fresh record is built each time, so values never carry over from the record
            ' before.
            m_objHistoryRecord = New WaterHistoryRecordData(New WaterControllerData)

            Utilities.ElementConverterA(conv_buf, sngSingleBuffer, data_direction, intArraySize)
            m_objHistoryRecord.UpdateData(WaterStructMember.Cooling, sngSingleBuffer)
            Utilities.ElementConverterA(conv_buf, sngSingleBuffer, data_direction, intArraySize)
            m_objHistoryRecord.UpdateData(WaterStructMember.Water_1, sngSingleBuffer)
            Utilities.ElementConverterA(conv_buf, sngSingleBuffer, data_direction, intArraySize)
            m_objHistoryRecord.UpdateData(WaterStructMember.Water_2, sngSingleBuffer)


            sngSingleBuffer = (m_objHistoryRecord.ControllerData.Water_1 + m_objHistoryRecord.ControllerData.Water_2)
            m_objHistoryRecord.UpdateData(WaterStructMember.TotalDrink, sngSingleBuffer)

            ' Changes must be worked out after both water values are set and before the offsets
            ' advance to the next record.
            SetWaterDiffData()

            AdvancedOffsetsAndGrowthDay()

        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim intArraySize As Integer = 1

        Try

            For intCounter As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(intCounter).HeaderText = m_strListLanguageColumnsNames(intCounter)
                dg_display.ColumnAlignment(intCounter) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.ReadOnly = True
            ' The first column stays frozen while the grid scrolls sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("WaterHistory", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Return False
        End Try

    End Function

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim dtWaterChart As New DataTable

        ' The chart works on a copy, so removing columns does not change the displayed grid.
        dtWaterChart = dg_table.GetDataTable.Copy

        ' Each removal shifts the later columns left, so these three calls remove the columns that
        ' were originally at positions 2, 4 and 6.
        dtWaterChart.Columns.RemoveAt(2)
        dtWaterChart.Columns.RemoveAt(3)
        dtWaterChart.Columns.RemoveAt(4)

        m_objChart = New ZalviNo.Chart(dtWaterChart, form_title, file_path, Me.TableCaption, table_index.HistoryWater, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0.0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True

    End Function

End Class
