' Shows and edits a feed-inventory table of dated silo weights on a grid, plus a lower summary
' grid. CopyData moves 100 fixed-size records between conv_buf and m_objArrayFeedInv.
' ConvertDataFromStructureToDataTable then fills grid rows 0–98 from records 1–99, and
' UpdateStruct writes edited rows back into the same records, with AbortTransmit set on failure.
' ValueValidation checks each edited cell and reverts bad input from help_array, which holds the
' last accepted values. The lower grid is a DataTable whose row 0 holds the values of
' m_snlArrayFeedInventory and whose optional row 1 marks the active silo.
Imports System.Windows.Forms
Imports DalnoMex
Imports DevicesGroupsManager

Public Class FeedInventory : Inherits cPlatinumProTable

    ''' <summary>
    ''' Grid columns before the silo columns (which start at 2).
    ''' </summary>
    Private Enum m_col_row_assignment
        RowNumber = 0
        DateValue = 1
    End Enum

    ''' <summary>
    ''' One record holds a 16-bit date and one weight per silo. ReDim takes an upper bound, so
    ''' New(n) gives n+1 silo slots, and callers pass the silo count minus one.
    ''' </summary>
    Private Structure FeedInventory_Struct
        Dim D_Date As Int16
        Dim Feed_Silo() As Single

        Sub New(ByVal NumOFSilos As Integer)
            ReDim Feed_Silo(NumOFSilos)
        End Sub
    End Structure

    ''' <summary>
    ''' Number of records in the table; the record size times this gives m_intTotalTableDataSize.
    ''' </summary>
    Private ARRAY_SIZE As Integer = 100

    ''' <summary>
    ''' Element 0 is read and written by CopyData but never shown; grid row r maps to element r+1.
    ''' </summary>
    Private m_objArrayFeedInv(ARRAY_SIZE - 1) As FeedInventory_Struct
    ''' <summary>
    ''' Written into a blank date cell when a weight in that row is accepted; set from the flock
    ''' date during conversion.
    ''' </summary>
    Protected curr_date As Date = New Date()

    Private _WeekOfFlock As WeekOfFlock

    Private m_objActiveFeedBin As Ralsator.ActiveSilo

    ''' <summary>
    ''' Built fresh on each read; ColumnsAlignment gets a single entry, which covers only the first
    ''' column.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As DalnoMex.GridProperties
        Get
            Dim grid As New DalnoMex.GridProperties
            With grid
                .TotalColumns = m_objDtForDownGrid.Columns.Count
                .TotalRows = m_objDtForDownGrid.Rows.Count
                .ColumnsAlignment = New Generic.List(Of Windows.Forms.DataGridViewContentAlignment)
                .ColumnsAlignment.Add(Windows.Forms.DataGridViewContentAlignment.MiddleCenter)
                .Data = m_objDtForDownGrid
            End With
            Return grid
        End Get
    End Property

    ''' <summary>
    ''' Sets command 97 with 99 displayed rows and enables the lower grid, whose DataTable gets its
    ''' columns in InitializeTable.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 97
        _ShowColumnsHeader = True
        m_intTableTotalRows = 99
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable()
    End Sub
    Private m_enumActiveFeedBin As DalnoMex.ActiveFeedBin = 0
    Private m_strListActiveFeeder As New Generic.List(Of String)
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Related objects are matched by exact runtime type name, so a subclass of WeekOfFlock or
        ' ActiveSilo would not be picked up.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "WeekOfFlock"
                    _WeekOfFlock = DirectCast(_RelatedObjects(i), WeekOfFlock)
                Case "ActiveSilo"
                    m_objActiveFeedBin = _RelatedObjects(i)
            End Select
        Next

        ' The silo count drives the record layout, the grid width and the lower grid width, so it
        ' must be known before the records are allocated.
        m_intNumberOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.All)
        For i = 0 To ARRAY_SIZE - 1
            ' Passing count minus one yields exactly m_intNumberOfSilos values per record, e.g. 4
            ' silos give Feed_Silo(0..3).
            m_objArrayFeedInv(i) = New FeedInventory_Struct(m_intNumberOfSilos - 1)
        Next
        With Language
            ' Labels are indexed by active-bin number: entry 0 is the "both" label, and entries 1
            ' and 2 name bins 1 and 2.
            m_strListActiveFeeder.AddRange(New String() {.Item("PP_Both"), .Item("PP_ActiveFeedBin") & "1", .Item("PP_ActiveFeedBin") & "2"})
        End With

        ' With more than two silos, entry 0 becomes the "all" label and bins 3 and 4 are added,
        ' giving five labels.
        If m_intNumberOfSilos > 2 Then
            m_strListActiveFeeder(0) = Language.Item("PP_ALL")
            With Language
                m_strListActiveFeeder.AddRange(New String() {.Item("PP_ActiveFeedBin") & "3", .Item("PP_ActiveFeedBin") & "4"})
            End With
        End If

        rows_to_display = 8
        ' The row-number and date columns come before the silo columns, so 4 silos give 6 columns.
        m_intTableTotalColumns = m_intNumberOfSilos + 2
        ' Size is measured on one record; every record has the same silo count, so all sizes
        ' match.
        m_intRecordSize = DalnoMex.Utilities.sizeof(m_objArrayFeedInv(1))
        m_intTotalTableDataSize = (m_intRecordSize * ARRAY_SIZE)
        For i = 0 To m_intTableTotalColumns - 1
            m_objDtForDownGrid.Columns.Add()
        Next
        ' Row 0 holds inventory values. A second row for active-bin marks is added only when no
        ' silo device is connected, and UpdateActiveFeedBin writes to it under the same check.
        m_objDtForDownGrid.Rows.Add()
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.All) Then
            m_objDtForDownGrid.Rows.Add()
        End If

    End Sub

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As System.Collections.Generic.List(Of TableGridEventsHandlerDefinition))
        Dim temp_event As New TableGridEventsHandlerDefinition

        With temp_event
            .GridEvent = DataGridViewEvents.CellValidating
            .EventHandler = Nothing
            .PerformActionInUpperLevel = True
            .ActionToPerform = ActionToPerformInUpperLevel.Validation
            ' Validation of the date column and the silo columns is handed to the upper level.
            .ActionColumns = New List(Of Integer)(New Integer() {1, 2, 3, 4, 5})
        End With
        TableGridEventListObject.Add(temp_event)

    End Sub

    ' Parses out the data into the arrays/structures and displays the data
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Running offset into conv_buf, advanced by each ElementConverterA call. Each record is
        ' laid out as its date followed by every silo value.
        Dim start_copy As Integer = 1
        ' Any conversion error silently stops the copy and leaves the remaining fields as they
        ' were; the lower grid is still reset afterwards.
        Try
            For i = 0 To ARRAY_SIZE - 1
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(i).D_Date, data_direction, start_copy)

                For j = 0 To m_objArrayFeedInv(i).Feed_Silo.Length - 1
                    DalnoMex.Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(i).Feed_Silo(j), data_direction, start_copy)
                Next
            Next
        Catch ex As Exception
        End Try
        ' Zeroes the lower grid's inventory row and redraws the active-bin marks after each copy.
        UpdateActiveFeedBin()
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            With dg_display
                .TheDataGrid.Columns(0).HeaderText = Language.Item("PP_NumberShortcut")
                .TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Date")
                .ColumnSpecialPresentation(1, "") = DalnoMex.Column_Special_Presentation.StringPresentation
                .ColumnAlignment(1) = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                .ColumnAlignment(0) = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                For n As Integer = 2 To m_intNumberOfSilos + 1
                    ' Silo column n takes label n-1, so column 2 shows bin 1's label, and entry 0
                    ' ("both" or "all") is never used as a header.
                    .TheDataGrid.Columns(n).HeaderText = m_strListActiveFeeder(n - 1)
                    .ColumnAlignment(n) = Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                    .ColumnFormat(n) = "{0:0}"
                Next

                .TheDataGrid.Columns(0).ReadOnly = True
                .TheDataGrid.Columns(1).ReadOnly = True
            End With

            ' Fills the lower grid's values without invoking the redraw callback.
            UpdateDownGrid(False)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    '===========================================================
    ' Copies the structure data to the datagridTable array
    ' Adds comments, updates help array and displays data
    ' Called by virtual parent.
    '===========================================================
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim row, col, i As Integer
        Dim day As Date = New Date()
        Dim dayV As Object
        Try
            Try
                ' WeekOfFlock stores a two-digit year. If the date cannot be built, curr_date
                ' keeps its previous value.
                curr_date = New Date(2000 + _WeekOfFlock.yy, _WeekOfFlock.MM, _WeekOfFlock.dd)
            Catch ex As Exception

            End Try

            ' i always equals row + 1, the record index, since record 0 is skipped.
            i = 2
            For row = 0 To m_intTableTotalRows - 1
                dg_table.AddData((row + 1), row, m_col_row_assignment.RowNumber)
                ' A non-zero stored date that decodes is shown. When m_boolPlatinumVersion301AndUp
                ' is set, the raw value is decoded again with the DOS-format converter, replacing
                ' the first result.
                If IsValidDateValue(day, row) Then
                    If m_boolPlatinumVersion301AndUp Then
                        day = DalnoMex.Utilities.FromIntToDate_DosFormat(m_objArrayFeedInv(row + 2 - 1).D_Date)
                    End If

                    dg_table(row, m_col_row_assignment.DateValue, -1) = String.Format(date_format, day)
                Else
                    ' Blank-date marker; UpdateStruct and ValueValidation compare against this
                    ' exact text.
                    dg_table.AddData("-   -", row, m_col_row_assignment.DateValue)
                End If
                For col = 2 To m_intNumberOfSilos + 1
                    ' Stored weights are converted to display units by WeightToView.
                    dayV = WeightToView(m_objArrayFeedInv(i - 1).Feed_Silo(col - 2), True)
                    dg_table(row, col, -1) = dayV
                Next
                i += 1
            Next
            ' Keeps a copy of the shown values so ValueValidation can revert rejected edits.
            UpdateHelpArray(dg_table)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Zero means no date. Otherwise the value is decoded with FromIntToDate, and a decoding
    ''' exception also reports no date.
    ''' </summary>
    Private Function IsValidDateValue(ByRef DateValue As Date, ByVal index As Integer) As Boolean
        If m_objArrayFeedInv(index + 2 - 1).D_Date = 0 Then
            Return False
        End If
        Try
            DateValue = DalnoMex.Utilities.FromIntToDate(m_objArrayFeedInv(index + 2 - 1).D_Date)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' We want to parse rows back to their respective locations
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim row, col As Integer
        Dim day As Date = New Date()
        Dim control_temp As Object
        Try
            ' Covers the 99 displayed rows and writes records 1–99; record 0 keeps whatever
            ' CopyData loaded.
            For row = 0 To 98
                If dg_display(row, m_col_row_assignment.DateValue) <> "-   -" Then
                    day = Convert.ToDateTime(dg_display(row, m_col_row_assignment.DateValue))
                    ' The date is first encoded in the unsigned form, then overwritten with the
                    ' DOS form when m_boolPlatinumVersion301AndUp is set, mirroring the decoding
                    ' on display.
                    m_objArrayFeedInv(row + 2 - 1).D_Date = Utilities.Convert_Date_To_Unsign(day)
                    If m_boolPlatinumVersion301AndUp Then
                        m_objArrayFeedInv(row + 2 - 1).D_Date = Utilities.Convert_Date_To_DOS(day)
                    End If
                Else
                    m_objArrayFeedInv(row + 2 - 1).D_Date = 0
                End If
                For col = 2 To m_intNumberOfSilos + 1
                    control_temp = dg_display.Item(row, col)
                    ' Display units are converted back by WeightToTransmit before storing.
                    control_temp = WeightToTransmit(control_temp)
                    m_objArrayFeedInv(row + 2 - 1).Feed_Silo(col - 2) = control_temp
                Next
            Next
        Catch ex As Exception
            ' Any parse or conversion failure stops the loop and tells the caller not to transmit.
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim data As Object
        data = dg_table(row_num, col_num, -1)
        Try
            ' Empty input, or any text containing a period, is replaced by the last accepted
            ' value, so weights stay whole numbers.
            If dg_table.Item(row_num, col_num, -1).ToString = "" Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            If InStr(1, data, ".") <> 0 Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' The date column is accepted once it is non-empty and has no period; no further
            ' checks apply.
            If col_num = m_col_row_assignment.DateValue Then
                Exit Sub
            End If

            If Not Utilities.CheckMinus(data) Or Not IsNumeric(data) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Only columns 2 to 5 get a range. Any other column keeps 0..0, so only 0 would pass.
            Select Case col_num
                Case 2 To 5
                    MaxValue = 99999
                    MinValue = 0
            End Select

            If Utilities.CheckMinMaxValue(data, MinValue, MaxValue) Then
                dg_table(row_num, col_num, -1) = data
                help_array(row_num, col_num) = data
                ' Accepting a weight in an undated row stamps it with curr_date; for example,
                ' typing 500 into a blank row fills in the flock date.
                If dg_table(row_num, m_col_row_assignment.DateValue, -1) = "-   -" Then
                    dg_table(row_num, m_col_row_assignment.DateValue, -1) = String.Format(date_format, curr_date)
                End If
            Else
                Utilities.ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            End If
            UpdateDownGrid(True)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Resets the lower grid: row 0 gets its label and zeroed silo cells. The zeros make the next
    ''' UpdateDownGrid treat every non-zero inventory value as changed.
    ''' </summary>
    Private Sub UpdateActiveFeedBin()
        m_objDtForDownGrid.Rows(0)(0) = ""
        m_objDtForDownGrid.Rows(0)(1) = Language.Item("PP_Update_Feed")


        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.All) Then
            m_objDtForDownGrid.Rows(1)(1) = Language.Item("PP_Active")
            m_objDtForDownGrid.Rows(1)(0) = ""
        End If

        ' Active-bin marks are written only when m_boolSiloSelected is false and no silo device is
        ' connected, which is exactly when row 1 exists.
        If Not m_boolSiloSelected Then
            If m_objActiveFeedBin.ActiveFeedBin = 0 Then 'ALL
                For n As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
                    If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.All) Then
                        m_objDtForDownGrid.Rows(1)(n) = "V"
                    End If
                Next

            Else
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.All) Then
                    ' Bin number b maps to column b + 1, e.g. bin 1 goes to column 2.
                    m_objDtForDownGrid.Rows(1)(m_objActiveFeedBin.ActiveFeedBin + 1) = "V"
                End If
            End If

        End If

        For n As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
            m_objDtForDownGrid.Rows(0)(n) = 0
        Next
    End Sub

    ''' <summary>
    ''' Copies m_snlArrayFeedInventory into row 0, putting silo n-2 in column n. It calls the redraw
    ''' callback only when UpdateGrid is true and at least one cell changed.
    ''' </summary>
    Public Overridable Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim NeedToUpdate As Boolean = False
        Dim grid As New DalnoMex.GridProperties
        For n As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
            If m_objDtForDownGrid.Rows(0)(n) <> m_snlArrayFeedInventory(n - 2) Then
                m_objDtForDownGrid.Rows(0)(n) = m_snlArrayFeedInventory(n - 2)
                NeedToUpdate = True
            End If
        Next
        grid.Data = m_objDtForDownGrid
        If UpdateGrid Then
            If NeedToUpdate Then
                m_objUpdateLowerGridMethod.Invoke(grid)
            End If
        End If

    End Sub


End Class
