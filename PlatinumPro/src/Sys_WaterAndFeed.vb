' Presents and edits a water-and-feed parameter table: a main two-column grid for the feed cycle
' and, on most controller types, a quantity choice, plus a lower grid of per-day feed flags and a
' four-cell grid of water start/stop times. Received bytes are unpacked into a private structure,
' which then sets the cycle mode, the unpacked day flags and the lower grids. Edits flow back
' through ValueValidation, ValidateDownGrid and UpdateStruct before the structure is packed again
' for transmit. Feed-day choices are kept as two bitmasks, one for the week cycle and one for 2 to
' 6 day cycles, picked by the cycle mode. Cycle mode and cycle length must be set before day flags
' are unpacked or the lower grid is rebuilt.
Imports DalnoMex.Utilities
Imports DalnoMex
Imports System.Windows.Forms
Imports DalnoMex.PlatinumProItemData
Public Class Sys_WaterAndFeed
   Inherits cPlatinumProTable

   ''' <summary>
   ''' Declared without a type, so member access on it is late bound; the constructor always assigns
   ''' a Sys_WaterAndFeed_Struct.
   ''' </summary>
   Protected m_structWaterAndFeed
   Protected m_strListCycleOptions As New List(Of String)
   ''' <summary>
   ''' Two feed-day bitmasks indexed by FeedCycleModes: element 0 (WEEK_CYCLE) mirrors FeedWeek and
   ''' element 1 (DAY_CYCLE) mirrors FeedDays. Bit i-1 set means day i of the cycle is a feed day.
   ''' </summary>
   Protected m_intSelectedFeedDays() As Byte = {0, 0}
   Protected m_enumCycleMode As FeedCycleModes
   ''' <summary>
   ''' Holds FeedCycle + 1, the number of days in the cycle, so a daily cycle gives 1, which is not
   ''' a named CycleDays member.
   ''' </summary>
   Protected m_enumCycleDays As CycleDays
   ''' <summary>
   ''' Unpacked view of the active bitmask, one 0 or 1 per cycle day. UpdateDownGrid relies on its
   ''' count matching m_enumCycleDays.
   ''' </summary>
   Protected m_intSelectedDays As New List(Of Integer)
   Protected m_objDownGridProperties As New GridProperties
   ''' <summary>
   ''' Extra grids shown with the lower grid; PrepareWaterOnNoFeedDaysGridForDisplay leaves exactly
   ''' one entry here, the water start/stop grid.
   ''' </summary>
   Protected m_objMoreGridData As New List(Of GridProperties)

   ''' <summary>
   ''' Fields are converted in declaration order by CopyDataForReceive and CopyDataForTransmit: four
   ''' bytes, then WaterFrom(0..1), then WaterTo(0..1).
   ''' </summary>
   Protected Class Sys_WaterAndFeed_Struct
      Public FeedCycle As Byte                ''1
      Public FeedDays As Byte                ''1
      Public FeedWeek As Byte                ''1
      Public Quantity As Byte
      Public WaterFrom() As Single '2
      Public WaterTo() As Single '2
      ''' <summary>
      ''' ReDim to upper bound 1 gives each water array two elements, one per water window, which
      ''' the converters and grids index as 0 and 1.
      ''' </summary>
      Sub New()
         ReDim WaterFrom(1)
         ReDim WaterTo(1)
      End Sub
   End Class

   ''' <summary>
   ''' Enables the lower grid and sending, and starts with an empty lower-grid table that
   ''' UpdateDownGrid fills later.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      m_intTableCommandID = 135
      _ShowColumnsHeader = False
      m_structWaterAndFeed = New Sys_WaterAndFeed_Struct()
      m_strTableName = "Sys_Param_WaterAndFeed_Header"
      m_boolShowDownGrid = True
      m_objDtForDownGrid = New DataTable
      enable_send_to = True
   End Sub

   Public Property FeedCycle As Byte
      Get
         Return m_structWaterAndFeed.FeedCycle
      End Get
      Set(ByVal value As Byte)
         m_structWaterAndFeed.FeedCycle = value
      End Set
   End Property

   Public Property Quantity As Byte
      Get
         Return m_structWaterAndFeed.Quantity
      End Get
      Set(ByVal value As Byte)
         m_structWaterAndFeed.Quantity = value
      End Set
   End Property

   Default Public ReadOnly Property FeedCycleOptions(ByVal index As Integer) As String
      Get
         Return m_strListCycleOptions.Item(index)
      End Get
   End Property

   Public ReadOnly Property NofFeedCycleOptions As Integer
      Get
         Return m_strListCycleOptions.Count
      End Get
   End Property

   Public Overrides ReadOnly Property DownGridProperties As GridProperties
      Get
         ' In daily mode the last assigned properties are returned unchanged; UpdateDownGrid
         ' replaces them with an empty GridProperties in that case.
         If m_enumCycleMode <> FeedCycleModes.DAILY Then
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = False
            m_objDownGridProperties.MoreGridData = m_objMoreGridData
         End If
         Return m_objDownGridProperties
      End Get
   End Property

   ''' <summary>
   ''' Only CellEndEdit is hooked, and it is handled entirely here with no action passed up to the
   ''' caller.
   ''' </summary>
   Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition))
      Dim NewEvent As New DalnoMex.TableGridEventsHandlerDefinition
      NewEvent.GridEvent = DalnoMex.DataGridViewEvents.CellEndEdit
      NewEvent.EventHandler = AddressOf ValidateDownGrid
      NewEvent.PerformActionInUpperLevel = False
      NewEvent.ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.Cleanup
      TableGridEventListObject.Add(NewEvent)
   End Sub

   ''' <summary>
   ''' Keeps the edited cell position, then re-packs day flags from a returned day table and
   ''' re-reads water times from returned extra grids. Either part is skipped when its data is
   ''' Nothing.
   ''' </summary>
   Private Sub ValidateDownGrid(ByVal DownGridData As GridProperties)
      m_objDownGridProperties.EditedCellColumn = DownGridData.EditedCellColumn
      m_objDownGridProperties.EditedCellRow = DownGridData.EditedCellRow

      If DownGridData.Data IsNot Nothing Then
         m_objDtForDownGrid = DownGridData.Data
         UpdateCycleDays()
      End If
      If DownGridData.MoreGridData IsNot Nothing Then
         ' Clear before AddRange so the list holds the returned grids only, not a copy added to
         ' the previous ones.
         m_objMoreGridData.Clear()
         m_objMoreGridData.AddRange(DownGridData.MoreGridData)
         UpdateFeedTime()
      End If
   End Sub

   ''' <summary>
   ''' A ConstraintException additionally marks the row and cell and is logged; every data error is
   ''' then suppressed and the edit cancelled.
   ''' </summary>
   Private Sub HandleGridError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs)
      Dim dv As DataGridView
      dv = CType(sender, datagridview)
      If TypeOf (e.Exception) Is ConstraintException Then
         'If you continue to update values after getting a constraint exception, 
         'you will get this exception infinite times so it will not work.
         dv.Rows(e.RowIndex).ErrorText = "an error"
         dv.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "an error"
         Utilities.WriteErrorToFile("Scale-GlobalSetting", "HandleGridError", m_intControllerID, Me.TableCmd, _
                                    "TypeOf (e.Exception) Is ConstraintException {A}", 0, True, "MainScreenGridError", False)
         e.ThrowException = False
      End If

      If CObj(e.RowIndex) IsNot Nothing Then
         e.RowIndex.ToString()
      End If

      If CObj(e.ColumnIndex) IsNot Nothing Then
         e.ColumnIndex.ToString()
      End If
      e.ThrowException = False
      e.Cancel = True

   End Sub

   Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
      MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
      ' List position equals the FeedCycle code: 0 daily, 1 to 5 for 2 to 6 day cycles, 6 for the
      ' week cycle, giving seven entries.
      m_strListCycleOptions.AddRange({CStr(Language("WeekDays_Daily")), CStr(Language("Skip_A_Day_Options_2_Day")), _
                                      CStr(Language("Skip_A_Day_Options_3_Day")), CStr(Language("Skip_A_Day_Options_4_Day")), _
                                      CStr(Language("Skip_A_Day_Options_5_Day")), CStr(Language("Skip_A_Day_Options_6_Day")), _
                                      CStr(Language("Skip_A_Day_Options_Week"))})
   End Sub

   Protected Overrides Sub CopyDataForReceive()
      Dim i As Integer
      i = 1
      ' i is the running offset into conv_buf and starts at 1. The field order must match
      ' CopyDataForTransmit byte for byte, or later fields read from the wrong offsets.
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.Receive, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.Receive, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.Receive, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.Quantity, DataDirection.Receive, i, IsBigEndian)
      For j = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
         ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(j), DataDirection.Receive, i, IsBigEndian)
      Next
      For j = 0 To m_structWaterAndFeed.WaterTo.Length - 1
         ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(j), DataDirection.Receive, i, IsBigEndian)
      Next

      ' Derived values are set before SetSelectedCycleMode, which needs m_enumCycleDays and the
      ' masks. For example, FeedCycle 2 gives a 3-day cycle that is in cycle.
      m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1
      m_boolFeedCycleInCycle = False
      If (m_structWaterAndFeed.FeedCycle > CycleDays.Daily) Then
         m_boolFeedCycleInCycle = True
      End If
      ' Copies each mask into the slot its mode indexes: WEEK_CYCLE is 0 and DAY_CYCLE is 1.
      m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek
      m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays
      SetSelectedCycleMode()

   End Sub

   Protected Overrides Sub CopyDataForTransmit()
      Dim i As Integer
      i = 1
      ' Same order and starting offset as CopyDataForReceive so the controller reads the fields
      ' where they were written.
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.Transmit, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.Transmit, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.Transmit, i, IsBigEndian)
      ElementConverter(conv_buf, m_structWaterAndFeed.Quantity, DataDirection.Transmit, i, IsBigEndian)
      For j = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
         ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(j), DataDirection.Transmit, i, IsBigEndian)
      Next
      For j = 0 To m_structWaterAndFeed.WaterTo.Length - 1
         ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(j), DataDirection.Transmit, i, IsBigEndian)
      Next

      m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1 '' Day 0 = feed cycle 0 = 1 day
      ' Publishes quantity and in-cycle state to the shared program setup object after packing.
      m_objProgramSetup.FeedByQuantity = m_structWaterAndFeed.Quantity

      m_boolFeedCycleInCycle = False
      If (m_structWaterAndFeed.FeedCycle > CycleDays.Daily) Then
         m_boolFeedCycleInCycle = True
      End If
      m_objProgramSetup.FeedCycleInCycle = m_boolFeedCycleInCycle

   End Sub

   ''' <summary>
   ''' Maps FeedCycle to a mode, then unpacks the mode's bitmask into m_intSelectedDays. For
   ''' example, FeedCycle 2 (3-day cycle, DAY_CYCLE) with FeedDays 5 (binary 101) gives 1, 0, 1.
   ''' </summary>
   Protected Sub SetSelectedCycleMode()
      Dim value As Integer
      Select Case m_structWaterAndFeed.FeedCycle
         Case 0
            m_enumCycleMode = FeedCycleModes.DAILY
         Case 6
            m_enumCycleMode = FeedCycleModes.WEEK_CYCLE
         Case Else
            m_enumCycleMode = FeedCycleModes.DAY_CYCLE
      End Select

      m_intSelectedDays.Clear()
      If m_enumCycleMode <> FeedCycleModes.DAILY Then
         For i = 1 To CInt(m_enumCycleDays)
            ' The subtraction binds tighter than the shift, so day i reads bit i-1.
            value = (m_intSelectedFeedDays(m_enumCycleMode) >> i - 1) And 1
            m_intSelectedDays.Add(value)
         Next
      End If

   End Sub

   ''' <summary>
   ''' Column 0 holds labels and is locked. Cell (0,1) lists the cycle options, and cell (1,1) lists
   ''' quantity choices except on the three controller types that have no quantity row.
   ''' </summary>
   Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
      dg_display.TheDataGrid.Columns(0).ReadOnly = True
      dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
      For i = 0 To m_strListCycleOptions.Count - 1
         dg_display.ComboCellList(0, 1) = m_strListCycleOptions.Item(i)
      Next
      Select Case m_enumPlatinumType
         Case ControllerType.LayingBox, ControllerType.Type6602, _
              ControllerType.Agro
         Case Else
            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            Select Case m_intMemoryVersion
               ' Two entries on memory versions 0 to 24 and three on later ones. The Quantity byte
               ' selects the entry by the same key suffix in ConvertDataFromStructureToDataTable.
               Case 0 To 24
                  dg_display.ComboCellList(1, 1) = Language("PP_Yes_No0")
                  dg_display.ComboCellList(1, 1) = Language("PP_Yes_No1")
               Case Else
                  dg_display.ComboCellList(1, 1) = Language("LangKey_SetWaterFeed0")
                  dg_display.ComboCellList(1, 1) = Language("LangKey_SetWaterFeed1")
                  dg_display.ComboCellList(1, 1) = Language("LangKey_SetWaterFeed2")
            End Select
      End Select
      Return True
   End Function

   ''' <summary>
   ''' Builds a 2x4 grid: row 0 holds locked Start/Stop labels and row 1 holds editable times for
   ''' window 0 (columns 0 and 1) and window 1 (columns 2 and 3).
   ''' </summary>
   Private Sub PrepareWaterOnNoFeedDaysGridForDisplay()
      Dim m_objGridProperties As New GridProperties
      Dim dt As New DataTable
      Dim row1, row2 As DataRow
      m_objGridProperties.GridCellsDefinition = New List(Of DalnoMex.GridCellDefinition)

      For i = 0 To 3
         dt.Columns.Add("")
         Me.SetDownGridCellsDefinition(m_objGridProperties.GridCellsDefinition, 0, i, GridCellType.None)
         Me.SetDownGridCellsDefinition(m_objGridProperties.GridCellsDefinition, 1, i, GridCellType.None, False)
      Next

      row1 = dt.NewRow
      row1.Item(0) = Language("PP_Start")
      row1.Item(1) = Language("PP_Stop_Cont0")
      row1.Item(2) = Language("PP_Start")
      row1.Item(3) = Language("PP_Stop_Cont0")
      dt.Rows.Add(row1)
      row2 = dt.NewRow
      ' The 00:00 custom format puts a colon between the hundreds and tens digits of a number, so
      ' 830 shows as 08:30.
      row2.Item(0) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0)))
      row2.Item(1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0)))
      row2.Item(2) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1)))
      row2.Item(3) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1)))
      dt.Rows.Add(row2)
      dt.TableName = Language("WaterOnNoFeedDaysHeader")
      m_objGridProperties.Data = dt
      Me.UpdateHelpArray(dt)
      m_objGridProperties.IsReadOnly = False
      ' Replaces any earlier extra grids, so UpdateStruct and UpdateFeedTime find the water grid
      ' at item 0.
      m_objMoreGridData.Clear()
      m_objMoreGridData.Add(m_objGridProperties)

   End Sub

   Public Overrides Sub SetRowsAndColsNum()

      ' One row (feed cycle) on LayingBox, 6602 and Agro controllers, two rows (adding quantity)
      ' on all others. There is always a label column and a value column.
      Select Case m_enumPlatinumType
         Case ControllerType.LayingBox, ControllerType.Type6602, _
              ControllerType.Agro
            m_intTableTotalRows = 1
         Case Else
            m_intTableTotalRows = 2
      End Select

      m_intTableTotalColumns = 2

   End Sub

   Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

      Select Case m_enumPlatinumType
         Case ControllerType.LayingBox, ControllerType.Type6602, _
              ControllerType.Agro
            dg_table(0, 0, -1) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            ' FeedCycle is used as the option index, so it must be 0 to 6 to fall inside the seven
            ' options.
            dg_table(0, 1, -1) = m_strListCycleOptions.Item(m_structWaterAndFeed.FeedCycle)
         Case Else

            dg_table(0, 0, -1) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            dg_table(1, 0, -1) = Language("Sys_WaterAndFeed_Struct.Quantity")
            dg_table(0, 1, -1) = m_strListCycleOptions.Item(m_structWaterAndFeed.FeedCycle)
            Select Case m_intMemoryVersion
               Case 0 To 24
                  ' The key is built from the quantity byte, so Quantity 1 shows the text under
                  ' PP_Yes_No1.
                  dg_table.AddData(Language("PP_Yes_No" & m_structWaterAndFeed.Quantity), 1, 1)
               Case Else
                  dg_table.AddData(Language("LangKey_SetWaterFeed" & m_structWaterAndFeed.Quantity), 1, 1)
            End Select

      End Select

      ' Rebuilds the lower-grid data without pushing it to the screen, because this runs while the
      ' main grid is being filled.
      UpdateDownGrid(False)

   End Sub

   Protected Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
      ' Reset drops both columns and rows so a change in cycle length does not leave stale columns
      ' behind.
      m_objDtForDownGrid.Reset()
      If m_enumCycleMode = FeedCycleModes.DAILY Then
         m_objDownGridProperties = New GridProperties
         ' In daily mode an empty grid is pushed even when UpdateGrid is False.
         m_objUpdateLowerGridMethod(m_objDownGridProperties)
         Return
      End If
      '' first: setting up the table (with a "proto row"
      m_objDownGridProperties.GridCellsDefinition = New List(Of DalnoMex.GridCellDefinition)
      ' One label column plus one column per cycle day; a 3-day cycle gives 4 columns, 0 to 3.
      For i = 0 To CInt(m_enumCycleDays)
         m_objDtForDownGrid.Columns.Add("")
      Next
      Dim row As DataRow
      row = m_objDtForDownGrid.NewRow
      row(0) = Language("PP_Day")
      Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, 0, GridCellType.None)
      m_objDtForDownGrid.Rows.Add(row)
      row = m_objDtForDownGrid.NewRow
      row(0) = Language("PP_Feed")
      Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 1, 0, GridCellType.None)

      m_objDtForDownGrid.Rows.Add(row)
      ' Loops over the unpacked flags, so their count must not exceed m_enumCycleDays or the
      ' column index runs past the table.
      For i = 1 To m_intSelectedDays.Count
         If (m_enumCycleMode = FeedCycleModes.WEEK_CYCLE) Then
            ' Week-cycle headers come from day-name keys with suffix 0 to 6; day cycles are
            ' numbered 1 to n.
            m_objDtForDownGrid.Rows(0)(i) = Language("PP_Time_Date_Day" & i - 1)
         Else
            m_objDtForDownGrid.Rows(0)(i) = i
         End If
         Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, i, GridCellType.None)
         m_objDtForDownGrid.Rows(1)(i) = m_intSelectedDays.Item(i - 1)
         ' Only the feed-flag cells in row 1 are editable combos; every label cell stays
         ' read-only.
         Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 1, i, GridCellType.Combo, False)
      Next
      m_objDtForDownGrid.TableName = CStr(Language("DaysCycleHeader"))

      PrepareWaterOnNoFeedDaysGridForDisplay()
      Try
         m_objDownGridProperties.Data = m_objDtForDownGrid
         m_objDownGridProperties.MoreGridData = m_objMoreGridData
         If UpdateGrid Then
            m_objUpdateLowerGridMethod(m_objDownGridProperties)
         End If
      Catch ex As Exception
         DalnoMex.Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString, 0, False, "", False)
      End Try

   End Sub

   ''' <summary>
   ''' Appends one cell definition; by default the cell is plain and read-only.
   ''' </summary>
   Private Sub SetDownGridCellsDefinition(ByRef Cells As List(Of DalnoMex.GridCellDefinition), ByVal CellRow As Integer, ByVal cellColumn As Integer, _
                                          Optional ByVal CellType As GridCellType = GridCellType.None, Optional ByVal IsReadOnly As Boolean = True)
      Dim NewCell As New DalnoMex.GridCellDefinition
      NewCell.CellColumn = cellColumn
      NewCell.CellRow = CellRow
      NewCell.CellType = CellType
      NewCell.IsReadOnly = IsReadOnly
      Cells.Add(NewCell)
   End Sub

   Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
      ' FeedCycle comes from the display value of cell (0,1), and Quantity is read only where that
      ' row exists.
      m_structWaterAndFeed.FeedCycle = CByte(dg_display.Item(0, 1))
      Select Case m_enumPlatinumType
         Case ControllerType.LayingBox, ControllerType.Type6602, _
              ControllerType.Agro
         Case Else
            m_structWaterAndFeed.Quantity = CByte(dg_display.Item(1, 1))
      End Select


      ' Writes back the masks, which UpdateCycleDays keeps current as day flags are edited.
      m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(1)
      m_structWaterAndFeed.FeedWeek = m_intSelectedFeedDays(0)

      If m_enumCycleMode <> FeedCycleModes.DAILY Then
         ' Reads row 1 of the water grid in column order start, stop, start, stop. This needs
         ' PrepareWaterOnNoFeedDaysGridForDisplay to have filled MoreGridData first.
         m_structWaterAndFeed.WaterFrom(0) = FromTimeToNum(CStr(m_objDownGridProperties.MoreGridData.Item(0).Data.Rows(1)(0)))
         m_structWaterAndFeed.WaterTo(0) = FromTimeToNum(CStr(m_objDownGridProperties.MoreGridData.Item(0).Data.Rows(1)(1)))

         m_structWaterAndFeed.WaterFrom(1) = FromTimeToNum(CStr(m_objDownGridProperties.MoreGridData.Item(0).Data.Rows(1)(2)))
         m_structWaterAndFeed.WaterTo(1) = FromTimeToNum(CStr(m_objDownGridProperties.MoreGridData.Item(0).Data.Rows(1)(3)))
      End If

   End Sub

   Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
      Dim value As Integer
      Dim temp_num As Integer
      Dim strSet As Object
      ' Only edits to row 0, the feed-cycle row, change the cycle.
      If row_num <> 0 Then
         Exit Sub
      End If
      If row_num = 1 Then
         Exit Sub
      End If
      strSet = dg_table.Item(row_num, col_num)
      SearchedValue = strSet
      ' Finds the edited text's position in the options, which is its FeedCycle code; a miss gives
      ' -1, which is handled like the daily option.
      temp_num = m_strListCycleOptions.FindIndex(AddressOf FindItemInArray)
      If temp_num <= 0 Then
         m_enumCycleMode = FeedCycleModes.DAILY
      Else
         m_enumCycleMode = FeedCycleModes.DAY_CYCLE
         If temp_num = 6 Then
            m_enumCycleMode = FeedCycleModes.WEEK_CYCLE
         End If

         '' if different from the exsisting value
         If temp_num + 1 <> m_enumCycleDays Then
            m_enumCycleDays = CInt(temp_num + 1)

            m_structWaterAndFeed.FeedCycle = temp_num
            m_intSelectedDays.Clear()
            For i = 1 To CInt(m_enumCycleDays)
               value = (m_intSelectedFeedDays(m_enumCycleMode) >> i - 1) And 1
               m_intSelectedDays.Add(value)
            Next
         End If
      End If
      ' Always rebuilds and pushes the lower grid so it matches the chosen mode.
      UpdateDownGrid(True)
   End Sub

   ''' <summary>
   ''' Folds the edited water windows (row 1 of the water grid built by
   ''' PrepareWaterOnNoFeedDaysGridForDisplay: start, stop, start, stop) back into the structure.
   ''' </summary>
   Private Sub UpdateFeedTime()
      ' Uses the first grid that has at least 2 rows and 4 columns and ignores the rest; grids
      ' that are too small are skipped rather than indexed.
      For Each grid As GridProperties In m_objMoreGridData
         If grid.Data Is Nothing OrElse grid.Data.Rows.Count < 2 OrElse grid.Data.Columns.Count < 4 Then Continue For
         For w = 0 To 1
            m_structWaterAndFeed.WaterFrom(w) = FromTimeToNum(CStr(grid.Data.Rows(1)(2 * w)))
            m_structWaterAndFeed.WaterTo(w) = FromTimeToNum(CStr(grid.Data.Rows(1)(2 * w + 1)))
         Next
         Exit For
      Next
   End Sub

   ''' <summary>
   ''' Packs row 1 of the day table into the active mode's mask, turning any nonzero cell into 1.
   ''' Cells 1, 0, 2 on a zero mask give binary 101 = 5.
   ''' </summary>
   Private Sub UpdateCycleDays()
      Dim current_value As Integer
      Dim value = m_intSelectedFeedDays(m_enumCycleMode)
      For i = 1 To CInt(m_enumCycleDays)
         current_value = m_objDtForDownGrid.Rows(1)(i)
         If current_value <> 0 Then
            current_value = 1
         End If
         ' Clears then sets each bit, so only bits 0 to cycle length - 1 change and higher bits
         ' keep their earlier value.
         value = value And Not (1 << i - 1) ''clear the bit
         value = value Or (current_value << i - 1)
      Next
      m_intSelectedFeedDays(m_enumCycleMode) = value
   End Sub

   ''' <summary>
   ''' Values double as indexes into m_intSelectedFeedDays; only WEEK_CYCLE and DAY_CYCLE have a
   ''' slot there.
   ''' </summary>
   Protected Enum FeedCycleModes
      WEEK_CYCLE = 0
      DAY_CYCLE = 1
      DAILY = 2
   End Enum

   ''' <summary>
   ''' Named values match FeedCycle + 1 for codes 1 to 6; Daily (0) is only compared against the raw
   ''' FeedCycle byte.
   ''' </summary>
   Protected Enum CycleDays
      Daily = 0
      _2_Days = 2
      _3_Days = 3
      _4_Days = 4
      _5_Days = 5
      _6_Days = 6
      Week = 7
   End Enum

End Class
