' Keeps a static-pressure settings table in step between a byte buffer and a two-column grid. The
' field layout follows Table_Version and the rows shown follow the vent mode. InitializeTable must
' run first, because it creates the structure for that version, and every other method reads and
' writes through m_objStaticPressureData. CopyData moves that structure to or from conv_buf in a
' fixed field order, and ConvertDataFromStructureToDataTable fills the grid for display.
' ValueValidation checks each edited cell against per-row limits, falling back on help_array, and
' UpdateStruct writes the grid back into the structure. SetRowsAndColsNum and
' PrepareGridForDisplay must agree with the row indices those methods use: Classic_Mechanic mode
' shows temperature or pressure-difference rows, and other modes show tunnel and fan rows.
Imports DalnoMex
Imports SolnoLio
Imports ZalviNo
Public Class Sys_StaticPressure
    Inherits cPlatinumTable
    ''' <summary>
    ''' Declared without a type, so it is Object and every member access on it is late-bound,
    ''' resolved at run time on whichever structure InitializeTable stored. It is Nothing until
    ''' InitializeTable runs, and it stays Nothing for a Table_Version below 2, since no branch
    ''' there creates a structure.
    ''' </summary>
    Protected m_objStaticPressureData


    ''' <summary>
    ''' Sets the base-class fields that identify this table and hides the grid's column headers; no
    ''' data structure exists yet, so nothing that reads m_objStaticPressureData may run before
    ''' InitializeTable.
    ''' </summary>
    Public Sub New()
        MyBase.m_intTableCommandID = 105
        MyBase._ShowColumnsHeader = False
        MyBase.m_strTableName = "PP_Test_Hardware4"


    End Sub

#Region " Properties "

    ''' <summary>
    ''' Late-bound read of Tunnel_press, converted to Byte on return; calling it before
    ''' InitializeTable has created the structure means a member access on Nothing.
    ''' </summary>
    Public ReadOnly Property TunnelPress() As Byte
        Get
            Return m_objStaticPressureData.Tunnel_press
        End Get
    End Property

    ''' <summary>
    ''' The same byte is shown on grid row 3 through the PP_Min_Vent_Press_Combo texts and written
    ''' back from that combo in UpdateStruct.
    ''' </summary>
    Public ReadOnly Property SideVent() As SIDE_VENT
        Get
            Return m_objStaticPressureData.SideVent
        End Get
    End Property

#End Region

#Region " Overriden Procedures "

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs before the version checks below, which pick the structure
        ' type. Versions 3 and 4 share one structure and differ only in how rows 4 and 5 are
        ' labelled and converted; every version of 5 or more shares the version-5 structure.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ''''For table with single version number initializes the table entry , change the Struct name accordingly
        ''''


        If Me.Table_Version = 2 Then
            m_objStaticPressureData = New Sys_StaticPressure_Struct()
        ElseIf Me.Table_Version = 3 Or Me.Table_Version = 4 Then
            m_objStaticPressureData = New Sys_StaticPressure_Struct_Ver3()

            '' If the table has multi version , insert diffrent instances of the table according to version
        ElseIf Me.Table_Version >= 5 Then
            m_objStaticPressureData = New Sys_StaticPressure_Struct_Ver5

        End If



    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Uses the same version ranges as InitializeTable, so the copied field list always belongs
        ' to the structure that was created; a version below 2 copies nothing.
        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)

            ''' * * * * If there is a real version change * * * * * *

        ElseIf Me.Table_Version = 3 Or Me.Table_Version = 4 Then
            CopyDataVer3(data_direction)

        ElseIf Me.Table_Version >= 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)

        ' Each ElementConverterA call handles one field against conv_buf in the direction given,
        ' so the call order is the buffer layout and must not be reordered or trimmed. This
        ' version-2 layout has 15 calls, all with def_size 1. In it, dummy holds the twelfth slot,
        ' the slot that later versions give to AtticAdvanceOpen.
        Dim def_size As Integer = 1
        '''''' Insert here copy data code according to the current table Version
        ElementConverterA(conv_buf, m_objStaticPressureData.SideVent, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Motor, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TR_Start_Fan, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.STD_MinTunLevel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Wind_Gust, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TransitionTunnel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.EmergecyOpen, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Min_Level_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Press_Produce_Time, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.dummy, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.PressEmergencyDelay, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Low_Temp, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Hi_Temp, data_direction, def_size)

    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)

        ' Same 15-slot order as version 2, with AtticAdvanceOpen in the twelfth slot in place of
        ' dummy; versions 3 and 4 both use this layout.
        Dim def_size As Integer = 1
        '''''' Insert here copy data code according to the current table Version
        ElementConverterA(conv_buf, m_objStaticPressureData.SideVent, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Motor, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TR_Start_Fan, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.STD_MinTunLevel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Wind_Gust, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TransitionTunnel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.EmergecyOpen, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Min_Level_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Press_Produce_Time, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.AtticAdvanceOpen, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.PressEmergencyDelay, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Low_Temp, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Hi_Temp, data_direction, def_size)
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        ' Extends the version-3 order with two more slots straight after AtticAdvanceOpen, giving
        ' 17 calls; everything from PressEmergencyDelay on therefore sits two slots later than in
        ' version 3.
        Dim def_size As Integer = 1
        Dim Second_Pressure_Fan_Byte As Byte
        '''''' Insert here copy data code according to the current table Version
        ElementConverterA(conv_buf, m_objStaticPressureData.SideVent, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Motor, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TR_Start_Fan, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.STD_MinTunLevel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Wind_Gust, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.TransitionTunnel, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.EmergecyOpen, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Min_Level_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Tunnel_Low_Press, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Press_Produce_Time, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.AtticAdvanceOpen, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.SecondPressureFan, data_direction, def_size)
        ' Second_Pressure_Fan_Byte is a fresh local, 0 on entry and never stored in the structure,
        ' so this slot keeps the layout in step without holding any setting that survives the
        ' call.
        ElementConverterA(conv_buf, Second_Pressure_Fan_Byte, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.PressEmergencyDelay, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Low_Temp, data_direction, def_size)
        ElementConverterA(conv_buf, m_objStaticPressureData.Pressure_Hi_Temp, data_direction, def_size)
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Any exception while setting up the grid is caught and reported as False rather than
        ' thrown. Column 0 holds the row labels and is made read-only; column 1 holds the editable
        ' values.
        Try
            ' Insert specific table grid style 

            'Makes general columns identification
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' Rows 1 to 3 are combo cells in every mode and version; UpdateStruct reads these rows
            ' back from dg_display.Item rather than from dg_table.
            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell 'wind gust
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell 'tunnel_press
            dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell 'transition tunnel



            ' The row-10 combo cell is created only when the version is exactly 5 and the mode is
            ' NDF_Advanced, while its list further down is filled for version 5 in any non-classic
            ' mode.
            If Table_Version = 5 And m_enumVentMode = DalnoMex.VentMode.NDF_Advanced Then
                dg_display.CellPresentation(10, 1) = New DataGridViewComboBoxCell  'SecondFan
            End If

            ' Keys are assigned in suffix order 0 then 1, the same keys
            ' ConvertDataFromStructureToDataTable builds by appending the stored byte to the key
            ' text.
            dg_display.ComboCellList(1, 1) = Language.Item("PP_Yes_No0")
            dg_display.ComboCellList(1, 1) = Language.Item("PP_Yes_No1")

            dg_display.ComboCellList(2, 1) = Language.Item("PP_Yes_No0")
            dg_display.ComboCellList(2, 1) = Language.Item("PP_Yes_No1")

            dg_display.ComboCellList(3, 1) = Language.Item("PP_Min_Vent_Press_Combo0")
            dg_display.ComboCellList(3, 1) = Language.Item("PP_Min_Vent_Press_Combo1")

            ' In classic mode rows 4 and 5 hold temperature or pressure-difference values and are
            ' shown with one decimal. In other modes row 8 is the motor setting, chosen from a
            ' Slow/Fast combo.
            If Me.m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic Then
                dg_display.CellFormat(4, 1) = "{0:0.0}"
                dg_display.CellFormat(5, 1) = "{0:0.0}"
            Else
                dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell() 'tunnel motor

                ''''' Put the String of Motor in the Combo 

                dg_display.ComboCellList(8, 1) = Language.Item("PP_Slow_Fast0")
                dg_display.ComboCellList(8, 1) = Language.Item("PP_Slow_Fast1")

                ' The list built here has 31 entries: None, then tunnel fans 1 to 20, then exhaust
                ' fans 1 to 10. Counting None as 0, the positions line up with the ranges
                ' Get2ndPressureString decodes, so position 23 is exhaust fan 3.
                If Table_Version = 5 Then
                    '' Fill the Relay Layout Combo with translations 
                    dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_None")

                    For i As Integer = 1 To 20
                        dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_TunnelFan") & i.ToString()

                    Next

                    For j As Integer = 1 To 10
                        dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_ExhFan") & j.ToString()

                    Next

                End If

            End If


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The row count must cover every row index that the fill, update and validation methods
        ' touch. It starts from 10 rows, 0 to 9, which is the non-classic layout for versions 2 to
        ' 4. Worked: version 4 in classic mode gives 12 rows, the last being AtticAdvanceOpen;
        ' version 5 in a non-classic mode gives 11, with the second pressure fan on row 10.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10

        ' Version 2 in classic mode gains only row 10 (Press_Produce_Time), because its layout has
        ' no AtticAdvanceOpen to show on row 11.
        If (Me.Table_Version = 2 And (m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic)) Then
            m_intTableTotalRows += 1
        ElseIf ((Me.Table_Version = 3 Or Me.Table_Version = 4) And (m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic)) Then
            m_intTableTotalRows += 2
        ElseIf (Me.Table_Version >= 5) Then
            If (m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic) Then
                m_intTableTotalRows += 2
            Else
                m_intTableTotalRows += 1
            End If
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Classic mode delegates by version, and every version from 3 up goes to the version-3
        ' filler. Other modes fill their labels and values inline in the Else branch.
        If Me.m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic Then

            If (Me.Table_Version = 2) Then
                UpdateDataGridPVer2(dg_table)
            ElseIf (Me.Table_Version >= 3) Then
                UpdateDataGridPVer3(dg_table)
            End If


        Else
            For i As Integer = 0 To (Me.m_intTableTotalRows - 1)
                ' Because + binds tighter than &, the key suffix is i plus 4: row 0 reads
                ' PP_S_Set_Points4 and row 9 reads PP_S_Set_Points13.
                dg_table(i, 0) = Language.Item("PP_S_Set_Points" & i + 4)
            Next

            dg_table(0, 1) = m_objStaticPressureData.Wind_Gust
            ' Combo rows show a translated text chosen by appending the stored byte to a key; for
            ' example, a Tunnel_press of 1 shows the text for PP_Yes_No1.
            dg_table(1, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.Tunnel_press)
            dg_table(2, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.TransitionTunnel)
            dg_table(3, 1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objStaticPressureData.SideVent)

            ' Rows 4 to 9 show raw structure values with no unit conversion; the non-classic
            ' checker limits them in the same order.
            dg_table(4, 1) = m_objStaticPressureData.PressEmergencyDelay
            dg_table(5, 1) = m_objStaticPressureData.EmergecyOpen
            dg_table(6, 1) = m_objStaticPressureData.STD_MinTunLevel
            dg_table(7, 1) = m_objStaticPressureData.TR_Start_Fan
            dg_table(8, 1) = Language.Item("PP_Slow_Fast" & m_objStaticPressureData.Motor)

            dg_table(9, 1) = m_objStaticPressureData.Press_Produce_Time
            ' The row-10 label written by the loop above is replaced here by the second-fan
            ' caption, and the value is the text from Get2ndPressureString rather than the raw
            ' byte.
            If Me.Table_Version >= 5 Then
                dg_table(10, 1) = Get2ndPressureString()
                dg_table(10, 0) = Language.Item("Sys_StaticPressure_Struct.SecondPressureFan")
            End If
        End If

        ' help_array captures the values just shown, and ValueValidation restores a cell from it
        ' when an edit is rejected. On the classic path the delegated filler has already made this
        ' call, so it runs twice there.
        UpdateHelpArray(dg_table)


    End Sub

    Private Sub UpdateDataGridPVer2(ByRef dg_table As DalnoMex.datagridTable)
        ' Labels come from PP_Set_Points followed by i + 20, so rows 0 to 10 use suffixes 20 to
        ' 30.
        For i As Integer = 0 To (Me.m_intTableTotalRows - 1)
            dg_table(i, 0) = Language.Item("PP_Set_Points" & i + 20)
        Next

        ''''' -----------    Fill tables content by members here ----I---

        dg_table(0, 1) = m_objStaticPressureData.Wind_Gust
        dg_table(1, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.Tunnel_press)
        dg_table(2, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.TransitionTunnel)
        dg_table(3, 1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objStaticPressureData.SideVent)
        ' TempToView is given the stored value for rows 4 and 5 before display; UpdateStructPVer2
        ' reads those rows back through TempToTransmit.
        dg_table(4, 1) = TempToView(m_objStaticPressureData.Pressure_Low_Temp, False)
        dg_table(5, 1) = TempToView(m_objStaticPressureData.Pressure_Hi_Temp, False)
        dg_table(6, 1) = m_objStaticPressureData.PressEmergencyDelay
        dg_table(7, 1) = m_objStaticPressureData.EmergecyOpen
        dg_table(8, 1) = m_objStaticPressureData.Min_Level_Low_Press
        dg_table(9, 1) = m_objStaticPressureData.Tunnel_Low_Press
        dg_table(10, 1) = m_objStaticPressureData.Press_Produce_Time


        ' ------------------------------------------------------I---

        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridPVer3(ByRef dg_table As DalnoMex.datagridTable)
        ' Uses the version-2 rows plus row 11, and also serves versions 5 and up in classic mode.
        For i As Integer = 0 To (Me.m_intTableTotalRows - 1)
            dg_table(i, 0) = Language.Item("PP_Set_Points" & i + 20)
        Next

        '''''' Set text for Press Diff for Version 4 
        If Me.Table_Version = 4 Then
            ' Only version 4 relabels rows 4 and 5; versions 5 and up keep the PP_Set_Points
            ' labels, while the value branch below already uses DiffToView for them.
            dg_table(4, 0) = Language.Item("Static_pressure_Set_Low_Incoming_Air")
            dg_table(5, 0) = Language.Item("Static_pressure_Set_High_Incoming_Air")

        End If

        ''''' -----------    Fill tables content by members here ----I---

        dg_table(0, 1) = m_objStaticPressureData.Wind_Gust
        dg_table(1, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.Tunnel_press)
        dg_table(2, 1) = Language.Item("PP_Yes_No" & m_objStaticPressureData.TransitionTunnel)
        dg_table(3, 1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objStaticPressureData.SideVent)

        If Me.Table_Version >= 4 Then
            ''' When inserting Pressure difference , insert value as is , without conversion.
            dg_table(4, 1) = DiffToView(m_objStaticPressureData.Pressure_Low_Temp)
            dg_table(5, 1) = DiffToView(m_objStaticPressureData.Pressure_Hi_Temp)
        Else
            ''' When inserting temperature use this function , it transform the Celsius to the current display temp unit 
            dg_table(4, 1) = TempToView(m_objStaticPressureData.Pressure_Low_Temp, False)
            dg_table(5, 1) = TempToView(m_objStaticPressureData.Pressure_Hi_Temp, False)
        End If


        dg_table(6, 1) = m_objStaticPressureData.PressEmergencyDelay
        dg_table(7, 1) = m_objStaticPressureData.EmergecyOpen
        dg_table(8, 1) = m_objStaticPressureData.Min_Level_Low_Press
        dg_table(9, 1) = m_objStaticPressureData.Tunnel_Low_Press
        dg_table(10, 1) = m_objStaticPressureData.Press_Produce_Time
        ' Row 11 exists only because SetRowsAndColsNum adds two classic rows from version 3 on;
        ' version 2 stops at row 10.
        dg_table(11, 1) = m_objStaticPressureData.AtticAdvanceOpen
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' -----------------------------I---


        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic Then
            'Insert unique code for every version change 
            If Table_Version = 2 Then
                UpdateStructPVer2(dg_table, dg_display)

            ElseIf Me.Table_Version >= 3 Then
                UpdateStructPVer3(dg_table, dg_display)
            End If

        Else

            ' Non-classic field order mirrors the rows filled in
            ' ConvertDataFromStructureToDataTable, so any row change there must be repeated here.
            m_objStaticPressureData.Wind_Gust = CByte(dg_table(0, 1))
            m_objStaticPressureData.Tunnel_press = CByte(dg_display.Item(1, 1))
            m_objStaticPressureData.TransitionTunnel = CByte(dg_display.Item(2, 1))
            m_objStaticPressureData.SideVent = CByte(dg_display.Item(3, 1))

            ' PressEmergencyDelay is the only field converted with CShort, because its accepted
            ' range of 10 to 600 goes beyond a byte.
            m_objStaticPressureData.PressEmergencyDelay = CShort(dg_table(4, 1))

            m_objStaticPressureData.EmergecyOpen = CByte(dg_table(5, 1))
            m_objStaticPressureData.STD_MinTunLevel = CByte(dg_table(6, 1))
            m_objStaticPressureData.TR_Start_Fan = CByte(dg_table(7, 1))
            m_objStaticPressureData.Motor = CByte(dg_display.Item(8, 1))
            m_objStaticPressureData.Press_Produce_Time = CByte(dg_table(9, 1))
            ' Row 10 only exists from version 5 on, as SetRowsAndColsNum adds it, so older
            ' versions do not read it.
            If Me.Table_Version >= 5 Then
                m_objStaticPressureData.SecondPressureFan = CByte(dg_display.Item(10, 1))
            End If
        End If

    End Sub

    Private Sub UpdateStructPVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' Field order mirrors UpdateDataGridPVer2 row for row; a change to one must be made in the
        ' other as well.
        m_objStaticPressureData.Wind_Gust = CByte(dg_table(0, 1))
        m_objStaticPressureData.Tunnel_press = CByte(dg_display.Item(1, 1))
        m_objStaticPressureData.TransitionTunnel = CByte(dg_display.Item(2, 1))
        m_objStaticPressureData.SideVent = CByte(dg_display.Item(3, 1))
        ''' Update temperature from sys using the temperature converting function , it will convert Celsius according to Sys units .
        m_objStaticPressureData.Pressure_Low_Temp = TempToTransmit(CSng(dg_table(4, 1)))
        m_objStaticPressureData.Pressure_Hi_Temp = TempToTransmit(CSng(dg_table(5, 1)))
        ''''''''''---------------------------------------''''''''''''''''
        m_objStaticPressureData.PressEmergencyDelay = CShort(dg_table(6, 1))
        m_objStaticPressureData.EmergecyOpen = CByte(dg_table(7, 1))
        m_objStaticPressureData.Min_Level_Low_Press = CByte(dg_table(8, 1))
        m_objStaticPressureData.Tunnel_Low_Press = CByte(dg_table(9, 1))
        m_objStaticPressureData.Press_Produce_Time = CByte(dg_table(10, 1))

    End Sub

    Private Sub UpdateStructPVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' Mirrors UpdateDataGridPVer3, including the version-4 switch between difference and
        ' temperature conversion, and additionally reads row 11 into AtticAdvanceOpen.
        m_objStaticPressureData.Wind_Gust = CByte(dg_table(0, 1))
        m_objStaticPressureData.Tunnel_press = CByte(dg_display.Item(1, 1))
        m_objStaticPressureData.TransitionTunnel = CByte(dg_display.Item(2, 1))
        m_objStaticPressureData.SideVent = CByte(dg_display.Item(3, 1))

        If Me.Table_Version >= 4 Then
            'When Updating Pressure difference , Transmit value as is ; Without conversion !
            m_objStaticPressureData.Pressure_Low_Temp = DiffToTransmit(CSng(dg_table(4, 1)))
            m_objStaticPressureData.Pressure_Hi_Temp = DiffToTransmit(CSng(dg_table(5, 1)))
        Else
            ''' Update temperature from sys using the temperature converting function , it will convert Celsius according to Sys units .
            m_objStaticPressureData.Pressure_Low_Temp = TempToTransmit(CSng(dg_table(4, 1)))
            m_objStaticPressureData.Pressure_Hi_Temp = TempToTransmit(CSng(dg_table(5, 1)))
            ''''''''''---------------------------------------''''''''''''''''
        End If

        m_objStaticPressureData.PressEmergencyDelay = CShort(dg_table(6, 1))
        m_objStaticPressureData.EmergecyOpen = CByte(dg_table(7, 1))
        m_objStaticPressureData.Min_Level_Low_Press = CByte(dg_table(8, 1))
        m_objStaticPressureData.Tunnel_Low_Press = CByte(dg_table(9, 1))
        m_objStaticPressureData.Press_Produce_Time = CByte(dg_table(10, 1))
        m_objStaticPressureData.AtticAdvanceOpen = CByte(dg_table(11, 1))
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Versions below 2 skip validation entirely. The vent mode picks the checker that matches
        ' the row layout the grid was filled with.
        If Me.Table_Version < 2 Then
            Exit Sub
        End If

        If m_enumVentMode = DalnoMex.VentMode.Classic_Mechanic Then
            ValueValidationPVer2(row_num, col_num, dg_table)
        Else
            ValueValidationSVer2(row_num, col_num, dg_table)
        End If

    End Sub

    Private Sub ValueValidationSVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Checks one edited cell of the non-classic layout. The combo rows 1, 2, 3, 8 and 10 are
        ' skipped, since their values come from fixed lists. Every other row reverts to its
        ' help_array value when the cell is empty, CheckMinus returns False or the text is not
        ' numeric. Otherwise limits are picked per row, and an accepted value is stored in
        ' help_array so that a later bad edit can fall back to it.
        Dim l_lng_min_value As Object = 0
        Dim l_lng_max_value As Object = 0

        Dim l_obj_item_value As Object = dg_table(row_num, col_num)
        Select Case row_num
            Case 1, 2, 3, 8, 10
                ' do nothing
            Case Else
                If (l_obj_item_value.ToString = "") Then
                    'if user delete the item value
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                ElseIf (CheckMinus(l_obj_item_value) = False Or Not IsNumeric(l_obj_item_value)) Then
                    'if the new item value out of range => return the old item value
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                Else
                    Select Case row_num
                        Case 0
                            l_lng_max_value = 60
                            l_lng_min_value = 0
                        Case 4
                            l_lng_max_value = 600
                            l_lng_min_value = 10
                        Case 5
                            l_lng_max_value = 100
                            l_lng_min_value = 0
                        ' Row 6 (STD_MinTunLevel) is checked and stored within its own case, and
                        ' the method then exits early, because accepting it can force row 7 down
                        ' too. Worked: row 7 holds 55 and row 6 is set to 40, so row 7 becomes 40
                        ' in both the grid and help_array.
                        Case 6
                            l_lng_max_value = 100
                            l_lng_min_value = 0

                            If (CheckMinMaxValue(l_obj_item_value, l_lng_min_value, l_lng_max_value) = False) Then
                                ShowMinMaxMsg(Language.Item("PB_Message5"), l_lng_min_value, l_lng_max_value)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                            help_array(row_num, col_num) = l_obj_item_value
                            'check if min value > max value (cells hold text, so compare as numbers)
                            If (Val(dg_table(row_num + 1, col_num)) > Val(dg_table(row_num, col_num))) Then
                                dg_table(row_num + 1, col_num) = dg_table(row_num, col_num)
                                help_array(row_num + 1, col_num) = dg_table(row_num + 1, col_num)
                            End If
                            Exit Sub
                        Case 7
                            ' Row 7's upper limit is the current row-6 value, so TR_Start_Fan is
                            ' never accepted above STD_MinTunLevel; with row 6 at 40, typing 50
                            ' into row 7 shows the limits 0 to 40 and restores the old value.
                            l_lng_max_value = dg_table(row_num - 1, col_num)
                            l_lng_min_value = 0
                        Case 9
                            l_lng_max_value = 20
                            l_lng_min_value = 6

                    End Select

                    ' On failure the allowed range is shown and the previous value restored; on
                    ' success the new value becomes the fallback for the next edit of this cell.
                    If (CheckMinMaxValue(l_obj_item_value, l_lng_min_value, l_lng_max_value) = False) Then
                        ShowMinMaxMsg(Language.Item("PB_Message5"), l_lng_min_value, l_lng_max_value)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = l_obj_item_value
                    End If
                End If

        End Select
    End Sub
    Private Sub ValueValidationPVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Checks one edited cell of the classic layout, where only rows 1 to 3 are combos; empty,
        ' negative-rejected or non-numeric text reverts to help_array as in the non-classic
        ' checker.
        Dim l_lng_min_value As Object = 0
        Dim l_lng_max_value As Object = 0

        Dim l_obj_item_value As Object = dg_table(row_num, col_num)
        Select Case row_num
            Case 1, 2, 3
                ' do nothing
            Case Else
                If (l_obj_item_value.ToString = "") Then
                    'if user delete the item value
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                ElseIf (CheckMinus(l_obj_item_value) = False Or Not IsNumeric(l_obj_item_value)) Then
                    'if the new item value out of range => return the old item value
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                Else
                    Select Case row_num
                        Case 0
                            l_lng_max_value = 60
                            l_lng_min_value = 0

                        Case 4
                            ' Limits for rows 4 and 5 are given as text in the current temp_unit,
                            ' and each Celsius bound is the Fahrenheit bound divided by 1.8: -10.0
                            ' / 1.8 is about -5.6, -40.0 / 1.8 about -22.2 and -20.0 / 1.8 about
                            ' -11.1.
                            If temp_unit = TempUnits.Celsius Then
                                l_lng_max_value = "-5.6"
                                l_lng_min_value = "-22.2"
                            Else
                                l_lng_max_value = "-10.0"
                                l_lng_min_value = "-40.0"
                            End If

                        Case 5
                            If temp_unit = TempUnits.Celsius Then
                                l_lng_max_value = "-5.6"
                                l_lng_min_value = "-11.1"
                            Else
                                l_lng_max_value = "-10.0"
                                l_lng_min_value = "-20.0"
                            End If

                        Case 6
                            ' Rows 6, 7 and 10 carry the same limits as the matching fields in the
                            ' non-classic checker: emergency delay 10 to 600, emergency open 0 to
                            ' 100 and produce time 6 to 20.
                            l_lng_max_value = 600
                            l_lng_min_value = 10
                        Case 7
                            l_lng_max_value = 100
                            l_lng_min_value = 0
                        Case 8
                            ' Rows 8 and 9 (Min_Level_Low_Press and Tunnel_Low_Press) exist only
                            ' in classic mode and share the range 0 to 30.
                            l_lng_max_value = 30
                            l_lng_min_value = 0
                        Case 9
                            l_lng_max_value = 30
                            l_lng_min_value = 0
                        Case 10
                            l_lng_max_value = 20
                            l_lng_min_value = 6
                        Case 11
                            ' Row 11 exists only in classic mode on version 3 and above, where it
                            ' is AtticAdvanceOpen, a single byte of the table.
                            l_lng_max_value = 255
                            l_lng_min_value = 0
                    End Select

                    If (CheckMinMaxValue(l_obj_item_value, l_lng_min_value, l_lng_max_value) = False) Then
                        ShowMinMaxMsg(Language.Item("PB_Message5"), l_lng_min_value, l_lng_max_value)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = l_obj_item_value
                    End If
                End If

        End Select


    End Sub

    '---------------------- Diifrent functions -------------------------

    Protected Overridable Function Get2ndPressureString() As String
        ' Turns the stored SecondPressureFan byte into display text. 0 is none, 1 to 20 give the
        ' tunnel-fan text with the same number, and 21 to 30 give the exhaust-fan text numbered
        ' from 1. For example, 23 gives the exhaust-fan text followed by 3. Any other value
        ' matches no case, so RetString keeps its default of Nothing and that is returned.
        Dim RetString As String
        Select Case m_objStaticPressureData.SecondPressureFan
            Case 0
                RetString = Language.Item("Relay_layout_None")
            Case 1 To 20
                RetString = (Language.Item("Relay_layout_TunnelFan") & m_objStaticPressureData.SecondPressureFan)
            Case 21 To 30
                ' Subtracting 20 renumbers exhaust fans from 1, matching the order of the row-10
                ' combo list built in PrepareGridForDisplay.
                RetString = (Language.Item("Relay_layout_ExhFan") & (m_objStaticPressureData.SecondPressureFan - 20))
        End Select
        Return RetString
    End Function

#End Region


End Class
