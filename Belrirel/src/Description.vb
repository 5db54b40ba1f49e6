''' <summary>
''' Three table classes share one pattern. Each constructor sets a command ID, and CopyData moves a
''' single field between the object and conv_buf through ElementConverter, but only for the table
''' version it knows. Time holds a time value plus a WeekOfFlock taken from the related objects. It
''' fills a three-row grid with time, date and weekday, and records what it showed in read_time and
''' read_date. TransmitData then sends only the parts that differ from that snapshot. UpdateStruct
''' writes grid edits back into time and the WeekOfFlock fields. FlockNum and NewFlock each carry
''' one value, and their grid overrides do nothing.
''' </summary>
Public Class Time
    Inherits SolnoLio.cTable
    Private time As Single
    ''' <summary>
    ''' Starts as a fresh instance and stays that way unless InitializeTable finds a related object
    ''' whose runtime type name is WeekOfFlock.
    ''' </summary>
    Private m_objWeekOfFlock As New WeekOfFlock
    ''' <summary>
    ''' The grid last prepared by DisplayDataGridVer1. ShowCalendar2 reads it, and Remove_Handler
    ''' detaches from it.
    ''' </summary>
    Private grid As New DataGridView
    ''' <summary>
    ''' read_time and read_date hold what UpdateDataGridVer1 last showed. TransmitData compares
    ''' against them so unchanged parts are not sent again. Before the grid is first filled they
    ''' keep their default values.
    ''' </summary>
    Dim read_time As Single
    Dim read_date As WeekOfFlock_Struct

#Region "Properties"
    Public ReadOnly Property GetTime As Single
        Get
            Return time
        End Get
    End Property

    ''' <summary>
    ''' Accepts time text and stores the number FromTimeToNum produces, the same conversion used
    ''' when reading the grid back.
    ''' </summary>
    Public WriteOnly Property SetTime As String
        Set(value As String)
            time = DalnoMex.Utilities.FromTimeToNum(value)
        End Set
    End Property
