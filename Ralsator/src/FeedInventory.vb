' Keeps a controller table of feed inventory records, each a date plus one weight per silo, and
' shows it in an editable grid with a two-row lower grid under it. CopyData moves all 100 records
' between conv_buf and the struct array, then resets the lower grid's labels and values. In the
' grid cycle, PrepareGridForDisplay sets headers and formats, ValueValidation accepts or rolls
' back each edited cell against help_array, and UpdateStruct writes the 99 grid rows back into
' array slots 1 to 99. DoRefresh reads the main screen table and copies its per-silo feeder values
' into m_snlArrayFeedInventory, which UpdateDownGrid mirrors into row 0 of the lower grid.
' WeekOfFlock holds a day, month, year and weekday record that it converts only when the low six
' bits of its table version are nonzero.
Imports DalnoMex

Public Class FeedInventory
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Record count walked by CopyData, while the grid reaches only slots 1 to 99.
    ''' </summary>
    Dim ARRAY_SIZE As Integer = 100
    ''' <summary>
    ''' Declared with upper bound ARRAY_SIZE - 1, so 100 elements. Each element's Feed_Silo must be
    ''' allocated before CopyData reads its Length.
    ''' </summary>
    Dim m_objArrayFeedInv(ARRAY_SIZE - 1) As FeedInventory_Struct

    Private Structure FeedInventory_Struct
        Public D_Date As Short
        Public Feed_Silo() As Single
        ''' <summary>
        ''' ReDim with upper bound NumOFSilos gives NumOFSilos + 1 elements, e.g. 4 silos give
        ''' indices 0 to 4, and CopyData converts every one of them.
        ''' </summary>
        Public Sub New(ByVal NumOFSilos As Integer)
            ReDim Feed_Silo(NumOFSilos)
        End Sub
    End Structure

    Protected curr_date As Date = Nothing
    Dim _WeekOfFlock As WeekOfFlock
    Private m_objActiveFeedBin As ActiveSilo
    ''' <summary>
    ''' Declared as Object, so the ReadData, CopyData and Feeder calls in DoRefresh are bound at run
    ''' time.
    ''' </summary>
    Private m_objMainScreen As Object
    Dim m_enumActiveFeedBin As DalnoMex.ActiveFeedBin
    ''' <summary>
    ''' PrepareGridForDisplay reads headers from index 1 upward, so item 0 never becomes a column
    ''' header.
    ''' </summary>
    Dim m_strListActiveFeeder As New List(Of String)
    Public Sub New()
        m_intTableCommandID = DalnoMex.TableCommandID.CMDfeed_inventory
        _ShowColumnsHeader = True
        ' 99 editable rows, matching the 0 to 98 loop in UpdateStruct.
        m_intTableTotalRows = 99
        m_boolShowDownGrid = True
        ' UpdateActiveFeedBin and UpdateDownGrid index rows 0 and 1 of this table, so it needs
        ' both rows before CopyData runs.
        m_objDtForDownGrid = New DataTable
        m_enumActiveFeedBin = ActiveFeedBin.Feed_Bin_01
        m_boolRefreshTable = True
    End Sub

    Public Overrides ReadOnly Property DownGridProperties() As DalnoMex.GridProperties
        Get
            Dim GridProperties1 As New GridProperties
            ' Counts are read from the table at each call, so later columns and rows are included;
            ' only one alignment entry is supplied.
            GridProperties1.TotalColumns = m_objDtForDownGrid.Columns.Count
            GridProperties1.TotalRows = m_objDtForDownGrid.Rows.Count
            GridProperties1.ColumnsAlignment = New List(Of System.Windows.Forms.DataGridViewContentAlignment)
            GridProperties1.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            GridProperties1.Data = m_objDtForDownGrid
            Return GridProperties1
        End Get
    End Property

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim aa As New TableGridEventsHandlerDefinition
        ' No local handler: the selection change goes to the upper level, and only for column 1,
        ' the date column.
        aa.GridEvent = DataGridViewEvents.SelectionChanged
        aa.EventHandler = Nothing
        aa.PerformActionInUpperLevel = True
        aa.ActionToPerform = ActionToPerformInUpperLevel.SelectionChanged
        aa.ActionColumns = New List(Of Integer)(New Integer() {1})
        TableGridEventListObject.Add(aa)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim bytedata As Integer = 1
        Try

            ' Fields go in this order, the date and then silos 0 upward, for records 0 to 99; this
            ' order is the record layout read from and written to conv_buf.
            For x = 0 To ARRAY_SIZE - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(x).D_Date, data_direction, bytedata)
                For j As Integer = 0 To m_objArrayFeedInv(x).Feed_Silo.Length - 1
                    Utilities.ElementConverterA(conv_buf, m_objArrayFeedInv(x).Feed_Silo(j), data_direction, bytedata)
                Next
            Next
        Catch ex As Exception
            ' An exception stops the copy part way, but UpdateActiveFeedBin below still runs.
            MessageBox.Show(ex.Message, "FeedInventory::CopyData")
        End Try
        ' getting data

        UpdateActiveFeedBin() ' Only after Copy data the m_enumActiveFeedBin is static, otherwise the Changed() procedure conflict

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_NumberShortcut")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Date")
            ' Column 1 is shown as a calendar date.
            dg_display.ColumnSpecialPresentation(1, "") = Column_Special_Presentation.Cal_D
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

            ' Silo columns start at 2; with 4 silos, columns 2 to 5 take headers from list items 1
            ' to 4.
            For x As Integer = 2 To m_intNumberOfSilos + 1
                dg_display.TheDataGrid.Columns(x).HeaderText = m_strListActiveFeeder.Item(x - 1)
                dg_display.ColumnAlignment(x) = DataGridViewContentAlignment.MiddleCenter
                ' Weights are shown rounded to whole numbers.
                dg_display.ColumnFormat(x) = "{0:0}"
            Next

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(1).ReadOnly = True

            ' False refreshes row 0 of the lower grid table without invoking
            ' m_objUpdateLowerGridMethod.
            UpdateDownGrid(False)

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FeedInventory::DisplayDataGridVer1")
            Return False

        End Try

    End Function

    Public Overrides Sub DoRefresh(ByRef dg_table As datagridTable)
        Try
            ' Only after a successful read is the main screen data decoded and one feeder value
            ' per silo copied into indices 0 to m_intNumberOfSilos - 1.
            If m_objMainScreen.ReadData(m_intControllerID, 0, 0) Then
                m_objMainScreen.CopyData(DataDirection.FromControler)
                For row = 0 To m_intNumberOfSilos - 1
                    m_snlArrayFeedInventory(row) = m_objMainScreen.Feeder(row)

                Next
                ' True pushes the lower grid only if a value changed.
                UpdateDownGrid(True)
            Else
                Utilities.WriteErrorToFile("FeedInventory", "RefreshTable", m_intControllerID, m_intTableCommandID, "Failed to read main screen", 0, False, "")
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("FeedInventory", "RefreshTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
        End Try
        ' Raised on the success and the failure path alike, so listeners are notified even when
        ' the read failed and the values are unchanged.
        _EventManager.Raise_Event(clsEventsManager.Events.FeedInventoryRefreshed, Nothing)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim logic_date As Date
        Dim itm As Object
        Try
            ' Grid row r writes array slot r + 1, so row 0 goes to slot 1, row 98 to slot 99, and
            ' slot 0 is never filled from the grid.
            For current_row As Integer = 0 To 98

                ' "-   -" is the empty date placeholder; such rows get D_Date 0.
                If dg_display.Item(current_row, 1) <> "-   -" Then
                    logic_date = Convert.ToDateTime(dg_display.Item(current_row, 1))
                    m_objArrayFeedInv(current_row + 2 - 1).D_Date = Utilities.Convert_Date_To_Unsign(logic_date)
                    ' For version 301 and up, the unsigned-format date is overwritten with the DOS
                    ' date format.
                    If m_boolPlatinumVersion301AndUp Then
                        m_objArrayFeedInv(current_row + 2 - 1).D_Date = Utilities.Convert_Date_To_DOS(logic_date)
                    End If
                Else
                    m_objArrayFeedInv(current_row + 2 - 1).D_Date = 0
                End If

                For column As Integer = 2 To m_intNumberOfSilos + 1
                    itm = dg_display.Item(current_row, column)
                    ' Each cell passes through WeightToTransmit before storage; e.g. row 0, column
                    ' 2 ends up in m_objArrayFeedInv(1).Feed_Silo(0).
                    itm = WeightToTransmit(CSng(itm))
                    m_objArrayFeedInv(current_row + 2 - 1).Feed_Silo(column - 2) = CSng(itm)
                Next
            Next
        Catch ex As Exception
            ' Rows written before the exception keep their new values.
            MessageBox.Show(ex.Message, "FeedInventory::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Both stay 0 for columns not listed in the Select Case below.
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim ret_val As Object

        ret_val = dg_table.Item(row_num, col_num, -1)
        Try
            ' help_array holds the last accepted value of each cell; empty input restores it.
            If dg_table.Item(row_num, col_num, -1).ToString = "" Then
                dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' InStr gives the position of the first "." or 0, so any decimal point rolls the entry
            ' back, in the date column too, since this check comes before the column 1 exit.
            If InStr(1, ret_val, ".") Then
                dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' The date column gets only the empty and decimal-point checks.
            If col_num = 1 Then Exit Sub

            ' Check if number
            If Utilities.CheckMinus(ret_val) = False Or IsNumeric(ret_val) = False Then
                dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)

                Exit Sub
            End If

            ' set the min and max value to be used
            Select Case col_num - 2

                ' Silo columns 2 to 5 accept -99999 to 999999; any column after them keeps min and
                ' max at 0.
                Case 0, 1, 2, 3

                    max_val = 999999
                    min_val = -99999


            End Select

            If Utilities.CheckMinMaxValue(ret_val, min_val, max_val) = True Then
                dg_table.Item(row_num, col_num, -1) = ret_val
                help_array(row_num, col_num) = ret_val
                ' Accepting a weight in a row with no date stamps that row with curr_date,
                ' formatted by date_format.
                If dg_table.Item(row_num, 1, -1) = "-   -" Then dg_table.Item(row_num, 1, -1) = String.Format(date_format, curr_date)
            Else
                Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min_val, max_val)
                dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
            End If
            ' Reached for both accepted and rejected values; the early exits above skip it.
            UpdateDownGrid(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FeedInventory::ValueValidationVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the lower grid after CopyData: row 0 gets its label and zeros, row 1 gets the Active
    ''' markers unless a silo is selected.
    ''' </summary>
    Private Sub UpdateActiveFeedBin()
        m_objDtForDownGrid.Rows(0)(0) = Language.Item("PP_Update_Feed")
        m_objDtForDownGrid.Rows(1)(0) = ""

        If Not m_boolSiloSelected Then
            ' Bin 0 marks every silo column active; a nonzero bin n marks only column n, e.g. 3
            ' marks column 3, which holds m_snlArrayFeedInventory(2). Other row 1 cells keep their
            ' earlier text.
            If m_objActiveFeedBin.ActiveFeedBin = 0 Then
                For col1 As Integer = 1 To m_objDtForDownGrid.Columns.Count - 1
                    m_objDtForDownGrid.Rows(1)(col1) = Language.Item("PP_Active")
                Next
            Else
                m_objDtForDownGrid.Rows(1)(m_objActiveFeedBin.ActiveFeedBin) = Language.Item("PP_Active")
            End If

        End If
        ' Zeroing row 0 makes the next UpdateDownGrid treat any nonzero inventory as a change and
        ' push it.
        For col2 As Integer = 1 To m_objDtForDownGrid.Columns.Count - 1
            m_objDtForDownGrid.Rows(0)(col2) = 0
        Next

    End Sub

    ''' <summary>
    ''' Copies m_snlArrayFeedInventory into row 0, so column c takes index c - 1.
    ''' </summary>
    Public Overridable Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim bIsUpdated As Boolean = False
        Dim GridProperties1 As New GridProperties

        For col = 1 To m_objDtForDownGrid.Columns.Count - 1
            If m_objDtForDownGrid.Rows(0)(col) <> m_snlArrayFeedInventory(col - 1) Then
                m_objDtForDownGrid.Rows(0)(col) = m_snlArrayFeedInventory(col - 1)
                bIsUpdated = True
            End If
        Next
        GridProperties1.Data = m_objDtForDownGrid
        ' The lower grid is invoked only when asked for and when at least one value differed.
        If UpdateGrid = True Then
            If bIsUpdated Then
                m_objUpdateLowerGridMethod.Invoke(GridProperties1)
            End If
        End If

    End Sub

