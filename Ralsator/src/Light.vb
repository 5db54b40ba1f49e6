' Holds a 51-entry lighting schedule and moves it between a byte buffer, an editable grid and
' back, for table version 4 only. SetRowsAndColsNum must run first. It marks which of four relays
' (codes 144 to 147 in the relay layout) and which of four dimmers (analog outputs 5 to 8) are
' present, and the flags it leaves in Light_Relay and Light_Dimmer decide which grid columns
' exist. The display, grid-fill and struct-update methods then all walk the same column order:
' day, start time, present relays, present dimmers. Grid row r maps to table entry r + 1, so entry
' 0 is copied to and from the buffer but never shown.
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class Light
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Fifty-one entries, indexes 0 to 50, while the grid shows 50 rows built from entries 1 to 50.
    ''' </summary>
    Const ARRAY_SIZE As Int16 = 51
    Private light_table(ARRAY_SIZE - 1) As Light_Struct
    ''' <summary>
    ''' Flag per relay slot 0 to 3, set to 1 by SetRowsAndColsNumVer4 when relay code 144 + slot is
    ''' in the relay layout.
    ''' </summary>
    Private Light_Relay(3) As Byte
    ''' <summary>
    ''' Per dimmer slot, 0 when absent, otherwise the analog output number plus one (6 to 9).
    ''' Subtracting 6 gives the Intens index, e.g. output 7 stores 8 and reads Intens(2).
    ''' </summary>
    Private Light_Dimmer(3) As Byte

    Sub New()
        m_intTableCommandID = 38
        _ShowColumnsHeader = True
        enable_send_to = True
        ' The record size is measured from one entry, so it follows the layout of Light_Struct.
        m_intRecordSize = Len(light_table(0))
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 4 has a layout; for any other version nothing is copied.
        If (Table_Version = 4) Then
            CopyDataVer4(data_direction)

        End If
    End Sub

    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
        Dim item_num As Integer
        Dim i As Integer = 1

        ' When reading, every entry is reset through Initialize before any field is read in.
        If data_direction = DataDirection.read_variable_from_buffer Then
            For item_num = 0 To 50
                light_table(item_num).Initialize()
            Next
        End If
        ' Every call is handed the same counter i, starting at 1, so this field order (four
        ' relays, four intensities, day, start) is the buffer layout and must not be reordered.
        ' All 51 entries are copied, entry 0 included.
        For item_num = 0 To 50
            ElementConverterA(conv_buf, light_table(item_num).Relay(0), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Relay(1), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Relay(2), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Relay(3), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Intens(0), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Intens(1), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Intens(2), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Intens(3), data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).Day, data_direction, i)
            ElementConverterA(conv_buf, light_table(item_num).start, data_direction, i)
        Next

    End Sub

    Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 4 Then
            Return DisplayDataGridVer4(dg_display)
        End If
        ' Any version other than 4 returns False.
        Return False
    End Function

    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")

        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Time")

        Dim rel As Integer = 0
        Dim diamera As Integer = 0
        Dim dim_num As Integer = 0

        ' Columns 0 and 1 are always day and start time; both are centred, day shows as a whole
        ' number and time uses the {0:00:00} pattern.
        While rel <= 1
            dg_display.ColumnAlignment(rel) = DataGridViewContentAlignment.MiddleCenter
            rel += 1
        End While
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:00:00}"

        ' Relay columns start at 2 and hold only the relays flagged present, in slot order.
        ' GetRelayLanguageString gets the same code, 144 + slot, that SetRowsAndColsNumVer4
        ' searched for.
        Dim j As Integer = 2
        rel = 0
        While rel <= 3
            If Light_Relay(rel) = 1 Then
                dg_display.TheDataGrid.Columns(j).HeaderText = GetRelayLanguageString(rel + 144)

                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
                j += 1
                dim_num += 1
            End If
            rel += 1
        End While

        rel = 0

        ' Dimmer columns follow the relay columns. The header key is built from the slot position,
        ' e.g. slot 0 gives INTENSITY_LIGHT_DIMMER_1, not from the analog output number.
        While rel <= 3
            If Light_Dimmer(rel) > 0 Then
                dg_display.TheDataGrid.Columns(j).HeaderText = Language.Item("INTENSITY_LIGHT_DIMMER_" & Trim(rel + 1).ToString)

                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(j) = "{0:0}"

                j += 1
                diamera += 1
            End If
            rel += 1
        End While


        ' A second walk from column 2 turns only the relay columns into check boxes. Because
        ' relays sit directly after the time column, counting present relays again reaches the
        ' same columns.
        j = 2

        rel = 0

        While rel <= 3
            If Light_Relay(rel) = 1 Then
                dg_display.ColumnPresentation(j) = New System.Windows.Forms.DataGridViewCheckBoxCell
                j += 1
            End If
            rel += 1
        End While

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = 4) Then
            SetRowsAndColsNumVer4()
        End If
    End Sub

    Private Sub SetRowsAndColsNumVer4()
        Dim i As Integer
        Dim rel As Integer
        ' Fifty rows, matching entries 1 to 50. Columns start at day and time and grow by one per
        ' present relay or dimmer.
        m_intTableTotalRows = 50


        m_intTableTotalColumns = 2

        i = 0

        ' SearchedValue is the state read by FindItemInArray, so it must be set before each
        ' Array.Exists call. Example: with codes 144 and 146 present, Light_Relay becomes 1,0,1,0
        ' and the column count reaches 4.
        For rel = 144 To 147
            SearchedValue = rel
            If Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray) Then
                Light_Relay(i) = 1
                m_intTableTotalColumns += 1
            End If
            i += 1

        Next


        i = 0

        ' Analog outputs 5 to 8 are looked up in m_arrayAnalogOutputs. A found output is stored as
        ' rel + 1, which the grid-fill and struct-update methods turn back into an Intens index by
        ' subtracting 6.
        For rel = 5 To 8
            SearchedValue = rel
            If Array.Exists(Of Object)(m_arrayAnalogOutputs, AddressOf FindItemInArray) Then
                Light_Dimmer(increase(i)) = rel + 1
                m_intTableTotalColumns += 1
            End If
        Next


    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = 4) Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim k As Integer
        Dim col_num As Integer
        ' Entry i goes to grid row i - 1, and the cells are written in the same column order
        ' DisplayDataGridVer4 labels.
        For i = 1 To m_intTableTotalRows

            dg_table.AddData(light_table(i).Day, i - 1, 0)
            dg_table.AddData(FromNumToTime(light_table(i).start), i - 1, 1)

            col_num = 2
            For k = 0 To 3
                If Light_Relay(k) = 1 Then
                    dg_table.AddData(light_table(i).Relay(k), i - 1, col_num)
                    col_num += 1
                End If
            Next

            For k = 0 To 3
                If Light_Dimmer(k) > 0 Then
                    ' Light_Dimmer(k) - 6 picks the intensity channel, e.g. output 5, stored as 6,
                    ' reads Intens(0).
                    dg_table.AddData(light_table(i).Intens(Light_Dimmer(k) - 6), i - 1, col_num)
                    col_num += 1
                End If
            Next

        Next

        UpdateHelpArray(dg_table)
    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then
            UpdateStructVer4(dg_table)
        End If

    End Sub

    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable)
        Dim j As Integer
        Dim k As Integer
        Dim col_num As Integer

        ' Grid row j writes back into entry j + 1, mirroring UpdateDataGridVer4, and walks the
        ' columns in the same order.
        For j = 0 To m_intTableTotalRows - 1

            light_table(j + 1).Day = dg_table(j, 0)
            light_table(j + 1).start = FromTimeToNum(dg_table(j, 1))


            col_num = 2
            For k = 0 To 3
                If (Light_Relay(k) = 1) Then
                    ' A relay cell counts as off only when it equals the text False; any other
                    ' value sets the relay to 1.
                    If (dg_table(j, col_num) = "False") Then
                        light_table(j + 1).Relay(k) = 0
                    Else
                        light_table(j + 1).Relay(k) = 1
                    End If
                    col_num += 1
                End If
            Next

            For k = 0 To 3
                If Light_Dimmer(k) > 0 Then

                    ' The cell value is assigned straight into the intensity byte; its 0 to 100
                    ' range is checked in ValueValidationVer4.
                    light_table(j + 1).Intens(Light_Dimmer(k) - 6) = dg_table(j, col_num)
                    col_num += 1
                End If
            Next

        Next
    End Sub

    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 4 Then
            ValueValidationVer4(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Column 0 is the day and column 1 the start time; the relay check boxes are left alone and
    ''' the dimmer columns take 0 to 100 percent.
    ''' </summary>
    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case col_num
            Case 0 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PB_Message5")))
            Case 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case Else
                ' IsCheckBoxValue tells relay cells apart from dimmer cells, since both lie beyond
                ' column 1 and their positions depend on which hardware is present.
                If Not IsCheckBoxValue(dg_table.Item(row_num, col_num)) Then CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub

End Class
