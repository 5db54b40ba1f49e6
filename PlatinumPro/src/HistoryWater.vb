' Decodes blocks of water-meter history records received from a controller, stores each record as
' a row of the "Water" history table, and sets up grid headers and a chart for display.
' InitializeTable must run first: it reads how many water meters a group can hold, builds the
' column list and computes the record size from that count and the table version. CopyData then
' splits the receive buffer into record objects and queues them. AddReceivedRecordToDB dequeues
' one record at a time and scales or marks each value as it fills a row. Table version 3 and later
' add a per-bird value to both the byte layout and the columns.
Imports System.Windows.Forms
Imports DalnoMex
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

Public Class HistoryWater : Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Water meters per group. It sets how many per-meter columns and per-meter byte fields each
    ''' record has, so it must be known before SetDBTablesColumnsNames and the struct_size
    ''' calculation run.
    ''' </summary>
    Private m_intMaxWaterMeterInGroup As Short
    Private NEW_MAX_WATER_METER As Byte = 20

    ''' <summary>
    ''' One decoded record. The field order here is not the byte order: CopyData alone fixes the
    ''' layout in the buffer, and PerBird is read only for table version 3 and later.
    ''' </summary>
    Private Class WaterHistoryRecordData

        Public Class GeneralWaterData
            Public GrowthDay As Short
            Public RecordIndex As UInt16
            Public ChangeTotal As Short
            Public TotalDrink As UInt32
            Public Cooling As UInt32
            Public Fogger As UInt32
            Public Flushing As UInt32
            Public TotalWater As UInt32

            Public PerBird As Single
        End Class

        Public GeneralData As New GeneralWaterData
        ''' <summary>
        ''' Per-meter Short values, one per meter in order; AddReceivedRecordToDB writes them to the
        ''' Water_&lt;n&gt;Change columns.
        ''' </summary>
        Public m_listChangeWater As New List(Of Short)
        ''' <summary>
        ''' Per-meter UInt32 values, written divided by 10 to the Water_&lt;n&gt;Daily columns.
        ''' </summary>
        Public m_listWater As New List(Of UInt32)

    End Class

    Public Sub New()
        MyBase.New()

        _ShowColumnsHeader = True

        ' Created here so InitializeTable can measure GeneralData when it computes the record
        ' size.
        m_objHistoryRecord = New WaterHistoryRecordData

        m_strTableName = "Water"
        select_last_row = True

        m_intTableCommandID = &H7E
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", DalnoMex.TypeOfIO.IO)

        ' Runs after the meter count is read, because the number of per-meter column pairs comes
        ' from that count.
        SetDBTablesColumnsNames()

        '------------------------------------------------
        struct_size = Utilities.sizeof(CType(m_objHistoryRecord, WaterHistoryRecordData).GeneralData) + 2 * m_intMaxWaterMeterInGroup + _
                      4 * m_intMaxWaterMeterInGroup

        ' Each meter adds a 2-byte Short and a 4-byte UInt32, so with four meters the per-meter
        ' part is 2*4 + 4*4 = 24 bytes. Tables before version 3 carry no PerBird field, so its
        ' size is taken back out.
        If (Table_Version < 3) Then
            struct_size = struct_size - Utilities.sizeof(CType(m_objHistoryRecord, WaterHistoryRecordData).GeneralData.PerBird)
        End If

        CreateHistoryDBTable()

        m_intRecordSize = struct_size

        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    ''' <summary>
    ''' Appends to whatever the list already holds: the total columns for the table version, then a
    ''' Daily and a Change column for each meter numbered from 1, then the four totals. With two
    ''' meters the per-meter names are Water_1Daily, Water_1Change, Water_2Daily, Water_2Change.
    ''' Nothing is cleared first, so a second call adds the names again.
    ''' </summary>
    Public Sub SetDBTablesColumnsNames()
        Dim strWateraily, strWaterChange, strWaterData As String

        strWaterData = "Water_"
        strWaterChange = "Change"
        strWateraily = "Daily"

        Dim column_name_by_version As String = ""
        ' Versions 1 and 2 have no PerBird column, which matches their byte layout that leaves the
        ' field out.
        Select Case Table_Version
            Case 1, 2
                m_strListDBTableColumnsNames.AddRange(New String() {"TotalDrinkDaily", "TotalDrinkChange"})
            Case Else
                m_strListDBTableColumnsNames.AddRange(New String() {"PerBird", "TotalDrinkDaily", "TotalDrinkChange"})
        End Select

        For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            column_name_by_version = strWaterData & i + 1 & strWateraily
            m_strListDBTableColumnsNames.Add(column_name_by_version)

            column_name_by_version = strWaterData & i + 1 & strWaterChange
            m_strListDBTableColumnsNames.Add(column_name_by_version)
        Next

        m_strListDBTableColumnsNames.AddRange(New String() {"TotalWater", "Coolpad", "Fogger", "Flushing"})

    End Sub

    ''' <summary>
    ''' Handles m_intNofRecordsInBlock records from conv_buf in sequence, in the direction given by
    ''' data_direction. A fresh record object is made for each record, so every queued entry is a
    ''' separate object.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim offset As Integer = 0
        Dim total_water_daily As Short
        Dim total_water_change As UInteger

        For ij As Integer = 0 To m_intNofRecordsInBlock - 1
            '-------------------------------------------------

            m_objHistoryRecord = New WaterHistoryRecordData

            ' The order of these calls is the record's byte layout: day, index, one Short per
            ' meter, the total change, one UInt32 per meter, the five UInt32 totals, then PerBird
            ' from version 3 on. This order must stay in step with struct_size.
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.GrowthDay, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.RecordIndex, data_direction, offset)

            For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                Utilities.ElementConverterA(conv_buf, total_water_daily, data_direction, offset)
                ' Short is a value type, so the list keeps each meter's value even though the same
                ' variable is reused on every pass.
                m_objHistoryRecord.m_listChangeWater.Add(total_water_daily)
            Next

            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.ChangeTotal, data_direction, offset)

            For i As Integer = 0 To m_intMaxWaterMeterInGroup - 1
                Utilities.ElementConverterA(conv_buf, total_water_change, data_direction, offset)
                m_objHistoryRecord.m_listWater.Add(total_water_change)
            Next

            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.TotalDrink, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.Cooling, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.Fogger, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.Flushing, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.TotalWater, data_direction, offset)
            If (Table_Version >= 3) Then
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GeneralData.PerBird, data_direction, offset)
            End If

            ' After the loop, this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.GeneralData.RecordIndex

            CType(m_objRecordsQueue, Queue(Of Object)).Enqueue(m_objHistoryRecord)

            Utilities.DisposeObject(m_objHistoryRecord)

        Next

    End Sub

    ''' <summary>
    ''' Sets header text and centring for each grid column; column 0 is the day column, frozen with
    ''' a wider divider. Any exception is written to the error file and reported as False, and
    ''' columns set before the failure keep their new settings.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Try
            '-------------------------------------------------
            ' different from table version 3
            '-------------------------------------------------

            Dim i As Integer

            Select Case Table_Version
                Case 1, 2
                    ' For these memory versions, the grid columns before the last four (10 with four
                    ' water meters) take header keys 0 on, and the last four take keys 42 to 45.
                    If MemoryVersion >= 1 And MemoryVersion <= 13 Then
                        Dim intColumns As Integer = dg_display.TheDataGrid.Columns.Count
                        ' Example: with 12 columns, columns 1 to 7 take keys 0 to 6 and columns 8
                        ' to 11 take keys 42 to 45.
                        For i = 1 To intColumns - 5
                            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                            dg_display.TheDataGrid.Columns(i).HeaderText = Language("WaterHistoryColumnHeader_" & i - 1)
                        Next

                        For i = intColumns - 4 To intColumns - 1
                            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                            dg_display.TheDataGrid.Columns(i).HeaderText = Language("WaterHistoryColumnHeader_" & i + 46 - intColumns)
                        Next
                    Else
                        ' Other memory versions number the keys from 0, from column 1 up to
                        ' Count-2 of the DB column list.
                        For i = 1 To m_strListDBTableColumnsNames.Count - 2
                            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                            dg_display.TheDataGrid.Columns(i).HeaderText = Language("WaterHistoryColumnHeader_" & i - 1)
                        Next

                    End If
                Case Else
                    'TotalDrink
                    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                    dg_display.TheDataGrid.Columns(1).HeaderText = Language("WaterHistoryColumnHeader_46")

                    ' Column 1 has already taken key 46, so numbering from 0 starts at column 2:
                    ' column 2 gets key 0 and column 5 gets key 3.
                    For i = 2 To m_strListDBTableColumnsNames.Count - 2
                        dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Columns(i).HeaderText = Language("WaterHistoryColumnHeader_" & i - 2)
                    Next

            End Select

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            ' Entry 0 of the language list is the PP_Day text, which SetLanguageColumns adds
            ' first.
            dg_display.TheDataGrid.Columns(0).HeaderText = m_strListLanguageColumnsNames(0)
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("WaterHistory", "PrepareGridForDisplay", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the header texts: the day text first, then one
    ''' WaterHistoryColumnHeader_&lt;name&gt; lookup for each DB column except GrowthDay and
    ''' RecordIndex. Both lists are cleared first, so the keyed Add under the table name starts from
    ''' empty.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add(Language("PP_Day"))

        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 1

            If (m_strListDBTableColumnsNames(i) <> "GrowthDay") And _
                (m_strListDBTableColumnsNames(i) <> "RecordIndex") Then
                m_strListLanguageColumnsNames.Add(Language("WaterHistoryColumnHeader_" & m_strListDBTableColumnsNames(i)))
            End If

        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    ''' <summary>
    ''' Takes the oldest queued record and turns it into one new row, so it runs once for each
    ''' record that CopyData queued.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Dim strWaterChnage, strWaterdaily, strWaterData, _
                strColumnName As String

        strWaterData = "Water_"
        strWaterChnage = "Change"
        strWaterdaily = "Daily"
        strColumnName = ""

        m_objQueueRecord = CType(m_objRecordsQueue, Queue(Of Object)).Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GeneralData.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GeneralData.RecordIndex
        ' The row's RecordIndex goes through Val, so the list receives a Double rather than the
        ' raw UInt16.
        CType(m_intListAddedIndexes, List(Of Object)).Add(Val(m_objTableRecordToAdd("RecordIndex")))

        If (Table_Version >= 3) Then
            ' Stored as text with two decimals of a tenth of the raw value; a raw 125 becomes
            ' 12.50.
            m_objTableRecordToAdd("PerBird") = String.Format("{0:0.00}", m_objQueueRecord.GeneralData.PerBird / 10)
        End If

        ' A raw -1 or 255 means no value and is shown as the PP_na text. IIf evaluates both
        ' branches before it chooses one.
        m_objTableRecordToAdd("TotalDrinkChange") = IIf(m_objQueueRecord.GeneralData.ChangeTotal = -1 Or _
                                                              m_objQueueRecord.GeneralData.ChangeTotal = &HFF, Language("PP_na"), m_objQueueRecord.GeneralData.ChangeTotal)

        ' CurrentWaters Drinking
        For index As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strColumnName = strWaterData & index + 1 & strWaterChnage
            m_objTableRecordToAdd(strColumnName) = IIf(m_objQueueRecord.m_listChangeWater(index) = -1 Or m_objQueueRecord.m_listChangeWater(index) = &HFF, Language("PP_na"), m_objQueueRecord.m_listChangeWater(index))
        Next

        For index As Integer = 0 To m_intMaxWaterMeterInGroup - 1
            strColumnName = strWaterData & index + 1 & strWaterdaily
            ' Raw values are in tenths and are truncated toward zero: a raw 1234 is stored as 123.
            m_objTableRecordToAdd(strColumnName) = Fix(m_objQueueRecord.m_listWater(index) / 10)
        Next

        m_objTableRecordToAdd("TotalDrinkDaily") = Fix(m_objQueueRecord.GeneralData.TotalDrink / 10)
        m_objTableRecordToAdd("Coolpad") = Fix(m_objQueueRecord.GeneralData.Cooling / 10)
        m_objTableRecordToAdd("Fogger") = Fix(m_objQueueRecord.GeneralData.Fogger / 10)
        m_objTableRecordToAdd("Flushing") = Fix(m_objQueueRecord.GeneralData.Flushing / 10)
        m_objTableRecordToAdd("TotalWater") = Fix(m_objQueueRecord.GeneralData.TotalWater / 10)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Charts a copy of the grid's table, so the grid itself keeps all its columns; the function
    ''' always returns True.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable
        dt = dg_table.GetDataTable.Copy

        ' Each removal shifts the later columns left, so these three calls drop the columns that
        ' were first at positions 2, 4 and 6.
        dt.Columns.RemoveAt(2)
        dt.Columns.RemoveAt(3)
        dt.Columns.RemoveAt(4)

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, TableCaption, 12)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False

        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

End Class
