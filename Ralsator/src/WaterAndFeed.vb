' Holds a 51-entry water and feed schedule and converts it between a byte buffer, a grid and back,
' for table version 5 only. SetRowsAndColsNumVer5 scans the relay layout and sets the water_relay,
' feed_relay and auger_relay flags, two slots each. Those flags decide which check-box columns the
' display, grid-fill and struct-update methods create and walk. Every pass keeps the same column
' order: day, time, present water relays, feed relays, then auger relays. Grid row r maps to entry
' r + 1, so entry 0 is carried in the buffer but not shown.
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities

''' <summary>
''' One schedule entry holds a day, a time and an on/off byte per slot for two water, two feed and
''' two auger relays. VBFixedArray(1) sizes each array to indexes 0 and 1.
''' </summary>
Friend Structure WateAndFeed_Struct
    <VBFixedArray(1)> Dim Water() As Byte
    <VBFixedArray(1)> Dim Feed() As Byte
    <VBFixedArray(1)> Dim Auger() As Byte
    Dim Day As Short
    Dim Time As Short

    ''' <summary>
    ''' Arrays inside a structure start as Nothing, so Initialize must run before the Water, Feed or
    ''' Auger elements are indexed.
    ''' </summary>
    Public Sub Initialize()
        ReDim Water(1)
        ReDim Feed(1)
        ReDim Auger(1)
    End Sub
End Structure

