''' <summary>
''' Holds a controller's configuration record and moves it between a serialized buffer, a two-column
''' grid (label, value) and back again. The record's shape depends on Table_Version: version 2 uses
''' ConfigData, version 3 adds two analog outputs, and versions 4 and 5 add length and capacity unit
''' codes. InitializeTable must run first because it creates the version-specific record in
''' m_structConfig. CopyData moves fields between the record and conv_buf.
''' ConvertDataFromStructureToDataTable and PrepareGridForDisplay fill and format the grid,
''' ValueValidation checks each edited cell, and UpdateStruct writes the edited grid back into the
''' record.
''' </summary>
Public Class Configuration
    Inherits SolnoLio.cAC2000Table
#Region "Local_Structures"
    ''' <summary>
    ''' Base record shared by every version; its fields are reached only through the late-bound
    ''' m_structConfig, so field names here must match the names used in CopyData and the grid
    ''' methods exactly.
    ''' </summary>
    Private Class ConfigData
        Public measure As Byte
        Public speed As Byte
        Public auto_reduction As Byte
        Public feed_method As Byte
        Public tunnel_level As Byte
        Public levels As Byte
        Public zones As Byte
        Public empty_house As Byte
        ''' <summary>
        ''' VB array bounds are inclusive, so open(4) and close(4) hold five Int16 values each
        ''' (indexes 0 to 4), which gives the ten open/close rows in the grid.
        ''' </summary>
        Public open(4) As Int16
        Public close(4) As Int16
    End Class

    ''' <summary>
    ''' Version 3 layout: analog_out(1) gives two bytes, one for each analog output selector shown
    ''' in grid rows 3 and 4.
    ''' </summary>
    Private Class ConfigForVersion3
        Inherits ConfigData
        Public analog_out(1) As Byte
    End Class


    ''' <summary>
    ''' Version 4 and 5 layout; the two unit bytes are serialized right after empty_house and appear
    ''' as grid rows 18 and 19.
    ''' </summary>
    Private Class ConfigForVersion4
        Inherits ConfigForVersion3
        Public Length_Unit As Byte
        Public Capacity_unit As Byte
    End Class

#End Region
#Region "Properties"

#Region "All versions"
    ''' <summary>
    ''' Until InitializeTable runs, m_structConfig is Nothing, so every property and copy method
    ''' below depends on that call having been made after construction.
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 18
        Me.m_strTableName = "Configuration"
        Me.enable_send_to = True
    End Sub
    Public ReadOnly Property Levels() As Byte
        Get
            Levels = CByte(Me.m_structConfig.levels)
        End Get
    End Property

    Public ReadOnly Property TunnelsLevel() As Byte
        Get
            TunnelsLevel = CByte(Me.m_structConfig.tunnel_level)
        End Get
    End Property
    Public ReadOnly Property ConfigTempUnit() As DalnoMex.TempUnits
        Get
            ' A measure byte of 0 maps to Celsius; any other value, not only 1, maps to
            ' Fahrenheit.
            If Me.m_structConfig.measure = 0 Then
                ConfigTempUnit = DalnoMex.TempUnits.Celsius
            Else
                ConfigTempUnit = DalnoMex.TempUnits.Fahrenheit
            End If
        End Get
    End Property

    Public ReadOnly Property FeedMethod() As DalnoMex.TempUnits
        Get
            FeedMethod = CType(CByte(Me.m_structConfig.feed_method), DalnoMex.TempUnits)
        End Get
    End Property
    Public ReadOnly Property Measure() As DalnoMex.TempUnits
        Get
            Measure = CType(CByte(Me.m_structConfig.measure), DalnoMex.TempUnits)
        End Get
    End Property
    Public ReadOnly Property EmptyHouse() As DalnoMex.TempUnits
        Get
            EmptyHouse = CType(CByte(Me.m_structConfig.empty_house), DalnoMex.TempUnits)
        End Get
    End Property
    ''' <summary>
    ''' Overrides the base property so callers get a unit even on versions whose record has no
    ''' Length_Unit byte.
    ''' </summary>
    Public Overrides Property LengthUnit() As DalnoMex.LengthUnits
        Get
            ' Versions up to 3 have no Length_Unit member, so reading it through the late-bound
            ' object would fail; METERIC (0) is returned instead.
            Select Case Table_Version
                Case 0 To 3
                    LengthUnit = DalnoMex.LengthUnits.METERIC
                Case Else
                    LengthUnit = CType(CByte(Me.m_structConfig.Length_Unit), DalnoMex.LengthUnits)
            End Select
        End Get
        Set(value As DalnoMex.LengthUnits)
            ' The setter updates only the inherited length_unit field; the Length_Unit byte in the
            ' record is left unchanged until the next CopyData or UpdateStructVer4.
            length_unit = value
        End Set
    End Property

