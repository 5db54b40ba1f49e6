' Holds one set of ventilation-level settings for a controller table in one of two binary layouts,
' chosen by Table_Version, and moves it between a byte buffer, a two-column grid and per-row
' validation. InitializeTable must run first: it picks the layout object and sets the data size,
' and CopyData then copies between conv_buf and the structure field by field.
' ConvertDataFromStructureToDataTable fills label/value rows, ValueValidation checks each edited
' cell against per-row limits, and UpdateStruct writes the grid back. The structure is held as
' Object and reached late bound by field name, so the same members serve both layouts, except the
' wind-chill fields, which exist only in the version 2 layout. Row numbers differ between
' versions, and each grid method keeps its own copy of the row map.
Imports DalnoMex

Public Class Sys_VentilationLevels
    Inherits cPlatinumProTable

#Region "Class Members"
    ''' <summary>
    ''' Layout used when Table_Version is 1. Its fields are four Bytes, four Shorts and two Singles,
    ''' 20 bytes in all, and CopyDataVer1 copies them in this order.
    ''' </summary>
    Private Structure Sys_VentLevels_Struct        'Ver1
        Dim Maxlevels As Byte
        Dim FirstTunnelLevel As Byte
        Dim MaxFanToTunnel As Byte
        ''' <summary>
        ''' Fills the fourth byte slot. It has no property and no grid row.
        ''' </summary>
        Dim Dummy As Byte
        Dim HighLevelDelay As Short
        Dim LowLevelDelay As Short
        Dim CycleTimeSec As Short
        Dim TunnelExitDelay As Short
        Dim DiffToExitTunnel As Single
        Dim OutToExitTunnel As Single
    End Structure

    ''' <summary>
    ''' Layout used when Table_Version is 2. It matches the version 1 layout through
    ''' OutToExitTunnel, except that the fourth byte carries EnableWindChill. Two Singles are
    ''' appended, giving 28 bytes of fields, which CopyDataVer2 copies.
    ''' </summary>
    Private Structure Sys_VentLevels_Struct_Ver15        'Ver1.5
        Dim Maxlevels As Byte
        Dim FirstTunnelLevel As Byte
        Dim MaxFanToTunnel As Byte
        Dim EnableWindChill As Byte
        Dim HighLevelDelay As Short
        Dim LowLevelDelay As Short
        Dim CycleTimeSec As Short
        Dim TunnelExitDelay As Short
        Dim DiffToExitTunnel As Single
        Dim OutToExitTunnel As Single
        Dim WindChillLimit As Single
        Dim RHEffect As Single
    End Structure

    ''' <summary>
    ''' Holds a boxed instance of one of the two structures, created in InitializeTable. Because it
    ''' is declared as Object, every access below is late bound by field name. It is Nothing until
    ''' InitializeTable runs with version 1 or 2.
    ''' </summary>
    Dim m_structSysVentLevels As Object
#End Region

    ''' <summary>
    ''' Sets only base-class settings and creates no structure, so the properties need
    ''' InitializeTable to have run before use.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 103
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

