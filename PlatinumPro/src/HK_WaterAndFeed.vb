' Maps one controller record between the byte buffer conv_buf and a three-column, read-only grid.
' The record holds water, feed and auger relay states, water and feed quantities, feeding-cycle
' settings and, from table version 3 on, requested and current pressures. InitializeTable must run
' first: it fixes the water and feeder counts from the memory version and controller type, sizes
' the structure's arrays and sets the record size. CopyData then picks one of three byte layouts
' by table version. ConvertDataFromStructureToDataTable writes the structure into the rows that
' SetRowsAndColsNum counts: devices first, then summary rows.
Imports DalnoMex

Public Class HK_WaterAndFeed
    Inherits cPlatinumProTable

#Region "Data Properties"

    ''' <summary>
    ''' Single record shared by the copy routines and the display. Its arrays are only allocated in
    ''' InitializeTable, so copying or displaying before that call finds them unallocated.
    ''' </summary>
    Protected m_structHK As HK_WaterAndFeedStruct
    Protected Structure HK_WaterAndFeedStruct
        Dim Cycle, CycleSize, CycleDay As Byte
        ''' <summary>
        ''' Each relay entry holds -1 where the buffer byte was &amp;HFF, otherwise the byte value.
        ''' The display adds 1 to pick a status string, so -1 shows the first entry and 0 the
        ''' second.
        ''' </summary>
        Dim WaterRelay() As SByte
        Dim FeedRelay() As SByte
        Dim AugerRelay() As SByte
        Dim WaterQty() As Integer
        Dim FeedQty() As Integer
        Dim WOD_Req_Pressure As UInt32
        Dim WOD_Cur_Pressure As UInt32

        ''' <summary>
        ''' Each array gets exactly the given number of elements; TotalWaters 4, for example, gives
        ''' WaterRelay(0 To 3), and a count of 0 gives an empty array.
        ''' </summary>
        Public Sub New(ByVal TotalWaters As Integer, ByVal TotalFeeds As Integer, ByVal TotalAugers As Integer)
            ReDim WaterRelay(TotalWaters - 1)
            ReDim FeedRelay(TotalFeeds - 1)
            ReDim AugerRelay(TotalAugers - 1)
            ReDim WaterQty(TotalWaters - 1)
            ReDim FeedQty(TotalFeeds - 1)
        End Sub
    End Structure
    ''' <summary>
    ''' Indexed by relay value + 1 in the status column, so entry order matters.
    ''' </summary>
    Protected m_listStrStatusDisplay As New List(Of String)

#End Region

#Region "TablesConstants"
    ''' <summary>
    ''' CycleSize holds the cycle length minus one, since the display shows CycleSize + 1. The value
    ''' 6 therefore means seven days and is shown as a weekly cycle with a weekday name.
    ''' </summary>
    Protected Const WEEK As Byte = 6 'sunday - saturday
#End Region

