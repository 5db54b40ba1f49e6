' Edits the controller's time of day and date in a two-row grid, keeping the time in _DeviceTime
' and the date in a linked ManagmentDate table. InitializeTable links that table from the related
' objects. ConvertDataFromStructureToDataTable shows the time in row 0 and the date in row 1, and
' UpdateStruct parses both back and writes the date parts into the date table. TransmitData sends
' the time and then the date table. A calendar is shown over the date cell through a CellClick
' handler that DisplayDataGridVer2 attaches and Remove_Handler detaches.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Partial Public Class ManagmentTime
    Inherits cTable
    ''' <summary>
    ''' This is the time as encoded by FromTimeToNum, and CopyDataVer2 places it at buffer index 1.
    ''' </summary>
    Private _DeviceTime As UShort
    ''' <summary>
    ''' Returns the stored number widened to Single, not the time as text.
    ''' </summary>
    Public ReadOnly Property GetTime() As Single
        Get
            Return _DeviceTime
        End Get
    End Property

    Public WriteOnly Property SetTime() As String
        Set(ByVal value As String)
            _DeviceTime = FromTimeToNum(value)
        End Set
    End Property
    ''' <summary>
    ''' DisplayDataGridVer2 replaces this with the display grid, so the CellClick handler can later
    ''' be removed from that same grid.
    ''' </summary>
    Private grid As New DataGridView

    ''' <summary>
    ''' This private instance is used until InitializeTable finds a related ManagmentDate.
    ''' </summary>
    Private m_MangmentDate As New RFS6_Tables.ManagmentDate

    Sub New()
        MyBase.New()

        Me.m_intTableCommandID = 29
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Dim obj_name As String = _RelatedObjects(i).GetType.Name
            ' The match is by type name. If several are passed the last one wins, and if none is
            ' passed the private instance stays.
            If obj_name = "ManagmentDate" Then
                Me.m_MangmentDate = DirectCast(_RelatedObjects(i), RFS6_Tables.ManagmentDate)
            End If
        Next

    End Sub


    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Me.m_intControllerID = Primery


        ' The base result is ignored, and the return value comes only from the date table's send.
        MyBase.TransmitData(conv_buf, Primery, Me.m_intTableCommandID, Me.Table_Version, Me.m_intTotalTableDataSize, offset, 2)
        ' The date table is always sent at offset 0, whatever offset was given here.
        Return m_MangmentDate.TransmitData(Primery, 0)


    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)



        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Try
            Utilities.ElementConverter(conv_buf, _DeviceTime, data_direction, 1, Me.IsBigEndian)


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::CopyDataVer2")

        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For any other version the function ends without a Return and so yields False.
        If Me.Table_Version = 2 Then

            Return DisplayDataGridVer2(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnWidth(0) = 150
            dg_display.ColumnWidth(1) = 100
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            ' This formats the time cell in row 0.
            dg_display.CellFormat(0, 1) = "{0:00:00}"
            ' The row 1 date cell cannot be typed into; it gets a date picker presentation and
            ' shows the calendar on click.
            dg_display.TheDataGrid.Rows(1).Cells(1).ReadOnly = True
            dg_display.CellPresentation(1, 1) = New DateTimePickerCell
            grid = dg_display.TheDataGrid
            ' Tag 1 marks the calendar as enabled. ShowCalendar2 hides the calendar and
            ' unsubscribes when the tag differs.
            grid.Rows(1).Cells(1).Tag = 1
            ' Removing the handler first keeps a single subscription when the grid is prepared
            ' again.
            RemoveHandler grid.CellClick, AddressOf Me.ShowCalendar2
            AddHandler grid.CellClick, AddressOf Me.ShowCalendar2
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer2")

            Return False
        End Try
    End Function
    Public Overrides Sub Remove_Handler()
        Try
            ' Any exception is ignored, for example when no handler was attached.
            RemoveHandler grid.CellClick, AddressOf Me.ShowCalendar2

        Catch ex As Exception

        End Try


    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 2
        Me.m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 2 Then

            UpdateDataGridVer2(dg_table)

        End If
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        Try


            dg_table.AddData(Me.Language("RFS6_Manage_TimeDate0"), 0, 0)
            dg_table.AddData(Me.Language("RFS6_Manage_TimeDate1"), 1, 0)
            ' The year is stored as an offset from 2000, so yy 24, MM 3 and dd 15 give 15 March
            ' 2024. A zero or out-of-range month or day makes the constructor throw, which is
            ' caught below. Neither value cell is then filled and UpdateHelpArray is skipped.
            Dim _date As New Date(m_MangmentDate.yy + 2000, m_MangmentDate.MM, m_MangmentDate.dd)

            dg_table.AddData(FromNumToTime(CShort(_DeviceTime)), 0, 1)
            dg_table.AddData(String.Format(date_format, _date), 1, 1)
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateDataGridVer2")

        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim my_date As New Date()

        Try
            ' Parses the date shown in row 1, column 1 of the display.
            my_date = CDate(dg_display(1, 1))
            m_MangmentDate.dd = CType(my_date.Day, Byte)
            m_MangmentDate.MM = CType(my_date.Month, Byte)
            ' For example, 2024 is stored as 24. A year before 2000 or after 2255 does not fit a
            ' Byte and throws, and the catch then skips the remaining steps, so _DeviceTime keeps
            ' its old value while dd and MM are already changed.
            m_MangmentDate.yy = CType(my_date.Year - 2000, Byte)

            ' Runs the date table's CopyData in the WriteToStructure direction once its parts are
            ' set. Day_Of_Week is not changed here.
            m_MangmentDate.CopyData(DataDirection.WriteToStructure)

            _DeviceTime = FromTimeToNum(dg_display(0, 1))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Time::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        End If
    End Sub

    Private Function FromNumToDay(ByRef Day_Renamed As Byte) As String
        ' The Byte is cast to the WeekDays enum and its name forms the key. A value with no enum
        ' member yields its digits, for example "WeekDays_9".
        Return CStr(Me.Language("WeekDays_" & CType(Day_Renamed, DalnoMex.WeekDays).ToString))
    End Function


    Public Sub ShowCalendar2(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim mcStock As New MonthCalendar
        Try

            ' The calendar shown is an existing control named "MonthCalendar1" on the grid's
            ' parent, not the one created above.
            mcStock = DirectCast(grid.Parent.Controls("MonthCalendar1"), MonthCalendar)
            If grid.SelectedCells.Count > 0 Then
                If grid.Rows(1).Cells(1).Tag = 1 Then





                    ' Only a click on row 1, column 1 shows the calendar, and a click on any other
                    ' cell hides it.
                    If grid.SelectedCells(0).RowIndex = 1 And grid.SelectedCells(0).ColumnIndex = 1 Then
                        mcStock.SelectionEnd = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        mcStock.SelectionStart = Convert.ToDateTime(grid.SelectedCells(0).Value)
                        mcStock.Height = grid.Rows(0).Height
                        mcStock.Width = grid.Columns(1).Width - 2
                        ' The calendar is placed just right of column 0 and the row headers and
                        ' below row 0, so it covers the date cell. For example, grid.Left 10,
                        ' column 0 width 150 and row headers width 40 give Left 201.
                        mcStock.Left = grid.Left + grid.Columns(0).Width + grid.RowHeadersWidth + 1
                        mcStock.Top = grid.Top + grid.Rows(0).Height + 2

                        mcStock.Visible = True
                        mcStock.BringToFront()
                    Else
                        mcStock.Visible = False

                    End If

                Else

                    mcStock.Visible = False

                    ' Once the tag is not 1, the handler removes itself, so later clicks do
                    ' nothing.
                    RemoveHandler grid.CellClick, AddressOf Me.ShowCalendar2
                End If
            End If


        Catch ex As Exception

            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
