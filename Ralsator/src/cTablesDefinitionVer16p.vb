' Three grid-backed tables move data between the conversion buffer conv_buf, a private in-memory
' structure or array, and a grid table. Each public override checks Table_Version and hands off to
' a version-specific private method; versions with no matching branch are left untouched. CopyData
' fills or reads the structure from the buffer. ConvertDataFromStructureToDataTable loads the grid
' and then calls UpdateHelpArray. UpdateStruct writes grid edits back, and ValueValidation checks
' single cells. The per-row loops use the counts set by SetRowsAndColsNum, so sizing must come
' first; FeederAndDrinkers also uses the column flags it sets there to lay out every other step.
Imports System.Math
Imports DalnoMex
Imports SolnoLio

Partial Public Class NippleFlush
    Inherits cTable
    ''' <summary>
    ''' Holds 20 entries each of From_T, On_T and Status, indexed 0 to 19 by the copy loops and by
    ''' the 20 grid rows.
    ''' </summary>
    Private nipple_flush As NippleFlush_Struct   ' create data structure

    Public Sub New()
        m_intTableCommandID = 139   ' assign Table command ID 
        _ShowColumnsHeader = True
        nipple_flush.Initialize()
        m_strTableName = "Menu_7_6S"
        _ShowColumnsHeader = True
    End Sub

    ''' <summary>
    ''' Only table version 7 is converted; any other version leaves nipple_flush unchanged.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If (Table_Version = 7) Then
            CopyDataVer7(data_direction)
        End If

    End Sub


#Region " Version 1 "
    ''' <summary>
    ''' Fields go through in a fixed order: all 20 start times, then all 20 on times, then all 20
    ''' statuses. Both directions use the same sequence, so the buffer layout depends on the order
    ''' of these loops.
    ''' </summary>
    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim num_of_items As Integer = 1

        '============================================
        ' From Time
        '============================================
        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.From_T(i), data_direction, num_of_items)
        Next
        '============================================
        ' On Time
        '============================================
        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.On_T(i), data_direction, num_of_items)
        Next
        '============================================
        ' Status
        '============================================
        For i = 0 To 19
            Utilities.ElementConverterA(conv_buf, nipple_flush.Status(i), data_direction, num_of_items)
        Next
    End Sub
#End Region

#Region " Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If (Table_Version = 7) Then
            Return DisplayDataGridVer7(dg_display)
        End If

    End Function

#Region " Version 1 "

    ''' <summary>
    ''' Centers every column, labels the three columns, and turns the status column into a combo
    ''' column whose choices are filled per row.
    ''' </summary>
    Private Function DisplayDataGridVer7(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        Dim j As Integer

        '=========================================================================
        ' Columns Formats
        '=========================================================================
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        '=========================================================================
        ' Columns Text
        '=========================================================================
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_StartTime")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_OnTimeMinute")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("Status")
        dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell
        '=========================================================================
        For i = 0 To m_intTableTotalRows - 1
            For j = 0 To 2
                ' Each row gets the options PP_Nipple_Combo0 to PP_Nipple_Combo2. The number j
                ' matches the stored Status value that UpdateDataGridVer7 uses to pick the
                ' displayed text.
                dg_display.ComboCellList(i, 2) = Language.Item("PP_Nipple_Combo" & j)
            Next
        Next

        ' The start time column uses a two-digit colon pattern, and the on time column shows whole
        ' numbers.
        dg_display.ColumnFormat(0) = "{0:00:00}"
        dg_display.ColumnFormat(1) = "{0:0}"

        Return True

    End Function


#End Region

#End Region

#Region " Enable\Disable\Visibility "

#Region " Version 1 "
    Public Overrides Sub SetRowsAndColsNum()


        If (Table_Version = 7) Then
            ' Three columns by 20 rows, matching the three 20-element arrays converted by
            ' CopyDataVer7.
            m_intTableTotalColumns = 3
            m_intTableTotalRows = 20
        End If
    End Sub

#End Region

#End Region

#Region " Data Conversion "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = 7) Then
            UpdateDataGridVer7(dg_table)
        End If
    End Sub
#Region " Version 2 "
    Private Sub UpdateDataGridVer7(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Each row has its own Try, so a row whose conversion or lookup fails keeps the cells
            ' already set and the loop moves on to the next row.
            Try
                dg_table(i, 0) = Utilities.FromNumToTime(nipple_flush.From_T(i))
                dg_table(i, 1) = nipple_flush.On_T(i)
                ' The status number selects the text. For example, Status 2 shows the text for key
                ' PP_Nipple_Combo2, the same list entry built in DisplayDataGridVer7.
                dg_table(i, 2) = Language.Item("PP_Nipple_Combo" & nipple_flush.Status(i))
            Catch ex As Exception
            End Try
        Next

        ' Runs only after every row is filled, so it works from the loaded values.
        UpdateHelpArray(dg_table)
    End Sub
#End Region
#End Region


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = 7) Then
            UpdateStructVer7(dg_table, dg_display)
        End If
    End Sub
#Region " Version 1"

    ''' <summary>
    ''' Start times go back through FromTimeToNum, the reverse path of the FromNumToTime call used
    ''' when loading. Status is read from dg_display rather than dg_table because that column is
    ''' shown as a combo.
    ''' </summary>
    Private Sub UpdateStructVer7(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            '============================================
            ' From Time
            '============================================
            nipple_flush.From_T(i) = Utilities.FromTimeToNum(dg_table.Item(i, 0))
            '============================================
            ' On Time
            '============================================
            nipple_flush.On_T(i) = dg_table.Item(i, 1)
            '============================================
            ' Status
            '============================================
            nipple_flush.Status(i) = dg_display.Item(i, 2)
        Next
    End Sub
#End Region

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = 7) Then
            ValueValidationVer7(row_num, col_num, dg_table)
        End If
    End Sub
