' Holds a device table of humidity-treatment rows, each stored as Short values, and moves it
' between a conversion buffer, an editable grid and an interactive chart. Receive fills a list of
' records from conv_buf, and ConvertDataFromStructureToDataTable copies that list into grid
' columns. ValueValidation checks each edited cell against its column's limits and restores the
' last accepted value when a check fails. UpdateStruct then copies the grid back into the list,
' and transmit writes the list to conv_buf. The leading record stays outside the list and goes
' back unedited. HumidityTreatment_STD follows the same flow with ten three-column rows and no
' leading record.
Option Explicit On
Imports DalnoMex
Imports Dundas.Charting.WinControl

Public Class HumidityTreatment
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One table row as four Short fields, created per row by CopyDataForReceive; since it is a
    ''' class, list entries are references that UpdateStruct edits in place.
    ''' </summary>
    Protected Class HumidityTreatment_Struct

        Public Day As Short
        Public Target As Short
        Public Duration As Short
        Public _On As Short
    End Class

    ''' <summary>
    ''' Grid column indexes; note that the Duration field is shown in DELAY_COL and the _On field in
    ''' DURATION_COL, matching the header order set in InitializeTable.
    ''' </summary>
    Private Const DAY_COL As Byte = 0
    Private Const HUMIDITY_COL As Byte = 1
    Private Const DELAY_COL As Byte = 2
    Private Const DURATION_COL As Byte = 3

    '---------------------------------------------------------
    Protected m_listStructHumidityTreatment As New List(Of HumidityTreatment_Struct)
    ''' <summary>
    ''' Scratch reference reused by every loop below, so it only points at whichever row was handled
    ''' last.
    ''' </summary>
    Protected m_structHumidityTreatment As HumidityTreatment_Struct
    ''' <summary>
    ''' Record read before the rows on receive and written back first on transmit; nothing else in
    ''' this class changes it.
    ''' </summary>
    Protected m_structLeadingRecord As HumidityTreatment_Struct
    ''' <summary>
    ''' Kept by LoadChart so the chart's MouseUp handler can read and write the same grid the table
    ''' was drawn from.
    ''' </summary>
    Protected m_objDgTable As datagridTable
    '---------------------------------------------------------
    Protected m_listColumnsHeader As New List(Of String)

    ''' <summary>
    ''' These values are set before any derived constructor body runs, so HumidityTreatment_STD can
    ''' overwrite the command ID and row count afterwards.
    ''' </summary>
    Public Sub New()

        m_intTableCommandID = 34
        _ShowColumnsHeader = True
        enable_send_to = True
        m_intTableTotalRows = 20
    End Sub

    ''' <summary>
    ''' The header list order fixes the column count that SetRowsAndColsNum reports, so the headers
    ''' must be filled here before that count is taken.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listColumnsHeader.Clear()
        m_listColumnsHeader.AddRange(New String() {Language("PP_Day"), Language("PP_Humidity"), Language("HumidityTreatment.Delay"), Language("HumidityTreatment.Duration")})
    End Sub
    Protected Overrides Sub CopyDataForReceive()

        Dim v As Integer
        Dim byte_num As Integer = 1

        ' The record read here comes before the row records and is never added to the list, so
        ' the list gets exactly m_intTableTotalRows rows. It is kept in m_structLeadingRecord,
        ' which transmit sends back in the leading slot.
        m_structHumidityTreatment = New HumidityTreatment_Struct
        ' The same byte_num variable is handed to every call in a fixed field order, Day, Target,
        ' Duration, _On, which CopyDataForTransmit repeats exactly.
        ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, byte_num)
        m_structLeadingRecord = m_structHumidityTreatment

        ' Clearing first means a repeated receive replaces the rows instead of appending to them.
        m_listStructHumidityTreatment.Clear()
        For v = 0 To m_intTableTotalRows - 1

            m_structHumidityTreatment = New HumidityTreatment_Struct
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, byte_num)
            m_listStructHumidityTreatment.Add(m_structHumidityTreatment)
        Next
    End Sub
    Protected Overrides Sub CopyDataForTransmit()

        Dim v As Integer
        Dim byte_num As Integer = 1

        ' The leading record goes out first, so transmit has the same layout receive read; the
        ' list must already hold m_intTableTotalRows entries or the indexing below fails.
        m_structHumidityTreatment = m_structLeadingRecord
        ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, byte_num)
        ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, byte_num)
        For v = 0 To m_intTableTotalRows - 1

            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, byte_num)
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim v As Integer

        dg_display.CaptionText = m_strTableCaption

        ' Exactly four headers are assigned, one per entry added in InitializeTable.
        dg_display.TheDataGrid.Columns(0).HeaderText = m_listColumnsHeader(0)
        dg_display.TheDataGrid.Columns(1).HeaderText = m_listColumnsHeader(1)
        dg_display.TheDataGrid.Columns(2).HeaderText = m_listColumnsHeader(2)
        dg_display.TheDataGrid.Columns(3).HeaderText = m_listColumnsHeader(3)

        ' m_intTableTotalColumns comes from SetRowsAndColsNum, so alignment and the whole-number
        ' format cover as many columns as there are headers.
        For v = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(v) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(v) = "{0:0}"

        Next

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()

        ' With four headers here this is 4; the STD subclass inherits this method and gets 3 from
        ' its own header list.
        m_intTableTotalColumns = m_listColumnsHeader.Count
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim v As Integer

        ' Row v of the list becomes grid row v; the leading record is not shown.
        For v = 0 To m_listStructHumidityTreatment.Count - 1

            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            dg_table.AddData(m_structHumidityTreatment.Day, v, DAY_COL)
            dg_table.AddData(m_structHumidityTreatment.Target, v, HUMIDITY_COL)
            dg_table.AddData(m_structHumidityTreatment.Duration, v, DELAY_COL)
            dg_table.AddData(m_structHumidityTreatment._On, v, DURATION_COL)
        Next

        ' Called after filling so help_array starts from the displayed values, which
        ' ValueValidation later restores on rejected input.
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim v As Integer

        ' Each row is taken out and put back at the same index, so order and count stay unchanged
        ' while its fields are overwritten from the grid.
        For v = 0 To m_listStructHumidityTreatment.Count - 1


            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            m_listStructHumidityTreatment.RemoveAt(v)
            m_structHumidityTreatment.Day = CShort(dg_table(v, DAY_COL))
            m_structHumidityTreatment.Target = CShort(dg_table(v, HUMIDITY_COL))
            m_structHumidityTreatment.Duration = CShort(dg_table(v, DELAY_COL))
            m_structHumidityTreatment._On = CShort(dg_table(v, DURATION_COL))
            m_listStructHumidityTreatment.Insert(v, m_structHumidityTreatment)
        Next
    End Sub
    ''' <summary>
    ''' A rejected cell is reset from help_array(row_num, col_num), and an accepted one is stored
    ''' there at the end, so help_array always holds the last good value for each cell.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min_limit As Object = 0
        Dim max_limit As Object = 0
        Dim val As Object = dg_table(row_num, col_num)

        If val.ToString = "" Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Both branches run the same sign and numeric check; a value that fails it is restored
        ' without any message.
        If MyBase.MemoryVersion >= 24 And col_num <> DAY_COL Then

            If CheckMinus(val) = False Or IsNumeric(val) = False Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Else
            If CheckMinus(val) = False Or IsNumeric(val) = False Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        End If

        ' Limits per column, for example with MemoryVersion 24 a Day of -3 fits -7..999, while
        ' with an earlier version the range is 0..999 and -3 is rejected.
        Select Case col_num

            Case DAY_COL

                If MyBase.MemoryVersion >= 24 Then
                    min_limit = (-7)
                Else
                    min_limit = 0
                End If
                max_limit = 999
            Case DELAY_COL

                min_limit = 0
                max_limit = 999
            Case DURATION_COL

                min_limit = 0
                max_limit = 9999
            ' A humidity of 120 exceeds 100, so the range message is shown and the cell reverts to
            ' its help_array value.
            Case HUMIDITY_COL

                min_limit = 0
                max_limit = 100
        End Select

        If CheckMinMaxValue(val, min_limit, max_limit) = False Then

            ShowMinMaxMsg(CStr(Language("PB_Message5")), min_limit, max_limit)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = val
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        m_objChart = Nothing

        Dim objTable As New DataTable
        Dim series_num As Integer = 0

        objTable = dg_table.GetDataTable.Copy
        ' Counts leading rows while column 0 keeps strictly increasing; for Day values 1, 5, 9, 3
        ' the count stops at the fourth row and series_num is 3.
        For v = 0 To objTable.Rows.Count - 1

            If v = 0 Then

                series_num += 1

            ElseIf Val(objTable.Rows(v).Item(0)) > Val(objTable.Rows(v - 1).Item(0)) Then

                series_num += 1

            Else
                Exit For
            End If
        Next

        m_objChart = New ZalviNo.Chart(objTable, form_title, series_num, file_path, Me.TableCaption, 3, 0)
        m_objChart.Language = MyBase.LangCollection
        m_objChart.AllowUpdateChart = True
        ' Fixed Y range and interval, independent of the per-column limits that ValueValidation
        ' applies.
        m_objChart.MaxYAxis = 999
        m_objChart.AxisYInterval = 50

        m_objChart.InitializeChart()
        For v = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(v) = "0"
        Next
        m_objDgTable = dg_table
        ' The handler is added on each call with a new chart object created just above.
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()

        Return True
    End Function

    ''' <summary>
    ''' Runs after a mouse release on the chart, syncing at most one changed point into the grid and
    ''' then redrawing every point from the grid.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim objChart As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)
        Dim flgNewVal As Boolean = False

        For v = 0 To objChart.Series.Count - 1

            If objChart.Series.Item(v).Enabled = True Then

                Dim objPoints As DataPointCollection = objChart.Series.Item(v).Points
                For s = 0 To objPoints.Count - 1

                    Dim arrYValues As Double() = objPoints.Item(s).YValues
                    ' Series v maps to grid column v + 1 because column 0 holds the Day value;
                    ' both sides are compared as formatted text, so sub-unit moves under format
                    ' "0" do not count as a change.
                    If m_objDgTable(s, v + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(v) & "}", arrYValues(0)) Then

                        m_objDgTable(s, v + 1) = String.Format("{0:" & m_objChart.SeriesFormat(v) & "}", arrYValues(0))
                        ' Validation may reject the value and put the old one back, which the copy
                        ' loop below then shows on the chart.
                        ValueValidation(s, v + 1, m_objDgTable)
                        flgNewVal = True
                        ' Only the first differing point is taken; this exit and the one below end
                        ' both loops.
                        Exit For
                    End If
                Next
            End If
            If flgNewVal = True Then
                Exit For
            End If
        Next

        ' Every point is rewritten from the grid, so a value rejected by ValueValidation snaps
        ' back to the stored one.
        For v = 0 To objChart.Series.Count - 1

            For s = 0 To objChart.Series.Item(v).Points.Count - 1
                objChart.Series.Item(v).Points.Item(s).YValues(0) = m_objDgTable(s, v + 1)
            Next
        Next

        If flgNewVal = True Then

            objChart.Invalidate()
        End If
    End Sub
End Class

''' <summary>
''' Three-column variant whose rows add VentChange; it reuses the base list, grid and validation
''' flow but has no leading record.
''' </summary>
Public Class HumidityTreatment_STD
    Inherits HumidityTreatment

    ''' <summary>
    ''' Adds VentChange to the base row fields; the casts below rely on every list entry having been
    ''' created as this type by CopyDataForReceive.
    ''' </summary>
    Private Class HumidityTreatment_StructSTD
        Inherits HumidityTreatment_Struct

        Public VentChange As Short
    End Class

    Private Const DAY_COL As Byte = 0
    Private Const HUMIDITY_COL As Byte = 1
    Private Const VENT_COL As Byte = 2

    Public Sub New()
        ' Overrides the values the base constructor has just set, giving a different table command
        ' and ten rows.
        m_intTableCommandID = 20
        m_intTableTotalRows = 10
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listColumnsHeader.Clear()
        ' Three headers, so the inherited SetRowsAndColsNum gives three columns.
        m_listColumnsHeader.AddRange(New String() {Language("PP_Day"), Language("PP_Humidity") & " %", Language("HumidityTreatment.VentChange")})
    End Sub
    Protected Overrides Sub CopyDataForReceive()

        Dim v As Integer
        Dim byte_num As Integer = 1

        ' Rows start at the buffer position where the base class would read its leading record,
        ' since this override reads no leading record.
        m_listStructHumidityTreatment.Clear()
        For v = 0 To m_intTableTotalRows - 1

            m_structHumidityTreatment = New HumidityTreatment_StructSTD
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, CType(m_structHumidityTreatment, HumidityTreatment_StructSTD).VentChange, m_enumDataDirection, byte_num)
            m_listStructHumidityTreatment.Add(m_structHumidityTreatment)
        Next
    End Sub
    Protected Overrides Sub CopyDataForTransmit()

        Dim v As Integer
        Dim byte_num As Integer = 1

        For v = 0 To m_intTableTotalRows - 1

            ' Writes the three fields in the order receive read them; the cast needs entries
            ' created by CopyDataForReceive.
            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, byte_num)
            ElementConverterA(conv_buf, CType(m_structHumidityTreatment, HumidityTreatment_StructSTD).VentChange, m_enumDataDirection, byte_num)
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim v As Integer

        dg_display.CaptionText = m_strTableCaption

        dg_display.TheDataGrid.Columns(0).HeaderText = m_listColumnsHeader(0)
        dg_display.TheDataGrid.Columns(1).HeaderText = m_listColumnsHeader(1)
        dg_display.TheDataGrid.Columns(2).HeaderText = m_listColumnsHeader(2)

        For v = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(v) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(v) = "{0:0}"

        Next

        Return True
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim v As Integer

        For v = 0 To m_listStructHumidityTreatment.Count - 1

            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            dg_table.AddData(m_structHumidityTreatment.Day, v, DAY_COL)
            dg_table.AddData(m_structHumidityTreatment.Target, v, HUMIDITY_COL)
            dg_table.AddData(CType(m_structHumidityTreatment, HumidityTreatment_StructSTD).VentChange, v, VENT_COL)
        Next

        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim v As Integer

        ' Loops over m_intTableTotalRows rather than the list count, so the list must already hold
        ' all ten rows.
        For v = 0 To m_intTableTotalRows - 1

            m_structHumidityTreatment = m_listStructHumidityTreatment(v)
            m_listStructHumidityTreatment.RemoveAt(v)
            m_structHumidityTreatment.Day = CShort(dg_table(v, DAY_COL))
            m_structHumidityTreatment.Target = CShort(dg_table(v, HUMIDITY_COL))
            ' The cast gives the same object reference, so VentChange is set on the stored row
            ' before it is reinserted.
            CType(m_structHumidityTreatment, HumidityTreatment_StructSTD).VentChange = CShort(dg_table(v, VENT_COL))
            m_listStructHumidityTreatment.Insert(v, m_structHumidityTreatment)
        Next
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min_limit As Object = 0
        Dim max_limit As Object = 0
        Dim val As Object = dg_table(row_num, col_num)

        If val.ToString = "" Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If MyBase.MemoryVersion >= 24 And col_num = DAY_COL Then ' negative values were added only in memory version >= 24 
            '                                                  and only allowed in DAY (first) column

            If (CheckMinus(val) = False) Or (IsNumeric(val) = False) Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Else
            If (CheckMinus(val) = False) Or (IsNumeric(val) = False) Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        End If

        Select Case col_num

            Case DAY_COL

                If MyBase.MemoryVersion >= 24 Then
                    min_limit = (-7)
                Else
                    min_limit = 0
                End If
                max_limit = 999
            ' Humidity and vent change share the 0..100 range; for example a vent value of 150
            ' shows the range message and reverts.
            Case HUMIDITY_COL, VENT_COL

                min_limit = 0
                max_limit = 100
        End Select
        If CheckMinMaxValue(val, min_limit, max_limit) = False Then

            ShowMinMaxMsg(CStr(Language("PB_Message5")), min_limit, max_limit)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Stores the accepted value so later rejections restore it.
        help_array(row_num, col_num) = val
    End Sub
End Class
