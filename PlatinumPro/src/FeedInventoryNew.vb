' Keeps a controller's feed inventory history as a fixed block of 100 dated records of per-silo
' feed amounts, followed by feed totals and the active feed bin, and shows it as an editable grid
' with a small summary grid beneath. InitializeTable must run first. It sizes the silo arrays and
' grid columns from the memory version, the model and the connected silo outputs, and it picks up
' the WeekOfFlock and Sys_NewFeedInventory objects that later supply the default date and the set
' points. CopyData moves the whole block between the records and conv_buf in one fixed order, then
' rebuilds the summary grid's labels and active-bin marks. ConvertDataFromStructureToDataTable and
' UpdateStruct map records 1 onward to grid rows 0 onward and back, while ValueValidation checks
' each edit against help_array and refreshes the summary row of set points through UpdateDownGrid.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Convert
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.Serialization.Formatters.Binary
Imports DalnoMex
Imports System.Math
Imports DundasWinChart
Imports ZalviNo
Public Class FeedInventoryNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One history record: D_Date holds the date in the controller's integer form, with zero
    ''' meaning no date, and Feed_Silo holds one amount per silo.
    ''' </summary>
    Private Structure FeedInventory_Struct
        Public D_Date As Int16
        Public Feed_Silo() As Single
        ''' <summary>
        ''' The argument is the array's upper bound, so the array gets NumOFSilos + 1 elements;
        ''' callers pass the silo count minus one, giving exactly one element per silo.
        ''' </summary>
        Public Sub New(ByVal NumOFSilos As Integer)
            ReDim Feed_Silo(NumOFSilos)
        End Sub
    End Structure

    ''' <summary>
    ''' Number of history records; record 0 is moved by CopyData but never shown, since grid row r
    ''' maps to record r + 1.
    ''' </summary>
    Private ARRAY_SIZE As Integer = 100
    Private m_objArrayFeedInv(ARRAY_SIZE - 1) As FeedInventory_Struct
    ''' <summary>
    ''' Date stamped into a row whose date is blank when an amount is first entered there; it is set
    ''' from the flock's week data during ConvertDataFromStructureToDataTable.
    ''' </summary>
    Protected curr_date As Date = New Date

    Private _WeekOfFlock As WeekOfFlock
    ''' <summary>
    ''' Active feed bin as read from the controller, the last value in the CopyData block; it is
    ''' compared with ActiveFeedBin.Both or mapped to a silo number to place the V marks.
    ''' </summary>
    Private m_intActiveFeedBin As Integer
    Private m_enumActiveFeedBin As ActiveFeedBin
    ''' <summary>
    ''' Labels for the silo column headers: entry 0 is the both/all label, and entries 1 onward name
    ''' bin 1, bin 2 and so on.
    ''' </summary>
    Private m_strListActiveFeeder As New List(Of String)
    Private _structFeedInventorySetPoint As Sys_NewFeedInventory
    ''' <summary>
    ''' Per-silo feed totals moved after the history records; its length decides how many values
    ''' CopyData moves here.
    ''' </summary>
    Private Total_Feed() As Single
    ''' <summary>
    ''' How many silo columns are shown, which can be fewer than the m_intNumberOfSilos amounts each
    ''' record may hold.
    ''' </summary>
    Dim NumSiloForDisplay As Byte
    Public Sub New()
        m_intTableCommandID = 97
        _ShowColumnsHeader = True
        m_intTableTotalRows = 98
        m_boolShowDownGrid = True
        enable_send_to = True
        m_objDtForDownGrid = New DataTable
        m_enumActiveFeedBin = ActiveFeedBin.Both
        m_boolReadTableSizeFromController = True
    End Sub
    ''' <summary>
    ''' The count leaves out the last down-grid row, the Active row, when FeedScaleFlag is set and
    ''' no silo output is connected; otherwise every row is shown.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            Dim objDownGridProperties As New GridProperties
            objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            If Not FeedScaleFlag Then
                objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            Else
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.Output) Then
                    objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count - 1
                Else
                    objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
                End If

            End If
            objDownGridProperties.IsReadOnly = True
            objDownGridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            objDownGridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            objDownGridProperties.Data = m_objDtForDownGrid
            Return objDownGridProperties
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim ctr As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        SetDateFormat()
        ' From memory version 22 the silo count is 8; advanced-feed setups display all 8, while
        ' AP01/AP08 show 2 and other models show 4. Older versions take the silo count from the
        ' largest Silo output group.
        If m_intMemoryVersion >= 22 Then
            m_intNumberOfSilos = 8
            If m_objProgramSetup.AdvanceFeed Then
                NumSiloForDisplay = 8
            Else
                Select Case m_enumPlatinumType
                    Case ControllerType.AP01, ControllerType.AP08 : NumSiloForDisplay = 2
                    Case Else : NumSiloForDisplay = 4
                End Select
            End If
        Else
            m_intNumberOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Output)
            Select Case m_enumPlatinumType
                Case ControllerType.AP01, ControllerType.AP08 : NumSiloForDisplay = 2
                Case Else : NumSiloForDisplay = 4
            End Select
        End If
        ' Total_Feed's length sets how many totals CopyData moves. Changing it shifts where
        ' m_intActiveFeedBin is read. Below version 22 the two-silo models hold only the silos
        ' displayed.
        Select Case m_enumPlatinumType
            Case ControllerType.AP01, ControllerType.AP08
                ReDim Total_Feed(If(m_intMemoryVersion >= 22, m_intNumberOfSilos, NumSiloForDisplay) - 1)
            Case Else
                ReDim Total_Feed(m_intNumberOfSilos - 1)
        End Select

        ' Related objects are matched by runtime type name; if one is absent its field keeps its
        ' default value.
        For ctr = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(ctr).GetType.Name
                Case "WeekOfFlock"
                    _WeekOfFlock = _RelatedObjects(ctr)
                Case "Sys_NewFeedInventory"
                    _structFeedInventorySetPoint = _RelatedObjects(ctr)
            End Select
        Next

        ' Each record's silo array gets the same length as Total_Feed, so every record has the
        ' same layout and the record size read below holds for all of them.
        Select Case m_enumPlatinumType
            Case ControllerType.AP01, ControllerType.AP08
                For ctr = 0 To ARRAY_SIZE - 1
                    m_objArrayFeedInv(ctr) = New FeedInventory_Struct(If(m_intMemoryVersion >= 22, m_intNumberOfSilos, NumSiloForDisplay) - 1)
                Next
            Case Else
                For ctr = 0 To ARRAY_SIZE - 1
                    m_objArrayFeedInv(ctr) = New FeedInventory_Struct(m_intNumberOfSilos - 1)
                Next
        End Select

        ' With more than two silos the first label becomes the all-silos text and bins 3 up to
        ' NumSiloForDisplay are added; for example four displayed silos give all, bin 1, bin 2,
        ' bin 3, bin 4.
        m_strListActiveFeeder.AddRange(New String() {Language("PP_Both"), Language("PP_ActiveFeedBin") & "1", Language("PP_ActiveFeedBin") & "2"})
        If m_intNumberOfSilos > 2 Then
            m_strListActiveFeeder(0) = Language("PP_ALL")
            For ctr = 2 To NumSiloForDisplay - 1
                m_strListActiveFeeder.Add(Language("PP_ActiveFeedBin") & (ctr + 1))
            Next
        End If
        ' Main grid columns are row number, date, then one per displayed silo, so 4 silos give 6
        ' columns. The down grid gets the same column count below.
        m_intTableTotalColumns = NumSiloForDisplay + 2
        m_intRecordSize = Utilities.sizeof(m_objArrayFeedInv(1))

        For ctr = 0 To m_intTableTotalColumns - 1
            m_objDtForDownGrid.Columns.Add()
        Next
        ' Row 0 carries the set-point values; a second Active row is added only when no silo
        ' output device is connected, and UpdateActiveFeedBin and DownGridProperties write or
        ' count that row under the same test.
        m_objDtForDownGrid.Rows.Add()
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.Output) Then
            m_objDtForDownGrid.Rows.Add()
        End If


    End Sub
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim objDataGridEvents As New TableGridEventsHandlerDefinition
        ' Entering a cell in the date column asks the upper level to refresh the lower grid; no
        ' local handler is attached.
        objDataGridEvents.GridEvent = DataGridViewEvents.CellEnter
        objDataGridEvents.EventHandler = Nothing
        objDataGridEvents.PerformActionInUpperLevel = True
        objDataGridEvents.ActionToPerform = ActionToPerformInUpperLevel.UpdateLowerGrid
        objDataGridEvents.ActionColumns = New List(Of Integer)({1})
        TableGridEventListObject.Add(objDataGridEvents)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ctr, ctr1, ctr2 As Integer


        ' ctr1 is the running offset into conv_buf, starting at 1 and advanced by each
        ' ElementConverterA call, so the order below is the transfer layout: per record its date
        ' then its silo amounts, then all totals, then the active bin. For example, 100 records of
        ' 2 silos move 100 dates and 200 amounts before the 2 totals.
        ctr1 = 1
        Try

            For ctr = 0 To ARRAY_SIZE - 1
                ElementConverterA(conv_buf, m_objArrayFeedInv(ctr).D_Date, data_direction, ctr1)
                For ctr2 = 0 To (m_objArrayFeedInv(ctr).Feed_Silo.Length) - 1
                    ElementConverterA(conv_buf, m_objArrayFeedInv(ctr).Feed_Silo(ctr2), data_direction, ctr1)
                Next ctr2
            Next ctr
            For ctr = 0 To Total_Feed.Count - 1
                ElementConverterA(conv_buf, Total_Feed(ctr), data_direction, ctr1)
            Next
            ElementConverterA(conv_buf, m_intActiveFeedBin, data_direction, ctr1)
        Catch ex As Exception

        End Try
        ' A conversion failure ends the transfer silently at that point, and the summary grid is
        ' still rebuilt afterwards.
        UpdateActiveFeedBin()
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim ctr As Integer
        Try


            ' Column c from 2 takes label c - 1, so column 2 is headed bin 1; amounts are shown
            ' with no decimals.
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_NumberShortcut")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Date")
            dg_display.ColumnSpecialPresentation(1, "") = Column_Special_Presentation.date_time
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            For ctr = 2 To NumSiloForDisplay + 1
                dg_display.TheDataGrid.Columns(ctr).HeaderText = m_strListActiveFeeder(ctr - 1)
                dg_display.ColumnAlignment(ctr) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(ctr) = "{0:0}"
            Next
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(1).ReadOnly = True
            ' Refreshes the set-point row without pushing it to the lower grid.
            UpdateDownGrid(False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim ctr, ctr1 As Integer
        Dim val As Object
        Dim datevalue As Date = Nothing
        Try
            Try
                ' The year is 2000 plus the flock's year value; if the date can't be built,
                ' curr_date keeps its previous value.
                curr_date = New Date((2000 + _WeekOfFlock.yy), _WeekOfFlock.MM, _WeekOfFlock.dd)
            Catch ex As Exception

            End Try

            ' Row r shows record r + 1 with r + 1 in column 0; ctr1 runs one ahead of ctr, so ctr1
            ' - 1 is the same record index. Blank dates show as the "-   -" placeholder that
            ' UpdateStruct and ValueValidation test for.
            ctr1 = 2
            For ctr = 1 To m_intTableTotalRows
                dg_table.AddData(ctr, ctr - 1, 0)
                If IsValidDateValue(datevalue, ctr) Then
                    datevalue = FromIntToDate_DosFormat(m_objArrayFeedInv(ctr).D_Date)
                    dg_table(ctr - 1, 1) = String.Format(date_format, datevalue)
                Else
                    dg_table.AddData("-   -", ctr - 1, 1)
                End If
                For i As Integer = 2 To NumSiloForDisplay + 1
                    val = WeightToView(m_objArrayFeedInv(ctr1 - 1).Feed_Silo(i - 2))
                    dg_table(ctr - 1, i) = val
                Next
                ctr1 += 1
            Next
            ' help_array keeps the last accepted values so that ValueValidation can restore a cell
            ' after a rejected edit.
            UpdateHelpArray(dg_table)
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' 99 rows, one for each of records 1 to 99.
        m_intTableTotalRows = ARRAY_SIZE - 1
    End Sub

    ''' <summary>
    ''' Rejects a zero date and any date FromIntToDate throws on; on success DateValue receives the
    ''' converted date.
    ''' </summary>
    Private Function IsValidDateValue(ByRef DateValue As Date, index As Integer) As Boolean
        If m_objArrayFeedInv(index).D_Date = 0 Then
            Return False
        Else
            Try
                DateValue = FromIntToDate(m_objArrayFeedInv(index).D_Date)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim ctr As Integer
        Dim datevalue As Date = Nothing
        Dim val As Object

        Try
            ' Reverse of ConvertDataFromStructureToDataTable: grid row r writes record r + 1, the
            ' placeholder writes date 0, and each shown amount passes through WeightToTransmit.
            ' Silos beyond NumSiloForDisplay keep their values, and a date that fails to parse
            ' stops the loop, leaving later records unchanged.
            For ctr = 0 To m_intTableTotalRows - 1
                If dg_display(ctr, 1) <> "-   -" Then
                    datevalue = Convert.ToDateTime(dg_display(ctr, 1))
                    m_objArrayFeedInv(ctr + 1).D_Date = Convert_Date_To_DOS(datevalue)
                Else
                    m_objArrayFeedInv(ctr + 1).D_Date = 0
                End If
                For Ctr1 As Integer = 2 To NumSiloForDisplay + 1
                    val = dg_display(ctr, Ctr1)
                    val = WeightToTransmit(val)
                    m_objArrayFeedInv(ctr + 2 - 1).Feed_Silo(Ctr1 - 2) = val
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim max As Object = 0
        Dim min As Object = 0
        Dim oldval As Object = dg_table(row_num, col_num)
        Try
            ' Empty input or any decimal point restores the last accepted value from help_array.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            If InStr(1, oldval, ".") <> 0 Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' The date column gets no numeric or range check.
            If col_num = 1 Then
                Exit Sub
            End If

            ' Input that is non-numeric or that CheckMinus rejects is reverted as well.
            If Not CheckMinus(oldval) Or Not IsNumeric(oldval) Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Silo columns accept 0 to 99999; any other column keeps min and max at 0.
            Select Case col_num
                Case 2 To 9 : max = 99999 : min = 0
            End Select

            ' An accepted value goes to both the grid and help_array, and a row with a blank date
            ' is stamped with curr_date, so entering an amount on an empty row also dates it.
            If CheckMinMaxValue(oldval, min, max) Then
                dg_table(row_num, col_num) = oldval
                help_array(row_num, col_num) = oldval
                If dg_table(row_num, 1) = "-   -" Then
                    dg_table(row_num, 1) = String.Format(date_format, curr_date)
                End If
            Else
                ShowMinMaxMsg(Language("PB_Message5"), min, max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
            ' Runs after accepted and rejected edits alike, refreshing the set-point row.
            UpdateDownGrid()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the summary grid's labels and V marks after each CopyData. Marks are placed only
    ''' while no silo is selected, FeedScaleFlag is off and no silo output device is connected: the
    ''' Both value marks every silo column, and any other value marks column DeviceNumber(bin) + 1.
    ''' </summary>
    Private Sub UpdateActiveFeedBin()
        m_objDtForDownGrid.Rows(0).Item(0) = ""
        m_objDtForDownGrid.Rows(0).Item(1) = Language("PP_Update_Feed")
        If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.Output) Then
            m_objDtForDownGrid.Rows(1).Item(0) = ""
            m_objDtForDownGrid.Rows(1).Item(1) = Language("PP_Active")

        End If
        If Not m_boolSiloSelected AndAlso Not FeedScaleFlag Then
            If m_intActiveFeedBin = ActiveFeedBin.Both Then

                For ctr As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
                    If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.Output) Then
                        m_objDtForDownGrid.Rows(1).Item(ctr) = "V"
                    End If
                Next
            Else
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Silo", TypeOfIO.Output) Then
                    Dim SiloNumber As Int16 = m_objDevicesGroupsManager.DeviceNumber(m_intActiveFeedBin)
                    m_objDtForDownGrid.Rows(1).Item(SiloNumber + 1) = "V"
                End If
            End If
        End If
        ' Zeroing the set-point cells makes the next UpdateDownGrid see a change for any non-zero
        ' set point and push the grid to the lower level.
        For i As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
            m_objDtForDownGrid.Rows(0).Item(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Column i shows set point i - 1, converted for display and truncated toward zero by Fix, so a
    ''' converted 12.7 shows as 12. The lower-grid callback runs only when UpdateGrid is True and at
    ''' least one cell changed.
    ''' </summary>
    Public Overridable Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim boolNeedToUpdateDownGrid As Boolean = False
        Dim objGridProperties As New GridProperties

        For i As Integer = 2 To m_objDtForDownGrid.Columns.Count - 1
            If m_objDtForDownGrid.Rows(0).Item(i) <> Fix(WeightToViewNoFormat(Me._structFeedInventorySetPoint(i - 1))) Then
                m_objDtForDownGrid.Rows(0).Item(i) = Fix(WeightToViewNoFormat(Me._structFeedInventorySetPoint(i - 1)))
                boolNeedToUpdateDownGrid = True
            End If
        Next
        objGridProperties.Data = m_objDtForDownGrid
        If UpdateGrid Then
            If boolNeedToUpdateDownGrid Then m_objUpdateLowerGridMethod(objGridProperties)
        End If
    End Sub

End Class
