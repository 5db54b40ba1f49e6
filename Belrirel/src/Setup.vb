' Holds the installation setup record for table Menu_8_1P, moves it between the raw byte buffer
' and the Setup_Struct fields, and shows it as a two-column grid of labels and values. Every
' version-dependent entry point acts only when Table_Version is 6, and for any other version it
' leaves the data and the grid untouched. CopyData fills the struct and refreshes the base-class
' unit fields. SetRowsAndColsNum, PrepareGridForDisplay and ConvertDataFromStructureToDataTable
' build the grid, ValueValidation checks edits against help_array, and UpdateStruct writes edited
' values back. The UpdateVariables overloads hand the chosen units and counts to other screens.
Imports System.Windows.Forms

Public Class Setup
    Inherits SolnoLio.cPlatinumTable
    '==================================================================================================
    '   Permanent data for the table
    '   Data type :Mix
    '   Table ID  :Menu_8_1P
    '   Type      :Setup
    '   Size      :48 
    '==================================================================================================
    Private install_setup As Setup_Struct
    ''' <summary>
    ''' Assigned only in InitializeTable, and only when a related object whose runtime type name is
    ''' PressureCardFailedFlag is supplied; otherwise it stays Nothing.
    ''' </summary>
    Private m_objStaticPressureFailed As PressureCardFailedFlag
    Public Sub New()
        ' Command ID 59 and the table name identify this table to the base class; the grid hides
        ' its column headers and the table may be sent.
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        m_strTableName = "Menu_8_1P"
        enable_send_to = True
    End Sub
    Public ReadOnly Property GrowingZones() As Byte
        Get
            ' These read-only properties return whatever CopyData or UpdateStruct last wrote into
            ' install_setup; GrowingZones is the field the grid limits to 1 through 4 in row 6.
            Return install_setup.Growth_Cisons
        End Get
    End Property
    Public ReadOnly Property Tunnel() As Byte
        Get
            Return install_setup.Tunnel_Level
        End Get
    End Property
    Public ReadOnly Property NaturalVent() As Byte
        Get
            Return install_setup.Natural
        End Get
    End Property
    Public ReadOnly Property MinimumVent() As Byte
        Get
            ' MinimumVent reads the Power field, which the grid shows in row 8 as a yes/no combo.
            Return install_setup.Power
        End Get
    End Property

    Public ReadOnly Property WeatherStation() As Byte
        Get
            ' Weather_Station appears in grid row 7, where ValueValidation limits it to 0 through
            ' 4.
            Return install_setup.Weather_Station
        End Get
    End Property
    '==========================================================================
    '   Description     :  Init Table
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call must come first because the loop below reads _RelatedObjects, which this
        ' class never fills itself.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For intCounter As Integer = 0 To _RelatedObjects.Count - 1
            ' Objects are matched by the string name of their runtime type, so objects of any
            ' other type are ignored; if two matching objects are passed, the later one wins.
            Select Case _RelatedObjects(intCounter).GetType.Name
                Case "PressureCardFailedFlag" : m_objStaticPressureFailed = _RelatedObjects(intCounter)
            End Select
        Next
    End Sub
    '==========================================================================
    '   Description     :  Copy the data to the actual data structure
    '   Parameters      :  direction ; data direction
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only layout version 6 is known, so for any other version the struct keeps its previous
        ' contents.
        If Me.Table_Version() = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        'Installation Mode
        Dim count_byte As Integer = 1

        ' data_direction decides whether each call reads the field from conv_buf or writes it into
        ' conv_buf, so one routine serves both receive and send.
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Language, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Measure, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Pressure_Unit, data_direction, count_byte, Me.IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Growth_Cisons, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Power, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Natural, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Tunnel_Level, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.History_Res, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Length_Unit, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Capacity_Unit, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Speed_Unit, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Weight_Unit, data_direction, count_byte, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, install_setup.Weather_Station, data_direction, count_byte, Me.IsBigEndian)
        ' After the conversion, the base-class unit fields are refreshed from the struct in either
        ' direction; temp_unit takes the raw Measure code.
        temp_unit = install_setup.Measure

        ' Capacity code 1 maps to CMH and every other code maps to CFM, so a stored 0 or 2 both
        ' show airflow in CFM.
        If (install_setup.Capacity_Unit = 1) Then
            capacity_unit = DalnoMex.CapcityUnits.CMH
        Else
            capacity_unit = DalnoMex.CapcityUnits.CFM
        End If

        ' Length code 0 maps to Meter and every other code maps to Foot.
        If (install_setup.Length_Unit = 0) Then
            length_unit = DalnoMex.LengthUnits.Meter
        Else
            length_unit = DalnoMex.LengthUnits.Foot
        End If

        ' Pressure, speed and weight codes are copied as numbers, so each stored code must equal
        ' the numeric value of the matching base-class unit.
        _PressureUnit = install_setup.Pressure_Unit
        speed_unit = install_setup.Speed_Unit
        weight_unit = install_setup.Weight_Unit
    End Sub
    '************************************************************************************
    '************************************************************************************
    '*********************               DATA      GRID               ********************
    '************************************************************************************
    '************************************************************************************

    '==========================================================================
    '   Description     :  Prepare the graphics in the grid
    '   Parameters      :  grid : the data grid to prepare
    '   Return Value    :  true if ok
    '==========================================================================
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version the function ends without a Return and so yields False.
        If [Table_Version]() = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Column 0 holds the row labels and cannot be edited; only column 1 carries values.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Rows 0 to 5 and 8 to 11 become combo boxes, while rows 6 and 7 stay free-text cells
        ' whose numbers ValueValidation checks.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(9, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(10, 1) = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(11, 1) = New DataGridViewComboBoxCell()
        ' Each assignment supplies one option text whose key is the prefix plus the option index.
        ' The loop bounds set the option counts: two for temperature, capacity, length, weight and
        ' the three yes/no rows, three for speed, six for pressure and thirteen for history
        ' resolution.
        For count_el As Integer = 0 To 1
            dg_display.ComboCellList(0, 1) = Language("PPE_Temp_Combo" & count_el.ToString)
            dg_display.ComboCellList(2, 1) = Language("PPE_Fan_Air_Combo" & count_el.ToString)
            dg_display.ComboCellList(3, 1) = Language("PPE_Length_Combo" & count_el.ToString)
            dg_display.ComboCellList(4, 1) = Language("PPE_Scale_Set_Weight_Combo" & count_el.ToString)
            dg_display.ComboCellList(8, 1) = Language("PPE_Combo_Yes_No" & count_el.ToString)
            dg_display.ComboCellList(9, 1) = Language("PPE_Combo_Yes_No" & count_el.ToString)
            dg_display.ComboCellList(10, 1) = Language("PPE_Combo_Yes_No" & count_el.ToString)
        Next
        For count_el As Integer = 0 To 2
            dg_display.ComboCellList(5, 1) = Language("PPE_Speed_Combo" & count_el.ToString)
        Next
        For count_el As Integer = 0 To 5
            dg_display.ComboCellList(1, 1) = Language("PPE_Pressure_Unit_Combo" & count_el.ToString)
        Next
        For count_el As Integer = 0 To 12
            dg_display.ComboCellList(11, 1) = Language("PPE_His_Res_Combo" & count_el.ToString)
        Next
        Return True
    End Function
    '==========================================================================
    '   Description     :  Fill the label table with the labels for the grid
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub SetRowsAndColsNum()
        ' Twelve rows cover grid rows 0 to 11, which the fill, read-back and validation code all
        ' address directly.
        If Table_Version() = 6 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 12
        End If
    End Sub
    '==========================================================================
    '   Description     :  Should be overridden when the object date grid is
    '                      to be any different than the data
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If [Table_Version]() = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        ' This loop relies on m_intTableTotalRows having been set by SetRowsAndColsNum; the labels
        ' come from keys PPE_Instal_Setup0 through PPE_Instal_Setup11.
        For count_lines As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PPE_Instal_Setup" & count_lines.ToString), count_lines, 0)
        Next
        ' Each stored code becomes display text by appending it to the same key prefix used for
        ' the combo options. For example, Pressure_Unit 3 looks up "PPE_Pressure_Unit_Combo3", so
        ' the option index and the stored code stay aligned.
        dg_table.Item(0, 1) = Language("PPE_Temp_Combo" & install_setup.Measure.ToString)
        dg_table.Item(1, 1) = Language("PPE_Pressure_Unit_Combo" & install_setup.Pressure_Unit.ToString)
        dg_table.Item(2, 1) = Language("PPE_Fan_Air_Combo" & install_setup.Capacity_Unit.ToString)
        dg_table.Item(3, 1) = Language("PPE_Length_Combo" & install_setup.Length_Unit.ToString)
        dg_table.Item(4, 1) = Language("PPE_Scale_Set_Weight_Combo" & install_setup.Weight_Unit.ToString)
        dg_table.Item(5, 1) = Language("PPE_Speed_Combo" & install_setup.Speed_Unit.ToString)
        ' Growing zones and the weather station are shown as plain numbers, not looked up as text.
        dg_table.Item(6, 1) = install_setup.Growth_Cisons
        dg_table.Item(7, 1) = install_setup.Weather_Station
        ' The grid row order differs from the buffer order: Power, Natural and Tunnel_Level sit in
        ' rows 8 to 10 even though they follow Growth_Cisons in conv_buf.
        dg_table.Item(8, 1) = Language("PPE_Combo_Yes_No" & install_setup.Power.ToString)
        dg_table.Item(9, 1) = Language("PPE_Combo_Yes_No" & install_setup.Natural.ToString)
        dg_table.Item(10, 1) = Language("PPE_Combo_Yes_No" & install_setup.Tunnel_Level.ToString)
        dg_table.Item(11, 1) = Language("PPE_His_Res_Combo" & install_setup.History_Res.ToString)
        ' ValueValidation restores rejected entries from help_array, so the snapshot is taken only
        ' after every cell has been filled.
        Me.UpdateHelpArray(dg_table)

    End Sub

    '==========================================================================
    '   Description     :  Update the structure with the new values of the
    '                      grid.  Be sure to check ushort = int32 = boolean
    '                      and strings
    '   Parameters      :  direction ; data transfer direction, only valid
    '                      for dataorder
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If [Table_Version]() = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub
    ''' <summary>
    ''' Values are read from dg_display rather than dg_table, row by row, using the same
    ''' row-to-field mapping UpdateDataGridVer6 uses to fill the grid.
    ''' </summary>
    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        install_setup.Measure = dg_display.Item(0, 1)
        install_setup.Pressure_Unit = dg_display.Item(1, 1)
        install_setup.Capacity_Unit = dg_display.Item(2, 1)
        install_setup.Length_Unit = dg_display.Item(3, 1)
        install_setup.Weight_Unit = dg_display.Item(4, 1)
        install_setup.Speed_Unit = dg_display.Item(5, 1)
        install_setup.Growth_Cisons = dg_display.Item(6, 1)
        install_setup.Weather_Station = dg_display.Item(7, 1)
        install_setup.Power = dg_display.Item(8, 1)
        install_setup.Natural = dg_display.Item(9, 1)
        install_setup.Tunnel_Level = dg_display.Item(10, 1)
        install_setup.History_Res = dg_display.Item(11, 1)
    End Sub
    '==========================================================================
    '   Description     :  Validate the content of the data
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim val_min As Object = 0
        Dim val_max As Object = 0

        ' Only rows 6 and 7 are checked; an edit in any other row leaves the method at Case Else
        ' without touching help_array.
        Dim tmp_value As Object = dg_table.Item(row_num, col_num)
        Select Case row_num
            Case 6 'Growing zones
                ' Because And does not short-circuit, both tests always run, and an entry that
                ' fails either one is replaced by the last accepted value without any message.
                If Not (DalnoMex.Utilities.CheckMinus(tmp_value) And IsNumeric(tmp_value)) Then
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' Growing zones must lie between 1 and 4: an entry of 5 shows the range message
                ' and reverts, while 3 is accepted.
                val_min = 1
                val_max = 4
            Case 7 'Weather station
                If Not (DalnoMex.Utilities.CheckMinus(tmp_value) And IsNumeric(tmp_value)) Then
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' The weather station number may be 0 through 4, so 0 is allowed here, unlike
                ' growing zones.
                val_min = 0
                val_max = 4
            Case Else
                Exit Sub
        End Select

        ' When the value is out of range, the bounds are shown and the cell reverts. When it is in
        ' range, help_array takes the new value, so a later rejected edit reverts to it rather
        ' than to the original.
        If Not (DalnoMex.Utilities.CheckMinMaxValue(tmp_value, val_min, val_max)) Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PPE_Message3"), val_min, val_max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = tmp_value
        End If
    End Sub


    '==========================================================================
    '   Description     :  If a screen needs to update other screens' variables
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub UpdateVariables(ByRef temp_unit As DalnoMex.TempUnits, ByRef weight_unit As DalnoMex.WeightUnits, ByRef pressure_unit As DalnoMex.PressureUnits, ByRef capacity_unit As DalnoMex.CapcityUnits, ByRef length_unit As DalnoMex.LengthUnits, ByRef Speed_unit As DalnoMex.SpeedUnits, ByRef growing_zones As Byte, ByRef weather_station_number As Byte, ByRef rain_unit As DalnoMex.RainUnits)
        ' The temperature and pressure codes are passed on unchanged, while length uses the same
        ' 0-is-Meter rule as CopyDataVer6. rain_unit is not assigned here, so it keeps whatever
        ' the caller passed in.
        temp_unit = install_setup.Measure
        pressure_unit = install_setup.Pressure_Unit

        If (install_setup.Length_Unit = 0) Then
            length_unit = DalnoMex.LengthUnits.Meter
        Else
            length_unit = DalnoMex.LengthUnits.Foot
        End If

        ' The capacity code is passed through as its raw number here, without the 1-to-CMH mapping
        ' that CopyDataVer6 applies.
        capacity_unit = install_setup.Capacity_Unit
        Speed_unit = install_setup.Speed_Unit
        growing_zones = install_setup.Growth_Cisons
        weather_station_number = install_setup.Weather_Station
        weight_unit = install_setup.Weight_Unit
    End Sub
    '==========================================================================
    '   Description     :  If a screen needs to update other screens' variables
    '                      Differnt version of UpdateVariable
    '   Parameters      :
    '   Return Value    :
    '==========================================================================
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Values are appended to the caller's list rather than replacing it, and callers must read
        ' them by position: Measure, Weight_Unit, Pressure_Unit, Capacity_Unit, Speed_Unit,
        ' Length_Unit, Weather_Station, Growth_Cisons, then the pressure-card flag.
        VariablesList.Add(install_setup.Measure)
        VariablesList.Add(install_setup.Weight_Unit)
        VariablesList.Add(install_setup.Pressure_Unit)
        VariablesList.Add(install_setup.Capacity_Unit)
        VariablesList.Add(install_setup.Speed_Unit)
        VariablesList.Add(install_setup.Length_Unit)
        VariablesList.Add(install_setup.Weather_Station)
        VariablesList.Add(install_setup.Growth_Cisons)
        ' The last entry is m_enumPressureCardFailed, which no method in this class assigns.
        VariablesList.Add(m_enumPressureCardFailed)
    End Sub

End Class
