' Defines three controller tables on the shared table base: Time, AlarmReset and Password. Each
' overrides the same hooks. SetRowsAndColsNum sizes the grid, ConvertDataFromStructureToDataTable
' fills it from the fields, and PrepareGridForDisplay formats the cells. ValueValidation checks
' edits, UpdateStruct writes edits back to the fields, and CopyData moves the fields into, and for
' some out of, the byte buffer conv_buf. Time also depends on a related WeekOfFlock object for the
' date and day of week and sends it after its own buffer. Password keeps accepted numbers in
' help_array while the grid shows masks, and its rows depend on CurrentUserPassword.
Imports DalnoMex

''' <summary>
''' Shows and edits the controller clock: the time of day lives in _DeviceTime, while the date and
''' day of week are read from and written to the related WeekOfFlock object. The grid methods
''' dereference _WeekOfFlock, so they rely on InitializeTable having found it.
''' </summary>
Public Class Time
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Time of day in the numeric form produced by Utilities.FromTimeToNum; it is cast to Short and
    ''' passed through FromNumToTime for display.
    ''' </summary>
    Dim _DeviceTime As Single
    Dim _WeekOfFlock As WeekOfFlock
    ''' <summary>
    ''' Keeps the display grid from PrepareGridForDisplay so the CellClick handler and
    ''' Remove_Handler can reach it later.
    ''' </summary>
    Dim grid As New DataGridView
    ''' <summary>
    ''' When True, WeekOfFlock is neither looked up nor transmitted, so only the time buffer is
    ''' sent; it must be set before InitializeTable for the lookup to be skipped.
    ''' </summary>
    Dim m_boolUpdateTimeOnly As Boolean

    Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 93
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolUpdateTimeOnly = False
    End Sub

    ReadOnly Property GetTime() As Single
        Get
            Return (Me._DeviceTime)
        End Get
    End Property

    ''' <summary>
    ''' Takes a time string and stores its numeric form; GetTime returns that number, not the
    ''' string.
    ''' </summary>
    WriteOnly Property SetTime() As String
        Set(ByVal Value As String)
            Me._DeviceTime = Utilities.FromTimeToNum(Value)
        End Set
    End Property

    WriteOnly Property UpdateTimeOnly() As Boolean
        Set(ByVal Value As Boolean)
            Me.m_boolUpdateTimeOnly = Value
        End Set
    End Property

    'Overriding
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        SetDateFormat()
        ' The related object is matched by its runtime type name; if several WeekOfFlock objects
        ' are passed the last one wins, and if none is, _WeekOfFlock stays Nothing.
        If Me.m_boolUpdateTimeOnly = False Then
            For i As Integer = 0 To (Me._RelatedObjects.Count - 1)
                Select Case Me._RelatedObjects(i).GetType.Name
                    Case "WeekOfFlock" : Me._WeekOfFlock = Me._RelatedObjects(i)
                End Select
            Next
        End If
    End Sub


    'Overriding
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Dim res As Boolean = False
        Me.m_intControllerID = Primery
        ' The time buffer is sent first, then the WeekOfFlock table at offset 0. The result
        ' is True only when every send made here succeeds.
        res = MyBase.TransmitData(conv_buf, Primery, CByte(Me.m_intTableCommandID), Me.Table_Version, CUShort(Me.m_intTotalTableDataSize), offset, 2)
        If Me.m_boolUpdateTimeOnly = False Then
            ' VB's And does not short-circuit, so WeekOfFlock is still sent when the time send has
            ' failed; it always goes at offset 0, whatever offset this call received.
            res = Me._WeekOfFlock.TransmitData(Primery, CUShort(0)) And res
        End If
        Return res
    End Function

    'Overriding
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            ' Moves _DeviceTime between the field and conv_buf in the given direction, starting at
            ' index 1; a converter error is shown in a message box rather than thrown.
            Utilities.ElementConverter(Me.conv_buf, Me._DeviceTime, data_direction, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::CopyDataVer1")
        End Try
    End Sub

    'Overriding
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim res As Boolean
        Try


            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
            ' Cell (0,1) is the time of day and is formatted with the 00:00 pattern.
            dg_display.CellFormat(0, 1) = "{0:00:00}"

            ' The date cell cannot be typed into; it is edited through the DateTimePickerCell and
            ' the MonthCalendar opened by ShowCalendar2.
            dg_display.TheDataGrid.Rows(1).Cells(1).ReadOnly = True
            dg_display.CellPresentation(1, 1) = New DateTimePickerCell


            ' The day-of-week row exists only for WeekOfFlock version 1 and up and is derived from
            ' the date in UpdateStruct, so it is never typed in.
            If Me._WeekOfFlock.Version >= 1 Then dg_display.TheDataGrid.Rows(2).Cells(1).ReadOnly = True

            grid = dg_display.TheDataGrid
            ' Tag 1 marks the grid for ShowCalendar2, which hides the calendar and detaches itself
            ' when it finds any other tag.
            grid.Rows(1).Cells(1).Tag = 1
            ' Removing before adding keeps a single subscription even when PrepareGridForDisplay
            ' runs more than once on the same grid; removing a handler that is not attached does
            ' nothing.
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
            AddHandler grid.CellClick, AddressOf ShowCalendar2

            res = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
            res = False
        End Try
        Return res
    End Function


    Public Overrides Sub Remove_Handler()
        Try
            ' Undoes the subscription made in PrepareGridForDisplay; any error is ignored.
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
        Catch ex As Exception

    End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Version 0 gives 2 rows (time, date); version 1 or higher adds a third row for the day of
        ' week.
        If Me._WeekOfFlock.Version >= 1 Then Me.m_intTableTotalRows = 3 Else Me.m_intTableTotalRows = 2
        Me.m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            For i As Integer = 1 To Me.m_intTableTotalRows
                dg_table.AddData(Me.Language("PP_Time_Date" & Trim(Str(i))), (i - 1), 0)
            Next
            ' Rows 0 to 2 end with these labels, replacing the ones the loop wrote at the same
            ' cells.
            dg_table.AddData(Me.Language("CurrentTime"), 0, 0)
            dg_table.AddData(Me.Language("PP_Date"), 1, 0)
            If Me._WeekOfFlock.Version >= 1 Then dg_table.AddData(Me.Language("PP_DayOfWeek"), 2, 0)

            ' WeekOfFlock keeps the year as an offset from 2000, so yy 24, MM 3, dd 5 gives 5
            ' March 2024; an invalid day or month throws and is reported by the Catch.
            Dim dt As New Date(Me._WeekOfFlock.yy + 2000, Me._WeekOfFlock.MM, Me._WeekOfFlock.dd)

            dg_table.AddData(Utilities.FromNumToTime(CShort(Me._DeviceTime)), 0, 1)
            dg_table.AddData(String.Format(date_format, dt), 1, 1)
            ' Day_Of_Week is appended to the language key, so 2 looks up PP_Time_Date_Day2.
            If Me._WeekOfFlock.Version >= 1 Then dg_table.AddData(Me.Language("PP_Time_Date_Day" & Me._WeekOfFlock.Day_Of_Week), 2, 1)


            ' Called only after every cell has been filled, so the base helper array is built from
            ' the complete table.
            MyBase.UpdateHelpArray(dg_table)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
        End Try
    End Sub

    'Overriding
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim mydate As Date

        Try
            ' The date is read from display cell (1,1), set through the picker, and its parts go
            ' to WeekOfFlock before the time cell is read.
            mydate = dg_display.Item(1, 1)
            Me._WeekOfFlock.dd = mydate.Day
            Me._WeekOfFlock.MM = mydate.Month
            ' The year is stored minus 2000 and the day uses .NET DayOfWeek numbering with Sunday
            ' as 0, so 5 March 2024 gives dd 5, MM 3, yy 24, Day_Of_Week 2.
            Me._WeekOfFlock.yy = mydate.Year - 2000
            Me._WeekOfFlock.Day_Of_Week = mydate.DayOfWeek
            ' Packs the updated date into WeekOfFlock's own buffer, which TransmitData sends after
            ' the time buffer.
            Me._WeekOfFlock.CopyData(DataDirection.ControlTable)
            Me._DeviceTime = Utilities.FromTimeToNum(dg_display.Item(0, 1))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateStructVer1")
        End Try
    End Sub

    ''' <summary>Row 0 is the time of day (hh:mm); the date and the day of week come from their own controls.</summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If row_num = 0 AndAlso col_num = 1 Then Ralsator.CheckTimeCell(dg_table, help_array, row_num, col_num)
    End Sub

    Private Function FromNumToDay(ByRef Day_Renamed As Byte) As String
        ' Casts the byte to WeekDays and uses the member name in the key; a value with no WeekDays
        ' member yields its digits, as Enum.ToString does.
        Return CStr(Me.Language("WeekDays_" & (CType(Day_Renamed, WeekDays).ToString)))
    End Function


    Public Sub ShowCalendar2(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

        Dim MyCalendar As New MonthCalendar
        Try
            ' The calendar used is the control named MonthCalendar1 on the grid's parent,
            ' replacing the new instance created above.
            MyCalendar = CType(grid.Parent.Controls("MonthCalendar1"), MonthCalendar)
            If grid.SelectedCells.Count > 0 Then
                If grid.Rows(1).Cells(1).Tag = 1 Then
                    ' Only a click on the date cell (1,1) opens the calendar; a click on any other
                    ' cell hides it.
                    If (grid.SelectedCells(0).RowIndex = 1 And grid.SelectedCells(0).ColumnIndex = 1) = True Then

                        ' Both ends of the selection are set to the cell's date, so a single day
                        ' is highlighted.
                        MyCalendar.SelectionEnd = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        MyCalendar.SelectionStart = Convert.ToDateTime(grid.SelectedCells(0).Value)

                        MyCalendar.Height = grid.Rows(0).Height
                        MyCalendar.Width = grid.Columns(1).Width - 2
                        ' Places the calendar over column 1 below the first row: with grid.Left
                        ' 10, column 0 width 120 and row headers 40, Left is 171; Top is the first
                        ' row's height plus 2 below the grid top.
                        MyCalendar.Left = grid.Left + grid.Columns(0).Width + grid.RowHeadersWidth + 1
                        MyCalendar.Top = grid.Top + grid.Rows(0).Height + 2
                        MyCalendar.Visible = True
                        MyCalendar.BringToFront()

                    Else
                        MyCalendar.Visible = False
                    End If
                Else
                    MyCalendar.Visible = False
                    ' Detaches so later clicks on a grid without tag 1 no longer reach this
                    ' handler.
                    RemoveHandler grid.CellClick, AddressOf ShowCalendar2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class


''' <summary>
''' Sends an alarm reset choice to the controller; nothing is read back, and the grid always starts
''' at the first reset option.
''' </summary>
Public Class AlarmReset
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Choice taken from the combo cell; CopyData writes it to byte 1 of conv_buf.
    ''' </summary>
    Private alarm_reset As Byte

    Sub New()
        Me.m_intTableCommandID = 3
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' Nothing is fetched from the controller: ReDim without Preserve zeroes the buffer and,
        ' taking an upper bound, gives it m_intTotalTableDataSize + 1 bytes.
        ReDim Me.conv_buf(Me.m_intTotalTableDataSize) '< Reset the ByteArray for getting the data
        Me.m_intControllerID = Primery
        Return True
    End Function


    'Overriding
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only the direction toward the control table is handled; loading from conv_buf leaves
        ' alarm_reset unchanged.
        If data_direction = DataDirection.ControlTable Then
            'Copy the data from the database to the control table
            Me.conv_buf(1) = Me.alarm_reset

        End If

    End Sub

    'Overriding


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Only table version 0 has a layout; any other version returns False.
        If Me.Table_Version = 0 Then
            Return (Me.DisplayDataGridVer0(dg_display))
        Else
            Return False
        End If
    End Function

    Private Function DisplayDataGridVer0(ByRef dg_display As datagridDisplay) As Boolean
        Dim res As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            'Make sure that the first column is read only
            dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

            ' The three localized reset options are supplied to the combo cell at row 0, column 1.
            dg_display.ComboCellList(0, 1) = Me.Language("PP_Reset_Alarm0")
            dg_display.ComboCellList(0, 1) = Me.Language("PP_Reset_Alarm1")
            dg_display.ComboCellList(0, 1) = Me.Language("PP_Reset_Alarm2")
            res = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::DisplayDataGridVer0")
            res = False
        End Try
        Return res
    End Function

    'Overriding
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 1
    End Sub

    'Overriding
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 0 Then
            Me.UpdateDataGridVer0(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer0(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(Me.Language("PP_Alarm_Reset"), 0, 0)
            ' The value cell always starts at the first option, whatever alarm_reset holds.
            dg_table.AddData(Me.Language("PP_Reset_Alarm0"), 0, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateDataGridVer0")
        End Try
    End Sub


    'Overriding
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 0 Then
            Me.UpdateStructVer0(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer0(ByVal dg_table As datagridTable, _
                                  ByVal dg_display As datagridDisplay)
        Try
            ' The cell value is converted to Byte on assignment; a value that cannot be converted
            ' raises an error that is shown in a message box and leaves alarm_reset unchanged.
            Me.alarm_reset = dg_display.Item(0, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateStructVer0")
        End Try
    End Sub

    'Overriding
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class

''' <summary>
''' Holds seven password slots, stored as Short: the owner, five users and a visitor. Level 0 in
''' CurrentUserPassword sees all seven rows, levels 1 to 5 see only their own user slot, and level 6
''' is refused.
''' </summary>
Public Class Password
    Inherits cPlatinumProTable
    Private m_intOwnerPassword As Short
    ''' <summary>
    ''' Upper bound 4 gives five user slots, indexed 0 to 4 here and 1 to 5 through UserPassword.
    ''' </summary>
    Private m_listIntUsersPaswwords(4) As Short
    Private m_intVisitorPassword As Short
    Private cm_enumCrrentUserPasswordLevel As PasswordLevel
    ''' <summary>
    ''' Shown in place of a zero password; UpdateStruct turns it back into 0.
    ''' </summary>
    Private Const NO_PASSROWD As String = "- - - - - - - - - -"
    ''' <summary>
    ''' Mask for a non-zero user password in the level 0 view; the number itself stays in
    ''' help_array.
    ''' </summary>
    Private Const PASSROWD As String = "****"

    Sub New()
        Me.m_intTableCommandID = 18
        Me._ShowColumnsHeader = False
        ' The second assignment wins, so column headers are shown; PrepareGridForDisplay sets
        ' their texts.
        Me._ShowColumnsHeader = True
    End Sub

    ReadOnly Property MasterPassword() As Short
        Get
            Return (Me.m_intOwnerPassword)
        End Get
    End Property

    Default ReadOnly Property UserPassword(ByVal index As Integer) As Short
        Get
            ' Index is 1-based: UserPassword(1) returns slot 0 and UserPassword(5) slot 4; 0 or 6
            ' falls outside the array and throws.
            Return (Me.m_listIntUsersPaswwords(index - 1))
        End Get
    End Property

    ReadOnly Property VisitorPassword() As Short
        Get
            Return (Me.m_intVisitorPassword)
        End Get
    End Property

    Property CurrentUserPassword() As PasswordLevel
        Get
            Return Me.cm_enumCrrentUserPasswordLevel
        End Get
        Set(ByVal Value As PasswordLevel)
            Me.cm_enumCrrentUserPasswordLevel = Value
        End Set
    End Property

    'CopyData

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        ' The same counter i, starting at 1, is passed to every call, and the order of calls sets
        ' the buffer layout: owner, users 1 to 5, then visitor.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_intOwnerPassword, data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_listIntUsersPaswwords(0), data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_listIntUsersPaswwords(1), data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_listIntUsersPaswwords(2), data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_listIntUsersPaswwords(3), data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_listIntUsersPaswwords(4), data_direction, i)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_intVisitorPassword, data_direction, i)
    End Sub


    'Overriding
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The grid stays hidden until setup finishes; at level 6 it remains hidden and False is
        ' returned after the message.
        dg_display.TheDataGrid.Visible = False

        If Me.cm_enumCrrentUserPasswordLevel = 6 Then
            MessageBox.Show(CStr(Me.Language("PP_CONTROL_MODE7")))
            Return False
        End If


        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        'Make sure that the first column is read only
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Me.Language("User").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Me.Language("TableName_Password").ToString
        dg_display.TheDataGrid.Visible = True
        Return True
    End Function

    'Overriding
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        ' Level 0 gets one row per slot, 7 in all; every other level gets the single row for its
        ' own password.
        If Me.cm_enumCrrentUserPasswordLevel = 0 Then Me.m_intTableTotalRows = 7 _
        Else Me.m_intTableTotalRows = 1
    End Sub

    'Overriding

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim tmp As Boolean = False
        If Me.cm_enumCrrentUserPasswordLevel <> 6 Then


            'Owner
            If tmp = False And Me.cm_enumCrrentUserPasswordLevel <> 0 And Me.cm_enumCrrentUserPasswordLevel <> 6 Then
                ' Reached at levels 1 to 5: one row labelled PP_Password plus the level number
                ' holds that user's own password in clear; i is still 0 here.
                dg_table.Item(i, 0) = Me.Language("PP_Password" & CStr(CByte(Me.cm_enumCrrentUserPasswordLevel)))
                dg_table.Item(0, 1) = Me.m_listIntUsersPaswwords(CInt(Me.cm_enumCrrentUserPasswordLevel) - 1)
                tmp = True
            End If

            'Admin
            If tmp = False And Me.cm_enumCrrentUserPasswordLevel = 0 Then
                For i = 0 To Me.m_intTableTotalRows - 1
                    dg_table.Item(i, 0) = Me.Language("PP_Password" & Trim(Str(i)))
                Next
                dg_table.Item(0, 1) = Me.m_intOwnerPassword
                For i = 1 To 5
                    dg_table.Item(i, 1) = Me.m_listIntUsersPaswwords(i - 1)
                Next
                dg_table.Item(6, 1) = Me.m_intVisitorPassword
                ' Called while the cells still hold the real numbers, before the masking below
                ' replaces them.
                Me.UpdateHelpArray(dg_table)
                ' For the owner only zero is replaced; a non-zero owner password stays visible, as
                ' does a non-zero visitor password below, while user passwords are masked.
                If Me.m_intOwnerPassword = 0 Then dg_table.Item(0, 1) = NO_PASSROWD

                For i = 1 To 5
                    If Me.m_listIntUsersPaswwords(i - 1) <> 0 Then
                        dg_table.Item(i, 1) = PASSROWD

                    Else
                        dg_table.Item(i, 1) = NO_PASSROWD

                    End If
                Next
                If Me.m_intVisitorPassword <> 0 Then dg_table.Item(6, 1) = Me.m_intVisitorPassword _
                Else dg_table.Item(6, 1) = NO_PASSROWD

                tmp = True
            Else
                ' Reached at levels 1 to 5, after their single row has been filled.
                Me.UpdateHelpArray(dg_table)
            End If

        End If
    End Sub

    'Overriding
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        ' One entry per data table row: 7 at level 0, 1 at other levels.
        Dim new_password(dg_table.GetDataTable.Rows.Count - 1) As Short
        For i = 0 To new_password.Length - 1
            ' Values come from help_array, not from the grid, because the grid may show the mask
            ' or the dash text instead of the number.
            If Me.help_array(i, 1) <> NO_PASSROWD Then
                new_password(i) = Me.help_array(i, 1)
            Else
                new_password(i) = 0
            End If
        Next

        'Owner
        If Me.cm_enumCrrentUserPasswordLevel = 0 Then
            Me.m_intOwnerPassword = new_password(0)
            For i = 1 To 5
                Me.m_listIntUsersPaswwords(i - 1) = new_password(i)
            Next
            Me.m_intVisitorPassword = new_password(6)

            'User
        ElseIf Me.cm_enumCrrentUserPasswordLevel = 1 Then
            ' A user level writes only its own slot from row 0: level 3 with 1234 in row 0 sets
            ' slot 2 to 1234. Level 6 changes nothing.
            Me.m_listIntUsersPaswwords(0) = new_password(0)
        ElseIf Me.cm_enumCrrentUserPasswordLevel = 2 Then
            Me.m_listIntUsersPaswwords(1) = new_password(0)
        ElseIf Me.cm_enumCrrentUserPasswordLevel = 3 Then
            Me.m_listIntUsersPaswwords(2) = new_password(0)
        ElseIf Me.cm_enumCrrentUserPasswordLevel = 4 Then
            Me.m_listIntUsersPaswwords(3) = new_password(0)
        ElseIf Me.cm_enumCrrentUserPasswordLevel = 5 Then
            Me.m_listIntUsersPaswwords(4) = new_password(0)
        End If
    End Sub

    'Overriding
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim org_val As Object = dg_table.Item(row_num, col_num)

        ' An empty cell, or one that is negative or not numeric, is put back to the last accepted
        ' value from help_array.
        If dg_table.Item(row_num, col_num).ToString = "" Then 'if the user enter a char
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub

            'If the user enter  negative value
        ElseIf Utilities.CheckMinus(org_val) = False Or IsNumeric(org_val) = False Then
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        'Check boundaries
        min_val = 0
        ' At level 0 a password may be 0, meaning none; users must keep a value from 1 to 9999, so
        ' they cannot clear their own.
        If Me.cm_enumCrrentUserPasswordLevel <> 0 Then min_val = 1
        max_val = 9999
        If Utilities.CheckMinMaxValue(org_val, min_val, max_val) = False Then
            Utilities.ShowMinMaxMsg(CStr(Me.Language("PB_Message5")), min_val, max_val)
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        Else
            ' The accepted number is stored before the masking below, so help_array keeps it for
            ' UpdateStruct.
            Me.help_array(row_num, col_num) = dg_table.Item(row_num, col_num)

        End If


        ' Masking applies only in the level 0 view: owner 0 becomes the dash text, a user row
        ' shows dashes for 0 and asterisks otherwise, and the visitor keeps its number. For
        ' example, 42 typed in row 2 is kept as 42 in help_array and shown as ****.
        If Me.cm_enumCrrentUserPasswordLevel = 0 Then
            Select Case row_num
                Case 0
                    If dg_table.Item(row_num, col_num) = 0 Then dg_table.Item(row_num, col_num) = NO_PASSROWD
                Case 1, 2, 3, 4, 5

                    If dg_table.Item(row_num, col_num) <> NO_PASSROWD Then
                        If org_val = 0 Then
                            Me.help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                            dg_table.Item(row_num, col_num) = NO_PASSROWD
                        Else
                            Me.help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                            dg_table.Item(row_num, col_num) = PASSROWD
                        End If
                        Exit Sub
                    End If
            End Select
        End If
    End Sub

End Class
