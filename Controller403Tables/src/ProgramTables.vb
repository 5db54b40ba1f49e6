
''' <summary>
''' Day/time program grids whose relay columns are check boxes (water and feed, light): columns 0
''' and 1 are fixed, then one column per installed relay or output. Entry k of the header, mask
''' and type lists describes grid column k + 2; a relay column's mask is its bit in the record.
''' </summary>
Public MustInherit Class cRelayColumnsTable
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Arrays declared with this bound hold 51 records, 0 to 50. CopyData moves all of them, while
    ''' the grids show 50 rows that map to records 1 to 50, so record 0 is carried through
    ''' unchanged.
    ''' </summary>
    Protected Const NOF_PROGRAM_ROWS As Integer = 50
    ''' <summary>
    ''' Entry n is the value of bit n in a relay byte, from 1 for bit 0 up to 128 for bit 7.
    ''' </summary>
    Protected Shared ReadOnly RELAYS_PRESENT_MASK() As Integer = {1, 2, 4, 8, 16, 32, 64, 128}
    Protected m_strListRelaysColumnsHeaders As New List(Of String)
    ''' <summary>
    ''' For a relay column this is a bit value, such as 4 for bit 2. LightForFeedDays also uses it
    ''' for intensity columns, where it is an index 0 to 3 into the Intensity array.
    ''' </summary>
    Protected m_intListRelayColumnsValuesMask As New List(Of Integer)
    ''' <summary>
    ''' Holds the derived class's column kind as an Integer, which is compared against
    ''' WaterAndFeed.COLUMN_RELAY_TYPE or LightForFeedDays.COLUMN_TYPE.
    ''' </summary>
    Protected m_intListColumnRelayType As New List(Of Integer)

    Public Sub New()
        ' Both program grids show their header row, which PrepareGridForDisplay fills.
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    ''' <summary>The fixed columns' header language keys.</summary>
    Protected MustOverride ReadOnly Property FixedColumnsHeaders As String()

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The two fixed headers go through Language, but the relay headers are written as stored,
        ' so they must already be display text. The grid needs two more columns than there are
        ' relay headers.
        For i As Integer = 0 To 1
            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language(FixedColumnsHeaders(i)))
        Next
        For i As Integer = 0 To m_strListRelaysColumnsHeaders.Count - 1
            dg_display.TheDataGrid.Columns(i + 2).HeaderText = m_strListRelaysColumnsHeaders(i)
        Next
        Return True
    End Function

    ''' <summary>Column 0 takes a day, column 1 a time; anything else keeps the shown value.</summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim objValue As Object = dg_table(row_num, col_num)
        Dim bOk As Boolean = True
        ' The day must be numeric and must pass CheckMinMaxValue against 0 and 999, so an entry of
        ' 1000 is put back.
        If col_num = 0 Then bOk = IsNumeric(objValue) AndAlso CheckMinMaxValue(objValue, 0, 999)
        If col_num = 1 Then bOk = IsDate(objValue)
        If bOk Then
            ' help_array keeps the last accepted value of each cell, starting from the
            ' UpdateHelpArray snapshot taken after each conversion; a rejected edit is replaced by
            ' it.
            help_array(row_num, col_num) = objValue
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class

''' <summary>
''' Water and feed program (command 39): 50 lines of day, time and the water, feed and auger relay
''' bits. Record 0 is not shown; grid row i is record i + 1.
''' </summary>
Public Class WaterAndFeed
    Inherits cRelayColumnsTable

    Protected Enum COLUMN_RELAY_TYPE
        WATER
        FEED
        AUGER
    End Enum

    Protected Structure WaterFeed_Struct
        Dim Day As Short
        Dim Time As Short
        Dim Water As Byte
        Dim Feed As Byte
        Dim Auger As Byte
    End Structure

    ''' <summary>
    ''' Holds records 0 to 50; grid row i reads and writes record i + 1.
    ''' </summary>
    Protected m_structWaterFeed(NOF_PROGRAM_ROWS) As WaterFeed_Struct

    Public Sub New()
        m_intTableCommandID = 39
    End Sub

    Protected Overrides ReadOnly Property FixedColumnsHeaders As String()
        Get
            Return {"PP_Day", "PP_Time"}
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Packing starts at byte 1 of conv_buf and fills Day, Time, Water, Feed and Auger for each
        ' record in turn. Reordering these calls moves every field in the buffer.
        Dim index As Integer = 1
        For i As Integer = 0 To NOF_PROGRAM_ROWS
            ElementConverterA(conv_buf, m_structWaterFeed(i).Day, data_direction, index)
            ElementConverterA(conv_buf, m_structWaterFeed(i).Time, data_direction, index)
            ElementConverterA(conv_buf, m_structWaterFeed(i).Water, data_direction, index)
            ElementConverterA(conv_buf, m_structWaterFeed(i).Feed, data_direction, index)
            ElementConverterA(conv_buf, m_structWaterFeed(i).Auger, data_direction, index)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Only the two fixed columns are counted here. The relay loops below cover columns 2 to
        ' m_intTableTotalColumns - 1, and each column uses list entry j - 2.
        m_intTableTotalRows = NOF_PROGRAM_ROWS
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim byteBits As Byte
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = m_structWaterFeed(i + 1).Day
            dg_table(i, 1) = FromNumToTime(m_structWaterFeed(i + 1).Time)
            For j As Integer = 2 To m_intTableTotalColumns - 1
                ' Case Else sends every kind other than WATER and FEED to the Auger byte. For
                ' example, Water = 5 (bits 0 and 2) shows "True" in a water column whose mask is 4
                ' and "False" in one whose mask is 2.
                Select Case m_intListColumnRelayType(j - 2)
                    Case COLUMN_RELAY_TYPE.WATER : byteBits = m_structWaterFeed(i + 1).Water
                    Case COLUMN_RELAY_TYPE.FEED : byteBits = m_structWaterFeed(i + 1).Feed
                    Case Else : byteBits = m_structWaterFeed(i + 1).Auger
                End Select
                dg_table(i, j) = CStr((byteBits And m_intListRelayColumnsValuesMask(j - 2)) <> 0)
            Next
        Next
        ' Snapshots the filled grid into help_array, so that ValueValidation has values to put
        ' back.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' CShort and FromTimeToNum rely on ValueValidation having kept columns 0 and 1 to a
            ' number and a time.
            m_structWaterFeed(i + 1).Day = CShort(dg_table(i, 0))
            m_structWaterFeed(i + 1).Time = FromTimeToNum(dg_table(i, 1))
            ' The three bytes are cleared and then rebuilt from the check boxes, so a column left
            ' unchecked drops its bit.
            m_structWaterFeed(i + 1).Water = 0
            m_structWaterFeed(i + 1).Feed = 0
            m_structWaterFeed(i + 1).Auger = 0
            For j As Integer = 2 To m_intTableTotalColumns - 1
                ' Any text other than "False" counts as checked, and its mask is added to the byte
                ' chosen by the column kind. Masks that share one byte must be distinct bits,
                ' because two equal masks add up to a different bit (4 + 4 = 8).
                If CStr(dg_table(i, j)) <> "False" Then
                    Select Case m_intListColumnRelayType(j - 2)
                        Case COLUMN_RELAY_TYPE.WATER : m_structWaterFeed(i + 1).Water += m_intListRelayColumnsValuesMask(j - 2)
                        Case COLUMN_RELAY_TYPE.FEED : m_structWaterFeed(i + 1).Feed += m_intListRelayColumnsValuesMask(j - 2)
                        Case Else : m_structWaterFeed(i + 1).Auger += m_intListRelayColumnsValuesMask(j - 2)
                    End Select
                End If
            Next
        Next
    End Sub