End Class
Public Class GoldPlug
    Inherits cTable
    ''' <summary>
    ''' Eight rows of 18 bytes. Bytes 0 to 16 hold character codes, and byte 17 is written as 0 by
    ''' the UpdateStruct versions.
    ''' </summary>
    Private gold_plug(7, 17) As Byte 'GoldPlugStruct

#Region " Add New Table "
    Public Sub New()
        m_intTableCommandID = 70   ' assign Table command ID 
        _ShowColumnsHeader = True
        m_strTableName = ""
    End Sub

#End Region

#Region " Copy Data "
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Every version from 1 up converts the whole 8 by 18 array, including version 2, which
        ' shows only the first four rows.
        If (Table_Version >= 1) Then
            CopyDataVer1(data_direction)
        End If

    End Sub

#Region " Version 1 "

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer
        Dim num_of_items As Integer = 1


        For i = 0 To 7
            For j = 0 To 17
                ' Row by row, 144 bytes in all, in the same order for both directions.
                Utilities.ElementConverterA(conv_buf, gold_plug(i, j), data_direction, num_of_items)
            Next
        Next

    End Sub
#End Region

#End Region


#Region " Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' No version check here, so every version gets the same two headers.
        Return DisplayDataGridVer1(dg_display)
    End Function


#Region " Version 1 "

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Num")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Interface")
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Return True

    End Function


#End Region

#End Region

#Region " Enable\Disable\Visibility "

    Public Overrides Sub SetRowsAndColsNum()
        ' Version 1 shows 8 rows and version 2 shows 4; other versions keep the previous counts.
        Select Case Table_Version

            Case 1
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8
            Case 2
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 4
        End Select

    End Sub


#End Region

#Region " Data Conversion "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version

            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub

#Region " Version 1 "
    ''' <summary>
    ''' Column 0 gets a 1-based row number. Column 1 gets the text built from bytes 0 to 16 of each
    ''' row, trimmed of outer spaces.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer
        Dim j As Integer
        Dim gold_name(7) As String

        '============================================

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next

        For i = 0 To 7
            gold_name(i) = ""
            For j = 0 To 16
                ' Zero bytes are skipped rather than ending the text. For example, bytes 65, 0, 66
                ' followed by zeros give "AB". Byte 17 is never read.
                If gold_plug(i, j) > 0 Then
                    gold_name(i) = gold_name(i) & Chr(gold_plug(i, j))
                End If
            Next j
        Next

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 1) = Trim(gold_name(i))
        Next

        UpdateHelpArray(dg_table)

    End Sub
#End Region

#Region " Version 2 "
    ''' <summary>
    ''' Same conversion as version 1, limited to the first four rows.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer
        Dim j As Integer
        Dim gold_name(3) As String

        '============================================

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next

        For i = 0 To 3
            gold_name(i) = ""
            For j = 0 To 16
                If gold_plug(i, j) > 0 Then
                    gold_name(i) = gold_name(i) & Chr(gold_plug(i, j))
                End If
            Next j
        Next

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 1) = Trim(gold_name(i))
        Next

        UpdateHelpArray(dg_table)

    End Sub
#End Region

#End Region


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table, dg_display)
        ElseIf (Table_Version = 2) Then
            UpdateStructVer2(dg_table, dg_display)
        End If

    End Sub

#Region " Version 1"

    ''' <summary>
    ''' For each of the 8 rows, writes 17 character codes from column 1 and then a 0 in byte 17. For
    ''' example, "AB" becomes 65, 66, fifteen codes of 32, then 0. Text longer than 17 characters is
    ''' cut at 17.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer
        Dim j As Integer


        '============================================

        For i = 0 To 7
            For j = 0 To 17
                If (j = 17) Then
                    gold_plug(i, j) = 0
                Else
                    ' Mid past the end of the text returns an empty string, so positions after the
                    ' text are padded with spaces instead of zeros.
                    If (Mid(dg_table(i, 1), j + 1, 1) = "") Then
                        gold_plug(i, j) = Asc(" ")
                    Else
                        gold_plug(i, j) = Asc(Mid(dg_table(i, 1), j + 1, 1))
                    End If
                End If
            Next
        Next

    End Sub
#End Region

#Region " Version 2"

    ''' <summary>
    ''' Same encoding as version 1 for rows 0 to 3 only; rows 4 to 7 keep their earlier bytes.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer
        Dim j As Integer


        '============================================

        For i = 0 To 3
            For j = 0 To 17
                If (j = 17) Then
                    gold_plug(i, j) = 0
                Else
                    If (Mid(dg_table(i, 1), j + 1, 1) = "") Then
                        gold_plug(i, j) = Asc(" ")
                    Else
                        gold_plug(i, j) = Asc(Mid(dg_table(i, 1), j + 1, 1))
                    End If
                End If
            Next
        Next

    End Sub
#End Region

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version >= 1) Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
Public Class FeederAndDrinkers
    Inherits cPlatinumTable
    ''' <summary>
    ''' Fixed row count, used both for the array size and as the grid row count in version 7.
    ''' </summary>
    Private Const ARRAY_SIZE As Integer = 10
    Private feeder_drinkers(ARRAY_SIZE - 1) As FeederAndDrinkers_Struct
    ''' <summary>
    ''' The three column flags are set by SetRowsAndColsNum. They decide which optional columns
    ''' follow the day column, always in this order: feeder position, feed line, drinker line.
    ''' </summary>
    Protected feeder_position As Boolean      'ver7+
    Protected feeder_line As Boolean          'ver7+
    Protected drinker_line As Boolean         'ver7+
    ''' <summary>
    ''' True when no relay pair was found. DisplayDataGridVer7 then shows a message and returns
    ''' False instead of building the grid.
    ''' </summary>
    Protected do_not_open As Boolean          'ver7+



    Public Sub New()
        m_intTableCommandID = 137
        _ShowColumnsHeader = True
        feeder_position = False   'ver7+
        feeder_line = False        'ver7+
        drinker_line = False       'ver7+

    End Sub