#End Region

#End Region

#Region "local Variables"
    ''' <summary>
    ''' Declared as Object so one set of code can address ConfigData, ConfigForVersion3 or
    ''' ConfigForVersion4 through late binding; touching a member the current instance lacks fails
    ''' at run time, which is why each access to analog_out or the unit bytes is gated on
    ''' Table_Version.
    ''' </summary>
    Protected m_structConfig As Object
#End Region

#Region "Methods"

#Region "All versions"

    ''' <summary>
    ''' The base initialization runs first so Table_Version is available for choosing the record
    ''' class; for any version other than 2 to 5, no record is created here.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Table_Version = 2 Then
            m_structConfig = New ConfigData
        ElseIf Table_Version = 3 Then
            m_structConfig = New ConfigForVersion3
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            m_structConfig = New ConfigForVersion4
        End If

    End Sub
    ''' <summary>
    ''' Index starts at 1 and is handed to every ElementConverter call, and ByRef into the helpers,
    ''' so the call order below is the field order in conv_buf. Version 2: measure, speed,
    ''' auto_reduction, feed_method, tunnel_level, levels, zones, five open, five close,
    ''' empty_house. Version 3 puts two analog_out bytes where speed was. Versions 4 and 5 move
    ''' empty_house before the open values and follow it with Length_Unit and Capacity_unit.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim Index As Int32 = 1
        Dim SI As Int32


        'for data conversion with big endian systems.
        '********************************************
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.measure, data_direction, Index, IsBigEndian)

        'measure data_direction is called to complete measure Enum to unsigned int sent and the opposite
        'when we call it with specific structure and the convert buffer byte array - **** We need to have the structure as General type !!!


        If Table_Version = 2 Then
            ' Only version 2 has a speed byte in this position; later versions use the same slot
            ' for the two analog outputs instead.
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.speed, data_direction, Index, IsBigEndian)
        ElseIf Table_Version >= 3 Then
            CopyDataVer3(data_direction, Index)

        End If

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.auto_reduction, data_direction, Index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.feed_method, data_direction, Index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.tunnel_level, data_direction, Index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.levels, data_direction, Index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.zones, data_direction, Index, IsBigEndian)
        ' From version 4, empty_house is serialized before the unit bytes and the open/close
        ' arrays instead of at the end, so these two blocks must stay in this order relative to
        ' the loops.
        If Table_Version >= 4 Then
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.empty_house, data_direction, Index, IsBigEndian)
        End If
        If Table_Version >= 4 Then
            CopyDataVer4(data_direction, Index)
        End If
        ' Loop bounds come from the array length (5), so each loop converts five Int16 values in
        ' index order, open first and then close.
        For SI = 0 To m_structConfig.open.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.open(SI), data_direction, Index, IsBigEndian)
        Next
        For SI = 0 To m_structConfig.close.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.close(SI), data_direction, Index, IsBigEndian)
        Next
        ' Versions 2 and 3 carry empty_house as the last field; version 4 and later already
        ' handled it above, so it is never converted twice.
        If Table_Version < 4 Then
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.empty_house, data_direction, Index, IsBigEndian)

        End If


    End Sub
    ''' <summary>
    ''' Called only when Table_Version is 3 or more, because ConfigData has no analog_out member and
    ''' late binding would fail on it.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection, ByRef index As Integer)
        Dim SI As Int32

        For SI = 0 To m_structConfig.analog_out.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.analog_out(SI), data_direction, index, IsBigEndian)
        Next
    End Sub
    ''' <summary>
    ''' After converting both unit bytes, it copies them into the inherited length_unit and
    ''' capacity_unit fields, so those fields reflect whatever passed through the buffer in either
    ''' direction.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection, ByRef index As Integer)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.Length_Unit, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structConfig.Capacity_unit, data_direction, index, IsBigEndian)
        length_unit = CType(CByte(m_structConfig.Length_Unit), DalnoMex.LengthUnits)
        capacity_unit = CType(CByte(m_structConfig.Capacity_unit), DalnoMex.CapcityUnits)
    End Sub
    ''' <summary>
    ''' Picks the formatting routine by version; each newer routine calls the older one first and
    ''' then adds or replaces the cells that differ.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Table_Version = 2 Then
            PrepareGridForDisplay = DisplayDataGridVer2(dg_display)
        ElseIf Table_Version = 3 Then
            PrepareGridForDisplay = DisplayDataGridVer3(dg_display)
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            PrepareGridForDisplay = DisplayDataGridVer4(dg_display)
        End If
    End Function
    ''' <summary>
    ''' Sets up the version 2 layout: column 0 holds read-only labels, and column 1 holds the
    ''' values, with combo cells for the rows that store codes rather than numbers.
    ''' </summary>
    Public Overridable Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim index As Int32

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        'We will show only the needed memebers in the table display.
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language.Item("Ac2_Config_Col2").ToString


        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        For index = 0 To 1
            dg_display.ComboCellList(0, 1) = Language.Item("Ac2_Yes_No" & CStr(index))
        Next
        'the combobox for measurement
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        For index = 0 To 1
            dg_display.ComboCellList(1, 1) = Language.Item("Measure" & CStr(index))
        Next

        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        ' And binds tighter than Or, so this reads (type 2 with major 7) or type 8; those
        ' controllers get three ventilation choices (Ac2_Config_Vent0 to 2), all others get two.
        If ControllerType = 2 And ControllerVersionMajor = 7 Or ControllerType = 8 Then
            For index = 0 To 2

                dg_display.ComboCellList(3, 1) = Language.Item("Ac2_Config_Vent" & CStr(index))
            Next
        Else
            For index = 0 To 1

                dg_display.ComboCellList(3, 1) = Language.Item("Ac2_Config_Vent" & CStr(index))
            Next
        End If

        ' Guarded so that the version 3 and later path, which calls this routine first, does not
        ' turn row 6 into a combo; in those layouts row 6 holds zones as a plain number.
        If Table_Version <= 2 Then
            dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell
            If MinMaxMode = 1 Then
                For index = 0 To 2
                    dg_display.ComboCellList(6, 1) = Language.Item("Curve" & CStr(index))
                Next
            Else
                For index = 0 To 1
                    dg_display.ComboCellList(6, 1) = Language.Item("Curve" & CStr(index))
                Next
            End If
        End If
        dg_display.CellFormat(0, 1) = "{0:0}"
        DisplayDataGridVer2 = True

    End Function
    ''' <summary>
    ''' Starts from the version 2 formatting, then replaces row 3 with the first analog output combo
    ''' and adds row 4 for the second. The list order None, fan, Light, VariableHeat, and fan 2 on
    ''' version 5, matches the codes 0 to 4 decoded by GetAnalogOutputSelect.
    ''' </summary>
    Public Overridable Function DisplayDataGridVer3(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim index As Int32

        DisplayDataGridVer2(dg_display)
        ' A new combo cell replaces the ventilation combo that DisplayDataGridVer2 put on row 3,
        ' so the analog output list does not mix with the Ac2_Config_Vent entries.
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        'First analog out

        dg_display.ComboCellList(3, 1) = Language.Item("None")
        ' Version 5 splits the variable fan into two entries; VariableFan1 keeps code 1 and
        ' VariableFan2 is added last as code 4.
        If Table_Version >= 5 Then
            dg_display.ComboCellList(3, 1) = Language.Item("VariableFan1")
        Else
            dg_display.ComboCellList(3, 1) = Language.Item("VariableFan")
        End If
        dg_display.ComboCellList(3, 1) = Language.Item("Light")
        dg_display.ComboCellList(3, 1) = Language.Item("VariableHeat")
        If Table_Version >= 5 Then
            dg_display.ComboCellList(3, 1) = Language.Item("VariableFan2")
        End If
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        'Second analog out
        dg_display.ComboCellList(4, 1) = Language.Item("None")

        If Table_Version >= 5 Then
            dg_display.ComboCellList(4, 1) = Language.Item("VariableFan1")
        Else
            dg_display.ComboCellList(4, 1) = Language.Item("VariableFan")
        End If
        dg_display.ComboCellList(4, 1) = Language.Item("Light")
        dg_display.ComboCellList(4, 1) = Language.Item("VariableHeat")

        If Table_Version >= 5 Then
            dg_display.ComboCellList(4, 1) = Language.Item("VariableFan2")
        End If
        ' The curve combo moves from row 6 to row 7 here, because the extra analog output row
        ' shifts every row after row 3 down by one.
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
        'The number of Curves depends on the MinMaxMode and not on the version hardware
        If MinMaxMode = 1 Then
            For index = 0 To 2
                dg_display.ComboCellList(7, 1) = Language.Item("Curve" & CStr(index))
            Next
        Else
            For index = 0 To 1
                dg_display.ComboCellList(7, 1) = Language.Item("Curve" & CStr(index))
            Next
        End If
        dg_display.CellFormat(0, 1) = "{0:0}"
        DisplayDataGridVer3 = True

    End Function
    ''' <summary>
    ''' Adds the unit combos on rows 18 and 19 only when the controller is not AC200DTH_TnH, the
    ''' same condition SetRowsAndColsNum uses to add those two rows.
    ''' </summary>
    Public Overridable Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim index As Int32

        DisplayDataGridVer3(dg_display)
        If ACType <> DalnoMex.AC2000Type.AC200DTH_TnH Then
            dg_display.CellPresentation(18, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(19, 1) = New DataGridViewComboBoxCell

            For index = 0 To 1
                dg_display.ComboCellList(18, 1) = Language.Item("Length_Unit" & CStr(index))
                dg_display.ComboCellList(19, 1) = Language.Item("Capacity_Unit" & CStr(index))
            Next
        End If
        DisplayDataGridVer4 = True
    End Function

#End Region
#Region "Table_version depended"

    ''' <summary>
    ''' Row count example: version 2 gives 17 rows, version 3 gives 18, and version 4 or 5 on any
    ''' type except AC200DTH_TnH gives 20 (18 rows plus the two unit rows). Column count is always
    ''' 2.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2      'fix number of columns
        m_intTableTotalRows = 17      'At the least it's 17 entries - to fulfill the data table.
        If Table_Version >= 3 Then
            m_intTableTotalRows += 1
        End If
        'Table column number - changed!!!
        If Not ACType = DalnoMex.AC2000Type.AC200DTH_TnH And Table_Version >= 4 Then
            m_intTableTotalRows += 2
        End If
    End Sub
    ''' <summary>
    ''' Fills column 0 with labels and column 1 with the record's values, choosing the layout by
    ''' version; versions outside 2 to 5 leave the table untouched.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        ElseIf Table_Version = 3 Then
            UpdateDataGridVer3(dg_table, m_intTableTotalRows)

        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Row layout for version 2: 0 empty house, 1 measure, 2 levels, 3 ventilation (speed), 4
    ''' tunnel level, 5 zones, 6 curve, then rows 7 to 16 alternating open(n) and close(n).
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Int32

        'Update calibration table
        'to display text with variables, sign the variable in the query as . name variable


        For index = 0 To m_intTableTotalRows - 1
            dg_table(index, 0) = Language.Item("Ac2_Config_Row" & CStr(index))

        Next
        ' An empty_house value of 1 is shown as Ac2_Yes_No0 and anything else as Ac2_Yes_No1;
        ' UpdateStructVer2 applies the same mapping in reverse.
        If m_structConfig.empty_house = 1 Then
            dg_table(0, 1) = Language.Item("Ac2_Yes_No0")
        Else
            dg_table(0, 1) = Language.Item("Ac2_Yes_No1")

        End If
        dg_table(1, 1) = Language.Item("Measure" & m_structConfig.measure)
        dg_table(2, 1) = m_structConfig.levels
        dg_table(3, 1) = Language.Item("Ac2_Config_Vent" & m_structConfig.speed)
        dg_table(4, 1) = m_structConfig.tunnel_level
        dg_table(5, 1) = m_structConfig.zones
        dg_table(6, 1) = Language.Item("Curve" & m_structConfig.auto_reduction)
        ' Open and close values alternate by row, so open(n) sits on row 7 + 2n and close(n) on
        ' row 8 + 2n; for example, open(2) is row 11 and close(2) is row 12.
        dg_table(7, 1) = m_structConfig.open(0)
        dg_table(8, 1) = m_structConfig.close(0)
        dg_table(9, 1) = m_structConfig.open(1)
        dg_table(10, 1) = m_structConfig.close(1)
        dg_table(11, 1) = m_structConfig.open(2)
        dg_table(12, 1) = m_structConfig.close(2)
        dg_table(13, 1) = m_structConfig.open(3)
        dg_table(14, 1) = m_structConfig.close(3)
        dg_table(15, 1) = m_structConfig.open(4)
        dg_table(16, 1) = m_structConfig.close(4)
        ' Snapshots the freshly filled table into help_array, which ValueValidation uses to
        ' restore a cell when an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' NumberOfRows sets only how many labels are written; the values always fill rows 0 to 17, so
    ''' callers pass at least 18 to label every value row.
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable, NumberOfRows As Integer)
        Dim index As Int32

        'Update calibration table
        'to display text with variables, sign the variable in the query as . name variable


        For index = 0 To NumberOfRows - 1
            ' Version 3 and later use label keys with a _Ver3 suffix, because their rows are
            ' shifted by the extra analog output row.
            dg_table(index, 0) = Language.Item("Ac2_Config_Row" & CStr(index) & "_Ver3")

        Next
        If m_structConfig.empty_house = 1 Then
            dg_table(0, 1) = Language.Item("Ac2_Yes_No0")
        Else
            dg_table(0, 1) = Language.Item("Ac2_Yes_No1")

        End If
        dg_table(1, 1) = Language.Item("Measure" & m_structConfig.measure)
        dg_table(2, 1) = m_structConfig.levels
        ' The analog output bytes are turned into display text by GetAnalogOutputSelect, so the
        ' cell shows the same text as the combo item at that code's position.
        dg_table(3, 1) = GetAnalogOutputSelect(CByte(m_structConfig.analog_out(0)))

        dg_table(4, 1) = GetAnalogOutputSelect(CByte(m_structConfig.analog_out(1)))
        dg_table(5, 1) = m_structConfig.tunnel_level
        dg_table(6, 1) = m_structConfig.zones
        dg_table(7, 1) = Language.Item("Curve" & m_structConfig.auto_reduction)
        dg_table(8, 1) = m_structConfig.open(0)
        dg_table(9, 1) = m_structConfig.close(0)
        dg_table(10, 1) = m_structConfig.open(1)
        dg_table(11, 1) = m_structConfig.close(1)
        dg_table(12, 1) = m_structConfig.open(2)
        dg_table(13, 1) = m_structConfig.close(2)
        dg_table(14, 1) = m_structConfig.open(3)
        dg_table(15, 1) = m_structConfig.close(3)
        dg_table(16, 1) = m_structConfig.open(4)
        dg_table(17, 1) = m_structConfig.close(4)
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Labels the first 18 rows with the version 3 layout; on non-TnH controllers it then adds
    ''' labels and unit texts for rows 18 and 19.
    ''' </summary>
    Public Overridable Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)

        UpdateDataGridVer3(dg_table, m_intTableTotalRows - 2)
        If ACType <> DalnoMex.AC2000Type.AC200DTH_TnH Then

            UpdateDataGridVer3(dg_table, m_intTableTotalRows - 2)
            dg_table(18, 0) = Language.Item("Ac2_Config_Row18")
            dg_table(19, 0) = Language.Item("Ac2_Config_Row19")
            ' Unit texts are looked up by appending the raw byte to the key, so a byte of 1 shows
            ' Length_Unit1.
            dg_table(18, 1) = Language.Item("Length_Unit" & m_structConfig.Length_Unit)
            dg_table(19, 1) = Language.Item("Capacity_Unit" & m_structConfig.Capacity_unit)
        Else
            ' On AC200DTH_TnH controllers the table has 18 rows, so the full row count is passed
            ' to label all of them.
            UpdateDataGridVer3(dg_table, m_intTableTotalRows)
        End If
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Maps an analog output code to its display text: 0 None, 1 VariableFan (VariableFan1 on
    ''' version 5 and later), 2 Light, 3 VariableHeat, 4 VariableFan2. Any other code returns an
    ''' empty string.
    ''' </summary>
    Public Function GetAnalogOutputSelect(ByVal analog_output As Byte) As String

        Dim output = ""
        Select Case analog_output

            Case 0 : output = Language.Item("None")


            Case 1


                If Table_Version >= 5 Then
                    output = (Language.Item("VariableFan1"))
                Else
                    output = (Language.Item("VariableFan"))
                End If

            Case 2


                output = (Language.Item("Light"))

            Case 3
                output = Language.Item("VariableHeat")
            Case 4
                output = (Language.Item("VariableFan2"))
        End Select
        Return output
    End Function

#End Region
#Region "Render to screen"
    ''' <summary>
    ''' Writes the edited grid back into the record using the layout for the current version;
    ''' AbortTransmit is not used here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        ElseIf Table_Version = 3 Then
            UpdateStructVer3(dg_table, dg_display)
        ElseIf Table_Version = 4 Or Table_Version = 5 Then
            UpdateStructVer4(dg_table, dg_display)
        End If

    End Sub
    ''' <summary>
    ''' Rows that carry combo cells (measure, speed, curve) are read through dg_display, and plain
    ''' numeric rows through dg_table. The row numbers must match those used by UpdateDataGridVer2.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim index As Int32
        Dim table_row As Integer
        ' Only the first Yes/No entry stores 1; any other text stores 0.
        If ((dg_table(0, 1, -1).ToString) = Language.Item("Ac2_Yes_No0").ToString) Then
            m_structConfig.empty_house = CByte("1")
        Else
            m_structConfig.empty_house = CByte("0")
        End If
        ' CByte throws if the cell content cannot be converted to a Byte in the 0 to 255 range;
        ' ValueValidation limits the numeric rows to ranges that fit.
        m_structConfig.measure = CByte(dg_display.Item(1, 1))
        m_structConfig.levels = CByte(dg_table(2, 1))
        m_structConfig.speed = CByte(dg_display.Item(3, 1))

        m_structConfig.tunnel_level = CByte(dg_table(4, 1))
        m_structConfig.zones = CByte(dg_table(5, 1))
        m_structConfig.auto_reduction = CByte(dg_display.Item(6, 1))
        ' Open values are read from rows 7, 9, 11, 13 and 15, and close values from rows 8 to 16
        ' in steps of two, mirroring the layout written by UpdateDataGridVer2.
        table_row = 7
        For index = 0 To m_structConfig.open.Length - 1
            m_structConfig.open(index) = CShort(dg_table(table_row, 1, -1))
            table_row += 2
        Next
        table_row = 8
        For index = 0 To m_structConfig.close.Length - 1
            m_structConfig.close(index) = CShort(dg_table(table_row, 1, -1))
            table_row += 2
        Next


    End Sub
    ''' <summary>
    ''' Same as UpdateStructVer2 but shifted for the version 3 layout: the two analog outputs come
    ''' from rows 3 and 4, tunnel level, zones and curve move to rows 5 to 7, and open/close start
    ''' at rows 8 and 9.
    ''' </summary>
    Public Overridable Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim index As Int32
        Dim table_row As Integer
        If ((dg_table(0, 1, -1).ToString) = Language.Item("Ac2_Yes_No0").ToString) Then
            m_structConfig.empty_house = CByte("1")
        Else
            m_structConfig.empty_house = CByte("0")
        End If
        m_structConfig.measure = CByte(dg_display.Item(1, 1))
        m_structConfig.levels = CByte(dg_table(2, 1))
        ' The analog output bytes come from the combo cells, so each stored code matches the
        ' item's position in the list built by DisplayDataGridVer3.
        m_structConfig.analog_out(0) = CByte(dg_display.Item(3, 1))
        m_structConfig.analog_out(1) = CByte(dg_display.Item(4, 1))
        m_structConfig.tunnel_level = CByte(dg_table(5, 1))
        m_structConfig.zones = CByte(dg_table(6, 1))
        m_structConfig.auto_reduction = CByte(dg_display.Item(7, 1))
        table_row = 8
        For index = 0 To m_structConfig.open.Length - 1
            m_structConfig.open(index) = CShort(dg_table(table_row, 1, -1))
            table_row += 2
        Next
        table_row = 9
        For index = 0 To m_structConfig.close.Length - 1
            m_structConfig.close(index) = CShort(dg_table(table_row, 1, -1))
            table_row += 2
        Next

    End Sub
    ''' <summary>
    ''' Fills everything shared with version 3 first; the unit rows exist only for non-TnH
    ''' controllers, so the unit bytes are read only under the same condition.
    ''' </summary>
    Public Overridable Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        UpdateStructVer3(dg_table, dg_display)

        If ACType <> DalnoMex.AC2000Type.AC200DTH_TnH Then
            m_structConfig.Length_Unit = CByte(dg_display.Item(18, 1))
            m_structConfig.Capacity_unit = CByte(dg_display.Item(19, 1))
        End If


    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Checks a single edited cell. A value that is not numeric or falls outside its row's range is
    ''' replaced by the last accepted value from help_array, while an accepted value becomes the new
    ''' fallback.
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        'If what was added is something other than number check that and if not reult to the original value
        'To check what we need min value. For AC2000 no need for temp value - only for Tnh2



        If Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        ElseIf Table_Version >= 3 Then
            ValueValidationVer3(row_num, col_num, dg_table)
        End If

    End Sub
    ''' <summary>
    ''' Row ranges for version 2: rows 2 and 4 allow 0 to 20, zones (row 5) allows 1 to 6, and
    ''' open/close rows 7 to 16 allow 0 to 999.
    ''' </summary>
    Private Sub ValueValidationVer2(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0

        Dim m_value As Object = dg_table(row_num, col_num, -1)

        'add a condition to all the row that are equal to the version 1 value!!!!
        If (row_num = 0 Or row_num = 1 Or row_num = 3 Or row_num = 6) Then
            ' Rows 0, 1, 3 and 6 are combo cells whose values come from fixed lists, so they skip
            ' the numeric checks.
            Return
        End If

        'check the cell value is a number and not something else (we have minus 'for military troubles.)
        Try

            ' Any exception from the checks is treated the same as a non-numeric entry: the
            ' previous value is restored.
            If Not DalnoMex.Utilities.CheckMinus(m_value) Or Not IsNumeric(m_value) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Return
            End If
        Catch ex As Exception
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

            Return
        End Try


        Select Case row_num
            Case 0
                min_value = 0
                max_value = 1
            Case 2
                min_value = 0
                max_value = 20
            Case 3
                min_value = 0
                max_value = 1
            Case 4
                min_value = 0
                max_value = 20
            Case 5
                min_value = 1
                max_value = 6
            Case 7 To 16
                min_value = 0
                max_value = 999
        End Select

        ' Example: typing 1000 into row 9 fails the 0 to 999 check, so a message shows the limits
        ' and the cell goes back to its help_array value; typing 250 is kept and stored as the new
        ' fallback.
        If Not DalnoMex.Utilities.CheckMinMaxValue(m_value, min_value, max_value) Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min_value, max_value)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

            Return
        Else
            help_array(row_num, col_num) = m_value
        End If

    End Sub
    ''' <summary>
    ''' Same check for version 3 and later, shifted one row: rows 2 and 5 allow 0 to 20, zones (row
    ''' 6) allows 1 to 6, and open/close rows 8 to 17 allow 0 to 999.
    ''' </summary>
    Private Sub ValueValidationVer3(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0

        Dim m_value As Object = dg_table(row_num, col_num, -1)

        'add a condition to all the row that are equal to the version 1 value!!!!
        If (row_num = 0 Or row_num = 1 Or row_num = 3 Or row_num = 4 Or row_num = 7 Or row_num = 18 Or row_num = 19) Then
            ' Skips the combo rows: empty house, measure, both analog outputs, curve, and the two
            ' unit rows of version 4 and later.
            Return
        End If

        'check the cell value is a number and not something else (we have minus 'for military troubles.)
        Try

            If Not DalnoMex.Utilities.CheckMinus(m_value) Or Not IsNumeric(m_value) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Return
            End If
        Catch ex As Exception
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

            Return
        End Try


        Select Case row_num
            Case 0
                min_value = 0
                max_value = 1
            Case 2, 5
                min_value = 0
                max_value = 20
            Case 6
                min_value = 1
                max_value = 6
            Case 8 To 17
                min_value = 0
                max_value = 999
        End Select

        If Not DalnoMex.Utilities.CheckMinMaxValue(m_value, min_value, max_value) Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min_value, max_value)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

            Return
        Else
            help_array(row_num, col_num) = m_value
        End If

    End Sub

#End Region

#Region "collect variables"
    ''' <summary>
    ''' Appends six values in a fixed order (measure, empty house, length unit, capacity unit,
    ''' levels, tunnels level), so readers of paramsList see them in that sequence. LengthUnit
    ''' returns METERIC on versions up to 3.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef paramsList As List(Of Object))

        paramsList.Add(Measure)
        paramsList.Add(EmptyHouse)
        paramsList.Add(LengthUnit)
        paramsList.Add(CapacityUnit)
        paramsList.Add(Levels)
        paramsList.Add(TunnelsLevel)

    End Sub
#End Region

#End Region
End Class
