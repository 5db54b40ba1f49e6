' Turns blocks of mortality history bytes received from a controller into rows of a "Mortality"
' data table, then shows them in a grid or chart. The constructor names the table columns, builds
' the table and sizes the record and history buffer. CopyData reads each record of a block from
' conv_buf into a MortalityHistoryRecordData, field by field, and hands control to
' AdvancedOffsetsAndGrowthDay. AddReceivedRecordToDB later dequeues one record at a time into a
' table row. The header texts built by SetLanguageColumnsNames feed PrepareGridForDisplay, and
' LoadChart draws a copy of the table that keeps only the counts.
Imports System.Windows.Forms
Imports DalnoMex

Public Class PlatinumHistoryMortality
    Inherits cPlatinumHistoryBaseClass

#Region " Constructor "

    Sub New()

        ' Turns on the grid's column header row for this history type.
        _ShowColumnsHeader = True

        ' Create a data object to prepare other properties.
        m_objHistoryRecord = New MortalityHistoryRecordData
        ' Only the controller part is measured, so GrowthDay and RecordIndex are not counted in
        ' the record size. Its fields add up to 36 bytes: twelve Int16 and three Integer.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        ' The table name is also the key under which SetLanguageColumnsNames stores the header
        ' texts.
        m_strTableName = "Mortality"

        ' Prepare the DB Table columns names.
        m_strListDBTableColumnsNames.AddRange(New String() {
                                                "TotalMortality",
                                                "TotalCulled",
                                                "TotalTotal",
                                                "TotalPercent",
                                                "TotalUpdate",
                                                "MaleMortality",
                                                "MaleCulled",
                                                "MaleTotal",
                                                "MalePercent",
                                                "MaleUpdate",
                                                "FemaleMortality",
                                                "FemaleCulled",
                                                "FemaleTotal",
                                                "FemalePercent",
                                                "FemaleUpdate"})

        ' Create the DB Data Table.
        CreateHistoryDBTable()

        ' Marks the last row to be selected when the history is shown.
        select_last_row = True

        ' Shared constants.
        m_intRecordSize = struct_size
        ' Room for 80 records. If sizeof returns the 36 bytes of fields, this gives 80 * 36 = 2880
        ' bytes.
        m_intControllersHistoryBufferSizeInBytes = 80L * m_intRecordSize

    End Sub

#End Region

