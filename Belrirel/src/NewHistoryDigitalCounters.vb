' Reads digital counter history from the controller and shows it in a grid. The constructor
' defines the counter columns and sizes the read buffer. CopyData decodes each block in conv_buf
' into records of two daily and two total counters. AddReceivedRecordToDB turns each queued record
' into a table row and logs its index. SetLanguageColumnsNames and PrepareGridForDisplay give the
' grid translated headers and whole-number formatting. Column 0 is the day, then Counter1Daily,
' Counter1Total, Counter2Daily, Counter2Total, an order shared by the column lists, the enum and
' the reads.
Imports SolnoLio
Imports DalnoMex

Public Class NewHistoryDigitalCounters
    Inherits SolnoLio.cPlatinumHistoryBaseClass

#Region "Constructors"

    ''' <summary>
    ''' Column names and table name are filled before CreateHistoryDBTable is called. The buffer
    ''' size comes from struct_size, which covers only the four counters, not GrowthDay or
    ''' RecordIndex.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 117
        _ShowColumnsHeader = True 'show with no language translation

        m_objHistoryRecord = New DigitalCountersHistoryData
        struct_size = (Utilities.sizeof(m_objHistoryRecord.ControllerData))

        'fill the list of db columns names
        m_strListDBTableColumnsNames.AddRange(New String() {"Counter1Daily", "Counter1Total",
                                                            "Counter2Daily", "Counter2Total"})

        m_strTableName = "Digital Counters"
        CreateHistoryDBTable()

        select_last_row = True

        'calculate size of data you need to read from controller
        m_intRecordSize = struct_size
        ' Room for 80 records; if m_intRecordSize were 8, this would be 640 bytes.
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize

    End Sub

#End Region 'Constructors

#Region "Structurs"

    ''' <summary>
    ''' One decoded history record. UpdateData sets the single counter chosen by the enum, ignores
    ''' any other value, and converts Value implicitly from Object to Integer.
    ''' </summary>
    Private Structure DigitalCountersHistoryData
        Public GrowthDay As Short
        Public RecordIndex As Long
        Public ControllerData As ControllerDigitalCountersHistoryData


        Public Sub UpdateData(ByVal MemberToUpdate As DigitalCountersStructMembers, ByVal Value As Object)
            Select Case MemberToUpdate
                Case DigitalCountersStructMembers.Counter1Daily : ControllerData.Counter1Daily = Value
                Case DigitalCountersStructMembers.Counter1Total : ControllerData.Counter1Total = Value
                Case DigitalCountersStructMembers.Counter2Daily : ControllerData.Counter2Daily = Value
                Case DigitalCountersStructMembers.Counter2Total : ControllerData.Counter2Total = Value
            End Select
        End Sub
    End Structure

    ''' <summary>
    ''' The fields are Integer though each counter is marked unsigned 16-bit, so the full 0 to 65535
    ''' range fits without turning negative.
    ''' </summary>
    Private Structure ControllerDigitalCountersHistoryData
        ' unsigned integer 16
        Public Counter1Daily As Integer
        ' unsigned integer 16
        Public Counter1Total As Integer
        ' unsigned integer 16
        Public Counter2Daily As Integer
        ' unsigned integer 16
        Public Counter2Total As Integer

    End Structure

#End Region 'Structurs

