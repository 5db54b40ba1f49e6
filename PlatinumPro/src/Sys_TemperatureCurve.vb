' Edits the temperature-curve settings of one controller table on a two-column grid page, together
' with the variable, radiant, floor and cycle heater tables linked to it. InitializeTable links
' the heater objects. SetRowsAndColsNum sizes the grid. ConvertDataFromStructureToDataTable fills
' labels and values and then calls UpdateHelpArray. PrepareGridForDisplay formats the rows,
' ValueValidation checks each edit against help_array, and UpdateStruct writes the grid back into
' the structs. TransmitData sends this table, whose CopyData packs only the curve fields into
' conv_buf, and then each linked heater table in turn. The methods share the heater objects,
' help_array and one row layout, so the grid methods depend on the heater tables already being
' linked.
Imports DalnoMex

''' <summary>
''' Grid page for the temperature-curve settings and the linked heater tables. The row layout
''' depends on m_intMemoryVersion, m_enumPlatinumType, the variable heater Table_Version and the
''' program's HeatMode. The same row numbers are written out by hand in SetRowsAndColsNum,
''' PrepareGridForDisplay, ConvertDataFromStructureToDataTable, UpdateStruct and ValueValidation, so
''' moving a row in one place means moving it in all five.
''' </summary>
Public Class Sys_TemperatureCurve   'page : 1 , Command : 101 ;
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the curve values in their stored form. ConvertDataFromStructureToDataTable reads them
    ''' (mostly through DiffToView), UpdateStruct writes them back (mostly through DiffToTransmit),
    ''' and CopyData moves every field to or from conv_buf. A field not shown in the current layout
    ''' therefore keeps its last value.
    ''' </summary>
    Public m_structSysTempCurve As Ralsator.Sys_TempCurve_Struct
    ''' <summary>
    ''' Linked heater tables. Each stays Nothing until InitializeTable or a write-only property sets
    ''' it; the cycle heater can only be set by InitializeTable. TransmitData skips any that are
    ''' Nothing, but the grid methods use them without that check.
    ''' </summary>
    Dim m_objSysRadiantHeaters As Sys_RadiantHeaters
    ''' <summary>
    ''' Its Table_Version is read in SetRowsAndColsNum, PrepareGridForDisplay,
    ''' ConvertDataFromStructureToDataTable and ValueValidation to pick the row layout. Those
    ''' layouts therefore cannot be built while this field is Nothing.
    ''' </summary>
    Dim m_objSysVariabletHeaters As Sys_VariabletHeaters
    ''' <summary>
    ''' Read and written only in the layouts for Platinum10 and Platinum8 at memory version 8 and
    ''' above. Every other layout leaves the floor heater values untouched.
    ''' </summary>
    Dim m_objSysFloorHeater As Sys_FloorHeater
    ''' <summary>
    ''' Used only in the layouts for memory versions above 10, where its Low_Diff, High_Diff and
    ''' Min_On_Time rows appear. Compact controller types never touch it.
    ''' </summary>
    Dim m_objSysCycleHeater As Sys_CycleHeaters
 
    ''' <summary>
    ''' Read-only view of the stored Reminder. It gives the same value that UpdateVariables hands
    ''' back through its ByRef argument.
    ''' </summary>
    ReadOnly Property Reminder() As Single
        Get
            ' Returns the struct field as it is held, without DiffToView, so the caller gets the
            ' stored form rather than the grid text.
            Reminder = m_structSysTempCurve.Reminder
        End Get

    End Property
  
    ''' <summary>
    ''' Typed as Object but stored in a Sys_RadiantHeaters field, so assigning any other type fails
    ''' at run time with an InvalidCastException. Assigning Nothing makes TransmitData skip this
    ''' table.
    ''' </summary>
    WriteOnly Property RadiantHeatersSetPointTable() As Object
        Set(ByVal value As Object)
            m_objSysRadiantHeaters = value
        End Set
    End Property


    ''' <summary>
    ''' Same as RadiantHeatersSetPointTable, for the variable heater table.
    ''' </summary>
    WriteOnly Property VariabletHeatersSetPointTable() As Object
        Set(ByVal value As Object)
            m_objSysVariabletHeaters = value
        End Set
    End Property
    ''' <summary>
    ''' Command ID 101 matches the class header comment; keep the two in step.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 101
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' Picks the linked heater tables out of the related objects by exact runtime type name. A
    ''' subclass is not matched and leaves its field Nothing. If two objects share a type, the later
    ''' one wins, and objects of other types are ignored.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' The base call runs before the loop, so whatever it sets up in _RelatedObjects is in
        ' place when the type names are matched below.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Reads the base-class _RelatedObjects list rather than the RelatedObjects parameter.
        For i = 0 To (_RelatedObjects.Count - 1)
            ' Type.Name is the short class name without its namespace, so matching compares only
            ' that simple name. An item that is Nothing would raise a NullReferenceException on
            ' GetType before any case is tried.
            Select Case (_RelatedObjects.Item(i).GetType.Name)
                Case "Sys_RadiantHeaters"
                    ' The Object item is assigned to a typed field. This succeeds here because the
                    ' type name has just been matched.
                    m_objSysRadiantHeaters = _RelatedObjects.Item(i)
                Case "Sys_VariabletHeaters"
                    m_objSysVariabletHeaters = _RelatedObjects.Item(i)
                Case "Sys_FloorHeater"
                    m_objSysFloorHeater = _RelatedObjects.Item(i)
                Case "Sys_CycleHeaters"
                    m_objSysCycleHeater = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Sends this table, then each linked heater table that is set, in a fixed order: variable,
    ''' radiant, floor, cycle. The first heater table that fails stops the rest and returns False.
    ''' </summary>
    Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
        ' This table is always sent with offset 0; the offset argument is passed only to the
        ' linked heater tables. The heater tables go out only after this send succeeds.
        If MyBase.TransmitData(Primery, 0) = True Then
            ' The variable heater table goes first. Its failure stops the radiant, floor and cycle
            ' tables from being sent at all.
            If m_objSysVariabletHeaters IsNot Nothing Then
                ' Refreshes the heater table's transmit buffer from its struct just before
                ' sending, so the values written by UpdateStruct are what go out.
                m_objSysVariabletHeaters.CopyData(DalnoMex.DataDirection.MemType2TxBuffer)
                ' The caller's offset is forwarded unchanged to each heater table, while this
                ' table's own send always uses 0.
                If Not m_objSysVariabletHeaters.TransmitData(Primery, offset) Then Return False
            End If
            If m_objSysRadiantHeaters IsNot Nothing Then
                m_objSysRadiantHeaters.CopyData(DalnoMex.DataDirection.MemType2TxBuffer)
                If Not m_objSysRadiantHeaters.TransmitData(Primery, offset) Then Return False
            End If
            ' The floor heater can be linked only through InitializeTable, so it is sent only when
            ' the related objects included one.
            If m_objSysFloorHeater IsNot Nothing Then
                m_objSysFloorHeater.CopyData(DalnoMex.DataDirection.MemType2TxBuffer)
                If Not m_objSysFloorHeater.TransmitData(Primery, offset) Then Return False
            End If
            ' The cycle heater is the last table sent. A failure here still returns False even
            ' though every earlier table has already gone out.
            If m_objSysCycleHeater IsNot Nothing Then
                m_objSysCycleHeater.CopyData(DalnoMex.DataDirection.MemType2TxBuffer)
                If Not m_objSysCycleHeater.TransmitData(Primery, offset) Then Return False
            End If
        Else
            ' When this table's own send fails, no heater table is copied or sent.
            Return False
        End If
        ' Reached when this table was sent and every linked heater table that is set was also
        ' sent. This includes the case where no heater table is linked at all.
        Return True
    End Function

    ''' <summary>
    ''' Moves the curve fields between m_structSysTempCurve and conv_buf in the given direction. The
    ''' heater tables are not touched here; TransmitData copies them separately.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' byte_number is the running position in conv_buf that every call below shares. The call
        ' order is therefore the field order exchanged with the device, and the same sequence
        ' serves both values of data_direction.
        Dim byte_number As Integer = 1

        ' Min_Tun_Fan_On is converted in both directions but no grid row shows or edits it, so it
        ' goes back out with whatever value was last read into the struct.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Min_Tun_Fan_On, data_direction, byte_number)
        ' Min_Heater holds the index of the chosen combo entry on row 6. It travels in this
        ' position whatever the layout is.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Min_Heater, data_direction, byte_number)
        ' Temp_Comp_Percent is the grid's plain integer row (0–30 in ValueValidation). It is
        ' exchanged here in the same slot for every memory version.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Temp_Comp_Percent, data_direction, byte_number)
        ' Dummy is converted like any other field because it occupies a position in the shared
        ' byte_number sequence. Dropping it would shift Offset and every later field to the wrong
        ' place in conv_buf.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Dummy, data_direction, byte_number)
        ' Offset is the first value row in every layout. It is one of the two fields the compact
        ' controller types edit.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Offset, data_direction, byte_number)
        ' Reminder is the second field the compact types edit. The Reminder property and
        ' UpdateVariables both read it from the struct after this exchange.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Reminder, data_direction, byte_number)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Target_Hyst, data_direction, byte_number)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Heater_Hyst, data_direction, byte_number)
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Fast_Cool_respond, data_direction, byte_number)
        ' Non_Brood_diff is last in the sequence. Memory version 6 and the Platinum10/8 layouts
        ' have no row for it, yet it is still converted with its previous value.
        Utilities.ElementConverterA(conv_buf, m_structSysTempCurve.Non_Brood_diff, data_direction, byte_number)

    End Sub
    ''' <summary>
    ''' Sets per-row number formats, header rows and combo cells. The row numbers used here must
    ''' match the layout ConvertDataFromStructureToDataTable fills for the same version and
    ''' controller type.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Column 1 holds the values; centring it affects only how they look.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 holds the labels written by ConvertDataFromStructureToDataTable. Making it
        ' read-only means only the value column can be edited, so ValueValidation sees edits in
        ' column 1 only.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' With positive-only ventilation only rows 0 and 1 get a format; no header rows or combo
        ' cells are set up.
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.PositiveOnly Then
            ' The format "{0:0.0}" shows one decimal place, so a stored difference displayed as 2
            ' appears as "2.0". The same pattern is used on every differential row below.
            dg_display.CellFormat(0, 1) = "{0:0.0}"
            dg_display.CellFormat(1, 1) = "{0:0.0}"
        Else
            dg_display.CellFormat(0, 1) = "{0:0.0}"
            dg_display.CellFormat(1, 1) = "{0:0.0}"
            dg_display.CellFormat(2, 1) = "{0:0.0}"
            dg_display.CellFormat(3, 1) = "{0:0.0}"
            ' Row 4 is Temp_Comp_Percent, shown as a whole number; for example, 12 appears as "12"
            ' rather than "12.0".
            dg_display.CellFormat(4, 1) = "{0:0}"
            dg_display.CellFormat(5, 1) = "{0:0.0}"
            ' Row 6 becomes a drop-down for Min_Heater. UpdateStruct reads this row from
            ' dg_display, and ValueValidation returns early for it.
            dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell
            ' Each assignment adds one entry, so entry order is the entry's index. UpdateStruct
            ' stores the chosen index as Min_Heater, and ConvertDataFromStructureToDataTable turns
            ' Min_Heater back into the key with that suffix. Reordering these entries breaks the
            ' round trip.
            dg_display.ComboCellList(6, 1) = Language.Item("PP_Min_Vent_Combo0")
            dg_display.ComboCellList(6, 1) = Language.Item("PP_Min_Vent_Combo1")
            dg_display.ComboCellList(6, 1) = Language.Item("PP_Min_Vent_Combo2")
            ' Memory versions 6 and 8 have their own branches. Every version not listed, that is
            ' anything above 10, uses the last branch.
            Select Case m_intMemoryVersion
                ' Case 8 below sets exactly the same rows for both controller groups. Versions 0–5
                ' and 7–10 therefore get one display layout here, whatever grouping the other
                ' methods use.
                Case 0 To 5, 7, 9 To 10
                    Select Case m_enumPlatinumType
                        Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                            ' For Platinum10 and Platinum8 there is no Non_Brood_diff row. Row 7
                            ' becomes the radiant heater header, matching the empty value
                            ' ConvertDataFromStructureToDataTable writes there.
                            dg_display.SetRowAsHeader(7, 0)
                            dg_display.CellFormat(8, 1) = "{0:0.0}"
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            ' Row 10 is the radiant ignition time, an integer limited to 0–240 in
                            ' ValueValidation.
                            dg_display.CellFormat(10, 1) = "{0:0}"
                            ' Row 11 is the variable heater header. The low and high differentials
                            ' follow in rows 12 and 13.
                            dg_display.SetRowAsHeader(11, 0)
                            dg_display.CellFormat(12, 1) = "{0:0.0}"
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            ' Row 14 becomes the variable heater mode drop-down. UpdateStruct
                            ' stores its index in VarHeatMode.
                            dg_display.CellPresentation(14, 1) = New DataGridViewComboBoxCell
                            ' Entry order matches the VarHeatMode byte: entry 0 is PP_VarHeatMode0
                            ' and entry 1 is PP_VarHeatMode1.
                            dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode0")
                            dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode1")
                            dg_display.CellFormat(15, 1) = "{0:0}"
                            ' Rows 16–20 are the floor heater group: header, low and high
                            ' differentials, mode drop-down and response time.
                            dg_display.SetRowAsHeader(16, 0)
                            dg_display.CellFormat(17, 1) = "{0:0.0}"
                            dg_display.CellFormat(18, 1) = "{0:0.0}"
                            dg_display.CellPresentation(19, 1) = New DataGridViewComboBoxCell
                            ' The floor heater mode list reuses the PP_VarHeatMode keys, matching
                            ' how ConvertDataFromStructureToDataTable turns the floor Mode index
                            ' into text.
                            dg_display.ComboCellList(19, 1) = Language.Item("PP_VarHeatMode0")
                            dg_display.ComboCellList(19, 1) = Language.Item("PP_VarHeatMode1")
                            dg_display.CellFormat(20, 1) = "{0:0}"

                        Case Else

                            ' Other controller types keep Non_Brood_diff on row 7, which pushes
                            ' every later row down by one compared with the Platinum10/8 branch.
                            dg_display.CellFormat(7, 1) = "{0:0.0}"
                        dg_display.SetRowAsHeader(8, 0)
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            dg_display.CellFormat(10, 1) = "{0:0.0}"
                            dg_display.CellFormat(11, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(12, 0)
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            dg_display.CellFormat(14, 1) = "{0:0.0}"
                        ' Row 15 is the mode drop-down here, one row later than in the
                        ' Platinum10/8 branch, because of the extra Non_Brood_diff row.
                        dg_display.CellPresentation(15, 1) = New DataGridViewComboBoxCell
                        dg_display.ComboCellList(15, 1) = Language.Item("PP_VarHeatMode0")
                        dg_display.ComboCellList(15, 1) = Language.Item("PP_VarHeatMode1")
                            ' Only table version 2 has the response-time row 16; version 1 ends at
                            ' row 15.
                            If m_objSysVariabletHeaters.Table_Version = 2 Then dg_display.CellFormat(16, 1) = "{0:0}"
                    End Select

                ' Version 6 has a single display layout for every controller type: the
                ' Platinum10/8 rows 0–15, without the floor heater group.
                Case 6
                    dg_display.SetRowAsHeader(7, 0)
                    dg_display.CellFormat(8, 1) = "{0:0.0}"
                    dg_display.CellFormat(9, 1) = "{0:0.0}"
                    dg_display.CellFormat(10, 1) = "{0:0}"
                    dg_display.SetRowAsHeader(11, 0)
                    dg_display.CellFormat(12, 1) = "{0:0.0}"
                    dg_display.CellFormat(13, 1) = "{0:0.0}"
                    dg_display.CellPresentation(14, 1) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode0")
                    dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode1")
                    ' Row 15 is the variable heater response time, the last of the 16 rows
                    ' SetRowsAndColsNum sets for version 6.
                    dg_display.CellFormat(15, 1) = "{0:0}"

                ' Sets exactly the rows of the first branch for both controller groups.
                Case 8
                    Select Case m_enumPlatinumType
                        Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                            dg_display.SetRowAsHeader(7, 0)
                            dg_display.CellFormat(8, 1) = "{0:0.0}"
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            dg_display.CellFormat(10, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(11, 0)
                            dg_display.CellFormat(12, 1) = "{0:0.0}"
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            dg_display.CellPresentation(14, 1) = New DataGridViewComboBoxCell
                            dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode0")
                            dg_display.ComboCellList(14, 1) = Language.Item("PP_VarHeatMode1")
                            dg_display.CellFormat(15, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(16, 0)
                            dg_display.CellFormat(17, 1) = "{0:0.0}"
                            dg_display.CellFormat(18, 1) = "{0:0.0}"
                            dg_display.CellPresentation(19, 1) = New DataGridViewComboBoxCell
                            dg_display.ComboCellList(19, 1) = Language.Item("PP_VarHeatMode0")
                            dg_display.ComboCellList(19, 1) = Language.Item("PP_VarHeatMode1")
                            dg_display.CellFormat(20, 1) = "{0:0}"

                        ' Like the first branch's other-type case, response time is formatted on
                        ' row 16 only when the variable heater table is version 2.
                        Case Else
                            dg_display.CellFormat(7, 1) = "{0:0.0}"
                            dg_display.SetRowAsHeader(8, 0)
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            dg_display.CellFormat(10, 1) = "{0:0.0}"
                            dg_display.CellFormat(11, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(12, 0)
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            dg_display.CellFormat(14, 1) = "{0:0.0}"
                            dg_display.CellPresentation(15, 1) = New DataGridViewComboBoxCell
                            dg_display.ComboCellList(15, 1) = Language.Item("PP_VarHeatMode0")
                            dg_display.ComboCellList(15, 1) = Language.Item("PP_VarHeatMode1")
                            If m_objSysVariabletHeaters.Table_Version = 2 Then dg_display.CellFormat(16, 1) = "{0:0}"
                    End Select

                ' Above memory version 10 the cycle heater group is inserted and neither heater
                ' has a mode drop-down, so row 6 is the only combo cell in these layouts.
                Case Else
                    Select Case m_enumPlatinumType
                        Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                            ' Row 7 heads the cycle heater group. Rows 8 and 9 are its
                            ' differentials and row 10 its Min_On_Time, shown as a whole number.
                            dg_display.SetRowAsHeader(7, 0)
                            dg_display.CellFormat(8, 1) = "{0:0.0}"
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            dg_display.CellFormat(10, 1) = "{0:0}"
                            ' Row 11 heads the radiant group (rows 12–14). Row 15 heads the
                            ' variable heater group (rows 16 and 17).
                            dg_display.SetRowAsHeader(11, 0)
                            dg_display.CellFormat(12, 1) = "{0:0.0}"
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            dg_display.CellFormat(14, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(15, 0)
                            dg_display.CellFormat(16, 1) = "{0:0.0}"
                            dg_display.CellFormat(17, 1) = "{0:0.0}"
                            ' Setpoint mode has no response-time rows, so the floor heater header
                            ' is row 18 here and row 19 in the other mode.
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                                dg_display.SetRowAsHeader(18, 0)
                                dg_display.CellFormat(19, 1) = "{0:0.0}"
                                dg_display.CellFormat(20, 1) = "{0:0.0}"
                            Else
                                ' Outside setpoint mode, row 18 is the variable heater response
                                ' time and row 22 is the floor heater response time. This accounts
                                ' for the 23 rows counted in SetRowsAndColsNum.
                                dg_display.CellFormat(18, 1) = "{0:0}"
                                dg_display.SetRowAsHeader(19, 0)
                                dg_display.CellFormat(20, 1) = "{0:0.0}"
                                dg_display.CellFormat(21, 1) = "{0:0.0}"
                                dg_display.CellFormat(22, 1) = "{0:0}"
                            End If
                        ' For other controller types above version 10, Non_Brood_diff keeps row 7.
                        ' The cycle, radiant and variable heater groups start one row later
                        ' (headers at 8, 12 and 16), and there is no floor heater group.
                        Case Else
                            dg_display.CellFormat(7, 1) = "{0:0.0}"
                            dg_display.SetRowAsHeader(8, 0)
                            dg_display.CellFormat(9, 1) = "{0:0.0}"
                            dg_display.CellFormat(10, 1) = "{0:0.0}"
                            dg_display.CellFormat(11, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(12, 0)
                            dg_display.CellFormat(13, 1) = "{0:0.0}"
                            dg_display.CellFormat(14, 1) = "{0:0.0}"
                            dg_display.CellFormat(15, 1) = "{0:0}"
                            dg_display.SetRowAsHeader(16, 0)
                            dg_display.CellFormat(17, 1) = "{0:0.0}"
                            dg_display.CellFormat(18, 1) = "{0:0.0}"
                            ' Only hysteresis mode has the response-time row 19.
                            If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.HystMode Then
                                dg_display.CellFormat(19, 1) = "{0:0}"
                            End If

                    End Select
            End Select
        End If
        ' Always reports success; no layout path returns False.
        Return True
    End Function
    ''' <summary>
    ''' Sets the row count for each layout, which the label loops in
    ''' ConvertDataFromStructureToDataTable depend on. Worked counts: memory version 7 or below with
    ''' table version 2 gives 17 rows (0–16, the last being response time). Platinum10/8 above
    ''' version 10 gives 21 rows in setpoint mode and 23 otherwise. The compact types get 2.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' Every layout has two columns: labels in column 0 and values in column 1.
        m_intTableTotalColumns = 2
        Select Case m_intMemoryVersion
            ' Memory versions 0 to 7, including 6, ignore the controller type here, so a compact
            ' type at these versions still gets 16 or 17 rows.
            Case 0 To 7

                ' m_objSysVariabletHeaters is read here without a Nothing check, so the variable
                ' heater table must be linked before the row count is set for these layouts.
                If m_objSysVariabletHeaters.Table_Version = 1 Then
                    ' Table version 1 ends at the VarHeatMode row 15, giving 16 rows.
                    m_intTableTotalRows = 16
                ElseIf (m_intMemoryVersion = 6) Then
                    ' Version 6 gets 16 rows (0–15) for any table version other than 1. It has no
                    ' Non_Brood_diff row, and its response time sits on row 15.
                    m_intTableTotalRows = 16
                Else
                    ' Any other combination, such as memory version 3 with table version 2 or 3,
                    ' gives 17 rows.
                    m_intTableTotalRows = 17
                End If

            ' Memory versions 8 and above. Here the controller type decides, and version 6 cannot
            ' reach the checks below.
            Case Else
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        ' Above version 10, setpoint mode has 21 rows (0–20) and any other heat
                        ' mode adds the two response-time rows for 23.
                        If (m_intMemoryVersion > 10) Then
                            Select Case m_objProgramSetup.HeatMode
                                Case DalnoMex.VarHeatMode.SetpointMode
                                    m_intTableTotalRows = 21
                                Case Else
                                    m_intTableTotalRows = 23
                            End Select
                        Else
                            ' Versions 8–10 always give 21 rows: curve, radiant and variable
                            ' heater rows, then the floor heater group ending at row 20.
                            m_intTableTotalRows = 21
                        End If

                    ' These controller types show only Offset and Reminder.
                    Case DalnoMex.ControllerType.Platinum5, DalnoMex.ControllerType.PlatinumOptimize1, DalnoMex.ControllerType.PlatinumOptimize2, DalnoMex.ControllerType.Titanium2, DalnoMex.ControllerType.PlatinumM
                        m_intTableTotalRows = 2
                    ' Other controller types repeat the version 0–7 rule, then add the table
                    ' version 3 case.
                    Case Else
                        If m_objSysVariabletHeaters.Table_Version = 1 Then
                            m_intTableTotalRows = 16
                        ElseIf (m_intMemoryVersion = 6) Then
                            m_intTableTotalRows = 16
                        Else
                            ' Table version 3 ends at row 18 in setpoint mode (19 rows) and at the
                            ' response-time row 19 otherwise (20 rows).
                            If m_objSysVariabletHeaters.Table_Version = 3 Then
                                Select Case m_objProgramSetup.HeatMode
                                    Case DalnoMex.VarHeatMode.SetpointMode
                                        m_intTableTotalRows = 19
                                    Case Else
                                        m_intTableTotalRows = 20
                                End Select
                            Else
                                ' Table version 2, or any version other than 1 and 3, gives 17
                                ' rows, with response time on row 16.
                                m_intTableTotalRows = 17

                            End If

                        End If

                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Writes one label per row into column 0 and one value into column 1 for the current layout.
    ''' Differentials pass through DiffToView, whole-number fields are written as stored, and mode
    ''' indices become language text. Header rows get an empty value. Some branches size their label
    ''' loops from m_intTableTotalRows, so SetRowsAndColsNum has to have run for the same settings
    ''' first.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim line_num As Integer
        ' Versions above 10 fall to the last branch, which adds the cycle heater rows.
        Select Case m_intMemoryVersion
            Case 6
                ' Rows 0–6 get the keys PP_Set_Points1 to PP_Set_Points7, since each key number is
                ' line_num + 1.
                For line_num = 0 To 6
                    dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                Next
                ' Version 6 has no Non_Brood_diff row. Row 7 therefore takes label 9 and rows 8–10
                ' take labels 10–12 (line_num + 2); label 8 is never used.
                dg_table.Item(7, 0) = Language.Item("PP_Set_Points9")

                For line_num = 8 To 10
                    dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 2))
                Next
                ' Row 11 carries the variable heater header label; its value cell is set to empty
                ' further down.
                dg_table.Item(11, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                dg_table.Item(13, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                dg_table.Item(14, 0) = Language.Item("Sys_VariableHeaters_Struct.VarHeatMode")
                dg_table.Item(15, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                ' Differential values go through DiffToView. UpdateStruct reverses them with
                ' DiffToTransmit, reading from the same rows.
                dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                ' Temp_Comp_Percent is shown as stored, without DiffToView.
                dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)

                ' The combo text is looked up from the stored index. For example, Min_Heater 2
                ' gives the key PP_Min_Vent_Combo2, so the entry order in PrepareGridForDisplay
                ' must match.
                dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                ' Row 7 is a header row in version 6, so its value stays empty.
                dg_table.Item(7, 1) = ""
                ' The radiant heater values are read straight from that object's public struct,
                ' and UpdateStruct writes them back there.
                dg_table.Item(8, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                ' Ignition_Rad_Time is written as stored. Its limits in ValueValidation (0–240)
                ' are plain numbers.
                dg_table.Item(10, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                '-Variable Heaters
                dg_table.Item(11, 1) = ""
                dg_table.Item(12, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                ' The stored mode index is appended to the key; for example, VarHeatMode 1 gives
                ' "PP_VarHeatMode1", the second entry of the row 14 drop-down.
                dg_table.Item(14, 1) = Language.Item("PP_VarHeatMode" & Trim(m_objSysVariabletHeaters.VarHeatMode))
                ' The response time is written as stored. ValueValidation limits it to 0–999 on
                ' this row.
                dg_table.Item(15, 1) = m_objSysVariabletHeaters.ResponseTime
            ' Versions 0–5 and 7 keep Non_Brood_diff on row 7 and the radiant header on row 8, so
            ' the radiant and variable heater rows sit one row below the version 6 layout.
            Case 0 To 5, 7
                ' The loop bound comes from m_intTableTotalRows. With 17 rows it labels rows 0–14
                ' as PP_Set_Points1–15, and rows 12–14 are then relabelled below for the variable
                ' heaters.
                For line_num = 0 To m_intTableTotalRows - 3
                    dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                Next

                ' These labels replace the PP_Set_Points13–15 keys the loop may have written on
                ' rows 12–14.
                dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                dg_table.Item(13, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                dg_table.Item(14, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                dg_table.Item(15, 0) = Language.Item("Sys_VariableHeaters_Struct.VarHeatMode")
                ' The response-time row 16 gets a label only when Table_Version is 2.
                If m_objSysVariabletHeaters.Table_Version = 2 Then dg_table.Item(16, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                ' Non_Brood_diff is shown through DiffToView, like the other curve differentials.
                dg_table.Item(7, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                ' Row 8 is the radiant header, so its value is empty.
                dg_table.Item(8, 1) = ""
                dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                dg_table.Item(10, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                dg_table.Item(11, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                '-Variable Heaters
                dg_table.Item(12, 1) = ""
                dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff) '"Diff Above Heat"
                dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff) '"Diff BelowHeat"
                dg_table.Item(15, 1) = Language.Item("PP_VarHeatMode" & Trim(m_objSysVariabletHeaters.VarHeatMode))
                If m_objSysVariabletHeaters.Table_Version = 2 Then dg_table.Item(16, 1) = m_objSysVariabletHeaters.ResponseTime
            ' Versions 8 to 10 split by controller type. Platinum10/8 gets the floor heater group,
            ' the compact types get two rows, and the rest follow the variable heater
            ' Table_Version.
            Case 8 To 10
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        ' The labels of rows 0–15 follow the same pattern as version 6, including
                        ' skipping PP_Set_Points8.
                        For line_num = 0 To 6
                            dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                        Next
                        dg_table.Item(7, 0) = Language.Item("PP_Set_Points9")

                        For line_num = 8 To 10
                            dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 2))
                        Next
                        dg_table.Item(11, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                        dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                        dg_table.Item(13, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                        dg_table.Item(14, 0) = Language.Item("Sys_VariableHeaters_Struct.VarHeatMode")
                        dg_table.Item(15, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                        ' The floor heater labels use their own keys for rows 16–20.
                        dg_table.Item(16, 0) = Language.Item("m_objSysFloorHeater.Header")
                        dg_table.Item(17, 0) = Language.Item("m_objSysFloorHeater.LowOutputTemperatureDiff")
                        dg_table.Item(18, 0) = Language.Item("m_objSysFloorHeater.HighOutputTemperatureDiff")
                        dg_table.Item(19, 0) = Language.Item("m_objSysFloorHeater.Mode")
                        dg_table.Item(20, 0) = Language.Item("m_objSysFloorHeater.ResponseTime")

                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                        dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                        dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                        dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                        dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                        dg_table.Item(7, 1) = ""
                        dg_table.Item(8, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                        dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                        dg_table.Item(10, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                        '-Variable Heaters
                        dg_table.Item(11, 1) = ""
                        dg_table.Item(12, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)  '"Diff Above Heat"
                        dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff) '"Diff BelowHeat"
                        dg_table.Item(14, 1) = Language.Item("PP_VarHeatMode" & Trim(m_objSysVariabletHeaters.VarHeatMode))
                        dg_table.Item(15, 1) = m_objSysVariabletHeaters.ResponseTime
                        ' Row 16 is the floor heater header, so its value is empty.
                        dg_table.Item(16, 1) = ""
                        dg_table.Item(17, 1) = DiffToView(m_objSysFloorHeater.LowOutputTemperatureDiff)
                        dg_table.Item(18, 1) = DiffToView(m_objSysFloorHeater.HighOutputTemperatureDiff)
                        ' Mode 0 or 1 selects PP_VarHeatMode0 or PP_VarHeatMode1, the same list
                        ' PrepareGridForDisplay builds for row 19.
                        dg_table.Item(19, 1) = Language.Item("PP_VarHeatMode" & Trim(m_objSysFloorHeater.Mode))
                        ' Floor response time is written as stored and limited to 0–999 in
                        ' ValueValidation.
                        dg_table.Item(20, 1) = m_objSysFloorHeater.ResponseTime
                    Case DalnoMex.ControllerType.Platinum5, DalnoMex.ControllerType.PlatinumOptimize1, DalnoMex.ControllerType.PlatinumOptimize2, DalnoMex.ControllerType.Titanium2, DalnoMex.ControllerType.PlatinumM
                        ' Labels rows 0 and 1 only, matching the 2 rows set for these types.
                        For line_num = 0 To m_intTableTotalRows - 1
                            dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                        Next
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                    ' The loop runs to m_intTableTotalRows - 3. With 17 rows it writes
                    ' PP_Set_Points1–15 on rows 0–14, and the Table_Version select below then
                    ' relabels rows 12 onward.
                    Case Else
                        For line_num = 0 To m_intTableTotalRows - 3
                            dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                        Next
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                        dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                        dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                        dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                        dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                        ' Non_Brood_diff sits on row 7 for these types, with the radiant header on
                        ' row 8 and radiant values on rows 9–11.
                        dg_table.Item(7, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                        dg_table.Item(8, 1) = ""
                        dg_table.Item(9, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                        dg_table.Item(10, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                        dg_table.Item(11, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                        '-Variable Heaters
                        dg_table.Item(12, 1) = ""
                        ' Table_Version decides which variable heater fields fill rows 13 onward,
                        ' and whether a mode row is present.
                        Select Case m_objSysVariabletHeaters.Table_Version
                            ' Versions 1 and 2 share the low and high output differentials on rows
                            ' 13 and 14 and the mode text on row 15.
                            Case 1, 2
                                dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                                dg_table.Item(13, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                                dg_table.Item(14, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                                dg_table.Item(15, 0) = Language.Item("Sys_VariableHeaters_Struct.VarHeatMode")
                                dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                                dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                                dg_table.Item(15, 1) = Language.Item("PP_VarHeatMode" & Trim(m_objSysVariabletHeaters.VarHeatMode))
                                ' Exit Select leaves only the Table_Version Select. Version 1
                                ' stops here with no response-time row.
                                If m_objSysVariabletHeaters.Table_Version <> 2 Then Exit Select
                                dg_table.Item(16, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                                dg_table.Item(16, 1) = m_objSysVariabletHeaters.ResponseTime
                            ' Any other table version has no mode row. The program's heat mode
                            ' decides which pair of differentials is shown.
                            Case Else

                                ' Hysteresis mode shows DiffAboveHeat, DiffBelowHeat and
                                ' ResponseTime on rows 13–15, matching the 20 rows set for table
                                ' version 3 in that mode.
                                If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.HystMode Then
                                    dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                                    dg_table.Item(13, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Above_Heat")
                                    dg_table.Item(14, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Below_Heat")
                                    dg_table.Item(15, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                                    dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.DiffAboveHeat)
                                    dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)
                                    dg_table.Item(15, 1) = m_objSysVariabletHeaters.ResponseTime
                                Else
                                    dg_table.Item(12, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                                    dg_table.Item(13, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                                    dg_table.Item(14, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                                    dg_table.Item(13, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                                    dg_table.Item(14, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                                End If

                        End Select
                End Select
            ' Memory versions above 10. Labels come from field-named keys, and the cycle heater
            ' group appears in every non-compact layout.
            Case Else
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        ' Above memory version 10, labels come from struct-field keys rather than
                        ' numbered PP_Set_Points keys. The cycle heater rows sit between the curve
                        ' rows and the radiant rows.
                        dg_table.Item(0, 0) = Language.Item("Sys_TempCurve_Struct.Offset")
                        dg_table.Item(1, 0) = Language.Item("Sys_TempCurve_Struct.Reminder")
                        dg_table.Item(2, 0) = Language.Item("Sys_TempCurve_Struct.Target_Hyst")
                        dg_table.Item(3, 0) = Language.Item("Sys_TempCurve_Struct.Heater_Hyst")
                        dg_table.Item(4, 0) = Language.Item("Sys_TempCurve_Struct.Temp_Comp_Percent")
                        dg_table.Item(5, 0) = Language.Item("Sys_TempCurve_Struct.Fast_Cool_respond")
                        dg_table.Item(6, 0) = Language.Item("Sys_TempCurve_Struct.Min_Heater")
                        ' Row 7 heads the cycle heater group, because Platinum10/8 have no
                        ' Non_Brood_diff row.
                        dg_table.Item(7, 0) = Language.Item("PP_Set_Points.Var_CycleHeater0")
                        dg_table.Item(8, 0) = Language.Item("m_objSysCycleHeater.Low_Diff")
                        dg_table.Item(9, 0) = Language.Item("m_objSysCycleHeater.High_Diff")
                        dg_table.Item(10, 0) = Language.Item("m_objSysCycleHeater.Min_On_Time")
                        dg_table.Item(11, 0) = Language.Item("Sys_Param_Radiant_Header")
                        dg_table.Item(12, 0) = Language.Item("Sys_RadiantHeaters_Struct.Rad_Diff")
                        dg_table.Item(13, 0) = Language.Item("Sys_RadiantHeaters_Struct.High_Rad_Diff")
                        dg_table.Item(14, 0) = Language.Item("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                        dg_table.Item(15, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                        dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                        dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                        dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                        dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                        dg_table.Item(7, 1) = ""
                        ' The cycle heater differentials are shown through DiffToView, while
                        ' Min_On_Time is shown as stored.
                        dg_table.Item(8, 1) = DiffToView(m_objSysCycleHeater.Low_Diff)
                        dg_table.Item(9, 1) = DiffToView(m_objSysCycleHeater.High_Diff)
                        dg_table.Item(10, 1) = m_objSysCycleHeater.Min_On_Time
                        dg_table.Item(11, 1) = ""
                        dg_table.Item(12, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                        dg_table.Item(13, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                        dg_table.Item(14, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                        ' Row 15 heads the variable heater group, so its value is empty.
                        dg_table.Item(15, 1) = ""

                        ' Setpoint mode shows low/high output differentials without response time.
                        ' The other mode shows Diff_Above, Diff_Below and response time for both
                        ' the variable and the floor heater, which is two rows more (23 against
                        ' 21).
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            dg_table.Item(16, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                            dg_table.Item(17, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                            dg_table.Item(18, 0) = Language.Item("m_objSysFloorHeater.Header")
                            dg_table.Item(19, 0) = Language.Item("m_objSysFloorHeater.LowOutputTemperatureDiff")
                            dg_table.Item(20, 0) = Language.Item("m_objSysFloorHeater.HighOutputTemperatureDiff")

                            dg_table.Item(16, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                            dg_table.Item(17, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                            ' Row 18 is the floor heater header in setpoint mode.
                            dg_table.Item(18, 1) = ""
                            dg_table.Item(19, 1) = DiffToView(m_objSysFloorHeater.LowOutputTemperatureDiff)
                            dg_table.Item(20, 1) = DiffToView(m_objSysFloorHeater.HighOutputTemperatureDiff)
                        Else
                            dg_table.Item(16, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Above_Heat")
                            dg_table.Item(17, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Below_Heat")
                            dg_table.Item(18, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")

                            ' Outside setpoint mode the floor header moves to row 19. The floor
                            ' differential rows reuse the variable heater Diff_Above_Heat and
                            ' Diff_Below_Heat label keys.
                            dg_table.Item(19, 0) = Language.Item("m_objSysFloorHeater.Header")
                            dg_table.Item(20, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Above_Heat")
                            dg_table.Item(21, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Below_Heat")
                            dg_table.Item(22, 0) = Language.Item("m_objSysFloorHeater.ResponseTime")

                            dg_table.Item(16, 1) = DiffToView(m_objSysVariabletHeaters.DiffAboveHeat)
                            dg_table.Item(17, 1) = DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)
                            dg_table.Item(18, 1) = m_objSysVariabletHeaters.ResponseTime
                            dg_table.Item(19, 1) = ""
                            dg_table.Item(20, 1) = DiffToView(m_objSysFloorHeater.DiffAboveHeat)
                            dg_table.Item(21, 1) = DiffToView(m_objSysFloorHeater.DiffBelowHeat)
                            dg_table.Item(22, 1) = m_objSysFloorHeater.ResponseTime
                        End If

                    ' Compact types get the two labels PP_Set_Points1 and PP_Set_Points2 and the
                    ' Offset and Reminder values, the same as at versions 8–10.
                    Case DalnoMex.ControllerType.Platinum5, DalnoMex.ControllerType.PlatinumOptimize1, DalnoMex.ControllerType.PlatinumOptimize2, DalnoMex.ControllerType.Titanium2, DalnoMex.ControllerType.PlatinumM
                        For line_num = 0 To m_intTableTotalRows - 1
                            dg_table.Item(line_num, 0) = Language.Item("PP_Set_Points" & CStr(line_num + 1))
                        Next
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                    ' Other types above version 10 keep Non_Brood_diff on row 7, so the cycle,
                    ' radiant and variable heater groups each start one row later than for
                    ' Platinum10/8. There is no floor heater group.
                    Case Else
                        dg_table.Item(0, 0) = Language.Item("Sys_TempCurve_Struct.Offset")
                        dg_table.Item(1, 0) = Language.Item("Sys_TempCurve_Struct.Reminder")
                        dg_table.Item(2, 0) = Language.Item("Sys_TempCurve_Struct.Target_Hyst")
                        dg_table.Item(3, 0) = Language.Item("Sys_TempCurve_Struct.Heater_Hyst")
                        dg_table.Item(4, 0) = Language.Item("Sys_TempCurve_Struct.Temp_Comp_Percent")
                        dg_table.Item(5, 0) = Language.Item("Sys_TempCurve_Struct.Fast_Cool_respond")
                        dg_table.Item(6, 0) = Language.Item("Sys_TempCurve_Struct.Min_Heater")
                        dg_table.Item(7, 0) = Language.Item("Sys_TempCurve_Struct.Non_Brood_diff")
                        dg_table.Item(8, 0) = Language.Item("PP_Set_Points.Var_CycleHeater0")
                        dg_table.Item(9, 0) = Language.Item("m_objSysCycleHeater.Low_Diff")
                        dg_table.Item(10, 0) = Language.Item("m_objSysCycleHeater.High_Diff")
                        dg_table.Item(11, 0) = Language.Item("m_objSysCycleHeater.Min_On_Time")
                        dg_table.Item(12, 0) = Language.Item("Sys_Param_Radiant_Header")
                        dg_table.Item(13, 0) = Language.Item("Sys_RadiantHeaters_Struct.Rad_Diff")
                        dg_table.Item(14, 0) = Language.Item("Sys_RadiantHeaters_Struct.High_Rad_Diff")
                        dg_table.Item(15, 0) = Language.Item("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                        dg_table.Item(16, 0) = Language.Item("PP_Set_Points.Var_Heater0")
                        dg_table.Item(0, 1) = DiffToView(m_structSysTempCurve.Offset)
                        dg_table.Item(1, 1) = DiffToView(m_structSysTempCurve.Reminder)
                        dg_table.Item(2, 1) = DiffToView(m_structSysTempCurve.Target_Hyst)
                        dg_table.Item(3, 1) = DiffToView(m_structSysTempCurve.Heater_Hyst)
                        dg_table.Item(4, 1) = m_structSysTempCurve.Temp_Comp_Percent
                        dg_table.Item(5, 1) = DiffToView(m_structSysTempCurve.Fast_Cool_respond)
                        dg_table.Item(6, 1) = Language.Item("PP_Min_Vent_Combo" & Trim(m_structSysTempCurve.Min_Heater))
                        dg_table.Item(7, 1) = DiffToView(m_structSysTempCurve.Non_Brood_diff)
                        dg_table.Item(8, 1) = ""
                        dg_table.Item(9, 1) = DiffToView(m_objSysCycleHeater.Low_Diff)
                        dg_table.Item(10, 1) = DiffToView(m_objSysCycleHeater.High_Diff)
                        dg_table.Item(11, 1) = m_objSysCycleHeater.Min_On_Time
                        dg_table.Item(12, 1) = ""
                        dg_table.Item(13, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                        dg_table.Item(14, 1) = DiffToView(m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                        dg_table.Item(15, 1) = m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                        dg_table.Item(16, 1) = ""

                        ' Setpoint mode ends at row 18 (19 rows). The other mode adds the response
                        ' time on row 19 (20 rows).
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            dg_table.Item(17, 0) = Language.Item("PP_Set_Points.Var_Heater1")
                            dg_table.Item(18, 0) = Language.Item("PP_Set_Points.Var_Heater2")
                            dg_table.Item(17, 1) = DiffToView(m_objSysVariabletHeaters.LowOutputTemperatureDiff)
                            dg_table.Item(18, 1) = DiffToView(m_objSysVariabletHeaters.HighOutputTemperatureDiff)
                        Else
                            dg_table.Item(17, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Above_Heat")
                            dg_table.Item(18, 0) = Language.Item("Sys_VariableHeaters_Struct.Diff_Below_Heat")
                            dg_table.Item(19, 0) = Language.Item("Sys_VariableHeaters_Struct.ResponseTime")
                            dg_table.Item(17, 1) = DiffToView(m_objSysVariabletHeaters.DiffAboveHeat)
                            dg_table.Item(18, 1) = DiffToView(m_objSysVariabletHeaters.DiffBelowHeat)
                            dg_table.Item(19, 1) = m_objSysVariabletHeaters.ResponseTime
                        End If
                End Select
        End Select

        ' This is called after every cell is filled, so the values ValueValidation restores match
        ' what was displayed.
        Call MyBase.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Reads edited cells back into the structs, using the same layout
    ''' ConvertDataFromStructureToDataTable produced. Combo rows are read from dg_display as a
    ''' number for CByte, other rows from dg_table, and header rows are skipped. Fields absent from
    ''' the current layout keep their previous values and are still sent, because CopyData converts
    ''' every field. AbortTransmit is never set here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Follows the same memory version, controller type, table version and heat mode branches
        ' as ConvertDataFromStructureToDataTable, so each field is read from the row it was
        ' written to.
        Select Case m_intMemoryVersion
            Case 6
                ' DiffToTransmit is applied to every row that ConvertDataFromStructureToDataTable
                ' filled through DiffToView.
                m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                ' CByte throws OverflowException above 255 or on non-numeric text. ValueValidation
                ' keeps this row within 0–30 and the ignition time within 0–240.
                m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                ' Min_Heater gets the drop-down entry index, so it maps back to the
                ' PP_Min_Vent_Combo key with that number.
                m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))
                ' Row 7 is a header and is skipped; the radiant fields come from rows 8–10.
                m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(8, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(10, 1))
                '-Variable Heaters
                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(12, 1))
                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                m_objSysVariabletHeaters.VarHeatMode = CByte(dg_display.Item(14, 1))
                ' CShort accepts values up to 32767; the 0–999 limit in ValueValidation keeps the
                ' response time within that.
                m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(15, 1))
            ' Versions 0–5 and 7 include Non_Brood_diff on row 7, so the radiant rows start at 9
            ' after the row 8 header.
            Case 0 To 5, 7
               
                    m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                    m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                    m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                    m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                    m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                    m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))
                m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))

                m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(10, 1))
                m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(11, 1))
                '-Variable Heaters
                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                m_objSysVariabletHeaters.VarHeatMode = CByte(dg_display.Item(15, 1))
                ' With any table version other than 2 there is no row 16, and ResponseTime keeps
                ' its previous value.
                If m_objSysVariabletHeaters.Table_Version = 2 Then
                    m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(16, 1))
                End If

            ' Versions 8 to 10, split by controller type as in
            ' ConvertDataFromStructureToDataTable.
            Case 8 To 10
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))
                        ' Header row 7 is skipped; the radiant values come from rows 8–10.
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(8, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(10, 1))
                        '-Variable Heaters
                        m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(12, 1))
                        m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                        m_objSysVariabletHeaters.VarHeatMode = CByte(dg_display.Item(14, 1))
                        m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(15, 1))
                        '-Floor  Heaters
                        m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(17, 1))
                        m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(18, 1))
                        ' The floor heater mode is read from dg_display as the drop-down index,
                        ' like the other combo rows.
                        m_objSysFloorHeater.Mode = CByte(dg_display.Item(19, 1))
                        ' Floor response time comes from row 20, limited to 0–999 by
                        ' ValueValidation before it reaches CShort.
                        m_objSysFloorHeater.ResponseTime = CShort(dg_table.Item(20, 1))

                    ' Only Offset and Reminder are edited for these types; Target_Hyst,
                    ' Heater_Hyst and the rest keep whatever they already held.
                    Case DalnoMex.ControllerType.Platinum5, DalnoMex.ControllerType.PlatinumOptimize1, DalnoMex.ControllerType.PlatinumOptimize2, DalnoMex.ControllerType.Titanium2, DalnoMex.ControllerType.PlatinumM
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))

                    ' Other types at versions 8–10 read Non_Brood_diff from row 7, skip header row
                    ' 8, and read the radiant values from rows 9–11.
                    Case Else
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))
                        m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))

                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(10, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(11, 1))
                        '-Variable Heaters
                        Select Case m_objSysVariabletHeaters.Table_Version
                            ' Version 1 has no response-time row, so ResponseTime keeps its
                            ' previous value.
                            Case 1
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                m_objSysVariabletHeaters.VarHeatMode = CByte(dg_display.Item(15, 1))
                            Case 2
                                m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                m_objSysVariabletHeaters.VarHeatMode = CByte(dg_display.Item(15, 1))
                                m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(16, 1))
                            Case Else
                                ' In hysteresis mode rows 13–15 hold DiffAboveHeat, DiffBelowHeat
                                ' and ResponseTime instead of the output differentials.
                                If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.HystMode Then
                                    m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(13, 1))
                                    m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(14, 1))
                                    m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(15, 1))
                                Else
                                    m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(13, 1))
                                    m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(14, 1))
                                End If
                        End Select
                End Select
            ' Versions above 10 add the cycle heater fields and drop the mode combos, so the only
            ' CByte from dg_display is Min_Heater.
            Case Else
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))

                        ' Header row 7 is skipped; the cycle heater values come from rows 8–10.
                        m_objSysCycleHeater.Low_Diff = DiffToTransmit(dg_table.Item(8, 1))
                        m_objSysCycleHeater.High_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        ' Min_On_Time is read with CInt; its row is limited to 0–999.
                        m_objSysCycleHeater.Min_On_Time = CInt(dg_table.Item(10, 1))


                        ' Header row 11 is skipped; the radiant values are on rows 12–14, and row
                        ' 15 is the variable heater header.
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(12, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(13, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(14, 1))
                        '-Variable Heaters
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(16, 1))
                            m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(17, 1))
                            '-Floor  Heaters
                            m_objSysFloorHeater.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(19, 1))
                            m_objSysFloorHeater.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(20, 1))
                        Else
                            ' Outside setpoint mode the variable heater uses rows 16–18. Row 19 is
                            ' the floor header, and the floor values are on rows 20–22.
                            m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(16, 1))
                            m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(17, 1))
                            m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(18, 1))
                            '-Floor  Heaters
                            m_objSysFloorHeater.DiffAboveHeat = DiffToTransmit(dg_table.Item(20, 1))
                            m_objSysFloorHeater.DiffBelowHeat = DiffToTransmit(dg_table.Item(21, 1))
                            m_objSysFloorHeater.ResponseTime = CShort(dg_table.Item(22, 1))
                        End If

                    Case DalnoMex.ControllerType.Platinum5, DalnoMex.ControllerType.PlatinumOptimize1, DalnoMex.ControllerType.PlatinumOptimize2, DalnoMex.ControllerType.Titanium2, DalnoMex.ControllerType.PlatinumM
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))

                    ' Other types above version 10 read Non_Brood_diff from row 7 and skip the
                    ' header rows 8, 12 and 16. They leave every floor heater field as it was.
                    Case Else
                        m_structSysTempCurve.Offset = DiffToTransmit(dg_table.Item(0, 1))
                        m_structSysTempCurve.Reminder = DiffToTransmit(dg_table.Item(1, 1))
                        m_structSysTempCurve.Target_Hyst = DiffToTransmit(dg_table.Item(2, 1))
                        m_structSysTempCurve.Heater_Hyst = DiffToTransmit(dg_table.Item(3, 1))
                        m_structSysTempCurve.Temp_Comp_Percent = CByte(dg_table.Item(4, 1))
                        m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(dg_table.Item(5, 1))
                        m_structSysTempCurve.Min_Heater = CByte(dg_display.Item(6, 1))
                        m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table.Item(7, 1))

                        ' The cycle heater values come from rows 9–11, one row later than for
                        ' Platinum10/8.
                        m_objSysCycleHeater.Low_Diff = DiffToTransmit(dg_table.Item(9, 1))
                        m_objSysCycleHeater.High_Diff = DiffToTransmit(dg_table.Item(10, 1))
                        m_objSysCycleHeater.Min_On_Time = CInt(dg_table.Item(11, 1))

                        m_objSysRadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(dg_table.Item(13, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(dg_table.Item(14, 1))
                        m_objSysRadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(dg_table.Item(15, 1))
                        '-Variable Heaters
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            m_objSysVariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(dg_table.Item(17, 1))
                            m_objSysVariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(dg_table.Item(18, 1))
                        Else
                            m_objSysVariabletHeaters.DiffAboveHeat = DiffToTransmit(dg_table.Item(17, 1))
                            m_objSysVariabletHeaters.DiffBelowHeat = DiffToTransmit(dg_table.Item(18, 1))
                            m_objSysVariabletHeaters.ResponseTime = CShort(dg_table.Item(19, 1))
                        End If
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Checks one edited cell against the range for its row in the current layout. An empty,
    ''' non-numeric or out-of-range entry is replaced by the last accepted value from help_array. An
    ''' accepted entry becomes the new value to restore. Combo rows return before any check.
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' Rows that match no case below keep Min and Max at 0 for the final range check.
        Dim Min As Object = 0
        Dim Max As Object = 0
        Dim temp As Object
        ' temp keeps the cell content exactly as entered. Every later check and the final
        ' help_array update use it, even after a paired row has been changed.
        temp = dg_table.Item(row_num, col_num)

        ' This first select only decides which rows are combo cells and skips them. The limits are
        ' chosen in the second select further down.
        Select Case m_intMemoryVersion
            Case 6
                ' Row 6 (Min_Heater) and row 14 (variable heater mode) are combo cells filled from
                ' a fixed list, so they are not range-checked.
                If row_num = 6 Or row_num = 14 Then Exit Sub
            Case 0 To 5, 7
                ' Versions 0–5 and 7 have their heat-mode combo one row later, on row 15.
                If row_num = 6 Or row_num = 15 Then Exit Sub
            ' Memory versions 8 and above, split by controller type.
            Case Else
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        Select Case m_intMemoryVersion
                            ' At versions 8–10, Platinum10/8 have three combos: Min_Heater (row
                            ' 6), variable heater mode (row 14) and floor heater mode (row 19).
                            Case 8 To 10
                                ' Rows 6, 14 and 19 are the Min_Heater, variable heater mode and
                                ' floor heater mode combos.
                                If row_num = 6 Or row_num = 14 Or row_num = 19 Then Exit Sub
                            Case Else
                                ' Above version 10 these layouts have no mode combos, so only row
                                ' 6 is skipped.
                                If row_num = 6 Then Exit Sub
                        End Select
                    ' Every other controller type, compact ones included, takes its combo rows
                    ' from the variable heater Table_Version.
                    Case Else
                        Select Case m_objSysVariabletHeaters.Table_Version
                            Case 1, 2
                                ' For table versions 1 and 2, row 15 is the heat-mode combo. For
                                ' other versions row 15 is not a combo and goes through the
                                ' numeric check.
                                If row_num = 6 Or row_num = 15 Then Exit Sub
                            Case Else
                                ' Table version 3 has no mode combo, so only row 6 is skipped.
                                If row_num = 6 Then Exit Sub
                        End Select
                End Select
        End Select

        ' An empty cell is not read as 0; it gets the last accepted value back.
        If temp.ToString() = "" Then
            ' help_array holds the value from the last fill or the last accepted edit, so the cell
            ' goes back to that text.
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Both CheckMinus and IsNumeric must pass. Otherwise the previous value is restored
        ' without a message.
        If (Utilities.CheckMinus(temp) = False Or IsNumeric(temp) = False) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Picks Min and Max for the edited row with the same branching as the layouts. Any row not
        ' listed keeps Min and Max at 0.
        Select Case m_intMemoryVersion
            Case 6
                Select Case row_num
                    Case 0
                        ' The limits go through DiffToView just like the values
                        ' ConvertDataFromStructureToDataTable shows, so they compare in the same
                        ' form as the cell text. Rows shown without DiffToView (percent, times)
                        ' use raw limits.
                        Min = DiffToView(-5.5)
                        Max = DiffToView(5.5)
                    Case 1
                        Min = DiffToView(0)
                        Max = DiffToView(55)
                    Case 2
                        Min = DiffToView(0.2)
                        Max = DiffToView(2)
                    Case 3
                        Min = DiffToView(0.2)
                        Max = DiffToView(10)
                    Case 4
                        ' Row 4 is shown without DiffToView, so its limits are plain numbers: an
                        ' entry of 31 is rejected and 30 is accepted.
                        Min = 0
                        Max = 30
                    Case 5
                        Min = DiffToView(0.5)
                        Max = DiffToView(10)
                    ' In version 6 the radiant rows are 8–10: Rad_Diff −20 to 10, High_Rad_Diff 0
                    ' to 10, and ignition time 0 to 240.
                    Case 8
                        Min = DiffToView(-20)
                        Max = DiffToView(10)
                    Case 9
                        Min = DiffToView(0)
                        Max = DiffToView(10)
                    Case 10
                        Min = 0
                        Max = 240

                    Case 12
                        Min = DiffToView(0.5)
                        Max = DiffToView(18)
                        ' Paired low/high differential. When a valid low value exceeds the high
                        ' value in the next row, the high cell is raised to match and also becomes
                        ' that row's restore value. Example: low 3.0 with high 2.5 sets the high
                        ' cell to "3.0".
                        If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                            ' Val reads the leading number of each cell's text, so the low and
                            ' high cells are compared as numbers rather than as strings.
                            If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                ' The raised high value is written with one decimal place,
                                ' matching the "{0:0.0}" format of that row.
                                dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                ' Updating help_array here means a later rejected edit of the high
                                ' cell restores the raised value, not the older one.
                                help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                            End If
                        End If
                    Case 13
                        ' The high differential may not go below the low one in the row above,
                        ' because that cell's value is used as the minimum.
                        Min = dg_table.Item(row_num - 1, col_num)
                        Max = DiffToView(18)

                    ' Row 15 is the response time in version 6, limited to 0–999, which also keeps
                    ' it within the CShort conversion in UpdateStruct.
                    Case 15
                        Min = 0
                        Max = 999
                    ' Header rows 7 and 11 end here and are checked against the initial Min and
                    ' Max of 0.
                    Case Else
                        'do nothing
                End Select

            ' Versions 0–5 and 7 share the limits of rows 0–5. Row 7 is Non_Brood_diff, and the
            ' later groups sit one row lower than in version 6.
            Case 0 To 5, 7
                Select Case row_num
                    Case 0
                        Min = DiffToView(-5.5)
                        Max = DiffToView(5.5)
                    Case 1
                        Min = DiffToView(0)
                        Max = DiffToView(55)
                    Case 2
                        Min = DiffToView(0.2)
                        Max = DiffToView(2)
                    Case 3
                        Min = DiffToView(0.2)
                        Max = DiffToView(10)
                    Case 4
                        Min = 0
                        Max = 30
                    Case 5
                        Min = DiffToView(0.5)
                        Max = DiffToView(10)
                    Case 7

                        ' Non_Brood_diff allows −55.5 to 10 in shown units.
                        Min = DiffToView(-55.5)
                        Max = DiffToView(10)
                    Case 9
                        Min = DiffToView(-20)
                        Max = DiffToView(10)
                    Case 10
                        Min = DiffToView(0)
                        Max = DiffToView(10)
                    Case 11
                        Min = 0
                        Max = 240
                    ' Rows 13 and 14 form the variable heater low/high pair, with the same
                    ' raise-the-high-cell rule as version 6.
                    Case 13
                        Min = DiffToView(0.5)
                        Max = DiffToView(18)
                        If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                            If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                            End If
                        End If
                    Case 14
                        Min = dg_table.Item(row_num - 1, col_num)
                        Max = DiffToView(18)
                    ' Row 16 exists only for table version 2. It is limited to 0–999.
                    Case 16
                        Min = 0
                        Max = 999
                    Case Else
                End Select

            Case 8 To 10
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8
                        Select Case row_num
                            Case 0
                                Min = DiffToView(-5.5)
                                Max = DiffToView(5.5)
                            Case 1
                                Min = DiffToView(0)
                                Max = DiffToView(55)
                            Case 2
                                Min = DiffToView(0.2)
                                Max = DiffToView(2)
                            Case 3
                                Min = DiffToView(0.2)
                                Max = DiffToView(10)
                            Case 4
                                Min = 0
                                Max = 30
                            Case 5
                                Min = DiffToView(0.5)
                                Max = DiffToView(10)
                            Case 8
                                Min = DiffToView(-20)
                                Max = DiffToView(10)
                            Case 9
                                Min = DiffToView(0)
                                Max = DiffToView(10)
                            Case 10
                                Min = 0
                                Max = 240
                            ' Row 12 is the variable heater low differential and row 17 the floor
                            ' heater low differential. Each raises the cell below it when it
                            ' becomes larger than that cell.
                            Case 12, 17
                                Min = DiffToView(0.5)
                                Max = DiffToView(18)
                                If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                                    If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                        dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                        help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                                    End If
                                End If
                            ' Rows 13 and 18 use the cell above as their minimum, so a high value
                            ' below its low value is rejected.
                            Case 13, 18
                                Min = dg_table.Item(row_num - 1, col_num)
                                Max = DiffToView(18)
                            ' Rows 15 and 20 are the variable and floor heater response times,
                            ' each limited to 0–999.
                            Case 15, 20
                                Min = 0
                                Max = 999
                            Case Else
                                'do nothing
                        End Select

                    ' For other types at versions 8–10, the first select sets limits for rows
                    ' 0–11. The Table_Version select then sets them for the variable heater rows
                    ' 13 and up.
                    Case Else
                        Select Case row_num
                            Case 0
                                Min = DiffToView(-5.5)
                                Max = DiffToView(5.5)
                            Case 1
                                Min = DiffToView(0)
                                Max = DiffToView(55)
                            Case 2
                                Min = DiffToView(0.2)
                                Max = DiffToView(2)
                            Case 3
                                Min = DiffToView(0.2)
                                Max = DiffToView(10)
                            Case 4
                                Min = 0
                                Max = 30
                            Case 5
                                Min = DiffToView(0.5)
                                Max = DiffToView(10)
                            Case 7
                                Min = DiffToView(-55.5)
                                Max = DiffToView(10)
                            Case 9
                                Min = DiffToView(-20)
                                Max = DiffToView(10)
                            Case 10
                                Min = DiffToView(0)
                                Max = DiffToView(10)
                            Case 11
                                Min = 0
                                Max = 240
                            Case Else
                        End Select

                        ' This second select changes Min and Max only for the rows it lists, so
                        ' the values chosen above for rows 0–11 stay in place.
                        Select Case m_objSysVariabletHeaters.Table_Version
                            Case 1, 2
                                Select Case row_num
                                    Case 13
                                        Min = DiffToView(0.5)
                                        Max = DiffToView(18)
                                        If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                                            If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                                dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                                help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                                            End If
                                        End If
                                    Case 14
                                        Min = dg_table.Item(row_num - 1, col_num)
                                        Max = DiffToView(18)
                                    ' Row 16 is the response time for table versions 1 and 2. For
                                    ' version 1 that row is not shown.
                                    Case 16
                                        Min = 0
                                        Max = 999
                                    Case Else
                                        'do nothing
                                End Select
                            Case Else
                                Select Case row_num
                                    ' For table version 3, rows 13 and 14 keep the low/high pair
                                    ' rule in both heat modes, including hysteresis mode, where
                                    ' they hold DiffAboveHeat and DiffBelowHeat.
                                    Case 13
                                        Min = DiffToView(0.5)
                                        Max = DiffToView(18)
                                        If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                                            If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                                dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                                help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                                            End If
                                        End If
                                    Case 14
                                        Min = dg_table.Item(row_num - 1, col_num)
                                        Max = DiffToView(18)
                                    ' Row 15 is the response time in hysteresis mode and is
                                    ' limited to 0–999.
                                    Case 15
                                        Min = 0
                                        Max = 999
                                    Case Else
                                        'do nothing
                                End Select
                        End Select


                End Select
            ' Above memory version 10, the limits follow the cycle heater layout. The first select
            ' covers the fixed rows, and a heat-mode select covers the rows after the variable
            ' heater header.
            Case Else
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Platinum10, DalnoMex.ControllerType.Platinum8

                        Select Case row_num
                            Case 0
                                Min = DiffToView(-5.5)
                                Max = DiffToView(5.5)
                            Case 1
                                Min = DiffToView(0)
                                Max = DiffToView(55)
                            Case 2
                                Min = DiffToView(0.2)
                                Max = DiffToView(2)
                            Case 3
                                Min = DiffToView(0.2)
                                Max = DiffToView(10)
                            Case 4
                                Min = 0
                                Max = 30
                            Case 5
                                Min = DiffToView(0.5)
                                Max = DiffToView(10)
                            ' Row 8 is the cycle heater low differential, 0.5 to 18 in shown
                            ' units.
                            Case 8
                                Min = DiffToView(0.5)
                                Max = DiffToView(18)
                            Case 9
                                ' The high cycle heater differential may not be below the low one
                                ' in row 8. Unlike the variable heater pair, the high row is not
                                ' raised automatically when the low one is changed.
                                Min = Val(dg_table.Item(row_num - 1, col_num))
                                Max = DiffToView(18)
                            Case 10
                                Min = 0
                                Max = 999

                            ' The radiant rows are 12–14 here, with the same limits as in the
                            ' older layouts: −20 to 10, 0 to 10 and 0 to 240.
                            Case 12
                                Min = DiffToView(-20)
                                Max = DiffToView(10)
                            Case 13
                                Min = DiffToView(0)
                                Max = DiffToView(10)
                            Case 14
                                Min = 0
                                Max = 240
                            Case Else

                        End Select

                        ' Setpoint mode pairs rows 16/17 (variable heater) and rows 19/20 (floor
                        ' heater). In each pair the low row raises the high row when needed.
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            Select Case row_num
                                Case 16, 19
                                    Min = DiffToView(0.5)
                                    Max = DiffToView(18)
                                    If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                                        If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                            dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                            help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                                        End If
                                    End If
                                Case 17, 20
                                    Min = dg_table.Item(row_num - 1, col_num)
                                    Max = DiffToView(18)
                                Case Else
                            End Select
                        Else
                            Select Case row_num
                                ' In this mode the above and below differentials are checked
                                ' separately, and no ordering between them is enforced.
                                Case 16, 17, 20, 21
                                    Min = DiffToView(0.5)
                                    Max = DiffToView(18)
                                ' Rows 18 and 22 are the variable and floor response times. In
                                ' this layout they are limited to 0–240, rather than 0–999.
                                Case 18, 22
                                    Min = 0
                                    Max = 240
                                Case Else
                            End Select
                        End If
                    ' Other types above version 10 have Non_Brood_diff on row 7, cycle heater rows
                    ' 9–11, radiant rows 13–15 and variable heater rows from 17.
                    Case Else
                        Select Case row_num
                            Case 0
                                Min = DiffToView(-5.5)
                                Max = DiffToView(5.5)
                            Case 1
                                Min = DiffToView(0)
                                Max = DiffToView(55)
                            Case 2
                                Min = DiffToView(0.2)
                                Max = DiffToView(2)
                            Case 3
                                Min = DiffToView(0.2)
                                Max = DiffToView(10)
                            Case 4
                                Min = 0
                                Max = 30
                            Case 5
                                Min = DiffToView(0.5)
                                Max = DiffToView(10)
                            Case 7
                                Min = DiffToView(-55.5)
                                Max = DiffToView(10)
                            Case 9
                                Min = DiffToView(0.5)
                                Max = DiffToView(18)
                            Case 10
                                ' Row 10, the cycle heater high differential, takes its minimum
                                ' from the numeric value of row 9.
                                Min = Val(dg_table.Item(row_num - 1, col_num))
                                Max = DiffToView(18)
                            Case 11
                                Min = 0
                                Max = 999
                            Case 13
                                Min = DiffToView(-20)
                                Max = DiffToView(10)
                            Case 14
                                Min = DiffToView(0)
                                Max = DiffToView(10)
                            Case 15
                                Min = 0
                                Max = 240
                            Case Else

                        End Select

                        ' In setpoint mode only rows 17 and 18 follow, as a low/high pair with the
                        ' raise rule.
                        If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.SetpointMode Then
                            Select Case row_num
                                Case 17
                                    Min = DiffToView(0.5)
                                    Max = DiffToView(18)
                                    If Utilities.CheckMinMaxValue(temp, Min, Max) Then
                                        If (Val(dg_table.Item(row_num, col_num)) > Val(dg_table.Item(row_num + 1, col_num))) Then
                                            dg_table.Item(row_num + 1, col_num) = String.Format("{0:0.0}", Val(dg_table.Item(row_num, col_num))) 'update next value
                                            help_array(row_num + 1, col_num) = dg_table.Item(row_num + 1, col_num)
                                        End If
                                    End If
                                Case 18
                                    Min = dg_table.Item(row_num - 1, col_num)
                                    Max = DiffToView(18)
                                Case Else
                            End Select
                        Else
                            ' Outside setpoint mode, rows 17 and 18 are checked on their own
                            ' ranges, and row 19 is the response time, limited to 0–999.
                            Select Case row_num
                                Case 17, 18
                                    Min = DiffToView(0.5)
                                    Max = DiffToView(18)
                                Case 19

                                    Min = 0
                                    Max = 999
                                Case Else
                            End Select

                        End If
                End Select
        End Select


        ' Out of range: show the limits, restore the previous value and leave help_array
        ' unchanged.
        If Utilities.CheckMinMaxValue(temp, Min, Max) = False Then
            ' The message takes its text from the PP_Message5 language key and shows the Min and
            ' Max that were just chosen.
            Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), Min, Max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Only an accepted value becomes the new restore point.
        help_array(row_num, col_num) = temp
    End Sub
    ''' <summary>
    ''' Passes the current Reminder back to the caller through the ByRef argument.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef temp_reminder As Single)
        temp_reminder = m_structSysTempCurve.Reminder
    End Sub
End Class
