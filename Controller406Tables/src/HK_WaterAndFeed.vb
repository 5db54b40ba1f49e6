Imports DalnoMex
Imports SolnoLio
Imports Controller_406_Tables.modConsts


Public Class HK_WaterAndFeed
    Inherits cPlatinumTable

    'Table structure
    '===============
    '53311 5 bytes
    'Offset - Desc            (Len)
    '00 - HK cycle y/n        (1)
    '01 - HK cycle size       (1)
    '02 - HK cycle day        (1)
    '03 - HK water_relay1     (1)
    '04 - HK water_relay2     (1)
    '05 - HK water_relay3     (1)
    '06 - HK feed_relay1      (1)
    '07 - HK feed_relay2      (1)
    '08 - HK feed_relay3      (1)
    '09 - HK auger_relay      (1)
    '10 - HK water_period1    (4)
    Protected m_structHK As HK_WaterAndFeedStruct
    'for Display
    Protected m_listStrStatusDisplay As List(Of String)

    Protected Const WEEK As Byte = 7 - 1

    Protected Structure HK_WaterAndFeedStruct
        Dim Cycle As Byte
        Dim CycleSize As Byte
        Dim CycleDay As Byte
        Dim WaterRelay() As SByte
        Dim FeedRelay() As SByte
        Dim AugerRelay() As SByte
        Dim WaterQty() As Integer
        Dim FeedQty() As Integer            'Some feed is in g
        ''' <summary>
        ''' ReDim takes an upper bound, so passing 3 gives four elements, indexes 0 to 3, which is
        ''' what CopyData and the display loops use.
        ''' </summary>
        Public Sub New(ByVal TotalWaters As Integer, ByVal TotalFeeds As Integer, ByVal TotalAugers As Integer)
            ReDim WaterRelay(TotalWaters)
            ReDim FeedRelay(TotalFeeds)
            ReDim AugerRelay(TotalAugers)
            ReDim WaterQty(TotalWaters)
            ReDim FeedQty(TotalFeeds)
        End Sub

    End Structure
    ''' <summary>
    ''' Entry 0 is the Off text and entry 1 the On text. The display picks On for a relay value of 0
    ''' and Off for any other value. Keep this Add order.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'PP_On_Off0 = OFF  but In HK is 1
        m_listStrStatusDisplay.Add(Language("PP_On_Off0"))

        'PP_On_Off1 = ON     But in HK is 0
        m_listStrStatusDisplay.Add(Language("PP_On_Off1"))
    End Sub
    ''' <summary>
    ''' The fields are read in a fixed order that must match the record bytes: 3 cycle bytes, 4
    ''' water relays, 4 feed relays, 4 auger relays, 1 spare byte, 4 water quantities and 4 feed
    ''' quantities, each one byte long.
    ''' </summary>
    Public Overloads Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim length As Integer = 1 'all are 1 byte
        Dim tmpByte As Byte           'data will be stored in here

        'HK cycle
        Utilities.ElementConverterA(conv_buf, m_structHK.Cycle, data_direction, length)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleSize, data_direction, length)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleDay, data_direction, length)

        'water relays
        For i = 0 To 3
            tmpByte = CByte(m_structHK.WaterRelay(i) And &HFF)
            Utilities.ElementConverterA(conv_buf, tmpByte, data_direction, length)
            ' Only 255 is remapped, to -1. Any other value must be 0 to 127 to fit the SByte.
            If tmpByte = 255 Then
                m_structHK.WaterRelay(i) = -1
            Else
                m_structHK.WaterRelay(i) = tmpByte
            End If
        Next

        'feed relays
        For i = 0 To 3
            tmpByte = CByte(m_structHK.FeedRelay(i) And &HFF)
            Utilities.ElementConverterA(conv_buf, tmpByte, data_direction, length)
            If tmpByte = 255 Then
                m_structHK.FeedRelay(i) = -1
            Else
                m_structHK.FeedRelay(i) = tmpByte
            End If
        Next

        'Volt auger
        For i = 0 To 3
            tmpByte = CByte(m_structHK.AugerRelay(i) And &HFF)
            Utilities.ElementConverterA(conv_buf, tmpByte, data_direction, length)
            If tmpByte = 255 Then
                m_structHK.AugerRelay(i) = -1
            Else
                m_structHK.AugerRelay(i) = tmpByte
            End If
        Next

        'FreeArea2
        tmpByte = 0
        Utilities.ElementConverterA(conv_buf, tmpByte, data_direction, length)

        'water qty
        For i = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(i), data_direction, length)
        Next

        'feed qty
        For i = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structHK.FeedQty(i), data_direction, length)
        Next
    End Sub
    'please note that due to the need of a random access to a cell, 
    'it is forbidden to set values of a cell to the Grid. only datatable can be accessed randomly
    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Function")                'D. function
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Status")                  'E. Status       
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Qty")                     'F. Qty

        ' Row 8 is the first cycle label row. The feed loop leaves ind at 8.
        dg_display.SetRowAsHeader(8, 0)

        Return True
    End Function
    ''' <summary>
    ''' Rows 0-3 hold the water relays, rows 4-7 the feed relays, and rows 8-10 the cycle labels and
    ''' values.
    ''' </summary>
    Public Overloads Overrides Sub SetRowsAndColsNum()
        ' A. Device number
        ' B. Water status
        ' C. Water qty
        ' D. Feed status
        ' E. Feed qty

        m_intTableTotalColumns = 3 '3

        'row 1, 2 water relay 1-4
        'row 3, 4 water qty 1-4
        'row 5, 6 Feed relay 1-4
        'row 7, 8 Feed Qty 1-4
        'row 9, hk cycle
        'row 10 hk water
        'row 11 hk fedd
        m_intTableTotalRows = 11
    End Sub

    Public Overloads Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim ind As Integer
        Dim ind_a As Integer

        Dim water_relays() As Relays = {Relays.WATER1, Relays.WATER2, Relays.WATER3, Relays.WATER4}
        Dim feed_relays() As Relays = {Relays.FEED1, Relays.FEED2, Relays.FEED3, Relays.FEED4}

        'water relay info
        For ind = 0 To water_relays.Length - 1
            dg_table(ind, 0) = GetRelayLanguageString(water_relays(ind))                'A. device number
            dg_table(ind, 1) = m_listStrStatusDisplay.Item(If(m_structHK.WaterRelay(ind) = 0, 1, 0))   'B. Status - 0 = On, any other value = Off
            ' Quantities are kept in tenths and shown with no decimals. For example, 123 shows as
            ' "12".
            dg_table(ind, 2) = String.Format("{0:0}", m_structHK.WaterQty(ind) / 10)    'C. Qty
        Next

        'feed relay info
        ind_a = 0
        ' After the water loop, ind is 4, so feed rows are 4 to 7 while ind_a indexes feed relays
        ' 0 to 3. When this loop ends, ind is 8.
        For ind = ind To ind + feed_relays.Length - 1
            dg_table(ind, 0) = GetRelayLanguageString(feed_relays(ind_a))                    'A. device number
            dg_table(ind, 1) = m_listStrStatusDisplay.Item(If(m_structHK.FeedRelay(ind_a) = 0, 1, 0))   'B. Status - 0 = On, any other value = Off
            dg_table(ind, 2) = String.Format("{0:0}", WeightToViewNoFormat(m_structHK.FeedQty(ind_a) / 10))    'C. Qty
            ind_a += 1
        Next
        ind_a = 0

        'PP_Day = Day
        'PP_Yes_No0=No
        'PP_Yes_No1=yes

        'now for our hk

        dg_table(ind, 0) = Language("PP_Feed")
        dg_table(ind, 1) = Language("PP_Cycle")                                                  'Software name exactly like this, not our name
        dg_table(Utilities.increase(ind), 2) = Language("Status")

        dg_table(ind, 0) = Language("Status")
        dg_table(ind, 1) = Language("PP_Feed") + " " + Language("PP_Day")
        dg_table(Utilities.increase(ind), 2) = Language("PP_Cycle")

        ' The Cycle byte is appended to the key, so 0 and 1 select the two yes/no texts.
        dg_table(ind, 0) = Language("PP_Yes_No" & m_structHK.Cycle)
        ' 6 means weekly and CycleDay is a weekday index, 0 means no cycle, and anything else
        ' shows the day and the length. For example, a CycleSize of 2 shows 3.
        If m_structHK.CycleSize = WEEK Then
            'Weekly data
            dg_table(ind, 1) = Language("PP_Time_Date_Day" & m_structHK.CycleDay)
            dg_table(ind, 2) = Language("Skip_A_Day_Options_Week")
        Else
            If m_structHK.CycleSize = 0 Then
                'Daily
                dg_table(ind, 1) = ""
                dg_table(ind, 2) = Language("PP_None")
            Else
                dg_table(ind, 1) = m_structHK.CycleDay
                dg_table(ind, 2) = m_structHK.CycleSize + 1
            End If
        End If

    End Sub
End Class