#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Table_Version = 7) Then
            CopyDataVer7(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Each of the 10 entries converts five fields: day, feeder, dummy, drinker, feed_line. All
    ''' five are converted whatever columns are shown, so dummy keeps its place in the buffer
    ''' sequence. The drinker field comes before feed_line here, while the grid shows the feed line
    ''' column first.
    ''' </summary>
    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)

        Dim data_start_position As Integer = 1
        Dim i As Integer

        For i = 0 To 9

            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).day, data_direction, data_start_position)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feeder, data_direction, data_start_position)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).dummy, data_direction, data_start_position)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).drinker, data_direction, data_start_position)
            Utilities.ElementConverterA(conv_buf, feeder_drinkers(i).feed_line, data_direction, data_start_position)
        Next

    End Sub

#End Region

#Region " Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Table_Version = 7 Then
            Return DisplayDataGridVer7(dg_display)
        End If

    End Function

#Region "Version 7"
    ''' <summary>
    ''' Headers are assigned with a running index, so an optional column shifts left when an earlier
    ''' one is absent. Formats are chosen by header text: day and feeder position show whole
    ''' numbers, and the line columns show one decimal.
    ''' </summary>
    Public Overridable Function DisplayDataGridVer7(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        Dim j As Integer

        ' verify a necessary data was entered
        If do_not_open = True Then
            MessageBox.Show(Language.Item("Feeder_Drinker_Relay_Define_Msg"), Language.Item(m_strTableName), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
        i = 1
        If feeder_position = True Then
            dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PP_Feeder_And_Drinkers0")
            i = i + 1
        End If

        If (feeder_line = True) Then
            ' The feed line header key depends on the length unit: key 3 for millimetres, key 1
            ' otherwise.
            If Me.LengthUnit = LengthUnits.mm Then
                dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PP_Feeder_And_Drinkers3")
            Else
                dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PP_Feeder_And_Drinkers1")
            End If
            i = i + 1
        End If

        If (drinker_line = True) Then
            If Me.LengthUnit = LengthUnits.mm Then
                dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PP_Feeder_And_Drinkers4")
            Else
                dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PP_Feeder_And_Drinkers2")
            End If
            i = i + 1
        End If

        For j = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            ' The format is chosen by comparing header text, so it relies on the headers set
            ' above. Or evaluates both sides; this does not change the result.
            If (dg_display.TheDataGrid.Columns(j).HeaderText = Language.Item("PP_Day") Or _
                dg_display.TheDataGrid.Columns(j).HeaderText = Language.Item("PP_Feeder_And_Drinkers0")) Then
                dg_display.ColumnFormat(j) = "{0:0}"
            Else
                dg_display.ColumnFormat(j) = "{0:0.0}"
            End If
        Next

        Return True

    End Function
#End Region

#End Region

#Region " Enable\Disable\Visibility "

    ''' <summary>
    ''' Counts columns from relay pairs in _RelaysLayout. An optional column exists only when both
    ''' relays of its pair are present. For example, with both feeder window relays and both drink
    ''' line relays present but only FEED_LINE_UP, the result is 2 + 1 for the day column = 3
    ''' columns, with feeder_position and drinker_line set and feeder_line not set.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Dim found As Boolean

        If (Table_Version = 7) Then
            m_intTableTotalRows = ARRAY_SIZE
            m_intTableTotalColumns = 0

            ' FindItemInArray is passed as the Array.Exists predicate, which receives only the
            ' element. The value to match is therefore passed through SearchedValue, which must be
            ' set before each call.
            SearchedValue = Relays.FEEDER_WIN_OP
            found = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            SearchedValue = Relays.FEEDER_WIN_CL
            found = found And Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            If found Then
                m_intTableTotalColumns = m_intTableTotalColumns + 1
                feeder_position = True
            End If

            SearchedValue = Relays.FEED_LINE_UP
            found = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            SearchedValue = Relays.FEED_LINE_DN
            found = found And Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            If found Then
                m_intTableTotalColumns = m_intTableTotalColumns + 1
                feeder_line = True
            End If


            SearchedValue = Relays.DRINK_LINE_UP
            found = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            SearchedValue = Relays.DRINK_LINE_DN
            found = found And Array.Exists(_RelaysLayout, AddressOf FindItemInArray)
            If found Then
                m_intTableTotalColumns = m_intTableTotalColumns + 1
                drinker_line = True
            End If

            ' verify a necessary data was entered
            If m_intTableTotalColumns > 0 Then
                m_intTableTotalColumns = m_intTableTotalColumns + 1     ' add day column
                do_not_open = False
            Else
                ' With no pair found, the grid still gets one column, and do_not_open blocks the
                ' display.
                m_intTableTotalColumns = 1
                do_not_open = True
            End If

        End If

    End Sub