#Region "Initialize"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableCommandID = 129 ' a choice, as no file gives its command (README)

        ' The first entry is what a relay stored as -1 (buffer byte &HFF) shows, and the second is
        ' what relay 0 shows.
        m_listStrStatusDisplay.Add(Language("PP_On_Off0"))
        m_listStrStatusDisplay.Add(Language("PP_On_Off1"))

        ' Placeholder with unallocated arrays; it is replaced below once the water and feeder
        ' counts are known.
        m_structHK = New HK_WaterAndFeedStruct()

        'update the device count according to the new control and the new table version
        'memory version 0-17
        Select Case m_intMemoryVersion
            ' Memory versions up to 17 take both counts from the configured device groups.
            ' Versions 18-19 use fixed counts. Later versions fix feeders at 10 and take the water
            ' count from the groups only for the listed controller types, otherwise 4.
            Case 0 To 17
                MAX_WATER_FOR_READING_DATA = m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output)
                MAX_FEEDER_FOR_READING_DATA = m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output)
                'Memory version 18-19
            Case 18 To 19
                MAX_FEEDER_FOR_READING_DATA = 10
                MAX_WATER_FOR_READING_DATA = 4
                'Memory version 20+
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerType.AMT_PLUS, ControllerType.AMT_PLUS_2, ControllerType.AB6, ControllerType.AB3, ControllerType.AB6_PLUS, ControllerType.IMXCS10, ControllerType.IMXCS20, ControllerType.ABS, ControllerType.AFS, ControllerType.AGS1000
                        MAX_WATER_FOR_READING_DATA = m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output)
                    Case Else
                        MAX_WATER_FOR_READING_DATA = 4
                End Select
                MAX_FEEDER_FOR_READING_DATA = 10
        End Select
        ' The auger count comes from the device groups whatever the memory version, unlike the
        ' water and feed counts.
        m_structHK = New HK_WaterAndFeedStruct(MAX_WATER_FOR_READING_DATA, MAX_FEEDER_FOR_READING_DATA, m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output))

        Select Case Table_Version
            Case 1, 2
                ' CopyDataVer1 and CopyDataVer2 never convert the two pressure fields, so their
                ' size is taken out of the record size for these table versions.
                struct_size = Utilities.sizeof(m_structHK) - (Utilities.sizeof(m_structHK.WOD_Cur_Pressure) + Utilities.sizeof(m_structHK.WOD_Req_Pressure))
            Case Else
                struct_size = Utilities.sizeof(m_structHK)
        End Select
        ' One record makes up the whole table.
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize

        Return
    End Sub

#End Region

