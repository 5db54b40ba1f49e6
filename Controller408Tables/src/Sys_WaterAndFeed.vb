' Extends the inherited water-and-feed table with level, fan, duration and temperature-difference
' settings, which only the Platinum_RACE production type shows. CopyData moves the record between
' conv_buf and the structure in a fixed field order, then seeds the vent-mode values and the cycle
' state. ConvertDataFromStructureToDataTable fills the grid from that state, and ValueValidation
' checks each edit before UpdateStruct writes edits back. The vent-mode arrays, help_array,
' m_enumCycleMode and m_intSelectedFeedDays carry values between these steps.
Imports DalnoMex
Public Class Sys_WaterAndFeed
    Inherits Controller_403_Tables.Sys_WaterAndFeed

    ''' <summary>
    ''' Structure for this controller: the inherited feed-cycle and water-window fields plus four
    ''' added fields, which CopyData converts by their declared types.
    ''' </summary>
    Protected Class WaterAndFeedSetPointStruct
        Inherits Controller_403_Tables.Sys_WaterAndFeed_Struct
        Public Level As Byte
        Public Fan As Byte
        Public Duration As Short
        Public TemperatureDiff As Single
    End Class

    ''' <summary>
    ''' Two-entry arrays indexed by vent mode: entry 0 holds the Level label and value, and entry 1
    ''' holds the Fan label and the fan choice, first as combo text and later as a list position.
    ''' </summary>
    Private m_listVentModeParameterString(1) As String
    Private m_listVentModeParameterValue(1) As Object
    ''' <summary>
    ''' Parallel lists of fan choices, holding the combo text and the relay number behind it; the
    ''' Fan byte stores a position in these lists, not the relay number.
    ''' </summary>
    Private m_listStrFanCombo As New List(Of String)
    Private m_listEnumFanCombo As New List(Of Integer)

    Public Sub New()
        m_structWaterAndFeed = New WaterAndFeedSetPointStruct
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listVentModeParameterString(0) = Language("Sys_WaterAndFeed_Struct.Level")
        m_listVentModeParameterString(1) = Language("Sys_WaterAndFeed_Struct.Fan")
        m_listStrFanCombo.Add(GetRelayLanguageString(0))
        m_listEnumFanCombo.Add(0)
        ' Relays 65 to 94 follow the entry for relay 0 at position 0, so the lists hold 31 entries
        ' and a Fan of 1 means relay 65.
        For i As Integer = 65 To 84
            m_listStrFanCombo.Add(GetRelayLanguageString(i))
            m_listEnumFanCombo.Add(i)
        Next
        For i As Integer = 85 To 94
            m_listStrFanCombo.Add(GetRelayLanguageString(i))
            m_listEnumFanCombo.Add(i)
        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim unused_byte As Byte
        ' iii is the position in conv_buf handed to every ElementConverter call, starting at 1;
        ' both directions use this same call order, so reordering these lines changes the record
        ' layout.
        Dim iii As Integer = 1
        'ELEMENTS CONVERSION
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, data_direction, iii, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, data_direction, iii, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, data_direction, iii, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.Level, data_direction, iii, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.Fan, data_direction, iii, IsBigEndian)
        ' A placeholder byte between Fan and Duration keeps Duration and every later field at its
        ' place in the buffer.
        ElementConverter(conv_buf, unused_byte, data_direction, iii, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.Duration, data_direction, iii, IsBigEndian)
        ' Both water arrays are converted whole, every From value before any To value, so their
        ' lengths are part of the layout.
        For i As Byte = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(i), data_direction, iii, IsBigEndian)
        Next
        For i As Byte = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(i), data_direction, iii, IsBigEndian)
        Next
        ElementConverter(conv_buf, m_structWaterAndFeed.TemperatureDiff, data_direction, iii, IsBigEndian)

        'TABLE VARIABLES INITIALIZATION
        m_listVentModeParameterValue(0) = m_structWaterAndFeed.Level
        ' Fan is used as a position in the fan combo list, so a Fan of 31 or more has no entry and
        ' the lookup throws.
        m_listVentModeParameterValue(1) = m_listStrFanCombo(m_structWaterAndFeed.Fan)
        ' m_enumCycleDays counts days, one more than the zero-based cycle option; for example, a
        ' FeedCycle of 2 gives 3 days.
        m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1

        ' Entry 0 holds the week mask and entry 1 the day mask; ValidateFeedDayCycleSelect reads
        ' them by cycle mode, and UpdateStruct writes them back.
        m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek
        m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays
        SetSelectedCycleMode()
    End Sub

    ''' <summary>
    ''' Turns value cells into combo boxes and sets the number format at the same row positions that
    ''' ConvertDataFromStructureToDataTable uses; the result is True in every branch.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If m_enumProductionType = PP_ProductionType.Platinum_RACE Then
            ' Only static vent mode gets a fan combo in row 0; in other vent modes row 0 stays a
            ' plain cell for the numeric Level.
            If m_enumVentMode = VentMode._Static Then
                dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
                For j As Integer = 0 To m_listStrFanCombo.Count - 1
                    dg_display.ComboCellList(0, 1) = m_listStrFanCombo.Item(j)
                Next
            End If
            dg_display.CellFormat(2, 1) = "{0:0.0}"
            dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
            For j As Integer = 0 To m_strListCycleOptions.Count - 1
                dg_display.ComboCellList(3, 1) = m_strListCycleOptions.Item(j)
            Next
        Else
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            For j As Integer = 0 To m_strListCycleOptions.Count - 1
                dg_display.ComboCellList(0, 1) = m_strListCycleOptions.Item(j)
            Next

        End If
        Return True
    End Function

    ''' <summary>
    ''' Other production types show only the feed-cycle row; Platinum_RACE adds the vent-mode,
    ''' duration and temperature-difference rows, giving four rows of label and value.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        If m_enumProductionType = PP_ProductionType.Platinum_RACE Then
            m_intTableTotalRows += 3
        End If
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If m_enumProductionType = PP_ProductionType.Platinum_RACE Then
            ' The vent mode picks which entry of the two vent-mode arrays row 0 shows, so both
            ' arrays need values first, as CopyData provides.
            dg_table(0, 0) = m_listVentModeParameterString(m_enumVentMode)
            dg_table(0, 1) = m_listVentModeParameterValue(m_enumVentMode)

            dg_table(1, 0) = Language("Sys_WaterAndFeed_Struct.Duration")
            dg_table(1, 1) = m_structWaterAndFeed.Duration

            dg_table(2, 0) = Language("Sys_WaterAndFeed_Struct.TemperatureDiff")
            ' The stored difference is converted to display units here, and UpdateStruct converts
            ' it back with DiffToTransmit.
            dg_table(2, 1) = DiffToView(m_structWaterAndFeed.TemperatureDiff)

            dg_table(3, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            dg_table(3, 1) = m_strListCycleOptions.Item(m_structWaterAndFeed.FeedCycle)
        Else
            dg_table(0, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            dg_table(0, 1) = m_strListCycleOptions.Item(m_structWaterAndFeed.FeedCycle)
        End If
        UpdateHelpArray(dg_table)
        UpdateDownGrid()
    End Sub

    ''' <summary>
    ''' Only Platinum_RACE writes duration, temperature difference, level and fan; the water windows
    ''' are read from the lower grid only when the cycle mode is not Always.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If m_enumProductionType <> PP_ProductionType.Platinum_RACE Then
            m_structWaterAndFeed.FeedCycle = CByte(dg_display(0, 1))
        Else
            m_structWaterAndFeed.Duration = CShort(dg_display(1, 1))
            m_structWaterAndFeed.TemperatureDiff = DiffToTransmit(dg_display(2, 1))
            m_structWaterAndFeed.FeedCycle = CByte(dg_display(3, 1))
            m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(1)
            m_structWaterAndFeed.FeedWeek = m_intSelectedFeedDays(0)

            ' Level comes from the vent-mode array, which ValueValidation updates on accepted row
            ' 0 edits, not from the grid cell.
            m_structWaterAndFeed.Level = m_listVentModeParameterValue(0)
            If m_enumVentMode = VentMode._Static And m_enumProductionType = PP_ProductionType.Platinum_RACE Then
                ' Until a fan edit is validated, the entry still holds the combo text set by
                ' CopyData, so the text is turned into its list position; for example, the text
                ' for relay 65 becomes 1.
                If IsNumeric(m_listVentModeParameterValue(1)) = False Then
                    m_listVentModeParameterValue(1) = m_listStrFanCombo.IndexOf(m_listVentModeParameterValue(1))
                End If
                m_structWaterAndFeed.Fan = m_listVentModeParameterValue(1)

            End If
        End If
        If m_enumCycleMode <> FeedCycleModes.Always Then 'not always

            m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(1)
            m_structWaterAndFeed.FeedWeek = m_intSelectedFeedDays(0)
            ' Row 1 of the first extra grid holds two watering windows as From, To, From, To in
            ' columns 0 to 3, each converted from time text to a number.
            m_structWaterAndFeed.WaterFrom(0) = FromTimeToNum(m_objDownGridProperties.MoreGridData(0).Data.Rows(1).Item(0))
            m_structWaterAndFeed.WaterTo(0) = FromTimeToNum(m_objDownGridProperties.MoreGridData(0).Data.Rows(1).Item(1))
            m_structWaterAndFeed.WaterFrom(1) = FromTimeToNum(m_objDownGridProperties.MoreGridData(0).Data.Rows(1).Item(2))
            m_structWaterAndFeed.WaterTo(1) = FromTimeToNum(m_objDownGridProperties.MoreGridData(0).Data.Rows(1).Item(3))

        End If
    End Sub
    ''' <summary>
    ''' Cycle rows go to ValidateFeedDayCycleSelect, and a static-mode row 0 takes the fan choice;
    ''' every other row must be numeric and within 0 and a per-row maximum, or the cell reverts to
    ''' its help_array value.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim current_value As Object
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        If m_enumProductionType = PP_ProductionType.Platinum_RACE Then
            ' In Platinum_RACE the feed cycle is row 3; for other production types it is the only
            ' row, row 0.
            If row_num = 3 Then ''If cycle time...
                ValidateFeedDayCycleSelect(row_num, col_num, dg_table)
                Exit Sub
            End If
        Else
            If row_num = 0 Then ''If cycle time...
                ValidateFeedDayCycleSelect(row_num, col_num, dg_table)
                Exit Sub
            End If
        End If
        current_value = dg_table(row_num, col_num) ''take the new value from the table
        ' In static mode row 0 is the fan combo, so the chosen text is stored as its list
        ' position, with no range check.
        If row_num = 0 And m_enumVentMode = VentMode._Static Then
            m_listVentModeParameterValue(1) = m_listStrFanCombo.IndexOf(current_value)
            Exit Sub
        End If
        If CheckMinus(current_value) = False Or IsNumeric(current_value) = False Then 'if true exit sub (not number/minus etc..)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The minimum stays 0 for every row; for example, a level of 45 fails the limit of 30,
        ' shows the message and restores the previous value.
        Select Case row_num
            Case 0
                max_val = 30 'Level Max
            Case 1
                max_val = 999
            Case 2
                ' The limit is 10 in transmitted units, converted so that it compares with the
                ' displayed value.
                max_val = DiffToView(10)
        End Select
        If CheckMinMaxValue(current_value, min_val, max_val) = False Then
            ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Accepted values become the new fallback; an accepted row 0 value is the Level, which
        ' UpdateStruct reads from the array.
        help_array(row_num, col_num) = current_value
        If row_num = 0 Then
            m_listVentModeParameterValue(0) = current_value
        End If
    End Sub

    ''' <summary>
    ''' Maps the chosen cycle option to its index and sets the cycle mode: index 0 or no match means
    ''' Always, 6 means Specific, and any other positive index means Days.
    ''' </summary>
    Private Sub ValidateFeedDayCycleSelect(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim current_val As Object = dg_table(row_num, col_num)
        Dim newIndex As Object

        SearchedValue = current_val
        ' FindIndex returns -1 when no option matches, and that case falls to Always below.
        newIndex = m_strListCycleOptions.FindIndex(AddressOf FindItemInArray)
        If newIndex > 0 Then
            m_enumCycleMode = FeedCycleModes.Days
            If newIndex = 6 Then
                m_enumCycleMode = FeedCycleModes.Specific
            End If
            ' The day list is rebuilt only when the day count changes, so picking the same option
            ' keeps the current selection.
            If CInt(newIndex + 1) <> m_enumCycleDays Then
                m_enumCycleDays = newIndex + 1
                m_structWaterAndFeed.FeedCycle = newIndex
                m_intSelectedDays.Clear()
                Dim tmp_val As Integer
                For i As Integer = 1 To m_enumCycleDays
                    ' Each day's flag is one bit of the mask picked by cycle mode, lowest bit
                    ' first; for example, with 3 days and a mask of 5 (binary 101), the list
                    ' becomes 1, 0, 1.
                    tmp_val = (m_intSelectedFeedDays(m_enumCycleMode) >> (i - 1)) And 1
                    m_intSelectedDays.Add(tmp_val)
                Next
            End If
        Else
            m_enumCycleMode = FeedCycleModes.Always
        End If
        ' The lower grid is refreshed in every case, including Always.
        UpdateDownGrid(True)
    End Sub

End Class