Partial Public Class WaterAndFeed
    Inherits SolnoLio.cPlatinumTable

    Const ARRAY_SIZE As Int16 = 51
    ''' <summary>
    ''' Fifty-one entries, indexes 0 to 50, backing 50 grid rows.
    ''' </summary>
    Dim water_feed(ARRAY_SIZE - 1) As WateAndFeed_Struct

    ''' <summary>
    ''' Set to 1 for each relay code found by SetRowsAndColsNumVer5: water 140 and 141, feed 142 and
    ''' 143, auger 148 and 149. The index is the code minus its base.
    ''' </summary>
    Dim water_relay(1) As Byte
    Dim feed_relay(1) As Byte
    Dim auger_relay(1) As Byte


    Sub New()

        m_intTableCommandID = 39
        _ShowColumnsHeader = True
        enable_send_to = True
        ' The record size is measured from one entry, the fixed arrays included.
        m_intRecordSize = Len(water_feed(0))

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only version 5 has a layout; other versions copy nothing.
        If (Table_Version = 5) Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)

        ' k starts at 1 and is handed to each call in turn. That makes the call order below (day,
        ' time, two water, two feed, two auger) the buffer layout of each entry.
        Dim k As Integer = 1
        Dim j As Integer
        For j = 0 To 50
            ' On read, each entry is initialized just before its fields are filled, so its arrays
            ' exist when indexed.
            If data_direction = DataDirection.read_variable_from_buffer Then
                water_feed(j).Initialize()
            End If
            ElementConverterA(conv_buf, water_feed(j).Day, data_direction, k)
            ElementConverterA(conv_buf, water_feed(j).Time, data_direction, k)


            ElementConverterA(conv_buf, water_feed(j).Water(0), data_direction, k)
            ElementConverterA(conv_buf, water_feed(j).Water(1), data_direction, k)

            ElementConverterA(conv_buf, water_feed(j).Feed(0), data_direction, k)
            ElementConverterA(conv_buf, water_feed(j).Feed(1), data_direction, k)

            ElementConverterA(conv_buf, water_feed(j).Auger(0), data_direction, k)
            ElementConverterA(conv_buf, water_feed(j).Auger(1), data_direction, k)

        Next

    End Sub

    Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        End If
        ' Any version other than 5 returns False.
        Return False
    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim j As Integer
        Dim water_num As Integer = 0
        Dim feed_num As Integer = 0
        Dim auger_num As Integer = 0
        Dim rel As Integer = 0


        While rel <= 1
            If water_relay(rel) = 1 Then
                water_num += 1
            End If
            rel += 1
        End While

        rel = 0

        While rel <= 1
            If feed_relay(rel) = 1 Then
                feed_num += 1
            End If
            rel += 1
        End While

        rel = 0

        While rel <= 1
            If auger_relay(rel) = 1 Then
                auger_num += 1
            End If
            rel += 1
        End While

        ' Columns 0 and 1 are always day and time, centred. Day shows as a whole number and time
        ' uses the {0:00:00} pattern.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Time")

        rel = 0
        While rel <= 1
            dg_display.ColumnAlignment(rel) = DataGridViewContentAlignment.MiddleCenter
            rel += 1
        End While
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:00:00}"

        ' Relay columns start at 2 in water, feed, auger order. Each header uses the same relay
        ' code that SetRowsAndColsNumVer5 matched, e.g. feed slot 1 uses 143.
        j = 2


        rel = 0
        While rel <= 1
            If water_relay(rel) = 1 Then
                dg_display.TheDataGrid.Columns(j).HeaderText = GetRelayLanguageString(rel + 140)
                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter

                j += 1
            End If
            rel += 1
        End While

        rel = 0
        While rel <= 1
            If feed_relay(rel) = 1 Then
                dg_display.TheDataGrid.Columns(j).HeaderText = GetRelayLanguageString(rel + 142)

                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
                j += 1
            End If
            rel += 1
        End While

        rel = 0
        While rel <= 1
            If auger_relay(rel) = 1 Then
                dg_display.TheDataGrid.Columns(j).HeaderText = GetRelayLanguageString(rel + 148)

                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
                j += 1
            End If
            rel += 1
        End While

        ' Every column after the time column is a relay, so a second walk from 2 in the same order
        ' gives each one a check-box cell.
        j = 2
        rel = 0
        While rel <= 1
            If water_relay(rel) = 1 Then
                dg_display.ColumnPresentation(j) = New System.Windows.Forms.DataGridViewCheckBoxCell
                j += 1
            End If
            rel += 1
        End While

        rel = 0
        While rel <= 1
            If feed_relay(rel) = 1 Then
                dg_display.ColumnPresentation(j) = New System.Windows.Forms.DataGridViewCheckBoxCell
                j += 1
            End If
            rel += 1
        End While

        rel = 0
        While rel <= 1
            If auger_relay(rel) = 1 Then
                dg_display.ColumnPresentation(j) = New System.Windows.Forms.DataGridViewCheckBoxCell
                j += 1
            End If
            rel += 1
        End While


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = 5) Then
            SetRowsAndColsNumVer5()
        End If
    End Sub

    Private Sub SetRowsAndColsNumVer5()
        ' Fifty rows. Columns start at 2 and grow by one per matched relay code.
        m_intTableTotalRows = 50
        m_intTableTotalColumns = 2
        ' Slots 1 to 80 of _RelaysLayout are read. Each code from 140 to 143 or 148 to 149 sets
        ' its flag, e.g. code 149 sets auger_relay(1), and other codes are ignored.
        For i As Integer = 1 To 80
            Select Case CShort(_RelaysLayout(i))
                Case 140, 141
                    water_relay(CShort(_RelaysLayout(i)) - 140) = 1
                    m_intTableTotalColumns += 1
                Case 142, 143
                    feed_relay(CShort(_RelaysLayout(i)) - 142) = 1
                    m_intTableTotalColumns += 1
                Case 148, 149
                    auger_relay(CShort(_RelaysLayout(i)) - 148) = 1
                    m_intTableTotalColumns += 1
            End Select
        Next
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)

        Dim col_num As Integer
        Dim j As Integer
        Try
            ' The grid is filled column by column: first day and time for all rows, then one full
            ' column per present relay. Row i takes entry i + 1.
            For i As Integer = 0 To m_intTableTotalRows - 1

                dg_table.AddData(water_feed(i + 1).Day, i, 0)
                dg_table.AddData(FromNumToTime(water_feed(i + 1).Time), i, 1)
            Next
            col_num = 2


            ' col_num advances only for present relays. For example, with only water slot 1 and
            ' feed slot 0 present, they land in columns 2 and 3.
            For j = 0 To 1
                If (water_relay(j) = 1) Then
                    For i As Integer = 0 To m_intTableTotalRows - 1
                        dg_table.AddData(water_feed(i + 1).Water(j), i, col_num)
                    Next i
                    col_num += 1
                End If
            Next j

            For j = 0 To 1
                If (feed_relay(j) = 1) Then
                    For i As Integer = 0 To m_intTableTotalRows - 1

                        dg_table.AddData(water_feed(i + 1).Feed(j), i, col_num)
                    Next i
                    col_num += 1
                End If
            Next j

            For j = 0 To 1
                If (auger_relay(j) = 1) Then
                    For i As Integer = 0 To m_intTableTotalRows - 1

                        dg_table.AddData(water_feed(i + 1).Auger(j), i, col_num)
                    Next i
                    col_num += 1
                End If
            Next j


            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Throw with no argument passes the original exception, with its stack trace, to the
            ' caller.
            Throw

        End Try

    End Sub


    Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 5 Then
            UpdateStructVer5(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable)
        Dim col_num As Integer
        Dim rel As Integer
        Dim i As Integer
        Try
            ' Row i writes back into entry i + 1. Columns are read in the same day, time, water,
            ' feed, auger order used to fill and label the grid, so a change to one walk must be
            ' made in all of them.
            For i = 0 To m_intTableTotalRows - 1

                water_feed(i + 1).Day = dg_table(i, 0)
                water_feed(i + 1).Time = FromTimeToNum(dg_table(i, 1))

                col_num = 2
                For rel = 0 To 1
                    If (water_relay(rel) = 1) Then
                        ' Only the text False clears a relay; any other cell value stores 1. The
                        ' feed and auger loops below follow the same rule.
                        If (dg_table(i, col_num) = "False") Then
                            water_feed(i + 1).Water(rel) = 0
                        Else
                            water_feed(i + 1).Water(rel) = 1
                        End If
                        col_num += 1
                    End If
                Next rel

                For rel = 0 To 1
                    If (feed_relay(rel) = 1) Then
                        If (dg_table(i, col_num) = "False") Then
                            water_feed(i + 1).Feed(rel) = 0
                        Else
                            water_feed(i + 1).Feed(rel) = 1
                        End If
                        col_num += 1
                    End If
                Next


                For rel = 0 To 1
                    If (auger_relay(rel) = 1) Then
                        If (dg_table(i, col_num) = "False") Then
                            water_feed(i + 1).Auger(rel) = 0
                        Else
                            water_feed(i + 1).Auger(rel) = 1
                        End If
                        col_num += 1
                    End If
                Next
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>Column 0 is the day and column 1 the time; the water, feed and auger check boxes are left alone.</summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case col_num
            Case 0 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PB_Message5")))
            Case 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
        End Select
    End Sub
End Class
