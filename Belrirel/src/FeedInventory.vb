' Keeps up to 100 weekly feed inventory records, each a date and two silo weights, and moves them
' between a byte buffer, an edit grid and a two-row summary grid shown below it. CopyData unpacks
' or packs the records through conv_buf, then works out whether a feed bin scale is configured and
' which bins to label active in the summary grid. That step reads the ScaleLayout and Sys_FeedInv
' objects that InitializeTable picks out of the related objects, so InitializeTable must run
' first. Edits pass through ValueValidation, which restores the last accepted value from
' help_array on bad input and then refreshes the summary totals. UpdateStruct writes the 99 grid
' rows back into records 1 to 99, and every operation acts only when Table_Version is 1.
Option Explicit On

Imports DalnoMex
Imports SolnoLio.cTable

''' <summary>
''' One weekly record, read and written field by field in the order date, silo 0, silo 1.
''' </summary>
Public Structure FeedInventory_Struct
    Dim D_Date As Short  'The feed inventory record week
    ''' <summary>
    ''' The two silos shown in grid columns 2 and 3, both indexed 0 and 1.
    ''' </summary>
    <VBFixedArray(1)> Dim Feed_Silo() As Single 'The feed inventory in the silo (kg)

    Public Sub Initialize()
        ' The array field of a structure starts as Nothing, so each element must be sized like
        ' this before CopyData or UpdateStruct touches Feed_Silo.
        ReDim Feed_Silo(1)
    End Sub

End Structure