#Region "Data Functions"

    ''' <summary>
    ''' Table version 1 with memory version 3 already uses the version 2 layout. Table versions
    ''' outside 1 to 4 copy nothing and leave the structure as it was.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                If Me.MemoryVersion = 3 Then
                    CopyDataVer2(data_direction)
                Else
                    CopyDataVer1(data_direction)
                End If
            Case 2
                CopyDataVer2(data_direction)
            Case 3, 4
                CopyDataVer3(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' The layout is: the three cycle bytes; water, feed and auger relay bytes; one byte passed
    ''' through temp_relay and not stored; then the water and feed quantities. Loop counts come from
    ''' the device groups, so they must not exceed the array sizes set in InitializeTable.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i, relay As Integer
        Dim temp_relay As Byte

        ' relay is the buffer position handed to every converter call, starting at 1. The order of
        ' the calls is the byte order of the record, so reordering them changes the layout.
        relay = 1
        Utilities.ElementConverterA(conv_buf, m_structHK.Cycle, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleSize, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleDay, data_direction, relay)

        'Water relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.WaterRelay(i) = -1
            Else
                m_structHK.WaterRelay(i) = temp_relay
            End If
        Next
        'Feed relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.FeedRelay(i) = -1
            Else
                m_structHK.FeedRelay(i) = temp_relay
            End If
        Next
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.AugerRelay(i) = -1
            Else
                m_structHK.AugerRelay(i) = temp_relay
            End If
        Next

        'Water Qty
        Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)

        ' The byte just before this loop is read into temp_relay and dropped, so the quantities
        ' begin one byte after the last auger relay.
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(i), data_direction, relay)
        Next

        'Feed Qty
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.FeedQty(i), data_direction, relay)
        Next
    End Sub

    ''' <summary>
    ''' Same fields as version 1 in a different order: quantities first, then water, feed and auger
    ''' relays, and the three cycle bytes last. There is no extra byte between the relays and the
    ''' quantities.
    ''' </summary>
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i, relay As Integer
        Dim temp_relay As Byte

        relay = 1
        'Water Qty
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(i), data_direction, relay)
        Next
        'Feed Qty
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.FeedQty(i), data_direction, relay)
        Next

        'Water relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.WaterRelay(i) = -1
            Else
                m_structHK.WaterRelay(i) = temp_relay
            End If
        Next
        'Feed relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.FeedRelay(i) = -1
            Else
                m_structHK.FeedRelay(i) = temp_relay
            End If
        Next
        'Auger Relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.AugerRelay(i) = -1
            Else
                m_structHK.AugerRelay(i) = temp_relay
            End If
        Next
        Utilities.ElementConverterA(conv_buf, m_structHK.Cycle, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleSize, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleDay, data_direction, relay)

    End Sub

    ''' <summary>
    ''' The requested pressure, then the current pressure, lead the record, followed by the version
    ''' 2 order. Water and feed loops run to the same counts that sized the arrays, while augers
    ''' follow the device group count.
    ''' </summary>
    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim i, relay As Integer
        Dim temp_relay As Byte

        relay = 1
        Utilities.ElementConverterA(conv_buf, m_structHK.WOD_Req_Pressure, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.WOD_Cur_Pressure, data_direction, relay)
        'Water Qty
        For i = 0 To MAX_WATER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(i), data_direction, relay)
        Next
        'Feed Qty
        For i = 0 To MAX_FEEDER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.FeedQty(i), data_direction, relay)
        Next

        'Water relay names
        For i = 0 To MAX_WATER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.WaterRelay(i) = -1
            Else
                m_structHK.WaterRelay(i) = temp_relay
            End If
        Next
        'Feed relay names
        For i = 0 To MAX_FEEDER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.FeedRelay(i) = -1
            Else
                m_structHK.FeedRelay(i) = temp_relay
            End If
        Next
        'Auger Relay names
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) - 1
            Utilities.ElementConverterA(conv_buf, temp_relay, data_direction, relay)
            If temp_relay = &HFF Then
                m_structHK.AugerRelay(i) = -1
            Else
                m_structHK.AugerRelay(i) = temp_relay
            End If
        Next
        Utilities.ElementConverterA(conv_buf, m_structHK.Cycle, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleSize, data_direction, relay)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleDay, data_direction, relay)
    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' Centers the status and quantity columns and marks one row as a header at water count + 1 +
    ''' feed count + 1; with 4 waters and 10 feeders that is row 16.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Function")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Status")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Qty")
        dg_display.SetRowAsHeader(m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) + 1 + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) + 1, 0)

        Return True
    End Function

    ''' <summary>
    ''' Beyond one row per device, three rows hold the feeding cycle summary, and table versions
    ''' above 2 add two pressure rows. For example, 4 waters, 10 feeders and 2 augers give 19 rows
    ''' for versions 1 and 2, and 21 otherwise.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        Select Case Table_Version
            Case 1, 2
                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) + 3
            Case Else
                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) + 5
        End Select
    End Sub

    ''' <summary>
    ''' Row labels, rebuilt on every conversion with one entry per device: the translated group name
    ''' followed by 1, 2 and so on.
    ''' </summary>
    Protected m_strListWaterMultiLang, m_strListFeedMultiLang, m_strListAugerMultiLang As New List(Of String)
    ''' <summary>
    ''' Set in InitializeTable; these fields size the water and feed arrays and bound the version 3
    ''' copy loops.
    ''' </summary>
    Protected MAX_FEEDER_FOR_READING_DATA As Byte
    Protected MAX_WATER_FOR_READING_DATA As Byte
    ''' <summary>
    ''' Fills rows in this order: one per water, feed and auger device, three rows for the feeding
    ''' cycle, then two pressure rows for table versions above 2. i is the running row index carried
    ''' across all sections, while relay and j restart at 0 for each group.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim j As Byte
        Dim relay As Integer

        m_strListWaterMultiLang.Clear()
        m_strListFeedMultiLang.Clear()
        m_strListAugerMultiLang.Clear()
        relay = 0
        j = 0
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Output) - 1
            m_strListWaterMultiLang.Add(Language("PP_WATER") & (j + 1))
            dg_table(i, 0, -1) = m_strListWaterMultiLang(j)
            ' A relay of -1 picks status entry 0, and a relay of 0 picks entry 1.
            dg_table(i, 1, -1) = m_listStrStatusDisplay.Item(m_structHK.WaterRelay(relay) + 1)
            dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.WaterQty(relay))
            relay = relay + 1
            j += 1
        Next
        relay = 0
        j = 0
        ' Starts from where the water loop left i, for example 4 after four waters. VB evaluates
        ' the upper bound once, so ten feeders then fill rows 4 to 13.
        For i = i To i + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output) - 1
            m_strListFeedMultiLang.Add(Language("PP_FEED") & (j + 1))
            dg_table(i, 0, -1) = m_strListFeedMultiLang(j)
            dg_table(i, 1, -1) = m_listStrStatusDisplay.Item(m_structHK.FeedRelay(relay) + 1)
            ' Feed quantity goes through the weight conversion for display; water quantity is
            ' shown as stored.
            dg_table(i, 2, -1) = String.Format("{0:0}", WeightToViewNoFormat(m_structHK.FeedQty(relay)))
            relay = relay + 1
            j += 1
        Next
        relay = 0
        j = 0
        For i = i To i + m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output) - 1
            m_strListAugerMultiLang.Add(Language("PP_AUGER") & (j + 1))
            dg_table(i, 0, -1) = m_strListAugerMultiLang(j)
            dg_table(i, 1, -1) = m_listStrStatusDisplay.Item(m_structHK.AugerRelay(relay) + 1)
            ' Augers carry no quantity, so the column shows a placeholder.
            dg_table(i, 2, -1) = "- - -"
            relay = relay + 1
            j += 1
        Next
        relay = 0

        ' Two label rows stack their words per column, so each column heads one value in the third
        ' row: the Cycle flag, the day and the cycle length. Utilities.increase on each column 2
        ' write moves i on to the next row.
        dg_table(i, 0, -1) = Language("PP_Feed")
        dg_table(i, 1, -1) = Language("PP_Cycle")
        dg_table(Utilities.increase(i), 2, -1) = Language("PP_Status")
        dg_table(i, 0, -1) = Language("PP_Status")
        dg_table(i, 1, -1) = Language("PP_Feed") + " " + Language("PP_Day")
        dg_table(Utilities.increase(i), 2, -1) = Language("PP_Cycle")
        ' The Cycle byte is appended to the language key; Cycle 1, for example, looks up
        ' PP_Yes_No1.
        dg_table(i, 0, -1) = Language("PP_Yes_No" & m_structHK.Cycle)
        ' CycleSize 6 shows a weekday name from CycleDay and the weekly option, and 0 shows no day
        ' and the none text. Any other size shows CycleDay as a number and the length as CycleSize
        ' + 1; 2, for example, shows 3.
        If m_structHK.CycleSize = WEEK Then
            dg_table(i, 1, -1) = Language("PP_Time_Date_Day" & m_structHK.CycleDay)
            dg_table(Utilities.increase(i), 2, -1) = Language("Skip_A_Day_Options_Week")
        ElseIf m_structHK.CycleSize = 0 Then
            dg_table(i, 1, -1) = ""
            dg_table(Utilities.increase(i), 2, -1) = Language("PP_NONE")
        Else
            dg_table(i, 1, -1) = m_structHK.CycleDay
            dg_table(Utilities.increase(i), 2, -1) = m_structHK.CycleSize + 1
        End If

        ' Only table versions above 2 copy the pressures, which matches the two extra rows counted
        ' in SetRowsAndColsNum.
        If Table_Version > 2 Then
            dg_table(i, 0, -1) = Language("PP_WOD_Request")
            dg_table(i, 1, -1) = PressureToView(m_structHK.WOD_Req_Pressure)
            dg_table(Utilities.increase(i), 2, -1) = "- - -"

            dg_table(i, 0, -1) = Language("PP_WOD_Current")
            dg_table(i, 1, -1) = PressureToView(m_structHK.WOD_Cur_Pressure)
            ' This is the last row written, so i is not advanced.
            dg_table(i, 2, -1) = "- - -"
        End If
    End Sub

#End Region

End Class
