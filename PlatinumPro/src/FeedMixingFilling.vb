' Keeps a fixed table of 20 feed mixing and filling entries. It moves the table to and from a
' controller buffer, shows it in a grid and writes grid edits back into the entries.
' InitializeTable reads device counts from the devices group manager and sets MoreThenFourAugers,
' which picks four or eight auger columns everywhere else. CopyData fills or reads
' m_ListMixingFilling in a fixed field order. SetRowsAndColsNum, PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable size, style and fill the grid from that list, and
' UpdateStruct parses the cells back into the same list. InitializeTable must run first, then the
' FromTableToController pass of CopyData, because every later step indexes entries 0 to 19.
Imports DalnoMex

Public Class FeedMixingFilling
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Scratch entry used as the With target in CopyDataVer1 and UpdateStructVer1. It holds
    ''' whichever entry is being read or rebuilt at the moment.
    ''' </summary>
    Private MixingFilling = New FeedMixingFilling_Struct
    ''' <summary>
    ''' One entry per grid row, so the list index equals the row index. InitializeTable creates it,
    ''' and the FromTableToController pass of CopyDataVer1 fills it.
    ''' </summary>
    Private m_ListMixingFilling As List(Of FeedMixingFilling_Struct)
    ''' <summary>
    ''' Number of entries and grid rows. Every loop over m_ListMixingFilling uses this as its bound.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 20
    Private Const PERCENT As Short = 100
    ''' <summary>
    ''' Number of connected line hopper valves. It sets both the per-entry valve block in the buffer
    ''' and the count of valve columns at the right end of the grid.
    ''' </summary>
    Private m_intTotalLineHopperValve As Byte
    ''' <summary>
    ''' Capacity of the Auger group, not the connected count. CopyDataVer1 converts this many auger
    ''' slots per entry whether or not the augers are connected.
    ''' </summary>
    Private m_intTotalAuger As Byte
    ''' <summary>
    ''' Connected inter-hopper augers. UpdateStructVer1 derives HopperAuger from this count instead
    ''' of from a grid cell.
    ''' </summary>
    Private m_intTotalAugerHopper As Byte
    ''' <summary>
    ''' True when a connected auger has a device number above 4. It switches the grid from four
    ''' auger columns (3-6) to eight (3-10) and moves every later column by four.
    ''' </summary>
    Private MoreThenFourAugers As Boolean
    ''' <summary>
    ''' Set by PrepareGridForDisplay to the inter-hopper column, 7 or 11. Valve columns start one to
    ''' its right.
    ''' </summary>
    Private AUGER_HOPPER_COL As Byte = 0
    ''' <summary>
    ''' First auger percent column. Columns 0-2 hold the row number, the time and the feed type.
    ''' </summary>
    Private AUGER_START_COL As Byte = 3
    Private AUGER_END_COL As Byte = 0

    Private Const TYPE_NONE As Integer = 0
    ''' <summary>
    ''' Valve device numbers above this are labelled "M" with the number minus 16, and the rest are
    ''' labelled "F" with the number itself. For example, valve 18 shows "M 2" and valve 5 shows "F
    ''' 5".
    ''' </summary>
    Private Const START_MALE As Integer = 16

    ''' <summary>
    ''' Capacity of the LineHopperValve group. It only sizes m_listConnectedValve.
    ''' </summary>
    Private TOTAL_VALVE As Short

    Private m_ListAugerValue As List(Of Short)
    Private m_dsply As datagridDisplay

    Private ValidType As Short
    Private DeviceNum As Short
    Private DeviceId As Integer

    ''' <summary>
    ''' Device numbers of the group positions in group order, filled by InitializeTable.
    ''' </summary>
    Private m_listConnectedAuger As New List(Of Short)
    Private m_listConnectedValve As New List(Of Short)
    Private m_ListAugerCoulmns As Dictionary(Of Short, Short)


    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 295

        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The valve and auger totals are group maxima, while the line hopper valve and
        ' inter-hopper counts are connected devices only. PrepareGridForDisplay reads the first
        ' m_intTotalLineHopperValve entries of a list sized by TOTAL_VALVE, so the connected count
        ' must not exceed the maximum.
        TOTAL_VALVE = m_objDevicesGroupsManager.MaxDevicesInGroup("LineHopperValve", TypeOfIO.Output_Device)
        m_intTotalLineHopperValve = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LineHopperValve", TypeOfIO.Output_Device)
        m_intTotalAuger = m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Output_Device)
        m_intTotalAugerHopper = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("InterHopperAuger", TypeOfIO.Output_Device)


        m_listConnectedAuger.Clear()
        ' Each auger slot records its device number. The first connected auger numbered above 4
        ' sets the flag and stops the loop. With connected numbers 1, 2 and 5 the flag ends True
        ' at 5, and with 1, 2 and 3 it ends False. If no auger is connected, the flag keeps its
        ' previous value.
        For i As Short = 0 To m_intTotalAuger - 1
            m_listConnectedAuger.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("Auger", i))
            If m_objDevicesGroupsManager.IsDeviceConnected("Auger", m_listConnectedAuger(i), TypeOfIO.Output_Device) Then
                ' if there are more then 4 auger and more then one connected
                If m_listConnectedAuger(i) > 4 Then
                    MoreThenFourAugers = True
                    Exit For
                Else
                    MoreThenFourAugers = False
                End If
            End If
        Next

        m_ListAugerCoulmns = New Dictionary(Of Short, Short)

        m_listConnectedValve.Clear()
        ' One device number is kept per valve position. Its index matches the valve column order
        ' used for the grid headers.
        For i As Short = 0 To TOTAL_VALVE - 1
            m_listConnectedValve.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("LineHopperValve", i))
        Next

        ' Both lists are recreated on every initialization, so earlier entries are dropped and
        ' CopyData must fill all 20 again.
        m_ListMixingFilling = New List(Of FeedMixingFilling_Struct)
        m_ListAugerValue = New List(Of Short)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        CopyDataVer1(data_direction)

    End Sub
    ''' <summary>
    ''' index starts at 1 and goes to every ElementConverterA call, so the call order below fixes
    ''' the buffer layout. Per entry the order is time, feed type, a number/type/percent triple for
    ''' each auger slot, HopperAuger, then a quantity/id/view number/type quadruple for each
    ''' connected valve. Reordering any call, or changing a count, shifts every field after it.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim HopperAuger As Integer = 0

        ' Scratch values for the valve block. A new entry's valve lists start empty and have no
        ' element to address, so each value is converted into one of these locals and then
        ' appended.
        Dim i As Single
        Dim j As Integer
        Dim HopperNum As Short
        Dim K As _BIRD_TYPE
        Dim index As Integer = 1
        Dim valve As Integer

        For m_intIndex = 0 To ARRAY_SIZE - 1
            ' In this direction each entry is a new struct appended to the list. The other
            ' direction passes the entries already in the list.
            If data_direction = DataDirection.FromTableToController Then
                MixingFilling = New FeedMixingFilling_Struct
            Else
                ' This needs m_ListMixingFilling to already hold 20 entries, or the index is out
                ' of range.
                MixingFilling = m_ListMixingFilling(m_intIndex)
            End If

            With MixingFilling
                ElementConverterA(conv_buf, .Time_time, data_direction, index)
                ElementConverterA(conv_buf, .Time_Type, data_direction, index)

                If data_direction = DataDirection.FromTableToController Then
                    ' The Auger_* arrays have slots 0-7, so this loop needs m_intTotalAuger of 8
                    ' or less.
                    For HopperAuger = 0 To m_intTotalAuger - 1
                        ElementConverterA(conv_buf, .Auger_Num(HopperAuger), data_direction, index)
                        ElementConverterA(conv_buf, .Auger_Type(HopperAuger), data_direction, index)
                        ElementConverterA(conv_buf, .Auger_Precent(HopperAuger), data_direction, index)
                    Next
                    ElementConverterA(conv_buf, .HopperAuger, data_direction, index)

                    ' With no connected valve the valve block is left out entirely, so the size of
                    ' each entry in the buffer depends on the connected count.
                    If m_intTotalLineHopperValve > 0 Then
                        For valve = 0 To m_intTotalLineHopperValve - 1
                            ElementConverterA(conv_buf, i, data_direction, index)
                            .List_HopperQty.Add(i)
                            ElementConverterA(conv_buf, j, data_direction, index)
                            .List_HopperId.Add(j)
                            ElementConverterA(conv_buf, HopperNum, data_direction, index)
                            .List_HopperNumView.Add(HopperNum)
                            ElementConverterA(conv_buf, K, data_direction, index)
                            .List_HopperType.Add(K)

                        Next
                    End If
                    ' Entries are appended in loop order, so entry n lands at index n. The list is
                    ' only reset by InitializeTable, so this branch expects to run once after it.
                    m_ListMixingFilling.Add(MixingFilling)
                Else
                    For HopperAuger = 0 To m_intTotalAuger - 1
                        ElementConverterA(conv_buf, .Auger_Num(HopperAuger), data_direction, index)
                        ElementConverterA(conv_buf, .Auger_Type(HopperAuger), data_direction, index)
                        ElementConverterA(conv_buf, .Auger_Precent(HopperAuger), data_direction, index)
                    Next
                    ElementConverterA(conv_buf, .HopperAuger, data_direction, index)
                    If m_intTotalLineHopperValve > 0 Then
                        For valve = 0 To m_intTotalLineHopperValve - 1
                            ' Here each entry's valve lists must already hold at least
                            ' m_intTotalLineHopperValve items. The FromTableToController pass
                            ' creates them.
                            ElementConverterA(conv_buf, .List_HopperQty(valve), data_direction, index)
                            ElementConverterA(conv_buf, .List_HopperId(valve), data_direction, index)
                            ElementConverterA(conv_buf, .List_HopperNumView(valve), data_direction, index)
                            ElementConverterA(conv_buf, .List_HopperType(valve), data_direction, index)
                        Next
                    End If
                End If
            End With
        Next

    End Sub


    ''' <summary>
    ''' Applies alignment, headers, formats, combo lists and read-only states to the grid built from
    ''' SetRowsAndColsNum. It stores the display in m_dsply and always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim col As Integer
        Dim row As Integer
        Dim auger_col As Byte = 0
        Dim i As Integer
        Dim Type_Time As MIXING_FEED_TYPE
        Dim Type As MIXING_FEED_TYPE
        Dim FirstC As Boolean = False
        Dim FirstZ As Boolean = False

        m_dsply = dg_display

        For col = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PP_AdvanceFeeding0")
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PP_AdvanceFeeding1")
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language("PP_AdvanceFeeding2")


        ' Column 3+n gets the auger header plus the localized name of Auger_Type(n) taken from
        ' entry n. For example, type value 2 looks up the key "Mixing_Auger_Type2".
        dg_display.TheDataGrid.Columns.Item(3).HeaderText = Language("PP_AdvanceFeeding3") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(0).Auger_Type(0))
        dg_display.TheDataGrid.Columns.Item(4).HeaderText = Language("PP_AdvanceFeeding4") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(1).Auger_Type(1))
        dg_display.TheDataGrid.Columns.Item(5).HeaderText = Language("PP_AdvanceFeeding5") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(2).Auger_Type(2))
        dg_display.TheDataGrid.Columns.Item(6).HeaderText = Language("PP_AdvanceFeeding6") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(3).Auger_Type(3))

        ' recovery 1 and 2
        FirstC = False
        FirstZ = False
        ' An auger whose type is None makes its whole column read-only. Otherwise each row's cell
        ' is locked or freed by that row's auger type against its Time_Type. FirstC and FirstZ are
        ' shared by all four columns, so only the first matching row found locks and later matches
        ' stay editable. FirstZ is shared by the Forward, Reverse and Recovery-Reverse cases. For
        ' a Forward auger with rows 2 and 5 set to Forward, row 2 locks, row 5 stays editable and
        ' the other rows lock.
        For row = 0 To 3
            If m_ListMixingFilling(row).Auger_Type(row) = MIXING_FEED_TYPE.None Then
                ' disable the cell
                dg_display.TheDataGrid.Columns(AUGER_START_COL + row).ReadOnly = True
            Else
                ' Process time
                For i = 0 To m_intTableTotalRows - 1

                    Type = m_ListMixingFilling(i).Auger_Type(row)

                    Select Case Type
                        Case MIXING_FEED_TYPE.Recovery
                            Type_Time = m_ListMixingFilling(i).Time_Type
                            If Type_Time = MIXING_FEED_TYPE.Forward Then
                                If Not FirstC Then
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                                    FirstC = True
                                Else
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = False
                                End If
                            ElseIf Type_Time = MIXING_FEED_TYPE.Reverse Then
                                If Not FirstZ Then
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                                    FirstZ = True
                                Else
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = False
                                End If
                            End If
                        Case MIXING_FEED_TYPE.Forward
                            If m_ListMixingFilling(i).Auger_Type(row) = m_ListMixingFilling(i).Time_Type Then
                                If Not FirstZ Then
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                                    FirstZ = True
                                Else
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = False
                                End If
                            Else
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                            End If
                        Case MIXING_FEED_TYPE.Reverse

                            If m_ListMixingFilling(i).Auger_Type(row) = m_ListMixingFilling(i).Time_Type Then
                                If Not FirstZ Then
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                                    FirstZ = True
                                Else
                                    dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = False
                                End If
                            Else
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                            End If
                        Case MIXING_FEED_TYPE.None
                            dg_display.TheDataGrid.Rows(i).Cells(AUGER_START_COL + row).ReadOnly = True
                    End Select
                Next
            End If
        Next


        ' Setting ReadOnly on a whole DataGridView column applies to all its cells. Column 3
        ' therefore ends read-only whatever the per-cell loop above decided.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(3).ReadOnly = True

        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:00:00}"

        ' Column 2 becomes a combo of the four localized feed type names. UpdateStructVer1 maps
        ' the chosen text back to its index 0-3, so these keys must match there.
        dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell

        For i = 0 To m_intTableTotalRows - 1
            dg_display.ComboCellList(i, 2) = Language("Mixing_Feed_Type0")
            dg_display.ComboCellList(i, 2) = Language("Mixing_Feed_Type1")
            dg_display.ComboCellList(i, 2) = Language("Mixing_Feed_Type2")
            dg_display.ComboCellList(i, 2) = Language("Mixing_Feed_Type3")
        Next

        dg_display.ColumnFormat(3) = "{0:0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"


        ' The eight-auger layout adds slots 4-7 as columns 7-10 with the same header and format
        ' pattern as slots 0-3.
        If MoreThenFourAugers = True Then
            dg_display.TheDataGrid.Columns.Item(7).HeaderText = Language("PP_AdvanceFeeding7") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(4).Auger_Type(4))
            dg_display.TheDataGrid.Columns.Item(8).HeaderText = Language("PP_AdvanceFeeding8") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(5).Auger_Type(5))
            dg_display.TheDataGrid.Columns.Item(9).HeaderText = Language("PP_AdvanceFeeding9") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(6).Auger_Type(6))
            dg_display.TheDataGrid.Columns.Item(10).HeaderText = Language("PP_AdvanceFeeding10") & "  " & Language("Mixing_Auger_Type" & m_ListMixingFilling(7).Auger_Type(7))

            dg_display.ColumnFormat(7) = "{0:0}"
            dg_display.ColumnFormat(8) = "{0:0}"
            dg_display.ColumnFormat(9) = "{0:0}"
            dg_display.ColumnFormat(10) = "{0:0}"
            ' recovery 1 and 2
            FirstC = False
            FirstZ = False
            ' AUGER_START_COL + 1 + row gives 4 to 7 and serves as both the entry index and the
            ' slot index. Only that one row is evaluated per slot, and its cell is set in column
            ' m_intTotalAuger - 1 + row. With m_intTotalAuger of 8 that is columns 7-10.
            For row = 0 To 3
                If m_ListMixingFilling(AUGER_START_COL + 1 + row).Auger_Type(AUGER_START_COL + 1 + row) = MIXING_FEED_TYPE.None Then
                    ' disable the cell
                    dg_display.TheDataGrid.Columns(m_intTotalAuger - 1 + row).ReadOnly = True
                Else
                    ' Process time
                    Select Case m_ListMixingFilling(AUGER_START_COL + 1 + row).Auger_Type(AUGER_START_COL + 1 + row)
                        Case MIXING_FEED_TYPE.Recovery
                            Select Case m_ListMixingFilling(AUGER_START_COL + 1 + row).Time_Type
                                Case MIXING_FEED_TYPE.Forward
                                    If Not FirstC Then
                                        dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                                        FirstC = True
                                    Else
                                        dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = False
                                    End If
                                Case MIXING_FEED_TYPE.Reverse
                                    If Not FirstZ Then
                                        dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                                        FirstZ = True
                                    Else
                                        dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = False
                                    End If
                                Case Else
                            End Select
                        Case MIXING_FEED_TYPE.Forward
                            If m_ListMixingFilling(AUGER_START_COL + 1 + row).Auger_Type(AUGER_START_COL + 1 + row) = m_ListMixingFilling(AUGER_START_COL + 1 + row).Time_Type Then
                                If Not FirstZ Then
                                    dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                                    FirstZ = True
                                Else
                                    dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = False
                                End If
                            Else
                                dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                            End If
                        Case MIXING_FEED_TYPE.Reverse
                            If m_ListMixingFilling(AUGER_START_COL + 1 + row).Auger_Type(AUGER_START_COL + 1 + row) = m_ListMixingFilling(AUGER_START_COL + 1 + row).Time_Type Then
                                If Not FirstZ Then
                                    dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                                    FirstZ = True
                                Else
                                    dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = False
                                End If
                            Else
                                dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                            End If
                        Case MIXING_FEED_TYPE.None
                            dg_display.TheDataGrid.Rows(AUGER_START_COL + 1 + row).Cells(m_intTotalAuger - 1 + row).ReadOnly = True
                    End Select
                End If
            Next
            ' The column right after the last auger column, 11 here or 7 below, is the
            ' inter-hopper column. It is made read-only because UpdateStructVer1 computes
            ' HopperAuger rather than reading it.
            auger_col = 11
            AUGER_END_COL = 10
        Else
            auger_col = 7
            AUGER_END_COL = 6
        End If

        dg_display.TheDataGrid.Columns(auger_col).ReadOnly = True
        dg_display.TheDataGrid.Columns(auger_col).HeaderText = Language("PP_AdvanceFeedingInter")
        AUGER_HOPPER_COL = auger_col

        Dim FandM As String = ""
        ' Valve columns follow the inter-hopper column in m_listConnectedValve order, one per
        ' connected valve. Each gets a whole-number format and an F or M label built from
        ' START_MALE.
        If m_intTotalLineHopperValve > 0 Then
            auger_col = auger_col + 1
            For row = 0 To m_intTotalLineHopperValve - 1
                dg_display.ColumnFormat(auger_col) = "{0:0}"
                If m_listConnectedValve(row) > START_MALE Then
                    FandM = "M"
                    dg_display.TheDataGrid.Columns(auger_col).HeaderText = Language("PP_AdvanceFeeding") & " " & FandM & " " & m_listConnectedValve(row) - START_MALE
                Else
                    FandM = "F"
                    dg_display.TheDataGrid.Columns(auger_col).HeaderText = Language("PP_AdvanceFeeding") & " " & FandM & " " & m_listConnectedValve(row)
                End If
                auger_col = auger_col + 1
            Next

            ' Valve cells are editable only when the row's Time_Type matches the valve's hopper
            ' type: Forward with type 0, or Reverse with type 1. None locks the cell, and Recovery
            ' leaves it as it was. For example, a Reverse row with hopper type 0 is locked.
            For row = 0 To m_intTotalLineHopperValve - 1
                For i = 0 To m_intTableTotalRows - 1
                    Select Case m_ListMixingFilling(i).Time_Type
                        Case MIXING_FEED_TYPE.None
                            dg_display.TheDataGrid.Rows(i).Cells(AUGER_HOPPER_COL + 1 + row).ReadOnly = True
                        Case MIXING_FEED_TYPE.Forward
                            If m_ListMixingFilling(i).List_HopperType(row) = 0 Then
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_HOPPER_COL + 1 + row).ReadOnly = False
                            Else
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_HOPPER_COL + 1 + row).ReadOnly = True
                            End If
                        Case MIXING_FEED_TYPE.Reverse
                            If m_ListMixingFilling(i).List_HopperType(row) = 1 Then
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_HOPPER_COL + 1 + row).ReadOnly = False
                            Else
                                dg_display.TheDataGrid.Rows(i).Cells(AUGER_HOPPER_COL + 1 + row).ReadOnly = True
                            End If

                    End Select
                Next
            Next
        End If


        Return True
    End Function

    ''' <summary>
    ''' Column count matches the layout above. For eight augers it is 3 fixed + m_intTotalAuger + 1
    ''' inter-hopper + the valves, so 8 augers and 3 valves give 15 columns (0-14). For four augers
    ''' it is 3 + 4 + 1 + the valves, with valves from column 8. The eight-auger sum only lines up
    ''' with the fixed columns 7-10 when m_intTotalAuger is 8.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = ARRAY_SIZE
        If MoreThenFourAugers Then
            m_intTableTotalColumns = 4 + m_intTotalAuger + m_intTotalLineHopperValve
        Else
            m_intTableTotalColumns = 8 + m_intTotalLineHopperValve
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableVer1(dg_table)
    End Sub
    ''' <summary>
    ''' Each row shows its 1-based number, the time from Utilities.FromNumToTime, the localized feed
    ''' type, the auger percentages, the HopperAuger text and then the valve weights.
    ''' UpdateHelpArray runs once after all rows.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
        Dim row As Integer
        Dim col As Byte

        For row = 0 To ARRAY_SIZE - 1
            col = 0

            dg_table.AddData(row + 1, row, 0)

            dg_table.AddData(Utilities.FromNumToTime(m_ListMixingFilling(row).Time_time), row, 1)
            dg_table.AddData(Language("Mixing_Feed_Type" & m_ListMixingFilling(row).Time_Type), row, 2)
            dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(0), row, 3)
            dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(1), row, 4)
            dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(2), row, 5)
            dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(3), row, 6)
            If MoreThenFourAugers Then
                dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(4), row, 7)
                dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(5), row, 8)
                dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(6), row, 9)
                dg_table.AddData(m_ListMixingFilling(row).Auger_Precent(7), row, 10)
                col = 11
            Else
                col = 7
            End If

            ' HopperAuger codes map to text: 1 is "1", 2 is "2" and 3 is "1 & 2". Zero and any
            ' other value show "---".
            Dim st As String = ""
            Select Case m_ListMixingFilling(row).HopperAuger
                Case 0
                    st = "---"
                Case 1
                    st = "1"
                Case 2
                    st = "2"
                Case 3
                    st = "1 & 2"
                Case Else
                    st = "---"
            End Select
            ' col is 7 or 11 here, the same column PrepareGridForDisplay stores as
            ' AUGER_HOPPER_COL.
            dg_table.AddData(st, row, col)

            If m_intTotalLineHopperValve > 0 Then
                col += 1
                For i = 0 To m_intTotalLineHopperValve - 1
                    ' A weight goes through WeightToView only when the row type matches the valve
                    ' type: Forward with 0, or Reverse with 1. Recovery, None and mismatched
                    ' valves show "---", matching the locked cells in PrepareGridForDisplay.
                    Select Case m_ListMixingFilling(row).Time_Type
                        Case MIXING_FEED_TYPE.Recovery
                            dg_table.AddData("---", row, col)
                        Case MIXING_FEED_TYPE.None
                            dg_table.AddData("---", row, col)
                        Case MIXING_FEED_TYPE.Forward
                            If m_ListMixingFilling(row).List_HopperType(i) = 0 Then
                                dg_table.AddData(WeightToView(m_ListMixingFilling(row).List_HopperQty(i), False), row, col)
                            Else
                                dg_table.AddData("---", row, col)
                            End If
                        Case MIXING_FEED_TYPE.Reverse
                            If m_ListMixingFilling(row).List_HopperType(i) = 1 Then
                                dg_table.AddData(WeightToView(m_ListMixingFilling(row).List_HopperQty(i), False), row, col)
                            Else
                                dg_table.AddData("---", row, col)
                            End If
                    End Select
                    col += 1
                Next
            End If

        Next
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table, dg_display)
    End Sub
    ''' <summary>
    ''' Each entry is removed and reinserted at the same index, so list order is kept and the same
    ''' object stays in place. Only the time, feed type, HopperAuger, percentages and valve
    ''' quantities change. Auger numbers and types and the valve ids, view numbers and types keep
    ''' the values from CopyDataVer1.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim row As Integer
        Dim HopperAuger As Integer
        Dim col As Byte
        Dim Qty As Single = 0


        For row = 0 To ARRAY_SIZE - 1
            MixingFilling = m_ListMixingFilling(row)
            With MixingFilling

                m_ListMixingFilling.RemoveAt(row)

                col = 0

                .Time_time = FromTimeToNum(dg_table.Item(row, 1, -1))
                ' The cell text is matched against the four localized feed type names. If none
                ' matches, Time_Type keeps its previous value.
                For t As Integer = 0 To 3
                    If dg_table.Item(row, 2, -1) = Language("Mixing_Feed_Type" & t) Then
                        .Time_Type = CType(t, MIXING_FEED_TYPE)
                    End If
                Next
                ' HopperAuger comes from the connected inter-hopper count, not from the grid. Zero
                ' gives 0, one gives 1, two copies Time_Type's numeric value, and three or more
                ' gives 0.
                Select Case m_intTotalAugerHopper
                    Case 0
                        .HopperAuger = 0
                    Case 1
                        .HopperAuger = 1
                    Case 2
                        .HopperAuger = .Time_Type
                    Case Else
                        .HopperAuger = 0
                End Select

                For HopperAuger = 0 To 3
                    ' A "---" cell is rewritten as 0 in the table itself before conversion. Each
                    ' percentage is stored as a Byte, so the cell must hold a number from 0 to
                    ' 255.
                    If dg_table.Item(row, 3 + HopperAuger, -1) = "---" Then
                        dg_table.Item(row, 3 + HopperAuger, -1) = 0
                    End If

                    .Auger_Precent(HopperAuger) = dg_table.Item(row, 3 + HopperAuger, -1)

                Next

                If MoreThenFourAugers Then
                    For HopperAuger = 4 To 7
                        If dg_table.Item(row, 3 + HopperAuger, -1) = "---" Then
                            dg_table.Item(row, 3 + HopperAuger, -1) = 0
                        End If

                        .Auger_Precent(HopperAuger) = dg_table.Item(row, 3 + HopperAuger, -1)

                    Next
                    col = 11
                Else
                    col = 7
                End If

                ' col starts one past the inter-hopper column (8 or 12), matching the display
                ' order. "---" becomes 0, and every value then goes through WeightToTransmit
                ' before it is stored.
                If m_intTotalLineHopperValve > 0 Then
                    col += 1
                    For i = 0 To m_intTotalLineHopperValve - 1
                        If dg_table.Item(row, col, -1) = "---" Then
                            Qty = 0
                        Else
                            Qty = dg_table.Item(row, col, -1)
                        End If
                        .List_HopperQty(i) = WeightToTransmit(Qty)
                        col += 1
                    Next
                End If

                m_ListMixingFilling.Insert(row, MixingFilling)
            End With
        Next
    End Sub
    ''' <summary>
    ''' One table row. The Auger_* arrays have eight slots (0-7), and the valve lists start empty
    ''' and get one item per connected valve from CopyDataVer1.
    ''' </summary>
    Public Class FeedMixingFilling_Struct
        Public Time_time As Short
        Public Time_Type As MIXING_FEED_TYPE
        Public Auger_Num(7) As Short
        Public Auger_Type(7) As MIXING_FEED_TYPE
        Public Auger_Precent(7) As Byte
        Public HopperAuger As Byte
        Public List_HopperQty As New List(Of Single)
        Public List_HopperId As New List(Of Integer)
        Public List_HopperNumView As New List(Of Short)
        Public List_HopperType As New List(Of Byte)
    End Class

End Class