#Region "Properties"
    Public Property FirstTunnelLevel As Byte
        Get
            Return m_structSysVentLevels.FirstTunnelLevel
        End Get
        Set(value As Byte)
            ' Unlike every other setter, this one ignores the assignment when no structure exists
            ' yet. Its getter and all other accessors still need a structure.
            If m_structSysVentLevels IsNot Nothing Then m_structSysVentLevels.FirstTunnelLevel = value
        End Set
    End Property

    Public Property CycleTimeSec As Short
        Get
            Return m_structSysVentLevels.CycleTimeSec
        End Get
        Set(value As Short)
            m_structSysVentLevels.CycleTimeSec = value
        End Set
    End Property

    Public Property TunnelExitDelay As Short
        Get
            Return m_structSysVentLevels.TunnelExitDelay
        End Get
        Set(value As Short)
            m_structSysVentLevels.TunnelExitDelay = value
        End Set
    End Property

    Public Property Maxlevels As Byte
        Get
            Return m_structSysVentLevels.Maxlevels
        End Get
        Set(value As Byte)
            m_structSysVentLevels.Maxlevels = value
        End Set
    End Property

    Public Property MaxFanToTunnel As Byte
        Get
            Return m_structSysVentLevels.MaxFanToTunnel
        End Get
        Set(value As Byte)
            m_structSysVentLevels.MaxFanToTunnel = value
        End Set
    End Property

    Public Property DiffToExitTunnel As Single
        Get
            Return m_structSysVentLevels.DiffToExitTunnel
        End Get
        Set(value As Single)
            m_structSysVentLevels.DiffToExitTunnel = value
        End Set
    End Property

    ''' <summary>
    ''' The public name differs from the field: this property reads and writes OutToExitTunnel.
    ''' </summary>
    Public Property TOutToExitTunnel As Single
        Get
            Return m_structSysVentLevels.OutToExitTunnel
        End Get
        Set(value As Single)
            m_structSysVentLevels.OutToExitTunnel = value
        End Set
    End Property

    ''' <summary>
    ''' EnableWindChill, WindChillLimit and RHEffect exist only in the version 2 structure, so these
    ''' three properties work only when Table_Version is 2.
    ''' </summary>
    Public Property EnableWindChill As Byte
        Get
            Return m_structSysVentLevels.EnableWindChill
        End Get
        Set(value As Byte)
            m_structSysVentLevels.EnableWindChill = value
        End Set
    End Property

    Public Property WindChillLimit As Single
        Get
            Return m_structSysVentLevels.WindChillLimit
        End Get
        Set(value As Single)
            m_structSysVentLevels.WindChillLimit = value
        End Set
    End Property

    Public Property RHEffect As Single
        Get
            Return m_structSysVentLevels.RHEffect
        End Get

        Set(value As Single)
            m_structSysVentLevels.RHEffect = value
        End Set
    End Property

    Public Property HighLevelDelay As Short
        Get
            Return m_structSysVentLevels.HighLevelDelay
        End Get
        Set(value As Short)
            m_structSysVentLevels.HighLevelDelay = value
        End Set
    End Property

    Public Property LowLevelDelay As Short
        Get
            Return m_structSysVentLevels.LowLevelDelay
        End Get
        Set(value As Short)
            m_structSysVentLevels.LowLevelDelay = value
        End Set
    End Property
#End Region

#Region "Functions"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Only versions 1 and 2 create a structure. With any other version the field keeps its
        ' earlier content, which is Nothing on a first call.
        If Table_Version = 1 Then
            m_structSysVentLevels = New Sys_VentLevels_Struct
        ElseIf Table_Version = 2 Then
            m_structSysVentLevels = New Sys_VentLevels_Struct_Ver15
        End If
        ' The size is taken from the structure just chosen, so it follows the version: 20 bytes of
        ' declared fields for version 1 and 28 for version 2.
        m_intTotalTableDataSize = Utilities.sizeof(m_structSysVentLevels)
    End Sub

    ''' <summary>
    ''' Passes each version 1 field and conv_buf to ElementConverterA in declaration order.
    ''' data_direction, passed unchanged to every call, decides which way the copy goes, and the
    ''' same element_num, starting at 1, is handed to every call.
    ''' </summary>
    Sub CopyDataVer1(ByVal data_direction As DataDirection)
        'Called to Copy data from and to the structure and the bytes array
        Dim element_num = 1

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.Maxlevels, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.FirstTunnelLevel, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.MaxFanToTunnel, data_direction, element_num)
        ' Dummy has no grid row but is still copied, keeping the call sequence in step with the
        ' structure's field order.
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.Dummy, data_direction, element_num)

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.HighLevelDelay, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.LowLevelDelay, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.CycleTimeSec, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.TunnelExitDelay, data_direction, element_num)

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.DiffToExitTunnel, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.OutToExitTunnel, data_direction, element_num)
    End Sub

    ''' <summary>
    ''' Uses the same sequence as CopyDataVer1 for the first ten fields, with EnableWindChill in the
    ''' fourth byte slot, followed by the two version 2 Singles. A new field must go into the
    ''' structure and into this sequence at the same position.
    ''' </summary>
    Sub CopyDataVer2(ByVal data_direction As DataDirection)
        'Called to Copy data from and to the structure and the bytes array
        Dim element_num = 1

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.Maxlevels, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.FirstTunnelLevel, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.MaxFanToTunnel, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.EnableWindChill, data_direction, element_num)

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.HighLevelDelay, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.LowLevelDelay, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.CycleTimeSec, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.TunnelExitDelay, data_direction, element_num)

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.DiffToExitTunnel, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.OutToExitTunnel, data_direction, element_num)

        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.WindChillLimit, data_direction, element_num)
        Utilities.ElementConverterA(conv_buf, m_structSysVentLevels.RHEffect, data_direction, element_num)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 2 uses the extended copy; every other version, including 1, goes through
        ' CopyDataVer1.
        If Table_Version = 2 Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer1(data_direction)
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 1 holds the values and is centered, while column 0 holds the labels and is
        ' locked.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        If Table_Version = 1 Then
            ' Version 1 shows its two temperature rows, 3 and 4, with one decimal.
            dg_display.CellFormat(3, 1) = "{0:0.0}"
            dg_display.CellFormat(4, 1) = "{0:0.0}"
        Else
            ' Rows 0 and 5 receive an empty string in ConvertDataFromStructureToDataTable and
            ' carry no field. They become locked section headers between the level settings and
            ' the tunnel settings.
            dg_display.TheDataGrid.Rows(0).ReadOnly = True
            dg_display.SetRowAsHeader(0, 0)

            dg_display.TheDataGrid.Rows(5).ReadOnly = True
            dg_display.SetRowAsHeader(5, 0)

            dg_display.CellFormat(9, 1) = "{0:0.0}"       'DiffToExitTunnel
            dg_display.CellFormat(10, 1) = "{0:0.0}"      'OutToLvlTunnel

            ' Row 11 becomes a combo box fed with the texts for keys PP_Yes_No0 and PP_Yes_No1.
            ' These are the same keys that ConvertDataFromStructureToDataTable builds from an
            ' EnableWindChill of 0 or 1.
            dg_display.CellPresentation(11, 1) = New DataGridViewComboBoxCell()
            dg_display.ComboCellList(11, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(11, 1) = Language("PP_Yes_No1")

            dg_display.CellFormat(12, 1) = "{0:0.0}"      'WindChillLimit
            dg_display.CellFormat(13, 1) = "{0:0.0}"       'RH Effect
        End If
        PrepareGridForDisplay = True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' There are two columns, label and value. Version 2 needs 14 rows: its 12 fields plus
        ' header rows 0 and 5. Version 1 needs 9 rows: its 10 fields minus Dummy.
        m_intTableTotalColumns = 2
        If Table_Version = 2 Then
            m_intTableTotalRows = 14
        Else
            m_intTableTotalRows = 9
        End If
    End Sub

    ''' <summary>
    ''' Fills labels from language keys and values from the structure. Any row moved here must also
    ''' move in PrepareGridForDisplay, UpdateStruct and ValueValidation, which each hard-code the
    ''' same row numbers.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            For i = 0 To m_intTableTotalRows - 1
                ' In VB, + binds tighter than &, so the key number is i + 33: row 0 reads
                ' PP_Set_Points33 and row 8 reads PP_Set_Points41.
                dg_table(i, 0) = Language("PP_Set_Points" & i + 33)
            Next

            dg_table(0, 1) = m_structSysVentLevels.Maxlevels
            dg_table(1, 1) = m_structSysVentLevels.FirstTunnelLevel
            dg_table(2, 1) = m_structSysVentLevels.MaxFanToTunnel
            ' Temperature-type Singles are shown through DiffToView here and stored back through
            ' DiffToTransmit in UpdateStruct. The limits in ValueValidation apply to the shown
            ' value.
            dg_table(3, 1) = DiffToView(m_structSysVentLevels.DiffToExitTunnel)
            dg_table(4, 1) = DiffToView(m_structSysVentLevels.OutToExitTunnel)
            dg_table(5, 1) = m_structSysVentLevels.HighLevelDelay
            dg_table(6, 1) = m_structSysVentLevels.LowLevelDelay
            dg_table(7, 1) = m_structSysVentLevels.CycleTimeSec
            dg_table(8, 1) = m_structSysVentLevels.TunnelExitDelay
        Else
            For i = 0 To m_intTableTotalRows - 1
                ' The keys run from PP_Set_Points_VentLevel0 to PP_Set_Points_VentLevel13, one per
                ' row, including both header rows.
                dg_table(i, 0) = Language("PP_Set_Points_VentLevel" & i)
            Next

            dg_table(0, 1) = ""
            dg_table(1, 1) = m_structSysVentLevels.Maxlevels
            dg_table(2, 1) = m_structSysVentLevels.CycleTimeSec
            dg_table(3, 1) = m_structSysVentLevels.HighLevelDelay
            dg_table(4, 1) = m_structSysVentLevels.LowLevelDelay
            dg_table(5, 1) = ""
            dg_table(6, 1) = m_structSysVentLevels.FirstTunnelLevel
            dg_table(7, 1) = m_structSysVentLevels.MaxFanToTunnel
            dg_table(8, 1) = m_structSysVentLevels.TunnelExitDelay
            dg_table(9, 1) = DiffToView(m_structSysVentLevels.DiffToExitTunnel)
            dg_table(10, 1) = DiffToView(m_structSysVentLevels.OutToExitTunnel)
            ' Shows the text for PP_Yes_No joined with the stored byte, so a byte of 1 gives
            ' PP_Yes_No1. Only 0 and 1 have matching combo entries.
            dg_table(11, 1) = Language("PP_Yes_No" & m_structSysVentLevels.EnableWindChill)
            dg_table(12, 1) = DiffToView(m_structSysVentLevels.WindChillLimit)
            dg_table(13, 1) = DiffToView(m_structSysVentLevels.RHEffect)
        End If
        ' ValueValidation restores rejected edits from help_array and stores accepted ones there,
        ' so the freshly filled table is handed to UpdateHelpArray here.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' CByte and CShort throw on text that is not numeric or does not fit the target type, and they
    ''' round fractions. This method therefore relies on ValueValidation having kept each row within
    ''' its limits (at most 50 for the Byte rows and 9999 for the Shorts).
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'Update Current Structure with presentation vars 
        If Table_Version = 1 Then
            m_structSysVentLevels.Maxlevels = CByte(dg_table(0, 1))
            m_structSysVentLevels.FirstTunnelLevel = CByte(dg_table(1, 1))
            m_structSysVentLevels.MaxFanToTunnel = CByte(dg_table(2, 1))
            m_structSysVentLevels.DiffToExitTunnel = DiffToTransmit(dg_table(3, 1))
            m_structSysVentLevels.OutToExitTunnel = DiffToTransmit(dg_table(4, 1))
            m_structSysVentLevels.HighLevelDelay = CShort(dg_table(5, 1))
            m_structSysVentLevels.LowLevelDelay = CShort(dg_table(6, 1))
            m_structSysVentLevels.CycleTimeSec = CShort(dg_table(7, 1))
            m_structSysVentLevels.TunnelExitDelay = CShort(dg_table(8, 1))
        Else
            ' Header rows 0 and 5 hold no field and are skipped.
            m_structSysVentLevels.Maxlevels = CByte(dg_table(1, 1))
            m_structSysVentLevels.CycleTimeSec = CShort(dg_table(2, 1))
            m_structSysVentLevels.HighLevelDelay = CShort(dg_table(3, 1))
            m_structSysVentLevels.LowLevelDelay = CShort(dg_table(4, 1))
            m_structSysVentLevels.FirstTunnelLevel = CByte(dg_table(6, 1))
            m_structSysVentLevels.MaxFanToTunnel = CByte(dg_table(7, 1))
            m_structSysVentLevels.TunnelExitDelay = CShort(dg_table(8, 1))
            m_structSysVentLevels.DiffToExitTunnel = DiffToTransmit(dg_table(9, 1))
            m_structSysVentLevels.OutToExitTunnel = DiffToTransmit(dg_table(10, 1))
            ' EnableWindChill alone is read from dg_display, where the combo cell lives, rather
            ' than from dg_table. ValueValidation never range-checks this row.
            m_structSysVentLevels.EnableWindChill = CByte(dg_display(11, 1))
            m_structSysVentLevels.WindChillLimit = DiffToTransmit(dg_table(12, 1))
            m_structSysVentLevels.RHEffect = DiffToTransmit(dg_table(13, 1))
        End If
    End Sub

    ''' <summary>
    ''' Checks one edited cell. Input that is empty, non-numeric or refused by CheckMinus is
    ''' replaced by the cell's help_array entry. Otherwise the row number selects a minimum and
    ''' maximum, and the value is either accepted into help_array or refused with a message and
    ''' replaced.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' These are declared without types, so they are Object and compared late bound. Any row
        ' without a Case below keeps 0 for both limits.
        Dim min_value, max_value, value
        min_value = 0
        max_value = 0
        value = dg_table(row_num, col_num)
        If value.ToString = "" Then     'Check for illegal value submission
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Row 11 holds combo text, not a number, so it leaves before the numeric checks.
        If Table_Version = 2 And row_num = 11 Then
            Exit Sub 'EnableWindChill  'row
        End If

        If CheckMinus(value) = False Or IsNumeric(value) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case Table_Version
                Case 1
                    ' Version 1 row numbers. The Case Else branch below applies the version 2 row
                    ' numbers to every other version.
                    Select Case row_num
                        Case 0  'Number of levels
                            max_value = 30
                            min_value = 1
                        Case 1  'NumOfLvlFirstTunnel	
                            max_value = 30
                            min_value = 0
                        Case 2  'MaxFan
                            ' The fan limit depends on the controller type: 20 for Platinum_Jr and
                            ' 50 for all others.
                            If m_enumPlatinumType = ENUM_CONTROLLERS.Platinum_Jr Then
                                max_value = 20
                            Else
                                max_value = 50
                            End If

                            min_value = 0
                        Case 3     'DiffToExitTunnel
                            ' Fahrenheit limits are the Celsius limits times 1.8 with no offset,
                            ' as for a difference: 20 × 1.8 = 36 and 0.5 × 1.8 = 0.9.
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 36
                                min_value = 0.9
                            Else
                                max_value = 20
                                min_value = 0.5
                            End If
                        Case 4    'OutToLvlTunnel
                            ' These are also scaled by 1.8 without offset, so ±50 becomes ±90.
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 90
                                min_value = -90
                            Else
                                max_value = 50
                                min_value = -50
                            End If
                        Case 5, 6 'high/low level delay
                            max_value = 300
                            min_value = 10
                        Case 7 'cycle time in sec
                            max_value = 9999
                            min_value = 0
                        Case 8 'exit tunnel delay
                            max_value = 300
                            min_value = 1
                    End Select
                Case Else '2
                    ' Header rows 0 and 5 and combo row 11 have no Case here.
                    Select Case row_num
                        Case 1 'Number of levels
                            max_value = 30
                            min_value = 1
                        Case 2 'cycle time in sec
                            max_value = 9999
                            min_value = 0
                        Case 3, 4  'high/low level delay
                            max_value = 300
                            min_value = 10
                        Case 6 'NumOfLvlFirstTunnel	
                            max_value = 30
                            min_value = 0
                        Case 7 'MaxFan
                            If m_enumPlatinumType = ENUM_CONTROLLERS.Platinum_Jr Then
                                max_value = 20
                            Else
                                max_value = 50
                            End If

                            min_value = 0
                        Case 8 'exit tunnel delay
                            max_value = 300
                            min_value = 1
                        Case 9        'DiffToExitTunnel
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 36
                                min_value = 0.9
                            Else
                                max_value = 20
                                min_value = 0.5
                            End If
                        Case 10    'OutToLvlTunnel
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 90
                                min_value = -90
                            Else
                                max_value = 50
                                min_value = -50
                            End If
                        ' Allowed range is 0 to 20 in Celsius, or 0 to 36 (20 × 1.8) in
                        ' Fahrenheit.
                        Case 12   'WindChillLimit
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 36
                                min_value = 0.0
                            Else
                                max_value = 20
                                min_value = 0
                            End If
                        Case 13 'RHEffect
                            ' Allowed range is 0 to 2 in Celsius, or 0 to 3.6 (2 × 1.8) in
                            ' Fahrenheit.
                            If temp_unit = TempUnits.Fahrenheit Then
                                max_value = 3.6
                                min_value = 0.0
                            Else
                                max_value = 2
                                min_value = 0
                            End If
                    End Select
            End Select
            ' For example, a Celsius DiffToExitTunnel of 0.3 falls below 0.5. The message then
            ' shows the limits 0.5 and 20, and the cell returns to its help_array value.
            If CheckMinMaxValue(value, min_value, max_value) = False Then
                ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                ' An accepted value becomes the fallback for later rejected edits to the same
                ' cell.
                help_array(row_num, col_num) = value
            End If
        End If
    End Sub

#End Region

End Class