#Region "Enums"

    ''' <summary>
    ''' Picks the counter that UpdateData sets; CopyData uses the members in this order.
    ''' </summary>
    Private Enum DigitalCountersStructMembers As Integer
        Counter1Daily
        Counter1Total
        Counter2Daily
        Counter2Total

    End Enum

#End Region 'Enums

#Region "Methods"


    ''' <summary>
    ''' Takes one record off the queue per call and appends it as a row, copying the counters
    ''' unchanged with no "PP_na" check.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        'get record from queue
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        'add record columns to table
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        Dim strNA As String = ""

        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex

        ' The index is read back from the row cell through Val, so it is stored as a Double.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        m_objTableRecordToAdd.Item("Counter1Daily") = m_objQueueRecord.ControllerData.Counter1Daily
        m_objTableRecordToAdd.Item("Counter1Total") = m_objQueueRecord.ControllerData.Counter1Total

        m_objTableRecordToAdd.Item("Counter2Daily") = m_objQueueRecord.ControllerData.Counter2Daily
        m_objTableRecordToAdd.Item("Counter2Total") = m_objQueueRecord.ControllerData.Counter2Total

        'add new record to digital counters datatable
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub

    ''' <summary>
    ''' Rebuilds the five headers: Day, then daily and total for counter 1 and for counter 2.
    ''' Clearing both lists first keeps repeated calls from stacking names.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumnsNames()
        'fill the list of table digital counters head names that are shown in the history graph
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add(CStr(Language.Item("Day")))
        ' Each "#" in the translated text becomes the counter number, so one translation serves
        ' both counters.
        m_strListLanguageColumnsNames.Add(Language.Item("Counter_Daily").ToString.Replace("#", "1"))
        m_strListLanguageColumnsNames.Add(Language.Item("Counter_Total").ToString.Replace("#", "1"))
        m_strListLanguageColumnsNames.Add(Language.Item("Counter_Daily").ToString.Replace("#", "2"))
        m_strListLanguageColumnsNames.Add(Language.Item("Counter_Total").ToString.Replace("#", "2"))

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    ''' <summary>
    ''' Decodes m_intNofRecordsInBlock records from conv_buf. Each gets a fresh structure, four
    ''' 2-byte counter reads in field order, then AdvancedOffsetsAndGrowthDay. Position i starts at
    ''' 1 and is not reset between records.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim HistoryData As Integer
        Dim i As Integer = 1


        For i1 As Integer = 0 To (m_intNofRecordsInBlock - 1)

            'create new record for the array members
            m_objHistoryRecord = New DigitalCountersHistoryData

            '/********************************************************************************************
            '*	Counter1Daily                                                                               *
            '*	------------                                                                                *
            '*	Size: 2 bytes														                        *
            '*********************************************************************************************/

            Utilities.ElementConverterA(conv_buf, HistoryData, data_direction, i)
            ' HistoryData is reused for every read, so each read must be stored by its own
            ' UpdateData before the next read overwrites it.
            m_objHistoryRecord.UpdateData(DigitalCountersStructMembers.Counter1Daily, HistoryData)

            '/********************************************************************************************
            '*	Counter1Total                                                                               *
            '*	------------                                                                                *
            '*	Size: 2 bytes														                        *
            '*********************************************************************************************/

            Utilities.ElementConverterA(conv_buf, HistoryData, data_direction, i)
            m_objHistoryRecord.UpdateData(DigitalCountersStructMembers.Counter1Total, HistoryData)

            '/********************************************************************************************
            '*	Counter2Daily                                                                               *
            '*	------------                                                                                *
            '*	Size: 2 bytes														                        *
            '*********************************************************************************************/

            Utilities.ElementConverterA(conv_buf, HistoryData, data_direction, i)
            m_objHistoryRecord.UpdateData(DigitalCountersStructMembers.Counter2Daily, HistoryData)

            '/********************************************************************************************
            '*	Counter2Total                                                                               *
            '*	------------                                                                                *
            '*	Size: 2 bytes														                        *
            '*********************************************************************************************/

            Utilities.ElementConverterA(conv_buf, HistoryData, data_direction, i)
            m_objHistoryRecord.UpdateData(DigitalCountersStructMembers.Counter2Total, HistoryData)

            'get growth day and record index from data array and save it in m_objHistoryRecord
            AdvancedOffsetsAndGrowthDay()


        Next

    End Sub

    ''' <summary>
    ''' Centers all columns, sets translated headers, makes the grid read-only and gives the
    ''' counters whole-number format. Success returns True; any exception returns False, possibly
    ''' with the grid only partly set up.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Try
            Dim i As Integer

            'Show header columns 
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                ' Needs at least m_intTableTotalColumns names from SetLanguageColumnsNames; fewer
                ' makes the index fail and the method return False.
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
            Next

            'set the datagrid readonly so the user cannot change the data
            dg_display.TheDataGrid.ReadOnly = True

            'set columns format as whole numbers
            For i = 1 To 4
                ' Columns 1 to 4 are the four counters; column 0, the day, keeps its default
                ' format.
                dg_display.ColumnFormat(i) = "{0:0}"
            Next

            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

#End Region 'Methods

End Class