#Region " Public Methods (Overrides) "

    ''' <summary>
    ''' Takes exactly one record off the queue per call, so the caller decides how many records are
    ''' moved into the table.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue

        ' Create a new records for the data tables and fill it with history data.
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        ' Copies the day and index first, so the index list below is built from the same value the
        ' row holds.
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' Val turns the row's stored index into a number before it is added to the list of indexes
        ' put into the table.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Fill the available fields with history values:
        m_objTableRecordToAdd("MaleMortality") = m_objQueueRecord.ControllerData.MaleMortality
        m_objTableRecordToAdd("FemaleMortality") = m_objQueueRecord.ControllerData.FemaleMortality
        m_objTableRecordToAdd("TotalMortality") = m_objQueueRecord.ControllerData.TotalMortality
        m_objTableRecordToAdd("MaleCulled") = m_objQueueRecord.ControllerData.MaleCulled
        m_objTableRecordToAdd("FemaleCulled") = m_objQueueRecord.ControllerData.FemaleCulled
        m_objTableRecordToAdd("TotalCulled") = m_objQueueRecord.ControllerData.TotalCulled
        m_objTableRecordToAdd("MaleTotal") = m_objQueueRecord.ControllerData.MaleTotal
        m_objTableRecordToAdd("FemaleTotal") = m_objQueueRecord.ControllerData.FemaleTotal
        m_objTableRecordToAdd("TotalTotal") = m_objQueueRecord.ControllerData.TotalTotal
        ' The controller sends percents as whole numbers scaled by 100, and the / operator gives a
        ' fractional result. For example, a raw 1250 is stored as 12.5.
        m_objTableRecordToAdd("MalePercent") = m_objQueueRecord.ControllerData.MalePercent / 100
        m_objTableRecordToAdd("FemalePercent") = m_objQueueRecord.ControllerData.FemalePercent / 100
        m_objTableRecordToAdd("TotalPercent") = m_objQueueRecord.ControllerData.TotalPercent / 100
        m_objTableRecordToAdd("MaleUpdate") = m_objQueueRecord.ControllerData.MaleUpdate
        m_objTableRecordToAdd("FemaleUpdate") = m_objQueueRecord.ControllerData.FemaleUpdate
        m_objTableRecordToAdd("TotalUpdate") = m_objQueueRecord.ControllerData.TotalUpdate

        ' Add the record to the DB table.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub

    ''' <summary>
    ''' Both lists are cleared first, so calling this again rebuilds the headers and does not add
    ''' the table name a second time.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumnsNames()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        ' Stops one short of the column name count. Headers are looked up as
        ' "MortalityHistoryColumnsHeader0", "MortalityHistoryColumnsHeader1" and so on, one for
        ' every column name except the last.
        For intIndex As Integer = 0 To m_strListDBTableColumnsNames.Count - 2 Step 1

            m_strListLanguageColumnsNames.Add(Language.Item("MortalityHistoryColumnsHeader" & intIndex).ToString())

        Next intIndex

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    ''' <summary>
    ''' Reads one received block of m_intNofRecordsInBlock records. Reading starts at offset 1, so
    ''' the byte at offset 0 of conv_buf is not read as a field.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Use ElementConverter method to copy the data byte-by-byte into the controller structure.

        Dim intOffset As Integer = 1
        ' One scratch variable per width: i16 for the 2-byte fields and i32 for the 4-byte update
        ' fields.
        Dim i16 As Short
        Dim i32 As Integer

        ' Each pass builds a fresh record, so no values from the previous record carry over.
        For index As Integer = 0 To m_intNofRecordsInBlock - 1 Step 1

            m_objHistoryRecord = New MortalityHistoryRecordData

            ' The calls must follow the byte order of the block: mortality, culled, total and
            ' percent, each as Total, Male, Female. This is not the order in which the structure
            ' declares its fields. The offset is not changed in this loop except through these
            ' calls and AdvancedOffsetsAndGrowthDay.
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.TotalMortality, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.MaleMortality, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleMortality, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.TotalCulled, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.MaleCulled, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleCulled, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.TotalTotal, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.MaleTotal, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleTotal, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.TotalPercent, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.MalePercent, i16)
            Utilities.ElementConverterA(conv_buf, i16, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.FemalePercent, i16)
            ' The three update fields are 4 bytes wide and come after all twelve 2-byte fields.
            Utilities.ElementConverterA(conv_buf, i32, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.TotalUpdate, i32)
            Utilities.ElementConverterA(conv_buf, i32, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.MaleUpdate, i32)
            Utilities.ElementConverterA(conv_buf, i32, data_direction, intOffset) : m_objHistoryRecord.UpdateData(MortalityStructMember.FemaleUpdate, i32)

            ' Runs after all 15 fields of the record are set, so it sees the whole record.
            AdvancedOffsetsAndGrowthDay()

        Next index

    End Sub

    ''' <summary>
    ''' Gives each visible column its language header and centred alignment. If a step throws, for
    ''' example when there are fewer header texts than m_intTableTotalColumns, the error is shown in
    ''' a message box and False is returned.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' First, set the visible columns header names, then format them.
        Try
            For intColumnIndex As Integer = 0 To m_intTableTotalColumns - 1 Step 1

                dg_display.TheDataGrid.Columns(intColumnIndex).HeaderText = m_strListLanguageColumnsNames.Item(intColumnIndex)
                dg_display.ColumnAlignment(intColumnIndex) = DataGridViewContentAlignment.MiddleCenter

            Next intColumnIndex

            dg_display.TheDataGrid.ReadOnly = True
            ' Freezes the first column with a 3-pixel divider, so it stays in view while the other
            ' columns scroll sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::PrepareGridForDisplay")
            Return False
        End Try

    End Function

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        ' Load chart to display existing data.
        ' Filter out columns with unwanted data.

        Dim data_table As New DataTable

        ' Works on a copy, so removing columns for the chart leaves the grid's table as it was.
        data_table = dg_table.GetDataTable.Copy()

        ' Only the mortality, culled and total counts stay in the chart. Remove throws an
        ' ArgumentException if a named column is not in the table.
        data_table.Columns.Remove("MalePercent")
        data_table.Columns.Remove("FemalePercent")
        data_table.Columns.Remove("TotalPercent")
        data_table.Columns.Remove("MaleUpdate")
        data_table.Columns.Remove("FemaleUpdate")
        data_table.Columns.Remove("TotalUpdate")

        m_objChart = New ZalviNo.Chart(data_table, form_title, file_path, TableCaption, table_index.HistoryMortality, 0)

        m_objChart.Language = LangCollection
        ' The chart is built once from the copied table and is set not to update afterwards.
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        ' Returns True whenever the chart calls above do not throw. Nothing here catches an
        ' exception.
        Return True

    End Function

#End Region

#Region " Private Data "

    ''' <summary>
    ''' Only picks which field UpdateData sets. Its order does not have to match the byte order in
    ''' CopyData or the field order of the structure.
    ''' </summary>
    Private Enum MortalityStructMember

        MaleMortality
        FemaleMortality
        TotalMortality

        MaleCulled
        FemaleCulled
        TotalCulled

        MaleTotal
        FemaleTotal
        TotalTotal

        MalePercent
        FemalePercent
        TotalPercent

        MaleUpdate
        FemaleUpdate
        TotalUpdate

    End Enum

    ''' <summary>
    ''' Holds one history record: the day and index used for the table row, plus the controller's
    ''' own fields.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As Int64

        ' Actual controller data:
        Dim ControllerData As MortalityControllerData

        ''' <summary>
        ''' A single method to update all different uints.
        ''' </summary>
        ''' <param name="MemberToUpdate">Enumeration member to set (from MortalityStructMember enumeration).</param>
        ''' <param name="Value">The value to set.</param>
        Public Sub UpdateData(ByVal MemberToUpdate As MortalityStructMember, ByVal Value As Object)

            ' The value arrives as an Object and is converted to Short, or to Integer for the
            ' update fields. A member with no matching case is ignored.
            Select Case MemberToUpdate

                Case MortalityStructMember.TotalMortality : ControllerData.TotalMortality = CType(Value, Short)
                Case MortalityStructMember.MaleMortality : ControllerData.MaleMortality = CType(Value, Short)
                Case MortalityStructMember.FemaleMortality : ControllerData.FemaleMortality = CType(Value, Short)

                Case MortalityStructMember.TotalCulled : ControllerData.TotalCulled = CType(Value, Short)
                Case MortalityStructMember.MaleCulled : ControllerData.MaleCulled = CType(Value, Short)
                Case MortalityStructMember.FemaleCulled : ControllerData.FemaleCulled = CType(Value, Short)

                Case MortalityStructMember.TotalTotal : ControllerData.TotalTotal = CType(Value, Short)
                Case MortalityStructMember.MaleTotal : ControllerData.MaleTotal = CType(Value, Short)
                Case MortalityStructMember.FemaleTotal : ControllerData.FemaleTotal = CType(Value, Short)

                Case MortalityStructMember.TotalPercent : ControllerData.TotalPercent = CType(Value, Short)
                Case MortalityStructMember.MalePercent : ControllerData.MalePercent = CType(Value, Short)
                Case MortalityStructMember.FemalePercent : ControllerData.FemalePercent = CType(Value, Short)

                Case MortalityStructMember.TotalUpdate : ControllerData.TotalUpdate = CType(Value, Integer)
                Case MortalityStructMember.MaleUpdate : ControllerData.MaleUpdate = CType(Value, Integer)
                Case MortalityStructMember.FemaleUpdate : ControllerData.FemaleUpdate = CType(Value, Integer)

            End Select

        End Sub

    End Structure

    ''' <summary>
    ''' The field widths here give the record size used in the constructor: twelve Int16 counts and
    ''' percents, then three Integer update values.
    ''' </summary>
    Private Structure MortalityControllerData
        Dim MaleMortality As Int16
        Dim FemaleMortality As Int16
        Dim TotalMortality As Int16

        Dim MaleCulled As Int16
        Dim FemaleCulled As Int16
        Dim TotalCulled As Int16

        Dim MaleTotal As Int16
        Dim FemaleTotal As Int16
        Dim TotalTotal As Int16

        Dim MalePercent As Int16
        Dim FemalePercent As Int16
        Dim TotalPercent As Int16

        Dim MaleUpdate As Integer
        Dim FemaleUpdate As Integer
        Dim TotalUpdate As Integer

    End Structure

#End Region

End Class