End Class

''' <summary>
''' Light program for feed days (command 37): 50 lines of time in day and total PPFD, the light
''' relay bits and the four light intensities (analog outputs 5 to 8). Grid row i is record i + 1.
''' </summary>
Public Class LightForFeedDays
    Inherits cRelayColumnsTable

    ''' <summary>
    ''' The second pair are aliases: COLUMN_TYPE_RELAY equals IO_CHANNELS (0), and
    ''' COLUMN_TYPE_ANALOG_OUTPUT equals INTENSITY (1).
    ''' </summary>
    Protected Enum COLUMN_TYPE
        IO_CHANNELS
        INTENSITY
        COLUMN_TYPE_RELAY = IO_CHANNELS
        COLUMN_TYPE_ANALOG_OUTPUT = INTENSITY
    End Enum

    Protected Structure LightProgram_Struct
        Dim Time As Short
        Dim PPFD As Short
        Dim Relays As Byte
        ''' <summary>
        ''' VBFixedArray only describes the size, four entries 0 to 3; the constructor allocates the
        ''' array itself.
        ''' </summary>
        <VBFixedArray(3)> Dim Intensity() As Byte
    End Structure

    Protected m_structLight(NOF_PROGRAM_ROWS) As LightProgram_Struct
    Protected m_strListLightString As New List(Of String)
    Protected m_ExistLightRelay As New List(Of Byte)

    Public Sub New()
        m_intTableCommandID = 37
        ' Each of the 51 records gets its four Intensity bytes here, before CopyData or the grid
        ' methods index them.
        For i As Integer = 0 To NOF_PROGRAM_ROWS
            ReDim m_structLight(i).Intensity(3)
        Next
    End Sub

    Protected Overrides ReadOnly Property FixedColumnsHeaders As String()
        Get
            Return {"PP_Time", "PPFD"}
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For i As Integer = 0 To NOF_PROGRAM_ROWS
            ' Each record is packed as Time, PPFD, Relays, then Intensity 0 to 3, starting at byte
            ' 1 of conv_buf.
            ElementConverterA(conv_buf, m_structLight(i).Time, data_direction, index)
            ElementConverterA(conv_buf, m_structLight(i).PPFD, data_direction, index)
            ElementConverterA(conv_buf, m_structLight(i).Relays, data_direction, index)
            For j As Integer = 0 To 3
                ElementConverterA(conv_buf, m_structLight(i).Intensity(j), data_direction, index)
            Next
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = NOF_PROGRAM_ROWS
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = FromNumToTime(m_structLight(i + 1).Time)
            dg_table(i, 1) = m_structLight(i + 1).PPFD
            For j As Integer = 2 To m_intTableTotalColumns - 1
                ' For an intensity column the mask entry is an index, so an entry of 2 shows
                ' Intensity(2). A relay column shows "True" when its bit is set in Relays.
                If m_intListColumnRelayType(j - 2) = COLUMN_TYPE.INTENSITY Then
                    dg_table(i, j) = m_structLight(i + 1).Intensity(m_intListRelayColumnsValuesMask(j - 2))
                Else
                    dg_table(i, j) = CStr((m_structLight(i + 1).Relays And m_intListRelayColumnsValuesMask(j - 2)) <> 0)
                End If
            Next
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_intTableTotalRows - 1
            m_structLight(i + 1).Time = FromTimeToNum(dg_table(i, 0))
            m_structLight(i + 1).PPFD = CShort(dg_table(i, 1))
            ' Relays is rebuilt from the check boxes. Intensities are written only for the columns
            ' present, so the others keep their last value.
            m_structLight(i + 1).Relays = 0
            For j As Integer = 2 To m_intTableTotalColumns - 1
                If m_intListColumnRelayType(j - 2) = COLUMN_TYPE.INTENSITY Then
                    ' CByte takes the cell as written. ValueValidation accepts any value in these
                    ' columns, so a value outside 0 to 255, or one that is not a number, makes
                    ' CByte throw.
                    m_structLight(i + 1).Intensity(m_intListRelayColumnsValuesMask(j - 2)) = CByte(dg_table(i, j))
                ElseIf CStr(dg_table(i, j)) <> "False" Then
                    m_structLight(i + 1).Relays += m_intListRelayColumnsValuesMask(j - 2)
                End If
            Next
        Next
    End Sub
End Class