Partial Public Class FeedInventory
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Gives feed_inv indices 0 to 99, while the grid has 99 rows, which map to elements 1 to 99.
    ''' </summary>
    Private ARRAY_SIZE = 100
    Public feed_inv(ARRAY_SIZE - 1) As FeedInventory_Struct
    Private t_date As String
    Private dd1 As Integer
    Dim arr_tdate(13) As String
    Dim arr_dd1() As Integer = New Integer(13) {}
    Dim arr_week() As Integer = New Integer(13) {}
    Dim t_feed() As Integer = New Integer(1) {}
    Dim f1 As Integer
    Dim f2 As Integer
    Dim curr_date As DateTime = New DateTime
    Private m_objWeekOfFlock As WeekOfFlock
    Private m_objSys_FeedInv As Sys_FeedInv
    Private m_objMainScreen As MainScreen
    Private m_objScaleLayout As ScaleLayout
    ''' <summary>
    ''' Set by UpdateFeedBinScaleSelected and read by UpdateActiveFeedBin, so the first must run
    ''' before the second.
    ''' </summary>
    Private m_boolFeedBinSelect As Boolean
    Private m_enumActiveFeedBin As DalnoMex.ActiveFeedBin

    Public Sub New()
        MyBase.New()
        Dim i As Integer

        m_intTableCommandID = 98
        _ShowColumnsHeader = True

        For i = 0 To ARRAY_SIZE - 1
            feed_inv(i).Initialize()
        Next
        rows_to_display = 8
        ' CopyDataVer1 steps through the buffer by this same per-record length.
        m_intRecordSize = Len(feed_inv(0))
        m_intTableTotalRows = 99
        m_intTableTotalColumns = 4

        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
        ' The loop runs from 1 to 3, so the summary table gets three columns: a label column and
        ' one per silo.
        For i = 1 To m_intTableTotalColumns - 1
            m_objDtForDownGrid.Columns.Add()
        Next
        ' Row 0 holds the inventory totals and row 1 holds the active bin labels.
        m_objDtForDownGrid.Rows.Add()
        m_objDtForDownGrid.Rows.Add()
        '
        m_boolFeedBinSelect = False
        m_enumActiveFeedBin = ActiveFeedBin.BothFeedBinInactive

    End Sub

    Public Overrides ReadOnly Property DownGridProperties() As DalnoMex.GridProperties
        Get
            With DownGridProperties
                .TotalColumns = m_objDtForDownGrid.Columns.Count
                .TotalRows = m_objDtForDownGrid.Rows.Count
                .ColumnsAlignment = New List(Of DataGridViewContentAlignment)
                .ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
                .Data = m_objDtForDownGrid
            End With
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        Dim strObjName As String

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            strObjName = _RelatedObjects.Item(i).GetType.Name
            Select Case strObjName
                Case "MainScreen"
                    m_objMainScreen = DirectCast(_RelatedObjects.Item(i), Belrirel.MainScreen)
                Case "Sys_FeedInv"
                    m_objSys_FeedInv = DirectCast(_RelatedObjects.Item(i), Sys_FeedInv)
                Case "WeekOfFlock"
                    m_objWeekOfFlock = DirectCast(_RelatedObjects.Item(i), WeekOfFlock)
                Case "ScaleLayout"
                    m_objScaleLayout = DirectCast(_RelatedObjects.Item(i), ScaleLayout)
            End Select
        Next
    End Sub

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition))
        Dim tableGridEventHandler As DalnoMex.TableGridEventsHandlerDefinition

        tableGridEventHandler.GridEvent = DataGridViewEvents.SelectionChange
        tableGridEventHandler.EventHandler = Nothing
        tableGridEventHandler.PerformActionInUpperLevel = True
        tableGridEventHandler.ActionToPerform = ActionToPerformInUpperLevel.ColumnLock
        ' Locks grid column 1, the date column, when the selection changes.
        tableGridEventHandler.ActionColumns = New List(Of Integer)((New Integer() {1}))
        TableGridEventListObject.Add(tableGridEventHandler)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i, j, k As Integer

        ' k is the running buffer position shared by all three conversions of every record,
        ' starting at 1.
        k = 1
        j = 0
        ' One pass per record: if the total size were 40 and the record length 10, i would take 1,
        ' 11, 21 and 31, filling records j = 0 to 3.
        For i = 1 To m_intTotalTableDataSize Step Len(feed_inv(1))
            Utilities.ElementConverter(conv_buf, feed_inv(j).D_Date, data_direction, k, IsBigEndian)
            Utilities.ElementConverter(conv_buf, feed_inv(j).Feed_Silo(0), data_direction, k, IsBigEndian)
            Utilities.ElementConverter(conv_buf, feed_inv(j).Feed_Silo(1), data_direction, k, IsBigEndian)

            j = j + 1
        Next
        ' Order matters: the active bin labels depend on the flag computed here from the scale
        ' layout.
        UpdateFeedBinScaleSelected()
        UpdateActiveFeedBin()

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer

        Try
            dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("PPE_Feed_Inv0"))
            dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("PPE_Feed_Inv1"))
            dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("PPE_Feed_Inv2"))
            dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language.Item("PPE_Feed_Inv3"))
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            For i = 1 To 3
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            ' Silo columns are shown with no decimal places.
            dg_display.ColumnFormat(2) = "{0:0}"
            dg_display.ColumnFormat(3) = "{0:0}"
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(1).ReadOnly = True

            ' Passing False refreshes the totals in the summary table without invoking the lower
            ' grid update callback.
            UpdateDownGrid(False)

            Return True
        Catch excp As Exception
            MessageBox.Show(excp.Message, "FeedInventory::DisplayDataGridVer1")
            Return False
        End Try

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalRows = 99
            m_intTableTotalColumns = 4
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay, ByRef AbortTransmit As Boolean)
        Dim i As Integer
        Dim cur_date As DateTime = New DateTime

        Try
            For i = 0 To 98
                ' The text "-   -" marks a row with no date, which is stored as 0.
                If dg_display(i, 1) <> "-   -" Then
                    cur_date = Convert.ToDateTime(dg_display(i, 1))
                    ' Row i fills element i + 1, so row 0 goes to feed_inv(1) and row 98 to
                    ' feed_inv(99), and feed_inv(0) is never written from the grid.
                    feed_inv(i + 2 - 1).D_Date = Utilities.Convert_Date_To_Unsign(cur_date)
                Else
                    feed_inv(i + 2 - 1).D_Date = 0
                End If
                feed_inv(i + 2 - 1).Feed_Silo(0) = WeightToTransmit(CSng(dg_display(i, 2)))
                feed_inv(i + 2 - 1).Feed_Silo(1) = WeightToTransmit(CSng(dg_display(i, 3)))

            Next
        Catch excp As Exception
            ' Any parse or conversion failure, such as non-numeric weight text, sets AbortTransmit
            ' so the caller can skip sending.
            AbortTransmit = True
            MessageBox.Show(excp.Message, "FeedInventory::UpdateStructVer1")
        End Try


    End Sub
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ' Arguments are passed in reverse order of this method's own parameter names, so the
            ' first argument received here reaches ValueValidationVer1 as its row_num.
            ValueValidationVer1(row_num, col_num, dg_table)
            ' Uses the default True, so the lower grid callback fires when a total changed.
            UpdateDownGrid()
        End If

    End Sub
    Private Sub ValueValidationVer1(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim multiple_amount As Object = 0
        Dim minimum_amount As Object = 0
        Dim checked_cell As Object

        checked_cell = dg_table(row_num, col_num)

        Try
            If dg_table(row_num, col_num).ToString = "" Then
                ' An emptied cell is reverted to the last accepted value held in help_array.
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Only whole numbers are allowed: text such as "12.5" has a dot, so InStr returns a
            ' positive position and the cell is reverted.
            If InStr(1, checked_cell, ".") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' The date column is accepted once it is not empty and has no dot; the numeric checks
            ' apply only to the silo columns.
            If col_num = 1 Then
                Exit Sub
            End If

            If (Utilities.CheckMinus(checked_cell) = False) Or (IsNumeric(checked_cell) = False) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            Select Case col_num
                Case 2, 3
                    ' Silo weights must lie between -99999 and 999999; any other column keeps 0
                    ' for both limits.
                    multiple_amount = 999999
                    minimum_amount = -99999
            End Select
            If Utilities.CheckMinMaxValue(checked_cell, minimum_amount, multiple_amount) = True Then
                dg_table(row_num, col_num) = checked_cell
                ' help_array records the new value as the last accepted one for later reverts.
                help_array(row_num, col_num) = checked_cell
                If dg_table(row_num, 1) = "-   -" Then
                    ' Editing a weight in an undated row fills its date with curr_date formatted
                    ' by date_format.
                    dg_table(row_num, 1) = String.Format(date_format, curr_date)
                End If
            Else
                Utilities.ShowMinMaxMsg(Language.Item("PPE_Message3"), minimum_amount, multiple_amount)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If

        Catch excp As Exception
            MessageBox.Show(excp.Message, "FeedInventory::ValueValidationVer1")
        End Try
    End Sub
    ''' <summary>
    ''' Sets the flag only when one of scale slots 0 to 3 is a feed bin scale. It is cleared first
    ''' on each call.
    ''' </summary>
    Private Sub UpdateFeedBinScaleSelected()
        Dim i As Integer
        m_boolFeedBinSelect = False
        For i = 0 To 3
            ' m_objScaleLayout must already be set by InitializeTable, since it is read here
            ' during CopyData.
            If m_objScaleLayout(i) = ScaleType.Feed_Bin_Scale Or m_objScaleLayout(i) = ScaleType.Actual_Feed_Bin_Scale Then
                m_boolFeedBinSelect = True
                Exit For
            End If
        Next
    End Sub
    Private Sub UpdateActiveFeedBin()
        m_objDtForDownGrid.Rows(0).Item(0) = Language.Item("PPE_Feed_Inv4")
        ' Row 1 is cleared first, so it stays blank whenever a feed bin scale is selected.
        m_objDtForDownGrid.Rows(1).Item(0) = ""
        m_objDtForDownGrid.Rows(1).Item(1) = ""
        m_objDtForDownGrid.Rows(1).Item(2) = ""
        If m_boolFeedBinSelect = False Then
            ' When Sys_FeedInv reports both bins inactive, both silo columns get the active label,
            ' and otherwise only the one named bin does.
            If m_objSys_FeedInv.ActiveFeedBin = ActiveFeedBin.BothFeedBinInactive Then
                m_objDtForDownGrid.Rows(1).Item(1) = Language.Item("PPE_Active")
                m_objDtForDownGrid.Rows(1).Item(2) = Language.Item("PPE_Active")
            End If
            If m_objSys_FeedInv.ActiveFeedBin = ActiveFeedBin.FeedBin1Active Then
                m_objDtForDownGrid.Rows(1).Item(1) = Language.Item("PPE_Active")
            End If
            If m_objSys_FeedInv.ActiveFeedBin = ActiveFeedBin.FeedBin2Active Then
                m_objDtForDownGrid.Rows(1).Item(2) = Language.Item("PPE_Active")
            End If
        End If
        ' Totals are reset to 0 here, so the next UpdateDownGrid sees any nonzero inventory as a
        ' change.
        m_objDtForDownGrid.Rows(0).Item(1) = 0
        m_objDtForDownGrid.Rows(0).Item(2) = 0
    End Sub
    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim GridProperties As DalnoMex.GridProperties
        Dim UpdateRow4 As Boolean = False

        GridProperties = New DalnoMex.GridProperties

        ' The inventory value is copied only when it differs. For example, a cell holding 0 and an
        ' inventory of 1200 becomes 1200 and marks the row as changed.
        If (m_objDtForDownGrid.Rows(0).Item(1) <> m_snlArrayFeedInventory(0)) Then
            m_objDtForDownGrid.Rows(0).Item(1) = m_snlArrayFeedInventory(0)
            UpdateRow4 = True
        End If
        If (m_objDtForDownGrid.Rows(0).Item(2) <> m_snlArrayFeedInventory(1)) Then
            m_objDtForDownGrid.Rows(0).Item(2) = m_snlArrayFeedInventory(1)
            UpdateRow4 = True
        End If

        GridProperties.Data = m_objDtForDownGrid
        If UpdateGrid = True Then
            ' The callback runs only when the caller allows it and at least one total actually
            ' changed.
            If UpdateRow4 = True Then
                m_objUpdateLowerGridMethod.Invoke(GridProperties)
            End If
        End If
    End Sub
End Class
