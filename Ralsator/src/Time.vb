Imports DalnoMex

''' <summary>
''' Grid-backed table for the device clock. It keeps the time of day itself and edits the date and
''' the day of week through the linked WeekOfFlock object, so that object must arrive through
''' InitializeTable before any other member runs.
''' </summary>
Public Class Time
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Time of day in the numeric form made by Utilities.FromTimeToNum. CopyDataVer1 moves it to
    ''' and from conv_buf, and UpdateDataGridVer1 turns it back into text through FromNumToTime
    ''' after narrowing it to Short.
    ''' </summary>
    Private _DeviceTime As Single
    Private _WeekOfFlock As WeekOfFlock

    ''' <summary>
    ''' Keeps the DataGridView from the last DisplayDataGridVer1 call so ShowCalendar2 and
    ''' Remove_Handler can reach it later.
    ''' </summary>
    Dim grid As New DataGridView
    Sub New()
        m_intTableCommandID = 93
        m_strTableName = "Time"
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public ReadOnly Property GetTime() As Single
        Get
            Return _DeviceTime
        End Get
    End Property

    Public WriteOnly Property SetTime() As String
        Set(ByVal value As String)
            _DeviceTime = Utilities.FromTimeToNum(value)
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Objects are matched by the simple name of their runtime type, and the last match in the
        ' list wins. If no match is found, _WeekOfFlock stays Nothing.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "WeekOfFlock"
                    _WeekOfFlock = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function TransmitData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        TransmitData = False
        m_intControllerID = Primery
        curr_secondery = Secondery
        ' Sends this table's buffer first and then the WeekOfFlock table at offset 0. The result
        ' of the base send is discarded, so the function returns only what
        ' WeekOfFlock.TransmitData returns.
        MyBase.TransmitData(conv_buf, Primery, Secondery, m_intTableCommandID, CType(Table_Version, DalnoMex.TableVersion), CType(m_intTotalTableDataSize, UShort), offset, 2)
        TransmitData = _WeekOfFlock.TransmitData(Primery, Secondery, 0)
    End Function

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' Only version 1 has a layout. For any other version nothing is copied.
        If Me.Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        Try

            Utilities.ElementConverter(conv_buf, _DeviceTime, data_direction, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::CopyDataVer1")
        End Try


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' For any version other than 1 the function returns its default value, False.
        If Me.Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            'modify the datagrid and display to the user
            'set the columns format
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' The value in row 0, column 1 is formatted with the numeric pattern 00:00, so a
            ' stored 730 shows as 07:30.
            dg_display.CellFormat(0, 1) = "{0:00:00}"
            ' The date cell is read-only in the grid. It is changed only through the MonthCalendar
            ' that ShowCalendar2 places over it.
            dg_display.TheDataGrid.Rows(1).Cells(1).ReadOnly = True
            dg_display.CellPresentation(1, 1) = New DateTimePickerCell

            ' Version 1 lets the user pick the day of week from seven localized names (keys
            ' PP_Time_Date_Day0 to PP_Time_Date_Day6). Version 2 locks that cell, because
            ' UpdateStructVer1 works it out from the date.
            If _WeekOfFlock.Version = 1 Then
                dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
                For i As Integer = 0 To 6
                    dg_display.ComboCellList(2, 1) = Language("PP_Time_Date_Day" & CStr(i))
                Next
            ElseIf _WeekOfFlock.Version = 2 Then
                dg_display.TheDataGrid.Rows(2).Cells(1).ReadOnly = True
            End If

            grid = dg_display.TheDataGrid
            ' ShowCalendar2 opens the calendar only while this tag is 1.
            grid.Rows(1).Cells(1).Tag = 1

            ' The handler is removed before it is added, so calling this method again does not
            ' attach ShowCalendar2 twice.
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
            AddHandler grid.CellClick, AddressOf ShowCalendar2

            DisplayDataGridVer1 = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
            DisplayDataGridVer1 = False
        End Try
    End Function

    Public Overrides Sub Remove_Handler()
        Try
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            Try
                ' Version 1 and later get a third row for the day of week, matching the check in
                ' UpdateDataGridVer1.
                If Not (_WeekOfFlock.Version < 1) Then
                    m_intTableTotalRows = 3
                Else
                    m_intTableTotalRows = 2
                End If
                m_intTableTotalColumns = 2
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Time::SetRowsAndColsNum")
            End Try
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Try
            For i As Integer = 1 To m_intTableTotalRows
                ' Str puts a leading space before positive numbers, and Trim removes it, so the
                ' keys become PP_Time_Date1 up to PP_Time_Date3.
                dg_table.AddData(Language("PP_Time_Date" & Trim(Str(i))), i - 1, 0)
            Next
            dg_table.AddData(Language("CurrentTime"), 0, 0)
            dg_table.AddData(Language("PP_Date"), 1, 0)
            If _WeekOfFlock.Version >= 1 Then
                dg_table.AddData(Language("PP_DayOfWeek"), 2, 0)
            End If

            ' The year is stored as an offset from 2000; UpdateStructVer1 subtracts 2000 again. If
            ' the stored day, month or year is out of range, the constructor throws and the
            ' message box below shows it.
            Dim Ldate As New DateTime(_WeekOfFlock.Item.yy + 2000, _WeekOfFlock.Item.MM, _WeekOfFlock.Item.dd)
            dg_table.AddData(Utilities.FromNumToTime(CShort(_DeviceTime)), 0, 1)
            dg_table.AddData(String.Format(date_format, Ldate), 1, 1)
            If _WeekOfFlock.Version = 1 Then
                ' Version 1 stores the day one-based, because UpdateStructVer1 adds 1 to the combo
                ' index. So a stored 3 shows the label PP_Time_Date_Day2. Version 2 stores the
                ' DayOfWeek value 0 to 6 directly.
                dg_table.AddData(Language("PP_Time_Date_Day" & CStr(_WeekOfFlock.Item.Day_Of_Week - 1)), 2, 1)
            ElseIf _WeekOfFlock.Version = 2 Then
                dg_table.AddData(Language("PP_Time_Date_Day" & CStr(_WeekOfFlock.Item.Day_Of_Week)), 2, 1)
            End If

            ' Fills help_array, which CheckTimeCell later uses to validate the time cell.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim LDate As New Date

        Try

            LDate = dg_display.Item(1, 1)
            _WeekOfFlock.dd = LDate.Day
            _WeekOfFlock.MM = LDate.Month
            _WeekOfFlock.yy = LDate.Year - 2000
            If _WeekOfFlock.Version = 1 Then
                ' If no day was chosen in the combo, the cell holds DBNull and the stored day of
                ' week is left as it was.
                If dg_display.Item(2, 1) IsNot DBNull.Value Then
                    _WeekOfFlock.Day_Of_Week = dg_display.Item(2, 1) + 1
                End If
            Else
                ' DateTime.DayOfWeek counts from Sunday as 0 up to Saturday as 6.
                _WeekOfFlock.Day_Of_Week = LDate.DayOfWeek()
            End If
            ' The date is copied out before the time is parsed. If parsing the time throws, the
            ' date change has already been written.
            _WeekOfFlock.CopyData(CType(0, DalnoMex.DataDirection))

            _DeviceTime = Utilities.FromTimeToNum(dg_display.Item(0, 1))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateStructVer1")
        End Try

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>Row 0 is the time of day; the date and the day of week come from their own controls.</summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Only the time cell is checked, using the help_array that UpdateHelpArray built.
        If row_num = 0 AndAlso col_num = 1 Then CheckTimeCell(dg_table, help_array, row_num, col_num)
    End Sub

    Private Function FromNumToDay(ByRef Day As Byte) As String
        Dim str_out As String = ""

        ' The byte is cast to the WeekDays enum and its member name builds the language key. A
        ' byte with no named member turns into its digits instead.
        str_out = Language("WeekDays_" & CType(Day, WeekDays).ToString())

        Return str_out
    End Function

    ''' <summary>
    ''' Shows the form's MonthCalendar1 over the date cell whenever that cell is the selected one,
    ''' and hides it when any other cell is selected.
    ''' </summary>
    Public Sub ShowCalendar2(sender As Object, e As DataGridViewCellEventArgs)
        Dim mc As New MonthCalendar

        Try
            mc = DirectCast(grid.Parent.Controls("MonthCalendar1"), MonthCalendar)
            If grid.SelectedCells.Count > 0 Then
                If grid.Rows(1).Cells(1).Tag = 1 Then
                    If grid.SelectedCells(0).RowIndex = 1 And grid.SelectedCells(0).ColumnIndex = 1 Then
                        mc.SelectionEnd = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        mc.SelectionStart = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        mc.Height = grid.Rows(0).Height
                        mc.Width = grid.Columns(1).Width - 2
                        ' The calendar is placed past the row header and column 0. For example,
                        ' grid.Left 10, column width 120 and header width 40 give a Left of 171.
                        mc.Left = grid.Left + grid.Columns(0).Width + grid.RowHeadersWidth + 1
                        ' The calendar's top edge is set just below row 0, which is where the date
                        ' row begins.
                        mc.Top = grid.Top + grid.Rows(0).Height + 2
                        mc.Visible = True
                        mc.BringToFront()
                    Else
                        mc.Visible = False
                    End If
                Else
                    mc.Visible = False
                    RemoveHandler grid.CellEnter, AddressOf ShowCalendar2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