End Class

Public Class WeekOfFlock
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Backing record for the Item, MM, dd, yy and Day_Of_Week properties, filled and sent by
    ''' CopyData.
    ''' </summary>
    Private week_of_flock As WeekOfFlock_Struct

    Public Sub New()
        m_intTableCommandID = DalnoMex.TableCommandID.CMDweek_flock
        _ShowColumnsHeader = True
    End Sub

    Public ReadOnly Property Version() As Byte
        Get
            Return Table_Version
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only the low six bits decide; e.g. version &H41 masks to 1 and copies, while &H40 masks
        ' to 0, skips the copy and leaves week_of_flock as it was.
        If Table_Version And &H3F Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ' Day, month, year and weekday are converted as elements 1 to 4 in that order.
            Utilities.ElementConverter(conv_buf, week_of_flock.dd, data_direction, 1)
            Utilities.ElementConverter(conv_buf, week_of_flock.MM, data_direction, 2)
            Utilities.ElementConverter(conv_buf, week_of_flock.yy, data_direction, 3)
            Utilities.ElementConverter(conv_buf, week_of_flock.Day_Of_Week, data_direction, 4)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "EggsCollection::CopyDataVer1")
        End Try
    End Sub

    ''' <summary>
    ''' The grid overrides here do nothing; the record is reached through CopyData and the
    ''' properties.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    ''' <summary>
    ''' Gives the whole record; the properties below read and set one field each.
    ''' </summary>
    Public ReadOnly Property Item() As WeekOfFlock_Struct
        Get
            Return week_of_flock
        End Get
    End Property

    Public Property MM() As Byte
        Get
            Return week_of_flock.MM
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.MM = Value
        End Set
    End Property

    Public Property dd() As Byte
        Get
            Return week_of_flock.dd
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.dd = Value
        End Set
    End Property

    Public Property yy() As Byte
        Get
            Return week_of_flock.yy
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.yy = Value
        End Set
    End Property

    Public Property Day_Of_Week() As Byte
        Get
            Return week_of_flock.Day_Of_Week
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.Day_Of_Week = Value
        End Set
    End Property

End Class