#End Region

    Public Sub New()
        m_intTableCommandID = 94
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub


    ''' <summary>
    ''' The match is on the exact type name. If several related objects match, the last one in the
    ''' list wins.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "WeekOfFlock"
                    m_objWeekOfFlock = _RelatedObjects(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The IDs are stored before any send. If time still equals read_time, the base send is skipped
    ''' and ok stays True. A WeekOfFlock send with offset 0 then follows only when ok is True and at
    ''' least one of day of week, day, month or year differs from read_date. The result is False if
    ''' either send fails.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Dim ok As Boolean = True
        m_intControllerID = Primery
        curr_secondery = Secondery
        If time <> read_time Then
            ok = MyBase.TransmitData(Primery, Secondery, offset)
        End If
        If ok Then
            If m_objWeekOfFlock.DayOfWeek <> read_date.Day_Of_Week Or _
                m_objWeekOfFlock.Day <> read_date.dd Or _
                m_objWeekOfFlock.Month <> read_date.MM Or _
                m_objWeekOfFlock.Year <> read_date.yy Then
                ok = m_objWeekOfFlock.TransmitData(Primery, Secondery, 0)
            End If
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Versions other than 1 leave conv_buf and time untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            Dim i As Integer = 1
            DalnoMex.Utilities.ElementConverter(conv_buf, time, data_direction, i, IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::CopyDataVer1")
        End Try
    End Sub

    ''' <summary>
    ''' For any version other than 1 the function reaches its end and returns the default False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    ''' <summary>
    ''' Column 0 holds read-only labels. Cell (1,1) is read-only, so the date is picked through the
    ''' calendar. The Tag set on (1,1) is what ShowCalendar2 checks. Removing the CellClick handler
    ''' before adding it keeps a single subscription when the grid is prepared repeatedly.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' Under .NET custom numeric formatting, 830 shows as 08:30, because each 0 is a digit
            ' placeholder and the colon is literal.
            dg_display.CellFormat(0, 1) = "{0:00:00}"
            dg_display.TheDataGrid.Rows(1).Cells(1).ReadOnly = True
            dg_display.CellPresentation(1, 1) = New DalnoMex.DateTimePickerCell
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
            ' Seven weekday entries, indexes 0 to 6. Index 0 corresponds to DayOfWeek 1, matching
            ' the -1 and +1 shifts used when filling and reading back.
            For i As Integer = 0 To 6
                dg_display.ComboCellList(2, 1) = Language("PPE_Week_Day" & i)
            Next
            grid = dg_display.TheDataGrid
            grid.Rows(1).Cells(1).Tag = 1
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
            AddHandler grid.CellClick, AddressOf ShowCalendar2
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any exception while detaching is deliberately ignored.
    ''' </summary>
    Public Overrides Sub Remove_Handler()
        Try
            RemoveHandler grid.CellClick, AddressOf ShowCalendar2
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Three rows (time, date, weekday) by two columns (label, value).
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            Try
                m_intTableTotalRows = 3
                m_intTableTotalColumns = 2
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Time::SetRowsAndColsNum")
            End Try
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Row labels come from language keys ending in the row index 0 to 2. If the stored day, month
    ''' and year do not form a valid date, the Date constructor throws. The remaining rows are then
    ''' left unfilled and a message is shown.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim date_time As Date
        Try
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = Language("PPE_Time_Date" & i)
            Next
            ' The year is stored as an offset from 2000, so a stored 24 becomes 2024.
            date_time = New Date(m_objWeekOfFlock.Year + 2000, m_objWeekOfFlock.Month, m_objWeekOfFlock.Day)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(CShort(time)), 0, 1)
            ' read_time is the value round-tripped through the displayed text, not the raw field.
            ' CShort rounds any fraction, so comparing against this value matches what
            ' UpdateStructVer1 will parse back from an unchanged cell.
            read_time = DalnoMex.Utilities.FromTimeToNum(DalnoMex.Utilities.FromNumToTime(CShort(time)))
            dg_table.AddData(String.Format(date_format, date_time), 1, 1)
            read_date.dd = m_objWeekOfFlock.Day
            read_date.MM = m_objWeekOfFlock.Month
            read_date.yy = m_objWeekOfFlock.Year
            ' Subtraction binds tighter than &, so DayOfWeek 1 gives key PPE_Week_Day0.
            dg_table.AddData(Language("PPE_Week_Day" & m_objWeekOfFlock.DayOfWeek - 1), 2, 1)
            read_date.Day_Of_Week = m_objWeekOfFlock.DayOfWeek
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                               ByRef dg_display As DalnoMex.datagridDisplay, _
                               Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        End If
    End Sub

    ''' <summary>
    ''' The date is read first. The year loses 2000, so 2024 becomes 24, and the weekday value is
    ''' shifted up by one. WeekOfFlock.CopyData then refreshes its buffer before time is parsed. If
    ''' a later step fails, earlier WeekOfFlock fields are already changed, time keeps its old
    ''' value, and AbortTransmit is set.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, _
                                 ByVal dg_display As DalnoMex.datagridDisplay, _
                                 ByRef AbortTransmit As Boolean)
        Dim date_time As Date
        Try
            date_time = CDate(dg_display(1, 1))
            m_objWeekOfFlock.Day = date_time.Day
            m_objWeekOfFlock.Month = date_time.Month
            m_objWeekOfFlock.Year = date_time.Year - 2000
            m_objWeekOfFlock.DayOfWeek = dg_display(2, 1) + 1
            m_objWeekOfFlock.CopyData(DalnoMex.DataDirection.Struct2DataArray)
            time = DalnoMex.Utilities.FromTimeToNum(dg_display(0, 1))
        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "Time::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the control named MonthCalendar1 on the grid's parent. If it is absent, the
    ''' property access throws and a message box appears. With a selection and Tag 1 on (1,1),
    ''' selecting (1,1) places the calendar over column 1 below the first row. For example,
    ''' grid.Left 10, a column 0 width of 100 and a header width of 40 give Left 151. Selecting any
    ''' other cell hides the calendar.
    ''' </summary>
    Public Sub ShowCalendar2(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim MC_Calendar As New MonthCalendar
        Try
            MC_Calendar = grid.Parent.Controls("MonthCalendar1")
            If grid.SelectedCells.Count > 0 Then
                If grid.Rows(1).Cells(1).Tag = 1 Then
                    If grid.SelectedCells(0).RowIndex = 1 And grid.SelectedCells(0).ColumnIndex = 1 Then
                        MC_Calendar.SelectionEnd = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        MC_Calendar.SelectionStart = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        MC_Calendar.Height = grid.Rows(0).Height
                        MC_Calendar.Width = grid.Columns(1).Width - 2
                        MC_Calendar.Left = grid.Left + grid.Columns(0).Width + grid.RowHeadersWidth + 1
                        MC_Calendar.Top = grid.Top + grid.Rows(0).Height + 2
                        MC_Calendar.Visible = True
                        MC_Calendar.BringToFront()
                    Else
                        MC_Calendar.Visible = False
                    End If
                Else
                    MC_Calendar.Visible = False
                    RemoveHandler grid.CellEnter, AddressOf ShowCalendar2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Carries one Integer flock number for command 15. Only CopyData does work; the grid overrides are
''' empty and leave the grid unchanged.
''' </summary>
Public Class FlockNum
    Inherits SolnoLio.cTable
    Private flock_num As Integer

#Region "Properties"

    Public Property FlockNumber As Integer
        Get
            Return flock_num
        End Get
        Set
            flock_num = Value
        End Set
    End Property
#End Region
    Public Sub New()
        m_intTableCommandID = 15
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            Dim i As Integer = 1
            DalnoMex.Utilities.ElementConverter(conv_buf, flock_num, data_direction, i, IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FlockNum::CopyDataVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Reports success without touching the display.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                               ByRef dg_display As DalnoMex.datagridDisplay, _
                               Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class

''' <summary>
''' Carries one Byte for command 95, converted only when Table_Version is 5. Its grid overrides are
''' empty.
''' </summary>
Public Class NewFlock
    Inherits SolnoLio.cTable
    Private new_flock As Byte

#Region "Properties"
    Public Property l As Byte
        Get
            Return new_flock
        End Get
        Set(ByVal Value As Byte)
            new_flock = Value
        End Set
    End Property
#End Region
    Public Sub New()
        m_intTableCommandID = 95
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ' ReDim without Preserve replaces conv_buf with a new zeroed two-element array
            ' (indexes 0 and 1) before the byte is converted.
            ReDim conv_buf(1)
            Dim i As Integer = 1
            DalnoMex.Utilities.ElementConverter(conv_buf, new_flock, data_direction, i, IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "NewFlock::CopyDataVer1")
        End Try
    End Sub

    ''' <summary>
    ''' With no body this returns the default False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                               ByRef dg_display As DalnoMex.datagridDisplay, _
                               Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub
End Class
