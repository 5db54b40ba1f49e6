' Holds an installation setup record and moves it between a raw conversion buffer, a two-column
' grid and typed unit properties. CopyData fills or drains install_setup from conv_buf,
' ConvertDataFromStructureToDataTable turns the stored byte codes into localized label and value
' text, and PrepareGridForDisplay turns the value cells of rows 1 to 9 into drop-down cells.
' UpdateStruct reads the edited grid back into install_setup. All three grid methods give each row
' the same meaning: 0 vent mode, 1 temperature, 2 pressure, 3 capacity, 4 length, 5 weight, 6
' minimum vent, 7 natural, 8 tunnel, 9 history.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Public Class SetupPig
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' The one copy of the setup record that every property, the buffer copy and the grid methods
    ''' read or write.
    ''' </summary>
    Protected install_setup As Setup_Struct

    ''' <summary>
    ''' Sets the base table fields: column headers hidden, table name Setup, and enable_send_to
    ''' switched on.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 49
        _ShowColumnsHeader = False
        m_strTableName = "Setup"
        enable_send_to = True
    End Sub

    Public ReadOnly Property TempUnitSetup As TempUnits
        Get
            ' Only the Celsius code reads as Celsius; any other stored byte, including one outside
            ' the enum, reads as Fahrenheit.
            If install_setup.Temp_Unit = TempUnits.Celsius Then Return TempUnits.Celsius
            Return TempUnits.Fahrenheit
        End Get
    End Property


    Public ReadOnly Property PressUnitSetup As PressureUnits
        Get
            ' Starts at mm_Hg so that code 2, which no case matches, and any code above 5 both
            ' read as mm Hg; a stored 3, for example, gives in_wg.
            Dim t As PressureUnits = PressureUnits.mm_Hg
            Select Case install_setup.Pressure_Unit
                Case 0
                    t = PressureUnits.Pasckal
                Case 1
                    t = PressureUnits.mBar
                Case 3
                    t = PressureUnits.in_wg
                Case 4
                    t = PressureUnits.in_Hg
                Case 5
                    t = PressureUnits.mm_wg
            End Select
            Return t
        End Get
    End Property


    Public ReadOnly Property WeightUnitSetup As WeightUnits
        Get
            ' Uses the same two-way fold as the temperature unit: only the kg code reads as kg,
            ' and every other byte reads as lb.
            If install_setup.Weight_Unit = WeightUnits.kg_Pig Then Return WeightUnits.kg_Pig
            Return WeightUnits.lb_Pig
        End Get
    End Property


    Public ReadOnly Property CapacityUnitSetup As CapcityUnits
        Get
            ' Only the M3 code gives cubic metres; every other value falls back to cubic feet.
            If install_setup.Capacity_unit = CapcityUnits.M3_PIG Then Return CapcityUnits.M3_PIG
            Return CapcityUnits.ft3_PIG
        End Get
    End Property


    Public ReadOnly Property LengthUnitSetup As LengthUnits
        Get
            If install_setup.Length_Unit = LengthUnits.meter_Pig Then Return LengthUnits.meter_Pig
            Return LengthUnits.feet_pig
        End Get
    End Property


    Public ReadOnly Property GrowingZones As Byte
        Get
            ' This property and the three after it return the stored byte unchanged with no
            ' mapping to an enum.
            Return install_setup.Growing_Zone
        End Get
    End Property
    Public ReadOnly Property Tunnel As Byte
        Get
            Return install_setup.C_Tunnel
        End Get
    End Property
    Public ReadOnly Property NaturalVent As Byte
        Get
            Return install_setup.C_Natural
        End Get
    End Property

    Public ReadOnly Property MinimumVent As Byte
        Get
            Return install_setup.MinimumVent
        End Get
    End Property


    ''' <summary>
    ''' Twelve one-byte fields, declared in the same order CopyData moves them; Vent_Mode and
    ''' Language are carried along but never edited through the grid.
    ''' </summary>
    Public Structure Setup_Struct
        Dim Vent_Mode As Byte
        Dim Language As Byte
        Dim Temp_Unit As Byte
        Dim Pressure_Unit As Byte
        Dim Growing_Zone As Byte
        Dim MinimumVent As Byte
        Dim C_Natural As Byte
        Dim C_Tunnel As Byte
        Dim History_Setup As Byte
        Dim Length_Unit As Byte
        Dim Capacity_unit As Byte
        Dim Weight_Unit As Byte

    End Structure


    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' The fields are visited in one fixed sequence starting from position 1, and the same
        ' sequence serves both directions of data_direction, so inserting or reordering a call
        ' moves every later field.
        Dim aa As Integer = 1

        Utilities.ElementConverterA(conv_buf, install_setup.Vent_Mode, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.Language, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.Temp_Unit, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.Pressure_Unit, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.Growing_Zone, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.MinimumVent, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Natural, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Tunnel, data_direction, aa)
        Utilities.ElementConverterA(conv_buf, install_setup.History_Setup, data_direction, aa) '9
        Utilities.ElementConverterA(conv_buf, install_setup.Length_Unit, data_direction, aa) '10
        Utilities.ElementConverterA(conv_buf, install_setup.Capacity_unit, data_direction, aa) '11
        Utilities.ElementConverterA(conv_buf, install_setup.Weight_Unit, data_direction, aa) '12
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        ' Column 0 holds only labels, and row 0's value cell for vent mode stays read-only text,
        ' while rows 1 to 9 get combo cells.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(9, 1) = New DataGridViewComboBoxCell
        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True

        For i = 0 To 1
            ' Each pass appends one entry to each of seven two-choice lists, so entries 0 and 1
            ' line up with the key suffixes that ConvertDataFromStructureToDataTable builds from
            ' the stored byte.
            dg_display.ComboCellList(1, 1) = Language("PP_Temp_Unit" & i)
            dg_display.ComboCellList(3, 1) = Language("PP_Capacity_Unit" & i)
            dg_display.ComboCellList(4, 1) = Language("PP_Length_Unit" & i)
            dg_display.ComboCellList(5, 1) = Language("PP_Weight_Unit" & i)
            dg_display.ComboCellList(6, 1) = Language("PP_Yes_No" & i)
            dg_display.ComboCellList(7, 1) = Language("PP_Yes_No" & i)
            dg_display.ComboCellList(8, 1) = Language("PP_Yes_No" & i)
        Next

        ' The list runs over the stored codes 0 (Pascal) to 5 (mm wg) that PressUnitSetup reads.
        For pressure_unit As Byte = 0 To 5
            dg_display.ComboCellList(2, 1) = Language("PP_Pressure_Unit" & pressure_unit)
        Next


        For i = 0 To 12
            ' The history list gets 13 entries, with key suffixes 0 through 12.
            dg_display.ComboCellList(9, 1) = Language("PP_Install_Setup_His_Res" & i)
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Two columns, label and value, and ten rows, which match the rows 0 to 9 filled by the
        ' other grid methods.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        For i = 0 To 5
            ' Label keys 1 to 6 fill rows 0 to 5.
            dg_table.AddData(Language("PP_Instl_Setup" & i + 1), i, 0)
        Next
        ' This loop runs i from 7 to 10 and writes keys 8 to 11 into rows 6 to 9, so key 7 is
        ' never shown; for i = 7, PP_Instl_Setup8 lands in row 6.
        For i = 7 To m_intTableTotalRows
            dg_table.AddData(Language("PP_Instl_Setup" & i + 1), i - 1, 0)
        Next

        ' Each value cell is the key prefix plus the stored byte; a Temp_Unit of 1, for example,
        ' looks up PP_Temp_Unit1.
        dg_table.AddData(Language("PP_Vent_Mode" & CByte(install_setup.Vent_Mode)), 0, 1)
        dg_table.AddData(Language("PP_Temp_Unit" & CByte(install_setup.Temp_Unit)), 1, 1)
        dg_table.AddData(Language("PP_Pressure_Unit" & CByte(install_setup.Pressure_Unit)), 2, 1)
        dg_table.AddData(Language("PP_Capacity_Unit" & CByte(install_setup.Capacity_unit)), 3, 1)
        dg_table.AddData(Language("PP_Length_Unit" & CByte(install_setup.Length_Unit)), 4, 1)
        dg_table.AddData(Language("PP_Weight_Unit" & CByte(install_setup.Weight_Unit)), 5, 1)
        dg_table.AddData(Language("PP_Yes_No" & CByte(install_setup.MinimumVent)), 6, 1)
        dg_table.AddData(Language("PP_Yes_No" & CByte(install_setup.C_Natural)), 7, 1)
        dg_table.AddData(Language("PP_Yes_No" & CByte(install_setup.C_Tunnel)), 8, 1)
        dg_table.AddData(Language("PP_Install_Setup_His_Res" & CByte(install_setup.History_Setup)), 9, 1)
        ' The help array is refreshed only after every cell has been filled.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Rows 1 to 8 are read back as bytes. Vent_Mode and Language are left untouched, since row
        ' 0 is read-only and Language has no row, and AbortTransmit is never changed.
        install_setup.Temp_Unit = CByte(dg_display.Item(1, 1))
        install_setup.Pressure_Unit = CByte(dg_display.Item(2, 1))
        install_setup.Capacity_unit = CByte(dg_display.Item(3, 1))
        install_setup.Length_Unit = CByte(dg_display.Item(4, 1))
        install_setup.Weight_Unit = CByte(dg_display.Item(5, 1))
        install_setup.MinimumVent = CByte(dg_display.Item(6, 1))
        install_setup.C_Natural = CByte(dg_display.Item(7, 1))
        install_setup.C_Tunnel = CByte(dg_display.Item(8, 1))
        ' An empty history cell is stored as 0 instead of being passed to CByte.
        If dg_display.Item(9, 1) Is DBNull.Value Then install_setup.History_Setup = 0 Else install_setup.History_Setup = CByte(dg_display.Item(9, 1))
    End Sub

    Function ToArray() As String()
        ' The bytes for vent mode, natural and tunnel become strings through implicit conversion,
        ' so a stored 1 comes out as "1".
        Return {install_setup.Vent_Mode, install_setup.C_Natural, install_setup.C_Tunnel}
    End Function

    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))

        ' Appends eight settings in an order that differs from the struct order: temperature,
        ' weight, pressure, capacity, length, minimum vent, natural, tunnel. Anything that reads
        ' the list by index depends on this order.
        VariablesList.Add(install_setup.Temp_Unit)
        VariablesList.Add(install_setup.Weight_Unit)
        VariablesList.Add(install_setup.Pressure_Unit)
        VariablesList.Add(install_setup.Capacity_unit)
        VariablesList.Add(install_setup.Length_Unit)
        VariablesList.Add(install_setup.MinimumVent)
        VariablesList.Add(install_setup.C_Natural)
        VariablesList.Add(install_setup.C_Tunnel)

    End Sub
End Class
