' Keeps the controller's control-mode settings as a structure of single bytes. It moves them to
' and from the transfer buffer and shows them in a two-column grid whose rows depend on the
' winter/summer vent mode and on the memory version. ControlMode picks the object reference to
' create from the controller type and fills the heat-mode names; ControlModeBroiler supplies the
' byte layout, the grid rows and their combo options. Data flows buffer → structure
' (CopyDataForReceive), structure → grid text (ConvertDataFromStructureToDataTable), grid
' selections → structure (UpdateStruct) and structure → buffer (CopyDataForTransmit). Grid rows
' are matched only by position, so all four grid methods must agree on what each row holds.
Imports DalnoMex.Language
Imports System.Windows.Forms

''' <summary>
''' Base for the control-mode tables; holds the structure and the heat-mode name list that the
''' derived class reads and writes.
''' </summary>
Public Class ControlMode
    Inherits cPlatinumTableFactoryWrapper


    ''' <summary>
    ''' Filled from the buffer on receive and from the grid on update; fields that the current
    ''' mode's rows do not edit keep their last received value.
    ''' </summary>
    Protected m_structControlMode As ControlMode_Struct
    ''' <summary>
    ''' A name's position in this list is the VarHeatMode byte. The names are shown uppercased as
    ''' they are, without a Language lookup.
    ''' </summary>
    Protected HeatModeStrings As New List(Of String)
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub


    Public Overrides Function CreateTable(ByVal TablePreferncesSet As Object) As SolnoLio.cTable
        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Both pig controller types get the pigs reference; every other controller type gets the
        ' broiler one.
        Select Case PlatinumType
            Case DalnoMex.ControllerType.Platinum_pig_no_AL, DalnoMex.ControllerType.Platinum_pig : m_objActiveObject = CType(CreateObjectReference("ControlModePigs", False, True), SolnoLio.cPlatinumTable)
            Case Else : m_objActiveObject = CType(CreateObjectReference("ControlModeBroiler", False, True), SolnoLio.cPlatinumTable)
        End Select

        ' Versions 1–18 get two names, so VarHeatMode may be 0 or 1; any other version also gets
        ' "Linear Valve" at index 2. This fill appends without clearing first.
        Select Case MemoryVersion
            Case 1 To 18
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear"})
            Case Else
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear", "Linear Valve"})
        End Select

        Return m_objActiveObject
    End Function
    ''' <summary>
    ''' Nine byte fields; the buffer order differs from this declaration order (VarHeatMode goes on
    ''' the wire before Empty_House), see the copy routines.
    ''' </summary>
    Protected Structure ControlMode_Struct
        Public House_Mode As Byte
        Public Temp_Curve As Byte
        Public Min_Vent As Byte
        Public Ntrl_Vent As Byte
        Public Tunnel As Byte
        Public Min_Max As Byte
        Public Empty_House As Byte
        Public VarHeatMode As Byte
        Public Heat_Cycle As Byte
    End Structure
End Class


Public Class ControlModeBroiler
    Inherits ControlMode
    ''' <summary>
    ''' Language keys whose position equals the Min_Max byte: 0 → by days, 1 → by time, 2 → soft
    ''' min.
    ''' </summary>
    Protected LevelControlStrings As New List(Of String)({"LevelControlByDays", "LevelControlByTime", "LevelControlSoftMin"})
    Private Level_Control As List(Of DalnoMex.LevelControl)
    ''' <summary>
    ''' Indexes Level_Control with the raw Min_Max byte, so a byte at or beyond the list's count
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property MinMaxLevel As DalnoMex.LevelControl
        Get
            Return Level_Control(m_structControlMode.Min_Max)
        End Get
    End Property
    ''' <summary>
    ''' The raw Empty_House byte; the grid offers only two choices for it, 0 and 1.
    ''' </summary>
    Public ReadOnly Property EmptyHouseMode As Byte
        Get
            Return m_structControlMode.Empty_House
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Clearing first keeps repeated initialization from appending the names again and doubling
        ' the heat-mode combo options.
        HeatModeStrings.Clear()
        Select Case MemoryVersion
            Case 1 To 18
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear"})
            Case Else
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear", "Linear Valve"})
        End Select
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' The same index is passed to each call, so the fields take consecutive positions from 1
        ' in exactly this order.
        Dim index As Integer = 1
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.House_Mode, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Temp_Curve, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Min_Vent, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Ntrl_Vent, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Tunnel, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Min_Max, m_enumDataDirection, index)

        ' Example: version 10 moves 7 bytes (House_Mode, Temp_Curve, Min_Vent, Ntrl_Vent, Tunnel,
        ' Min_Max, Empty_House). Version 11 moves 9 bytes, with VarHeatMode 7th and Heat_Cycle
        ' last. CopyDataForTransmit must keep the same order.
        If MemoryVersion >= 11 Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.VarHeatMode, m_enumDataDirection, index)
        End If

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Empty_House, m_enumDataDirection, index)

        If MemoryVersion >= 11 Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Heat_Cycle, m_enumDataDirection, index)
        End If

    End Sub

    ''' <summary>
    ''' Sets up editors and combo options for column 1. Each successive ComboCellList assignment to
    ''' the same cell builds its option list in order, so an option's position is the byte
    ''' UpdateStruct later stores. Always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Column 0 holds the captions written by ConvertDataFromStructureToDataTable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Winter Then
            Select Case MemoryVersion
                Case 1 To 10
                    ' In winter every row is a selection, so the whole value column becomes combo
                    ' cells.
                    dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
                    ' Row 0 option 0 is PP_CONTROL_MODE6, then PP_CONTROL_MODE11 upward. Example:
                    ' m_intGrowingZone 4 gives MODE6, MODE11, MODE12, MODE13, so House_Mode 2
                    ' selects MODE12. With m_intGrowingZone 1 or less the loop adds nothing and
                    ' only option 0 remains.
                    dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE6")
                    For index As Integer = 1 To (m_intGrowingZone - 1)
                        dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE1" & index)
                    Next
                    ' Row 1 order (MODE14, MODE15) matches the Empty_House + 4 key built in the
                    ' conversion: 0 → MODE14, 1 → MODE15.
                    dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE14")
                    dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE15")
                    ' Row 2: option 0 is PP_CONTROL_MODE10, option 1 PP_On_Off1; the conversion
                    ' shows MODE10 only for a zero byte.
                    dg_display.ComboCellList(2, 1) = Language("PP_CONTROL_MODE10")
                    dg_display.ComboCellList(2, 1) = Language("PP_On_Off1")
                    ' Row 3 lists the level-control texts uppercased, in LevelControlStrings
                    ' order, matching the Min_Max index.
                    For Each str As String In LevelControlStrings
                        dg_display.ComboCellList(3, 1) = Language(str).ToString.ToUpper
                    Next
                ' Versions 11 and up add row 4 (Heat_Cycle) and row 5 (VarHeatMode), the two bytes
                ' only those versions carry in the buffer.
                Case Else
                    dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE6")
                    For index As Integer = 1 To (m_intGrowingZone - 1)
                        dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE1" & index)
                    Next
                    dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE14")
                    dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE15")
                    dg_display.ComboCellList(2, 1) = Language("PP_CONTROL_MODE10")
                    dg_display.ComboCellList(2, 1) = Language("PP_On_Off1")
                    For Each str As String In LevelControlStrings
                        dg_display.ComboCellList(3, 1) = Language(str).ToString.ToUpper
                    Next
                    ' Heat_Cycle 0 and 1 map to PP_Yes_No0 and PP_Yes_No1, the same keys the
                    ' conversion builds from the byte.
                    dg_display.ComboCellList(4, 1) = Language("PP_Yes_No0")
                    dg_display.ComboCellList(4, 1) = Language("PP_Yes_No1")
                    ' Two or three options, depending on how HeatModeStrings was filled for the
                    ' memory version.
                    For index As Integer = 0 To HeatModeStrings.Count - 1
                        dg_display.ComboCellList(5, 1) = HeatModeStrings(index).ToString.ToUpper
                    Next
            End Select
        Else 'SUMMER
            ' When natural or tunnel ventilation is off, only rows 0–3 become combo cells, and row
            ' 4 becomes one only if tunnel is on. Otherwise the whole column does.
            If (m_objProgramSetup.NaturalVentilation = DalnoMex.YES_NO.NO_) Or (m_objProgramSetup.TunnelVentilation = DalnoMex.YES_NO.NO_) Then
                dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
                If m_objProgramSetup.TunnelVentilation = DalnoMex.YES_NO.YES_ Then
                    dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
                End If
            Else
                dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
            End If

            dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE6")
            For index As Integer = 1 To (m_intGrowingZone - 1)
                dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE1" & index)
            Next
            dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE14")
            dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE15")
            dg_display.ComboCellList(2, 1) = Language("PP_CONTROL_MODE10")
            dg_display.ComboCellList(2, 1) = Language("PP_On_Off1")
            ' Row 3 holds Min_Vent in summer and offers the same two options as row 2.
            dg_display.ComboCellList(3, 1) = Language("PP_CONTROL_MODE10")
            dg_display.ComboCellList(3, 1) = Language("PP_On_Off1")
            ' Tunnel options MODE7 and MODE8 match the Tunnel + 7 key: 0 → MODE7, 1 → MODE8.
            ' Without tunnel ventilation the row is locked, which agrees with UpdateStruct leaving
            ' Tunnel untouched.
            If m_objProgramSetup.TunnelVentilation = DalnoMex.YES_NO.YES_ Then
                dg_display.ComboCellList(4, 1) = Language("PP_CONTROL_MODE7")
                dg_display.ComboCellList(4, 1) = Language("PP_CONTROL_MODE8")
            Else
                dg_display.TheDataGrid.Rows(4).Cells(1).ReadOnly = True
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' The row counts must match the rows that the conversion fills and UpdateStruct reads: winter
    ''' 4 (versions 1–10) or 6, summer always 5.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Winter Then
            Select Case MemoryVersion
                Case 1 To 10
                    m_intTableTotalRows = 4
                Case Else
                    m_intTableTotalRows = 6
            End Select
        Else
            m_intTableTotalRows = 5
        End If
    End Sub
    ''' <summary>
    ''' Writes captions into column 0 and the text for each stored byte into column 1, using the
    ''' same keys as the combo options so the displayed text matches an option.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Integer

        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Winter Then
            Select Case MemoryVersion
                Case 1 To 10
                    For index = 1 To 4
                        ' Winter captions use the PP_P_CONTROL_MODE_CAP keys, row r getting
                        ' caption r + 1.
                        dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP" & index), index - 1, 0)
                    Next

                    ' A House_Mode of 0 has its own key; any other value n becomes
                    ' PP_CONTROL_MODE1n, e.g. 3 → PP_CONTROL_MODE13.
                    If m_structControlMode.House_Mode = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                    Else
                        dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.House_Mode), 0, 1)
                    End If
                    ' The offset turns Empty_House 0 into PP_CONTROL_MODE14 and 1 into
                    ' PP_CONTROL_MODE15.
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & (m_structControlMode.Empty_House + 4)), 1, 1)

                    If m_structControlMode.Temp_Curve = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                    Else
                        dg_table.AddData(Language("PP_On_Off1"), 2, 1)
                    End If
                    ' Min_Max selects the level-control key directly; a byte of 3 or more throws
                    ' ArgumentOutOfRangeException.
                    dg_table.AddData(Language(LevelControlStrings(m_structControlMode.Min_Max)).ToString.ToUpper, 3, 1)

                Case Else
                    For index = 1 To 6
                        dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP" & index), index - 1, 0)
                    Next

                    If m_structControlMode.House_Mode = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                    Else
                        dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.House_Mode), 0, 1)
                    End If
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & (m_structControlMode.Empty_House + 4)), 1, 1)

                    If m_structControlMode.Temp_Curve = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                    Else
                        dg_table.AddData(Language("PP_On_Off1"), 2, 1)
                    End If
                    dg_table.AddData(Language(LevelControlStrings(m_structControlMode.Min_Max)).ToString.ToUpper, 3, 1)
                    ' Builds PP_Yes_No0 or PP_Yes_No1 from the Heat_Cycle byte.
                    dg_table.AddData(Language("PP_Yes_No" & m_structControlMode.Heat_Cycle), 4, 1)
                    ' VarHeatMode indexes HeatModeStrings directly: 2 needs the three-name list of
                    ' versions 19 and up, and any larger value throws.
                    dg_table.AddData(HeatModeStrings(m_structControlMode.VarHeatMode).ToString.ToUpper, 5, 1)
            End Select
        Else
            ' Both summer branches write the same rows. Captions are CAP1–CAP4 for rows 0–3 and
            ' CAP6 for row 4, skipping CAP5.
            Select Case MemoryVersion
                Case 1 To 10
                    For index = 1 To 4
                        dg_table.AddData(Language("PP_CONTROL_MODE_CAP" & index), index - 1, 0)
                    Next
                    dg_table.AddData(Language("PP_CONTROL_MODE_CAP6"), 4, 0)

                    If m_structControlMode.House_Mode = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                    Else
                        dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.House_Mode), 0, 1)
                    End If
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & (m_structControlMode.Empty_House + 4)), 1, 1)

                    If m_structControlMode.Temp_Curve = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                    Else
                        dg_table.AddData(Language("PP_On_Off1"), 2, 1)
                    End If

                    If m_structControlMode.Min_Vent = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE10"), 3, 1)
                    Else
                        dg_table.AddData(Language("PP_On_Off1"), 3, 1)
                    End If
                    ' Tunnel 0 → PP_CONTROL_MODE7, 1 → PP_CONTROL_MODE8.
                    dg_table.AddData(Language("PP_CONTROL_MODE" & (m_structControlMode.Tunnel + 7)), 4, 1)


                Case Else
                    For index = 1 To 4
                        dg_table.AddData(Language("PP_CONTROL_MODE_CAP" & index), index - 1, 0)
                    Next
                    dg_table.AddData(Language("PP_CONTROL_MODE_CAP6"), 4, 0)

                    If m_structControlMode.House_Mode = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                    Else
                        dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.House_Mode), 0, 1)
                    End If
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & (m_structControlMode.Empty_House + 4)), 1, 1)

                    If m_structControlMode.Temp_Curve = 0 Then
                        dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                    Else
                        dg_table.AddData(Language("PP_On_Off1"), 2, 1)
                    End If
                    dg_table.AddData(Language(If(m_structControlMode.Min_Vent = 0, "PP_CONTROL_MODE10", "PP_On_Off1")), 3, 1)
                    dg_table.AddData(Language("PP_CONTROL_MODE" & (m_structControlMode.Tunnel + 7)), 4, 1)
            End Select
        End If
        ' Runs after every cell is filled, so the help array sees the final table.
        Call MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Uses the same field order and version gates as CopyDataForReceive, so a value received and
    ''' sent back keeps its position.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim index As Integer = 1
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.House_Mode, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Temp_Curve, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Min_Vent, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Ntrl_Vent, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Tunnel, m_enumDataDirection, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Min_Max, m_enumDataDirection, index)

        If MemoryVersion >= 11 Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.VarHeatMode, m_enumDataDirection, index)
        End If

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Empty_House, m_enumDataDirection, index)

        If (MemoryVersion >= 11) Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structControlMode.Heat_Cycle, m_enumDataDirection, index)
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected option positions back into the structure by row. Rows not shown in the
    ''' current mode leave their fields as received: Min_Vent and Tunnel in winter, Min_Max in
    ''' summer, and Ntrl_Vent in both. AbortTransmit is not changed here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Winter Then
            Select Case MemoryVersion
                Case 1 To 10
                    ' CByte throws OverflowException for values outside 0–255. Row meaning follows
                    ' PrepareGridForDisplay: 0 House_Mode, 1 Empty_House, 2 Temp_Curve, 3 Min_Max.
                    m_structControlMode.House_Mode = CByte(dg_display.Item(0, 1))
                    m_structControlMode.Empty_House = CByte(dg_display.Item(1, 1))
                    m_structControlMode.Temp_Curve = CByte(dg_display.Item(2, 1))
                    m_structControlMode.Min_Max = CByte(dg_display.Item(3, 1))
                Case Else
                    m_structControlMode.House_Mode = CByte(dg_display.Item(0, 1))
                    m_structControlMode.Empty_House = CByte(dg_display.Item(1, 1))
                    m_structControlMode.Temp_Curve = CByte(dg_display.Item(2, 1))
                    m_structControlMode.Min_Max = CByte(dg_display.Item(3, 1))
                    ' Rows 4 and 5 exist only for versions 11 and up, matching the two extra bytes
                    ' in the buffer.
                    m_structControlMode.Heat_Cycle = CByte(dg_display.Item(4, 1))
                    m_structControlMode.VarHeatMode = CByte(dg_display.Item(5, 1))
            End Select
        Else
            Select Case MemoryVersion
                Case 1 To 10
                    m_structControlMode.House_Mode = CByte(dg_display.Item(0, 1))
                    m_structControlMode.Empty_House = CByte(dg_display.Item(1, 1))
                    m_structControlMode.Temp_Curve = CByte(dg_display.Item(2, 1))
                    ' In summer row 3 carries Min_Vent, not Min_Max.
                    m_structControlMode.Min_Vent = CByte(dg_display.Item(3, 1))
                    ' Row 4 is read-only without tunnel ventilation, so Tunnel keeps its received
                    ' value instead of the locked cell's content.
                    If m_objProgramSetup.TunnelVentilation = DalnoMex.YES_NO.YES_ Then
                        m_structControlMode.Tunnel = CByte(dg_display.Item(4, 1))
                    End If
                Case Else
                    m_structControlMode.House_Mode = CByte(dg_display.Item(0, 1))
                    m_structControlMode.Empty_House = CByte(dg_display.Item(1, 1))
                    m_structControlMode.Temp_Curve = CByte(dg_display.Item(2, 1))
                    m_structControlMode.Min_Vent = CByte(dg_display.Item(3, 1))
                    If m_objProgramSetup.TunnelVentilation = DalnoMex.YES_NO.YES_ Then
                        m_structControlMode.Tunnel = CByte(dg_display.Item(4, 1))
                    End If
            End Select
        End If

    End Sub

End Class
