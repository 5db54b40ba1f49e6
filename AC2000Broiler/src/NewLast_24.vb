' Keeps a table of the controller's last 24 records of temperature, humidity, water and feed, each
' stamped with a time. CopyData parses each block of raw records into structures and queues them.
' AddReceivedRecordToDB later dequeues one record per call and turns it into a formatted row; each
' row's time is one hour earlier than the last, counting back from a related object's current
' time. Water needs the pulse factor that LoadRelatedTableData sets. The column list built in the
' constructor drives both the header language keys and the grid headers.
Imports System.Drawing.Color
Imports DalnoMex
Imports SolnoLio
Imports ZalviNo

Public Class NewLast_24
    Inherits HistoryBaseClass


#Region "Variables"

    ''' <summary>
    ''' Field order here matches the order in which CopyData reads, and struct_size is taken from
    ''' this layout.
    ''' </summary>
    Private Structure Last24Data
        Public Temperature As Single
        Public Humidity As Single
        Public Water As Short
        Public Feed As Single
        Public Ammonia As Single
    End Structure

    ''' <summary>
    ''' Water amount per pulse; it stays 0 until LoadRelatedTableData runs, and until then every
    ''' water value is 0.
    ''' </summary>
    Private m_intWaterPulse As Single
    Private m_objTime As Date
    Private m_intCounter As Integer
    ''' <summary>
    ''' Hours subtracted on the next GetTime call; it is private and only reset by the constructor,
    ''' so times keep stepping back across every record this instance adds.
    ''' </summary>
    Private m_intTimeCounter As Integer

#End Region

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New Last24Data
        struct_size = sizeof(m_objHistoryRecord)
        ' The column list is edited before CreateHistoryDBTable, which builds the table from it.
        m_strListDBTableColumnsNames.Remove("GrowthDay")
        DisposeObject(m_objHistoryRecord)
        m_strListDBTableColumnsNames.AddRange({"Time", "Temperature", "Humidity", "Water", "Feed"})
        m_intTableCommandID = 63
        m_strTableName = "Last 24"
        CreateHistoryDBTable()

        select_last_row = True
        m_intRecordSize = struct_size
        ' The controller's buffer space is 24 records.
        m_intControllersHistoryBufferSizeInBytes = 24 * m_intRecordSize
        ' The string converts to a Date; GetTime overwrites it on each call.
        m_objTime = "00:00"
        m_intCounter = 1
        m_intTimeCounter = 0
    End Sub

    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(ByVal value As Long)
            ' The assigned value is ignored, and any set resets the read position to 0.
            m_intCurrentPCIndex = 0
        End Set
    End Property

    Private Function GetTime() As Date
        Dim formated_time As Object = _RelatedObjects(1).FotmatedTime
        ' Today's date is joined with the related object's time, for example 14:30. The first call
        ' gives 14:30 and the next gives 13:30. Past midnight the result wraps to 23:30, since
        ' only hours and minutes are kept.
        Dim date_to_conv As Date = Date.Parse(Date.Now.ToString("yyyy/MM/dd") & " " & formated_time)
        m_objTime = Format(DateAdd(DateInterval.Hour, -m_intTimeCounter, date_to_conv), "HH:mm")
        m_intTimeCounter += 1
        Return m_objTime
    End Function

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("RecordIndex") = increase(m_intCounter)
        m_objTableRecordToAdd("Time") = GetTime().ToString("HH:mm")
        m_objTableRecordToAdd("Temperature") = String.Format("{0:0.0}", TempToView(m_objQueueRecord.Temperature, False))
        m_objTableRecordToAdd("Humidity") = String.Format("{0:0}", m_objQueueRecord.Humidity)
        ' Raw water is a pulse count multiplied by the amount per pulse: 12 pulses at 2.5 give 30.
        m_objTableRecordToAdd("Water") = String.Format("{0:0}", m_objQueueRecord.Water * m_intWaterPulse)
        m_objTableRecordToAdd("Feed") = String.Format("{0:0}", m_objQueueRecord.Feed)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub

#Region "Language Data Table"

    Protected Overrides Sub SetLanguageColumnsNames()
        ' Both lists are cleared first, so repeated calls don't add a second set of names or a
        ' duplicate table key.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 1
            ' Keys are numbered by column position starting at Ac2_Last_24_Col0, so inserting a
            ' column shifts every header.
            m_strListLanguageColumnsNames.Add(Language("Ac2_Last_24_Col" & i).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

#End Region

    Public Overrides Sub CopyData(data_direction As DataDirection)


        Dim dummy As Int32 = 1
        For k As Integer = 0 To m_intNofRecordsInBlock - 1

            m_objHistoryRecord = New Last24Data

            ' The read order must match the controller's record layout.
            ElementConverter(conv_buf, m_objHistoryRecord.Temperature, data_direction, dummy, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.Humidity, data_direction, dummy, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.water, data_direction, dummy, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.Feed, data_direction, dummy, IsBigEndian)
            ElementConverter(conv_buf, m_objHistoryRecord.Ammonia, data_direction, dummy, IsBigEndian)

            ' Position and remaining count change once per record, so after a block of n records
            ' the index has moved n × record size.
            m_intCurrentPCIndex += m_intRecordSize
            m_intTotalNofRecordsToComplete -= 1


            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Try

            dg_display.TheDataGrid.ReadOnly = True
            For i As Integer = 0 To m_intTableTotalColumns - 1
                ' This throws if there are fewer language names than columns, and the catch turns
                ' any such failure into False.
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheCaption.RightToLeft = Windows.Forms.RightToLeft.No
            If CType(Language, MyCol).CurrentSelectedLanguage = Lang.HE Then
                dg_display.TheCaption.RightToLeft = Windows.Forms.RightToLeft.Yes
            End If
            dg_display.TheDataGrid.ReadOnly = True
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Sub LoadRelatedTableData()
        m_intWaterPulse = _RelatedObjects(0).WaterPulse
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, file_path As String, _
                           form_title As String) As Boolean
        Dim temp_table As New DataTable
        temp_table = CType(dg_table.GetDataTable.Copy(), DataTable)


        ' The chart gets a copy of the grid's table, so changes made for the chart don't reach the
        ' grid.
        m_objChart = New ZalviNo.Chart(temp_table, form_title, file_path, TableCaption, _
                                           table_index.Last24, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