#End Region

#Region " Data Conversion "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 7 Then
            UpdateDataGridVer7(dg_table)
        End If

    End Sub

#Region "Version 7 "

    ''' <summary>
    ''' The day goes in column 0, then each enabled column in flag order. Line values are stored in
    ''' tenths and divided by 10 for display; for example, feed_line 125 shows as 12.5.
    ''' </summary>
    Private Sub UpdateDataGridVer7(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim col As Integer

        For i = 0 To ARRAY_SIZE - 1
            col = 1
            dg_table(i, 0) = feeder_drinkers(i).day
            If feeder_position = True Then
                dg_table(i, col) = feeder_drinkers(i).feeder
                col = col + 1
            End If
            If feeder_line = True Then
                dg_table(i, col) = feeder_drinkers(i).feed_line / 10
                col = col + 1
            End If
            If drinker_line = True Then
                ' The last optional column, so col is not advanced.
                dg_table(i, col) = feeder_drinkers(i).drinker / 10
            End If
        Next

        UpdateHelpArray(dg_table)

    End Sub
#End Region

#End Region


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Table_Version = 7) Then
            UpdateStructVer7(dg_table, dg_display)
        End If
    End Sub

#Region " Version 1"

    ''' <summary>
    ''' Reverses UpdateDataGridVer7 column by column, multiplying line values by 10; for example,
    ''' 12.5 becomes 125. Fields whose column is absent keep their previous values.
    ''' </summary>
    Private Sub UpdateStructVer7(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer
        Dim col As Integer

        For i = 0 To m_intTableTotalRows - 1
            feeder_drinkers(i).day = dg_table(i, 0)
            col = 1
            If feeder_position = True Then
                feeder_drinkers(i).feeder = dg_table(i, col)
                col = col + 1
            End If
            If feeder_line = True Then
                feeder_drinkers(i).feed_line = dg_table(i, col) * 10        '1 decimal digit
                col = col + 1
            End If
            If drinker_line = True Then
                feeder_drinkers(i).drinker = dg_table(i, col) * 10          '1 decimal digit
            End If
        Next
    End Sub
#End Region

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 7 Then
            ValueValidationVer7(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' An empty value, one rejected by CheckMinus, or a non-numeric value is replaced from
    ''' help_array. Otherwise the value is range-checked by column; an out-of-range value shows a
    ''' message and is restored.
    ''' </summary>
    Private Sub ValueValidationVer7(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim min, max

        min = 0
        max = 0
        Dim cell_value As Object = dg_table.Item(row_num, col_num)

        If (cell_value.ToString() = "") Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If (Not Utilities.CheckMinus(cell_value)) Or (Not IsNumeric(cell_value)) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num

            ' Column 0 is the day column, always present.
            Case 0  ' bird age
                min = 0
                max = 999
            Case 1  ' feeder position
                ' Column 1 uses the feeder position range of 0 to 100 only when that column
                ' exists. Otherwise column 1 is a line column with the 0 to 999.9 range.
                If feeder_position = True Then
                    min = 0
                    max = 100
                Else
                    min = 0
                    max = 999.9
                End If

            ' Columns 2 and 3 can only be feed line or drinker line columns, whichever flags are
            ' set.
            Case 2, 3 ' feeder/drinker  line up
                min = 0
                max = 999.9

        End Select

        If (Utilities.CheckMinMaxValue(cell_value, min, max) = False) Then
            Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' An accepted value becomes the restore point for later invalid entries in the same
            ' cell.
            help_array(row_num, col_num) = cell_value
        End If


    End Sub
End Class
