' Reads the controller's event history into a buffer of 16-bit values and shows it as a read-only
' grid, one row per record, with one column per field switched on in a setup object. A pointer
' object supplies the running count of stored values. InitializeTable must supply the pointer and
' setup objects before ReadData, SetRowsAndColsNum or any collect call uses them. For the live
' view, ReadData refreshes both objects and sizes the transfer, CopyData unpacks the bytes,
' SetRowsAndColsNum derives the grid shape, and ConvertDataFromStructureToDataTable formats each
' cell. For collection, Collect_CalculateOffset and Collect_BytesToRead set the byte window,
' Collect_CopyData trims his_collect to the new values, UpdateDB appends them to a database table,
' and Collect_UpdateGrid rebuilds and sorts a grid from stored rows.
Imports System.Windows.Forms
Imports DalnoMex

Public Class HistoryView
    Inherits cHisTable
    ''' <summary>
    ''' Holds up to 10001 Shorts. CopyDataVer1 fills it from index 1 upward, which is why every grid
    ''' index calculation adds 1. Collect_CopyData resizes it to just the newly collected values,
    ''' starting at index 0.
    ''' </summary>
    Dim his_collect(10000) As Short
    Dim m_objHistoryPointer As HistoryPointer
    Dim m_objHistorySetup As HistorySetup

    ''' <summary>
    ''' Whole records the pointer count represents (count divided by active fields, truncated).
    ''' UpdateDataGridVer1 compares it with m_intTableTotalRows to tell whether the buffer has
    ''' wrapped.
    ''' </summary>
    Dim num_of_total_row As Integer
    ''' <summary>
    ''' Number of records written after the last full pass of the buffer. Only UpdateDataGridVer1
    ''' sets and reads it.
    ''' </summary>
    Dim history_index As Integer
    ''' <summary>
    ''' Set to -1 by SetRowsAndColsNumVer1 when the pointer count is zero. DisplayDataGridVer1 then
    ''' shows the "no history" message instead of building headers.
    ''' </summary>
    Dim rows As Integer

    Public Sub New()
        m_intTableCommandID = 82
        _ShowColumnsHeader = True
        ' Len of a Short is 2, so each record unit here is one 2-byte value. The byte counts in
        ' ReadData and Collect_BytesToRead are value counts times this size.
        struct_size = Len(his_collect(0))
        m_strTableName = "Menu_5_12P"
        m_intRecordSize = struct_size
    End Sub

    ''' <summary>
    ''' Picks the pointer and setup objects out of the related objects by their runtime type name.
    ''' Other entries are ignored. If either type is absent, its field stays Nothing and later reads
    ''' fail inside their Try blocks.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For i As Integer = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(i).GetType.Name
                Case "HistoryPointer"
                    m_objHistoryPointer = _RelatedObjects(i)
                Case "HistorySetup"
                    m_objHistorySetup = _RelatedObjects(i)
            End Select

        Next i
    End Sub

    Public Overrides Function ReadRelatedTables() As Boolean
        MyBase.ReadRelatedTables(True)
        Return True
    End Function

    ''' <summary>
    ''' Refreshes the pointer and then the setup before the base read, so the byte count and the
    ''' active-field flags are current. Any failed step leaves result False. An exception is shown
    ''' in a message box and also returns False.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Dim result As Boolean

        Dim complete_flag As Boolean = False
        Try
            m_intControllerID = Primery
            curr_secondery = Secondery

            If Not m_objHistoryPointer.ReadData(Primery, Secondery, offset) Then
                result = False
                Exit Try
            End If
            m_objHistoryPointer.CopyData(DataDirection.Input)

            If Not m_objHistorySetup.ReadData(Primery, Secondery, offset) Then
                result = False
                Exit Try
            End If
            m_objHistorySetup.CopyData(DataDirection.Input)

            ' Two bytes per stored value. Above 10000 values the total size is left at whatever it
            ' already was.
            If m_objHistoryPointer.Item <= 10000 Then
                m_intTotalTableDataSize = m_objHistoryPointer.Item * 2
            End If

            complete_flag = MyBase.ReadData(Primery, Secondery, offset)
            result = complete_flag
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ReadDataVer1::ReadDataVer1")
        End Try

        Return result
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version >= 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Walks conv_buf two bytes at a time, starting past element 0, and converts each pair into
    ''' his_collect(1), his_collect(2), and so on. k is set once and never changed in this method.
    ''' The loop variable i only counts elements.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim k, m As Integer
        k = 1
        Try
            m = 1
            For i As Integer = 1 To conv_buf.Length - 1 Step Len(his_collect(0))
                Utilities.ElementConverter(conv_buf, his_collect(m), data_direction, k, IsBigEndian)
                m = m + 1
            Next i
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryView::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version >= 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the headers for the live view. The header order must match the column order
    ''' UpdateDataGridVer1 uses when it writes cells.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim err As Boolean
        Dim max_col As Integer = 60
        Dim j, col As Integer

        ' This method runs only when Table_Version is at least 1, so max_col is 63 here. That
        ' covers setup flags 0 through 62.
        If Table_Version >= 1 Then
            max_col += 3
        End If

        Try
            If rows = -1 Then 'num of rows now is ‘-1’
                MessageBox.Show("No History to view...", "History View")
                Return False
            End If

            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_His_View2_81_0")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_His_View2_81_1")
            dg_display.TheDataGrid.Columns(1).DividerWidth = 3

            col = 2
            ' Flags 0 and 1 always map to grid columns 0 and 1. Each later flag that equals 1
            ' takes the next free column from 2 on, with its own language key. For example, if
            ' flags 2, 5 and 9 are set, they become columns 2, 3 and 4.
            For i As Integer = 2 To max_col - 1 '2 FOR 3 HEADERS: time, date and seq number
                If m_objHistorySetup(i) = 1 Then
                    dg_display.TheDataGrid.Columns(col).HeaderText = Language("PPE_His_View2_81_" & i)
                    col += 1
                End If
            Next i

            ' m_intTableTotalColumns comes from NumOfActive, so this loop styles exactly the
            ' active columns.
            For j = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(j).Width = 90
                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            Next j

            ' Freezing the first two columns keeps them visible while scrolling sideways through
            ' many fields.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(1).Frozen = True
            dg_display.TheDataGrid.ReadOnly = True

            err = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Temperature::DisplayDataGridVer1")
            err = False
        End Try

        Return err
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version >= 1 Then
            SetRowsAndColsNumVer1()
        End If
    End Sub

    ''' <summary>
    ''' Derives the grid shape. Columns equal the active-field count. Rows equal the whole records
    ''' the pointer count holds, capped at what 10000 values can hold.
    ''' </summary>
    Private Sub SetRowsAndColsNumVer1()
        Dim num_of_events, size As Integer

        Try

            m_intTableTotalColumns = m_objHistorySetup.NumOfActive 'm_intTableTotalColumns prev num of total columns

            size = m_intTableTotalColumns
            ' Cleared on every call, so the empty-history marker from an earlier read does not
            ' persist.
            rows = 0
            If m_objHistoryPointer.Item <= 10000 Then
                num_of_events = m_objHistoryPointer.Item * 2
                ' num_of_events is used here only to test for zero. An empty history still gets
                ' one row so the grid is not zero-sized.
                If num_of_events = 0 Then
                    m_intTableTotalRows = 1
                    rows = -1
                    num_of_total_row = 1
                Else
                    ' Integer division by subtraction of the remainder. Example: Item 250 with 12
                    ' active fields gives 250 Mod 12 = 10, so (250 - 10) / 12 = 20 rows.
                    ' num_of_total_row is also 20, so the grid takes the unwrapped path.
                    m_intTableTotalRows = (m_objHistoryPointer.Item - (m_objHistoryPointer.Item Mod size)) / size
                    num_of_total_row = Fix(m_objHistoryPointer.Item / size)
                End If
            Else
                ' Above 10000 values the row count is the whole records that fit in 10000.
                ' Example: 12 fields gives (10000 - 4) / 12 = 833 rows. With Item 10500,
                ' num_of_total_row is 875, which exceeds 833 and selects the wrapped path.
                num_of_events = 20000
                m_intTableTotalRows = (num_of_events / 2 - (num_of_events / 2 Mod size)) / size
                num_of_total_row = Fix(m_objHistoryPointer.Item / size)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Temperature::SetRowsAndColsNumVer1")
        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version >= 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Each grid row consumes one value per active flag, in flag order. Flag 0 goes to column 0,
    ''' flag 1 goes through FromNumToTime into column 1, and later flags go to successive columns
    ''' from 2. The same Select block appears three times here and again in Collect_UpdateGrid, so a
    ''' formatting change must be made in all four.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim max_col As Integer = 60
        Dim row As Integer
        Dim column As Integer
        Dim size As Double
        Dim i, j As Integer

        If Table_Version >= 1 Then
            max_col += 3
        End If

        Try
            size = m_intTableTotalColumns
            ' True only when more records were written than fit in the buffer. In that case the
            ' buffer holds a recent tail at its start and older records after it.
            If num_of_total_row > m_intTableTotalRows Then
                ' Example: Item 10500, 833 rows and 12 fields give 10500 Mod 9996 = 504 values,
                ' and 504 / 12 = 42 records past the wrap.
                history_index = ((m_objHistoryPointer.Item Mod (m_intTableTotalRows * size)) / size)
                row = 0
                For x As Integer = 0 To history_index - 1
                    column = 2
                    ' Starts at the newest record past the wrap and steps back one record per row.
                    ' With the numbers above, x = 0 reads values 493 to 504 and x = 41 reads
                    ' values 1 to 12.
                    j = 1 + ((m_objHistoryPointer.Item Mod (m_intTableTotalRows * size)) - size) - (size * x)

                    For i = 1 To max_col
                        If m_objHistorySetup(i - 1) = 1 Then
                            Select Case (i - 1)
                                Case 0
                                    dg_table(row, 0) = his_collect(j)
                                    j += 1
                                Case 1
                                    dg_table(row, 1) = Utilities.FromNumToTime(his_collect(j))
                                    j += 1
                                Case 2
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1
                                Case 3 To 48, 60 To 62
                                    ' Raw values are tenths. A displayed result of 100 when
                                    ' temp_unit is 0, or 212 otherwise, is replaced by dashes.
                                    dg_table(row, column) = TempToView(his_collect(j) / 10, False)
                                    If temp_unit = 0 Then
                                        If dg_table(row, column) = 100 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    Else
                                        If dg_table(row, column) = 212 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    End If
                                    column += 1
                                    j += 1
                                Case 49 To 54
                                    ' Example: raw 25 becomes "2.5". Raw 0 gives "0.0", which
                                    ' compares as not above zero and is shown as dashes.
                                    dg_table(row, column) = Format(his_collect(j) / 10, "#0.0")
                                    If dg_table(row, column) <= 0 Then
                                        dg_table(row, column) = "---"
                                    End If
                                    column += 1
                                    j += 1
                                ' Raw -10 is shown as dashes. Any other value is tenths passed
                                ' through WindSpeedView and shown with one decimal.
                                Case 55
                                    'WINDSPEED
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1
                                Case 56
                                    'gust
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1
                                ' Raw -1 is shown as dashes. Otherwise the value is shown in
                                ' tenths.
                                Case 57
                                    'POWER BACK
                                    If his_collect(j) = -1 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = (his_collect(j) / 10)
                                    End If
                                    column += 1
                                    j += 1
                                Case 58
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1
                                Case 59
                                    dg_table(row, column) = String.Format("{0:0}", WeightToViewNoFormat(his_collect(j)))
                                    column += 1
                                    j += 1
                            End Select
                        End If
                    Next
                    row += 1
                Next

                ' Continues with the older records, from the end of the buffer back toward the
                ' wrap point. j = size * (x - 1) + 1, so x = 833 reads values 9985 to 9996.
                For x As Integer = m_intTableTotalRows To history_index Step -1
                    column = 2
                    j = (x * size) + 1 - size
                    ' Stops once the grid is full. With the numbers above, 42 plus 791 rows reach
                    ' 833 when x is 42, so the record already shown first is not written again.
                    If row = m_intTableTotalRows Then
                        Exit For
                    End If

                    For i = 1 To max_col
                        If m_objHistorySetup(i - 1) = 1 Then
                            Select Case (i - 1)
                                Case 0
                                    dg_table(row, 0) = his_collect(j)
                                    j += 1

                                Case 1
                                    dg_table(row, 1) = Utilities.FromNumToTime(his_collect(j))
                                    j += 1

                                Case 2
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1

                                Case 3 To 48, 60 To 62
                                    dg_table(row, column) = TempToView(his_collect(j) / 10, False)
                                    If temp_unit = 0 Then
                                        If dg_table(row, column) = 100 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    Else
                                        If dg_table(row, column) = 212 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    End If
                                    column += 1
                                    j += 1

                                Case 49 To 54
                                    dg_table(row, column) = Format(his_collect(j) / 10, "#0.0")
                                    If dg_table(row, column) <= 0 Then
                                        dg_table(row, column) = "---"
                                    End If
                                    column += 1
                                    j += 1

                                Case 55
                                    'WINDSPEED
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1

                                Case 56
                                    'gust
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1

                                Case 57
                                    'POWER BACK
                                    If his_collect(j) = -1 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = (his_collect(j) / 10)
                                    End If
                                    column += 1
                                    j += 1

                                Case 58
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1

                                Case 59
                                    dg_table(row, column) = String.Format("{0:0}", WeightToViewNoFormat(his_collect(j)))
                                    column += 1
                                    j += 1

                            End Select
                        End If
                    Next
                    row += 1
                Next x
            Else
                row = 0
                ' No wrap, so the records lie in order from value 1 onward.
                For x As Integer = 0 To m_intTableTotalRows - 1
                    column = 2
                    ' The first row takes the last whole record and each later row the one before
                    ' it. With 20 rows and 12 fields, x = 0 reads values 229 to 240 and x = 19
                    ' reads values 1 to 12.
                    j = 1 + (size * (m_intTableTotalRows - 1) - (size * x))

                    For i = 1 To max_col
                        If m_objHistorySetup(i - 1) = 1 Then
                            Select Case (i - 1)
                                Case 0
                                    dg_table(row, 0) = his_collect(j)
                                    j += 1

                                Case 1
                                    dg_table(row, 1) = Utilities.FromNumToTime(his_collect(j))
                                    j += 1

                                Case 2
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1

                                Case 3 To 48, 60 To 62
                                    dg_table(row, column) = TempToView(his_collect(j) / 10, False)
                                    If temp_unit = 0 Then
                                        If dg_table(row, column) = 100 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    Else
                                        If dg_table(row, column) = 212 Then
                                            dg_table(row, column) = "---"
                                        End If
                                    End If
                                    column += 1
                                    j += 1

                                Case 49 To 54
                                    dg_table(row, column) = Format(his_collect(j) / 10, "#0.0")
                                    If dg_table(row, column) <= 0 Then
                                        dg_table(row, column) = "---"
                                    End If
                                    column += 1
                                    j += 1

                                Case 55
                                    'WINDSPEED
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1

                                Case 56
                                    'gust
                                    If his_collect(j) = -10 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = String.Format("{0:0.0}", WindSpeedView(his_collect(j) / 10))
                                    End If
                                    column += 1
                                    j += 1

                                Case 57
                                    'POWER BACK
                                    If his_collect(j) = -1 Then
                                        dg_table(row, column) = "---"
                                    Else
                                        dg_table(row, column) = (his_collect(j) / 10)
                                    End If
                                    column += 1
                                    j += 1

                                Case 58
                                    dg_table(row, column) = his_collect(j)
                                    column += 1
                                    j += 1

                                Case 59
                                    dg_table(row, column) = String.Format("{0:0}", WeightToViewNoFormat(his_collect(j)))
                                    column += 1
                                    j += 1

                            End Select
                        End If
                    Next
                    row += 1
                Next x
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "History View::UpdateDataGridVer1")
        End Try

    End Sub

    ''' <summary>
    ''' Left empty because the grid is read-only, so there is nothing to write back to the
    ''' controller.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'IMPLEMENTED ON PARAMETRIC TABLE VIEW
    End Sub

    'Other Functions needed to be overridden
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim chart_data_table As New DataTable
        ' The chart works on a copy, so later grid refreshes do not change the data it plots.
        chart_data_table = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(chart_data_table, form_title, file_path, TableCaption, table_index.HistoryView, 0)
        m_objChart.Language = LangCollection
        m_objChart.ColsForAxisX = 2
        m_objChart.AxisYInterval = 0
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        ' Puts the fourth- and third-from-last columns of the copied table on the secondary Y
        ' axis.
        m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, New Integer() {chart_data_table.Columns.Count - 4, chart_data_table.Columns.Count - 3})
        Return True
    End Function

    ''' <summary>
    ''' Passes the stored _BytesToRead and _Offset fields instead of its own last two arguments.
    ''' Collect_CalculateOffset and Collect_BytesToRead must therefore run before this.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        Return MyBase.ReadData(Primery, Secondery, _BytesToRead, CUShort(_Offset))
    End Function

    ''' <summary>
    ''' Asks the controller for the live count. Up to 10000 values, reading resumes at last_index.
    ''' Beyond that, reading starts at 0 so the whole buffer is fetched.
    ''' </summary>
    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer

        Try
            Dim events_num As Integer = ReadList()

            If events_num <= 10000 Then
                _Offset = last_index
            Else
                _Offset = 0
            End If

            Return _Offset
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the byte count for the next collect read. Example: 300 stored values and offset 250
    ''' give (300 - 250) * 2 = 100 bytes. Above 10000 values the full 20000 bytes are requested.
    ''' </summary>
    Public Overrides Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Try
            Dim events_num As Integer = ReadList()

            ' Returns zero when the count matches the last collected index, meaning no new values
            ' exist.
            If events_num = collect_last_index Then
                Return 0
            End If

            If events_num <= 10000 Then
                _BytesToRead = (events_num - offset) * struct_size
            Else
                _BytesToRead = 10000 * struct_size
            End If

            Return _BytesToRead
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Rereads both pointer and setup from the controller at offset 0 and returns the pointer's
    ''' count. The success flags of these reads are not checked, so a failed read leaves the
    ''' previous values in place.
    ''' </summary>
    Private Function ReadList() As Integer
        Try
            m_objHistoryPointer.ReadData(CByte(m_intControllerID), curr_secondery, 0) 'TO READ LATEST INDEX OF LIST
            m_objHistoryPointer.CopyData(DataDirection.Input)

            m_objHistorySetup.ReadData(CByte(m_intControllerID), curr_secondery, 0) 'TO READ LATEST INDEX OF LIST
            m_objHistorySetup.CopyData(DataDirection.Input)

            Return m_objHistoryPointer.Item
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Stores the current pointer count as the collected index for this table number. An existing
    ''' row is updated, and a new row is inserted otherwise.
    ''' </summary>
    Public Overrides Sub Collect_SetLastIndex(ByVal table_number As Integer)
        Dim sqlStr As String

        Try
            m_objCollectDatabase.OpenConnection("")

            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'")

            ' An empty sqlStr is used as the signal to insert instead of update.
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                sqlStr = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & NumOfEvents().ToString() & "'" & "WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'"
            Else
                sqlStr = ""
            End If

            If sqlStr <> "" Then
                m_objCollectDatabase.UpdateDB(sqlStr)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", {table_number, m_strTableName, NumOfEvents()})
            End If

            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached pointer count from the last read. It does not query the controller.
    ''' </summary>
    Private Function NumOfEvents() As Integer

        Dim num As Integer

        Try
            num = m_objHistoryPointer.Item
            Return num
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Any exception from CreateTable is discarded. UpdateDB calls this on each save and
            ' continues regardless.
            m_objCollectDatabase.CreateTable("tbl_HISTORY_VIEW", {"_NUM", "_COLLECT"})
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes a block of values from the middle of array and shortens it. Both array and length
    ''' are returned to the caller changed. The block length is 10000 Mod NumOfActive. Example: 12
    ''' fields give 10000 - 833 * 12 = 4 values removed.
    ''' </summary>
    Private Sub RemoveGarbage(ByRef array() As Short, ByRef length As Integer)
        Dim garbage_len As Integer
        Dim first_zero_place As Integer
        Dim num_of_zeros As Integer

        Dim i, j, index As Integer
        Dim temp_array() As Short

        Try
            'CALCULATE GARBAGE SIZE
            garbage_len = 10000 - (Fix(10000 / m_objHistorySetup.NumOfActive) * m_objHistorySetup.NumOfActive)

            'SetLength len after GARBAGE REMOVAL
            length = length - garbage_len

            'INITIALIZE A TEMPORARY ARRAY IN SIZE 'length'
            ReDim temp_array(0 To length - 1)

            'FIND GARBAGE'S FIRST PLACE
            For i = 0 To array.Length - 1 - garbage_len
                ' A candidate block starts at a zero. Its values are summed, and the block is
                ' taken only if the sum is zero and the value just after it is non-zero.
                If array(i) = 0 Then
                    'FOUND AT 'i' CHECK IF TOTAL ZEROS IN LEN 'garbage_len' BEGINS WITH 'i'
                    For j = i To i + garbage_len - 1
                        num_of_zeros += array(j)
                    Next
                    If num_of_zeros = 0 Then
                        'CHECK IF THE VALUE JUST PAST 'garbage_len' ISN'T 0 AS WELL
                        If array(j) <> 0 Then
                            first_zero_place = i
                            Exit For
                        End If
                    End If
                End If
                num_of_zeros = 0
            Next

            'FILL THE ARRAY 'temp_array' BEFORE GARBAGE
            For index = 0 To first_zero_place
                ' The element at first_zero_place is copied here, but the next loop writes over
                ' the same slot. If no block was found, first_zero_place stays 0 and the first
                ' garbage_len values are the ones dropped.
                temp_array(index) = array(index)
            Next

            'FILL THE REST OF 'temp_array' WITH THE VALUES AFTER THE GARBAGE
            For index = (first_zero_place + garbage_len) To array.Length - 1
                ' Every value after the block moves down by garbage_len.
                temp_array(index - garbage_len) = array(index)
            Next


            'SetLength 'array' TO BE len OF 'temp_array'
            ReDim array(0 To length - 1)

            'copy the values from 'temp_array' to array
            For index = 0 To length - 1
                array(index) = temp_array(index)
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Computes the buffer position at which collected reading starts. It depends only on
    ''' collect_last_index and the pointer and setup values, so repeated calls return the same
    ''' result until those change.
    ''' </summary>
    Private Function StartPlace() As Integer
        Dim events_num As Integer
        Dim size As Integer
        Dim num_of_total_events As Integer
        Dim start_place As Integer

        Try
            ' Example: 12000 collected values with 12 fields give 1000 records. size is 833, so
            ' the start is (1000 - 833 - 1) * 12 = 1992.
            events_num = collect_last_index / m_objHistorySetup.NumOfActive
            size = Fix(10000 / m_objHistorySetup.NumOfActive)
            num_of_total_events = Fix(events_num / size)
            start_place = (events_num - size - 1) * m_objHistorySetup.NumOfActive 'Starting place for parameter views

            ' Fewer records collected than the buffer holds would give a negative start. It is
            ' recomputed from the live count instead. Example: Item 10500 gives 875 records, 1
            ' full pass, and (875 - 833 - 1) * 12 = 492.
            If start_place < 0 Then
                events_num = m_objHistoryPointer.Item / m_objHistorySetup.NumOfActive
                num_of_total_events = Fix(events_num / size)
                start_place = (events_num - (num_of_total_events * size) - 1) * m_objHistorySetup.NumOfActive 'Starting place for parameter views
            End If

            ' The same pass-based formula is applied to the collected count. Example: 20000
            ' records give 24 passes and (20000 - 19992 - 1) * 12 = 84.
            If start_place > 10000 Then
                num_of_total_events = Fix(events_num / size)
                start_place = (events_num - (num_of_total_events * size) - 1) * m_objHistorySetup.NumOfActive 'Starting place for parameter views
            End If

            Return start_place
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The length argument is replaced by the number of values added since the last collect, capped
    ''' at 10000. If nothing is new, his_collect is left unchanged.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
        Dim i, index As Integer
        Dim offset As Long
        Dim pos As Integer
        Dim array() As Short
        Dim k As Integer
        offset = collect_last_index

        Try
            If collect_last_index <> m_objHistoryPointer.Item Then
                length = m_objHistoryPointer.Item - collect_last_index

                If length > 10000 Then
                    length = 10000
                End If

                ' The buffer has not wrapped, so the read window already holds only the new
                ' values. They are unpacked from his_collect(0), unlike CopyDataVer1. Example:
                ' last index 250 and Item 300 give his_collect(0) to his_collect(49).
                If m_objHistoryPointer.Item <= 10000 Then
                    ReDim his_collect(0 To length - 1)
                    k = 0
                    pos = 1
                    For i = 1 To conv_buf.Length - 1 Step Len(his_collect(0))
                        Utilities.ElementConverter(conv_buf, his_collect(k), data_direction, pos, IsBigEndian)
                        k = k + 1
                    Next i
                Else
                    ' After a wrap, the whole buffer is unpacked first. The new values are then
                    ' picked out one by one at positions derived from StartPlace.
                    CopyDataVer1(DataDirection.Input)
                    ReDim array(0 To length - 1)
                    For i = 0 To length - 1
                        index = Collect_Alarms_IndexInController((i + StartPlace() + 1), 10000) 'START READING FROM LAST VALUE AND GO BACK DOWN
                        array(i) = his_collect(index)
                    Next i

                    ' RemoveGarbage runs only when more than a full buffer was written since the
                    ' last collect, and it may shorten length.
                    If (m_objHistoryPointer.Item - offset) > 10000 Then
                        RemoveGarbage(array, length)
                    End If

                    ReDim his_collect(0 To length - 1)

                    For index = 0 To length - 1
                        his_collect(index) = array(index)
                    Next index
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes setup and pointer, then appends any newly collected values to tbl_HISTORY_VIEW. It
    ''' then rewrites the setup-flag table and the pointer table from scratch.
    ''' </summary>
    Public Overrides Sub UpdateDB()
        Dim max_col As Integer = 60
        Dim index As Integer
        Dim count, i As Integer

        If Table_Version >= 1 Then
            max_col += 3
        End If

        MyBase.UpdateDB()

        Try
            m_objHistorySetup.ReadData(CByte(m_intControllerID), curr_secondery, 0) 'TO READ LATEST INDEX OF LIST
            m_objHistorySetup.CopyData(DataDirection.Input)

            m_objHistoryPointer.ReadData(CByte(m_intControllerID), curr_secondery, 0) 'TO READ LATEST INDEX OF LIST
            m_objHistoryPointer.CopyData(DataDirection.Input)

            If collect_last_index <> m_objHistoryPointer.Item Then
                m_objCollectDatabase.OpenConnection("")
                CreateTableInDB()
                m_objCollectDatabase.Read("SELECT * FROM tbl_HISTORY_VIEW")
                ' New rows continue numbering after the existing ones. Example: 500 stored rows
                ' and 50 new values get _NUM 500 to 549.
                count = m_objCollectDatabase.DataTable.Rows.Count
                For index = 0 To his_collect.Length - 1
                    m_objCollectDatabase.InsertIntoDB("tbl_HISTORY_VIEW", {(count + index).ToString, his_collect(index)})
                Next index
                m_objCollectDatabase.CloseConnection()
            End If

            m_objCollectDatabase.OpenConnection("")
            ' The table is created before the drop so the DROP always has a table to act on. It is
            ' then recreated empty and filled with the 63 current flags in order.
            m_objCollectDatabase.CreateTable("tbl_HISTORY_VIEW_SETUP", {"_ACTIVE"})
            m_objCollectDatabase.DeleteFromDB("DROP TABLE tbl_HISTORY_VIEW_SETUP")
            m_objCollectDatabase.CreateTable("tbl_HISTORY_VIEW_SETUP", {"_ACTIVE"})
            For i = 0 To max_col - 1
                m_objCollectDatabase.InsertIntoDB("tbl_HISTORY_VIEW_SETUP", {m_objHistorySetup(i)})
            Next i
            m_objCollectDatabase.CloseConnection()

            m_objCollectDatabase.OpenConnection("")
            ' Rebuilt the same way, holding a single row with the current pointer count.
            m_objCollectDatabase.CreateTable("tbl_HISTORY_VIEW_POINTER", {"_POINTER"})
            m_objCollectDatabase.DeleteFromDB("DROP TABLE tbl_HISTORY_VIEW_POINTER")
            m_objCollectDatabase.CreateTable("tbl_HISTORY_VIEW_POINTER", {"_POINTER"})
            m_objCollectDatabase.InsertIntoDB("tbl_HISTORY_VIEW_POINTER", {m_objHistoryPointer.Item})
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the three collect tables in turn, with the pointer table last.
    ''' </summary>
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_HISTORY_VIEW")
            m_objCollectDatabase.Read("SELECT * FROM tbl_HISTORY_VIEW_SETUP")
            m_objCollectDatabase.Read("SELECT * FROM tbl_HISTORY_VIEW_POINTER")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Counts the rows of the current DataTable whose first item is 1 to get the column count. Rows
    ''' are the remaining row count divided by that, truncated.
    ''' </summary>
    Private Sub Collect_SetRowsAndColsNumVer()
        Try

            m_intTableTotalColumns = 0

            For j As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1 'Check number of existing columns by viewig table's DB
                If Convert.ToInt32(m_objCollectDatabase.DataTable.Rows(j).Item(0)) = 1 Then
                    m_intTableTotalColumns += 1
                End If
            Next

            m_intTableTotalRows = Fix((m_objCollectDatabase.DataTable.Rows.Count - 1) / m_intTableTotalColumns)
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from stored rows. The first item of each row is read as a _NUM index and
    ''' the second as its value. The first item of the first 63 rows is also tested against 1 as the
    ''' field flags.
    ''' </summary>
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim i, j, k, col, ind As Integer
        Dim num() As Integer
        Dim tempmax_col As Integer = 60
        Dim size As Double
        Dim pointer As Integer

        If Table_Version >= 1 Then
            tempmax_col += 3
        End If

        Try
            'READ INDEXES AND PUT THEM IN 'num' ARRAY
            ReDim num(0 To m_objCollectDatabase.DataTable.Rows.Count)
            ' Index n is stored at num(n + 1), so pointer arithmetic can start at 1 as in the live
            ' view. Rows 0 through Count - 2 are loaded.
            For k = 1 To m_objCollectDatabase.DataTable.Rows.Count - 1
                ind = m_objCollectDatabase.DataTable.Rows(k - 1).Item(0)
                num(ind + 1) = m_objCollectDatabase.DataTable.Rows(k - 1).Item(1)
            Next k

            'SET NEW ROW AND COL NUM
            Collect_SetRowsAndColsNumVer()

            'CLEAR GRID
            grid.Columns.Clear()
            grid.Rows.Clear()

            'INITIALIZE THE BLANK GRID
            For i = 0 To m_intTableTotalColumns - 1
                grid.Columns.Add(i, i)
            Next

            For i = 0 To m_intTableTotalRows - 1
                grid.Rows.Add()
            Next i

            'FILL THE GRID
            i = 0
            j = 0
            size = m_intTableTotalColumns
            ' Walks records from the last back to the first, filling grid rows from the top.
            ' Record k starts at num(1 + size * k).
            For k = m_intTableTotalRows - 1 To 0 Step -1
                col = 2
                pointer = 1 + (size * k)

                For j = 1 To tempmax_col
                    If m_objCollectDatabase.DataTable.Rows(j - 1).Item(0) = 1 Then
                        Select Case (j - 1)
                            Case 0
                                grid(0, i).Value = num(pointer)
                                pointer += 1
                            Case 1
                                grid(1, i).Value = Utilities.FromNumToTime(num(pointer))
                                pointer += 1
                            Case 2
                                grid(col, i).Value = num(pointer)
                                pointer += 1
                                col += 1
                            Case 3 To 48, 60 To 62
                                ' Raw 1000 is shown as dashes. Otherwise TempToView_Int receives
                                ' the value times ten.
                                If (num(pointer) = 1000) Then
                                    grid(col, i).Value = "- - -"
                                Else
                                    grid(col, i).Value = TempToView_Int(num(pointer) * 10)
                                End If
                                col += 1
                                pointer += 1
                            Case 49 To 54
                                ' Here only negative raw values are shown as dashes. A zero is
                                ' shown as "0.0".
                                If (num(pointer)) < 0 Then
                                    grid(col, i).Value = "- - -"
                                Else
                                    grid(col, i).Value = String.Format("{0:0.0}", num(pointer) / 10)
                                End If
                                col += 1
                                pointer += 1
                            Case 55
                                If (num(pointer) = -10) Then
                                    grid(col, i).Value = "---"
                                Else
                                    grid(col, i).Value = String.Format("{0:0.0}", WindSpeedView(num(pointer) / 10))
                                End If
                                col += 1
                                pointer += 1
                            Case 56
                                If (num(pointer) = -10) Then
                                    grid(col, i).Value = "---"
                                Else
                                    grid(col, i).Value = String.Format("{0:0.0}", WindSpeedView(num(pointer) / 10))
                                End If
                                col += 1
                                pointer += 1
                            Case 57
                                If (num(pointer) = -1) Then
                                    grid(col, i).Value = "---"
                                Else
                                    grid(col, i).Value = (num(pointer) / 10)
                                End If
                                col += 1
                                pointer += 1
                            Case 58
                                grid(col, i).Value = num(pointer)
                                col += 1
                                pointer += 1
                            Case 59
                                grid(col, i).Value = String.Format("{0:0}", WeightToViewNoFormat(num(pointer)))
                                col += 1
                                pointer += 1
                        End Select
                    End If
                Next
                i += 1
            Next k
            ' These headers use different language keys from DisplayDataGridVer1.
            grid.Columns(0).HeaderText = Language("PP_His_F_View_r10_1")
            grid.Columns(1).HeaderText = Language("PP_His_F_View_r10_2")
            grid.Columns(1).DividerWidth = 3

            j = 2
            For i = 2 To tempmax_col - 1
                If m_objCollectDatabase.DataTable.Rows(i).Item(0) = 1 Then
                    grid.Columns(j).HeaderText = Language("PPE_His_View2_83_" & i)
                    j += 1
                End If
            Next i

            For i = 0 To m_intTableTotalColumns - 1
                grid.Columns(i).Width = 90
            Next i
            grid.Columns(0).Width = 90
            grid.Columns(1).Width = 90
            grid.Columns(0).Frozen = True
            grid.Columns(1).Frozen = True
            grid.ReadOnly = True

            SortTheGrid(grid)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Orders rows by column 0 descending and, within equal column 0 values, by column 1
    ''' descending. Each run of equal values is copied into its own helper grid, sorted there, and
    ''' copied back in sequence. With no rows, reading grid(0, 0) raises an exception that is
    ''' rethrown.
    ''' </summary>
    Private Sub SortTheGrid(ByRef grid As DataGridView)
        Try
            ' Sorting first puts equal column 0 values next to each other, which the grouping
            ' below needs.
            grid.Sort(grid.Columns(0), System.ComponentModel.ListSortDirection.Descending)

            Dim num_of_dates As Integer
            Dim i, j, k, ind As Integer
            Dim last_date As Integer

            If grid.Rows.Count > 0 Then
                num_of_dates = 1
            End If

            last_date = grid(0, 0).Value
            For k = 0 To grid.Rows.Count - 1
                If grid(0, k).Value <> last_date Then
                    num_of_dates += 1
                    last_date = grid(0, k).Value
                End If
            Next k

            Dim grids(0 To num_of_dates - 1) As DataGridView

            For i = 0 To grids.Length - 1
                grids(i) = New DataGridView
                ' With no new-row placeholder, Rows.Count in the copy-back loop counts only the
                ' copied rows.
                grids(i).AllowUserToAddRows = False
                For j = 0 To grid.Columns.Count - 1
                    grids(i).Columns.Add(j, j)
                Next j
            Next i

            num_of_dates = 0
            last_date = grid(0, 0).Value

            For k = 0 To grid.Rows.Count - 1
                If grid(0, k).Value <> last_date Then
                    ' Each group is sorted when the key changes, just before moving to the next
                    ' helper grid.
                    grids(num_of_dates).Sort(grids(num_of_dates).Columns(1), System.ComponentModel.ListSortDirection.Descending)
                    num_of_dates += 1
                    ind = 0
                    last_date = grid(0, k).Value
                End If
                grids(num_of_dates).Rows.Add()
                For j = 0 To grid.Columns.Count - 1
                    grids(num_of_dates)(j, ind).Value = grid(j, k).Value
                Next j
                ind += 1
            Next k

            ' The last group has no following key change, so it is sorted here.
            grids(num_of_dates).Sort(grids(num_of_dates).Columns(1), System.ComponentModel.ListSortDirection.Descending)

            ' Blanks every cell before the sorted groups are copied back.
            For i = 0 To grid.Rows.Count - 1
                For j = 0 To grid.Columns.Count - 1
                    grid(j, i).Value = ""
                Next
            Next

            i = 0
            For j = 0 To grids.Length - 1
                For k = 0 To grids(j).Rows.Count - 1
                    For ind = 0 To grid.Columns.Count - 1
                        grid(ind, i).Value = grids(j)(ind, k).Value
                    Next
                    i += 1
                Next k
            Next j
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
