Imports DalnoMex
Imports System.Windows.Forms

''' <summary>
''' Daily power consumption history. Each record in conv_buf is GrowthDay and RecordIndex (2 bytes
''' each), five Singles (4 bytes each) and ChangeRate (2 bytes), read in that order.
''' </summary>
Public Class HistoryPowerConsumption
    Inherits SolnoLio.cHistoryTable

    ''' <summary>
    ''' Power Consumption Log Table Record Data
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure PowerConsumptionRecordData
        ''' <summary>
        ''' Time Of change
        ''' </summary>
        ''' <remarks></remarks>
        Dim GrowthDay As Short
        ''' <summary>
        ''' Record Index
        ''' </summary>
        Dim RecordIndex As UShort
        ''' <summary>
        ''' Heaters consumtion
        ''' </summary>
        ''' <remarks></remarks>
        Dim Heaters As Single
        ''' <summary>
        ''' Fans Consumption
        ''' </summary>
        ''' <remarks></remarks>
        Dim Fans As Single
        ''' <summary>
        ''' Lights Consumption
        ''' </summary>
        ''' <remarks></remarks>
        Dim Lights As Single
        ''' <summary>
        ''' Others Consumption
        ''' </summary>
        ''' <remarks></remarks>
        Dim Others As Single
        ''' <summary>
        ''' Total Consumption for day
        ''' </summary>
        ''' <remarks></remarks>
        Dim ToalPerDay As Single
        ''' <summary>
        ''' Change Rate by %
        ''' </summary>
        ''' <remarks></remarks>
        Dim ChangeRate As Short
    End Structure


    Public Sub New()
        _ShowColumnsHeader = True

        ' Set default history record data type and it's size
        m_objHistoryRecord = New PowerConsumptionRecordData
        ' This size is also used as the record size below. A field added to the structure must
        ' also be added to CopyData in the same position.
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        ' Table Name
        m_strTableName = "Power Consumption"

        ' Load table columns names
        m_strListDBTableColumnsNames.AddRange(New String() {"Heaters", "Fans", "Lights", _
                                                  "Others", "ToalPerDay", "ChangeRate"})
        
        ' Kept after AddRange, because AddReceivedRecordToDB writes to the row columns by these
        ' names.
        CreateHistoryDBTable()

        ' Selects always last row on grid update
        select_last_row = True

        ' History block total records number
        m_intRecordSize = struct_size
        ' HK Command to issue (0x74)
        m_intTableCommandID = 116
    End Sub

    ''' <summary>
    ''' Generic Table constructor
    ''' </summary>
    ''' <param name="TablePreferncesSet">Table Preferences XmlNodeList</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Runs after the base initialization so that the PP_KWH unit text is appended to the
        ' caption.
        Me.TableCaption += " " & Language.Item("PP_KWH")
    End Sub

    ''' <summary>
    ''' Converts table structure into Binary Data and vice versa
    ''' </summary>
    ''' <param name="data_direction">Data Direction (To/From structure)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Byte offset into conv_buf, advanced by each ElementConverterA call. It is not reset per
        ' record, so records lie back to back.
        Dim y As Integer = 0

        ' Loop for each record message
        For x = 0 To m_intNofRecordsInBlock - 1
            ' Get/Set values from/to structure
            m_objHistoryRecord = New PowerConsumptionRecordData

            ' Get/Set 2 bytes for 'GrowthDay' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, y)

            ' Get/Set 2 bytes for 'RecordIndex' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, y)

            ' Get/Set 4 bytes for 'Heaters' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.Heaters, data_direction, y)

            ' Get/Set 4 bytes for 'Fans' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.Fans, data_direction, y)

            ' Get/Set 4 bytes for 'Lights' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.Lights, data_direction, y)

            ' Get/Set 4 bytes for 'Others' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.Others, data_direction, y)

            ' Get/Set 4 bytes for 'ToalPerDay' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.ToalPerDay, data_direction, y)

            ' Get/Set 2 bytes for 'ChangeRate' from/to 'conv_buf' & m_objHistoryRecord
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeRate, data_direction, y)

            ' Store last recieved PC record index
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' -Get [on input]/Set [on output] bytes values to&from conv_buf from&to m_objHistoryRecord
            ' -Store recieved records in the Queue
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Next
    End Sub

    ''' <summary>
    '''Data Grid Properties After Updating Data Grid
    ''' </summary>
    ''' <param name="dg_display">The current Data Grid</param>
    ''' <returns>True for success otherwise false</returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Values are stored rounded to 2 decimals but displayed with none, so 12.47 shows as 12.
        Dim x As Integer
        Try
            For x = 0 To m_intTableTotalColumns - 1
                ' Updating Dayta Grid default properties
                dg_display.TheDataGrid.Columns(x).HeaderText = m_strListLanguageColumnsNames(x)
                dg_display.ColumnAlignment(x) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(x) = "{0:0}"
            Next

            dg_display.TheDataGrid.ReadOnly = True

            ' Keeps the day column visible while the other columns scroll sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True

            Return True
        Catch ex As Exception
            ' Any failure, such as the grid having fewer than m_intTableTotalColumns columns,
            ' reports False instead of throwing.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts last recorded data in the store into table data structure and update table
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub AddReceivedRecordToDB()
        ' Takes one queued record per call. If Dequeue throws, the error is logged and no row is
        ' added.
        Try
            ' Dequeue last record
            m_objQueueRecord = m_objRecordsQueue.Dequeue()

            ' Add new row to Data Table
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

            ' Add new Row to List Added Indexes
            m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
            ' The added-index list receives the record index as a number, converted back from the
            ' row cell.
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))
            m_objTableRecordToAdd.Item("Heaters") = RoundNumber(m_objQueueRecord.Heaters, 2)
            m_objTableRecordToAdd.Item("Fans") = RoundNumber(m_objQueueRecord.Fans, 2)
            m_objTableRecordToAdd.Item("Lights") = RoundNumber(m_objQueueRecord.Lights, 2)
            m_objTableRecordToAdd.Item("Others") = RoundNumber(m_objQueueRecord.Others, 2)
            m_objTableRecordToAdd.Item("ToalPerDay") = RoundNumber(m_objQueueRecord.ToalPerDay, 2)
            ' A ChangeRate of -1 means no rate is available, so the cell holds the PP_na text
            ' instead of a number.
            m_objTableRecordToAdd.Item("ChangeRate") = IIf(m_objQueueRecord.ChangeRate = -1, Language.Item("PP_na"), m_objQueueRecord.ChangeRate)
            ' Add new row into DataTable
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Catch ex As Exception
            WriteErrorToFile("HistoryPowerConsumption", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Updates a list of language columns names
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetLanguageColumns()
        ' Both lists are cleared first, so a repeated language change can add the same table-name
        ' key again.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        ' Reads first column name which is a key for table name and returns table name in the current language
        m_strListLanguageColumnsNames.Add(Language.Item("PP_Day"))

        ' Reads Columns names by keys (PowerConsumptionColumnsHeaderX)
        For x = 1 To m_strListDBTableColumnsNames.Count - 2
            ' The header count follows m_strListDBTableColumnsNames. Each added DB column name
            ' needs a matching PowerConsumptionColumnsHeader key.
            m_strListLanguageColumnsNames.Add(Language.Item("PowerConsumptionColumnsHeader" & x))
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    ''' <summary>
    ''' Displays table charts for current page
    ''' </summary>
    ''' <param name="dg_table">Datagrid table to create chart for (not relevant)</param>
    ''' <param name="file_path">The full file path where the chart should be saved</param>
    ''' <param name="form_title">Title of new chart window (not relevant)</param>
    ''' <returns>True for success, false otherwise</returns>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim new_table As New DataTable
        ' The chart gets its own copy, so chart processing leaves the grid's table unchanged.
        new_table = dg_table.GetDataTable.Copy
        m_objChart = New ZalviNo.Chart(new_table, form_title, file_path, Me.TableCaption, 27, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Double
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
