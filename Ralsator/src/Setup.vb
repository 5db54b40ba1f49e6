' Holds a twelve-byte installation setup record. CopyData moves it between the shared conversion
' buffer and a structure, and the class shows it as an eleven-row, two-column grid of labels and
' values. ConvertDataFromStructureToDataTable fills the grid text through Language lookups, and
' PrepareGridForDisplay turns most value cells into combo boxes. Edits come back through
' ValueValidation and UpdateStruct. A pressure-card failure flag found by InitializeTable widens
' the pressure unit choices, so InitializeTable has to run before PrepareGridForDisplay or
' UpdateVariables read that flag.
Imports DalnoMex
Imports System.Windows.Forms
Imports System.Drawing
Imports SolnoLio

Public Class Setup
    Inherits cPlatinumTable


#Region "Parameters"
    Protected install_setup As Setup_Struct

    ''' <summary>
    ''' CopyData walks these fields in the declared order, so reordering or inserting a field
    ''' changes which buffer element each one maps to.
    ''' </summary>
    Protected Structure Setup_Struct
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

    ''' <summary>
    ''' Set by InitializeTable from the related objects, and read when the pressure unit list is
    ''' built and when variables are reported.
    ''' </summary>
    Private m_objStaticPressureFailed As PressureCardFailedFlag

#End Region 'Parameters

#Region "Properties"
    Public ReadOnly Property TempUnitSetup() As TempUnits
        Get
            ' Any nonzero byte counts as Fahrenheit, so 0 gives Celsius and both 1 and 7 give
            ' Fahrenheit.
            If install_setup.Temp_Unit = 0 Then
                Return TempUnits.Celsius
            Else
                Return TempUnits.Fahrenheit
            End If
        End Get
    End Property

    Public ReadOnly Property PressUnitSetup() As PressureUnits
        Get
            ' Maps the stored byte through the enumPressureUnits values to PressureUnits. A byte
            ' that matches none of the six cases returns the default value of PressureUnits.
            Select Case install_setup.Pressure_Unit
                Case enumPressureUnits.PSI
                    Return PressureUnits.PSI
                Case enumPressureUnits.Inwc
                    Return PressureUnits.INWC
                Case enumPressureUnits.cmH2O
                    Return PressureUnits.CM_H2O
                Case enumPressureUnits.bar
                    Return PressureUnits.BAR
                Case enumPressureUnits.kPA
                    Return PressureUnits.KPA
                Case enumPressureUnits.mbar
                    Return PressureUnits.MBAR
            End Select
        End Get
    End Property

    Public ReadOnly Property WeightUnitSetup() As WeightUnits
        Get
            ' Weight, capacity and length below use the same zero-versus-nonzero rule: 0 picks the
            ' first unit and any other value picks the second.
            If install_setup.Weight_Unit = 0 Then
                Return WeightUnits.LBS
            Else
                Return WeightUnits.KGS
            End If
        End Get
    End Property

    Public ReadOnly Property CapacityUnitSetup() As CapcityUnits
        Get
            If install_setup.Capacity_unit = 0 Then
                Return CapcityUnits.CFM
            Else
                Return CapcityUnits.CBM_H
            End If
        End Get
    End Property

    Public ReadOnly Property LengthUnitSetup() As LengthUnits
        Get
            If install_setup.Length_Unit = 0 Then
                Return LengthUnits.Ft_In
            Else
                Return LengthUnits.M
            End If
        End Get
    End Property

    Public ReadOnly Property GrowingZones() As Byte
        Get
            Return install_setup.Growing_Zone
        End Get
    End Property

    Public ReadOnly Property Tunnel() As Byte
        Get
            Return install_setup.C_Tunnel
        End Get
    End Property

    Public ReadOnly Property NaturalVent() As Byte
        Get
            Return install_setup.C_Natural
        End Get
    End Property

    Public ReadOnly Property MinimumVent() As Byte
        Get
            Return install_setup.MinimumVent
        End Get
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Sets the base table command id to 49 and the name to Setup, hides the column header and sets
    ''' enable_send_to.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 49
        _ShowColumnsHeader = False
        m_strTableName = "Setup"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' After the base call, scans _RelatedObjects by runtime type name and keeps the
    ''' PressureCardFailedFlag. If several are present the last one wins; if none is present the
    ''' field stays Nothing.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Get PressureCardFailedFlag variable from Related Objects...
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "PressureCardFailedFlag"
                    m_objStaticPressureFailed = DirectCast(_RelatedObjects(i), PressureCardFailedFlag)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' All twelve calls share element_pos, starting at 1, so the order of these lines fixes
        ' which buffer element each field uses, in either direction.
        Dim element_pos As Integer = 1
        Utilities.ElementConverterA(conv_buf, install_setup.Vent_Mode, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Language, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Temp_Unit, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Pressure_Unit, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Growing_Zone, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.MinimumVent, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Natural, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Tunnel, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.History_Setup, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Length_Unit, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Capacity_unit, data_direction, element_pos)
        Utilities.ElementConverterA(conv_buf, install_setup.Weight_Unit, data_direction, element_pos)
    End Sub

    ''' <summary>
    ''' Rows 1 to 5 and 7 to 10 become combo boxes. Row 6, growing zones, stays a free text cell
    ''' that ValueValidation checks. Row 0, vent mode, is made read-only and grayed.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        'Making the first column read only... this will make the text black...
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        'change data cells to combobox..
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(9, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(10, 1) = New DataGridViewComboBoxCell

        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray
        ' Passes suffixes 0 and 1 to each list in that order, so list positions line up with the
        ' byte values the unit properties test.
        For i As Integer = 0 To 1
            dg_display.ComboCellList(1, 1) = Language("PP_Temp_Unit" & i)
            dg_display.ComboCellList(3, 1) = Language("PP_Capacity_Unit" & i)
            dg_display.ComboCellList(4, 1) = Language("PP_Length_Unit" & i)
            dg_display.ComboCellList(5, 1) = Language("PP_Weight_Unit" & i)
            dg_display.ComboCellList(7, 1) = Language("PP_Yes_No" & i)
            dg_display.ComboCellList(8, 1) = Language("PP_Yes_No" & i)
            dg_display.ComboCellList(9, 1) = Language("PP_Yes_No" & i)
        Next

        ' The pressure list normally runs from suffix 0 through 4, five entries. When the failure
        ' flag reads YES it runs through 5, six entries.
        Dim pressureUnitListCount As PressureUnits = 4
        If DirectCast(m_objStaticPressureFailed, PressureCardFailedFlag).PressureCardFailed = YES_NO.YES Then
            pressureUnitListCount = 5
        End If

        For i As Integer = 0 To pressureUnitListCount
            dg_display.ComboCellList(2, 1) = Language("PP_Pressure_Unit" & i)
        Next

        ' History choices use suffixes 0 through 12, thirteen entries.
        For i As Integer = 0 To 12
            dg_display.ComboCellList(10, 1) = Language("PP_Install_Setup_His_Res" & i)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Eleven rows, one per setting, each with a label column and a value column.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 11
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' "&" binds looser than "+", so i + 1 is added first; row 0 gets the label key
        ' PP_Instl_Setup1 and row 10 gets PP_Instl_Setup11.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_Instl_Setup" & i + 1), i, 0)
        Next

        ' Each value key is the prefix plus the stored byte, so Temp_Unit 1 becomes PP_Temp_Unit1.
        ' Growing zones at row 6 is shown as the raw number.
        dg_table.AddData(Language("PP_Vent_Mode" & CStr(install_setup.Vent_Mode)), 0, 1)
        dg_table.AddData(Language("PP_Temp_Unit" & CStr(install_setup.Temp_Unit)), 1, 1)
        dg_table.AddData(Language("PP_Pressure_Unit" & CStr(install_setup.Pressure_Unit)), 2, 1)
        dg_table.AddData(Language("PP_Capacity_Unit" & CStr(install_setup.Capacity_unit)), 3, 1)
        dg_table.AddData(Language("PP_Length_Unit" & CStr(install_setup.Length_Unit)), 4, 1)
        dg_table.AddData(Language("PP_Weight_Unit" & CStr(install_setup.Weight_Unit)), 5, 1)
        dg_table.AddData(install_setup.Growing_Zone, 6, 1)
        dg_table.AddData(Language("PP_Yes_No" & CStr(install_setup.MinimumVent)), 7, 1)
        dg_table.AddData(Language("PP_Yes_No" & CStr(install_setup.C_Natural)), 8, 1)
        dg_table.AddData(Language("PP_Yes_No" & CStr(install_setup.C_Tunnel)), 9, 1)
        dg_table.AddData(Language("PP_Install_Setup_His_Res" & CStr(install_setup.History_Setup)), 10, 1)

        ' ValueValidation restores rejected entries from the help array refreshed here.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reads combo rows from dg_display and row 6, a plain cell, from dg_table. Vent_Mode and
    ''' Language are not assigned, so they keep the values last copied in.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        install_setup.Temp_Unit = dg_display(1, 1)
        install_setup.Pressure_Unit = dg_display(2, 1)
        install_setup.Capacity_unit = dg_display(3, 1)
        install_setup.Length_Unit = dg_display(4, 1)
        install_setup.Weight_Unit = dg_display(5, 1)
        install_setup.Growing_Zone = dg_table(6, 1)
        install_setup.MinimumVent = dg_display(7, 1)
        install_setup.C_Natural = dg_display(8, 1)
        install_setup.C_Tunnel = dg_display(9, 1)
        install_setup.History_Setup = dg_display(10, 1)
    End Sub

    ''' <summary>
    ''' Checks only row 6; every other row exits with no change.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim value_min As Object = 0
        Dim value_max As Object = 0
        Dim value_param = dg_table(row_num, col_num)

        Select Case row_num
            Case 6  'Minimum Value Check
                ' An entry rejected by CheckMinus or IsNumeric is reverted to the saved help_array
                ' value without a message.
                If Not Utilities.CheckMinus(value_param) = True Or Not IsNumeric(value_param) = True Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    ' Growing zones must lie between 1 and 4. For example, 5 shows PP_Message5
                    ' with those limits and is reverted, while 3 is kept and becomes the new saved
                    ' value.
                    value_min = 1
                    value_max = 4
                End If
            Case Else
                Exit Sub
        End Select

        If Not Utilities.CheckMinMaxValue(value_param, value_min, value_max) Then
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), value_min, value_max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = value_param
        End If
    End Sub

    ''' <summary>
    ''' Returns four strings in a fixed order: vent mode, growing zones, natural, tunnel.
    ''' </summary>
    Function ToArray() As String()
        Dim UserLevel(3) As String
        UserLevel(0) = CStr(install_setup.Vent_Mode)
        UserLevel(1) = CStr(install_setup.Growing_Zone)
        UserLevel(2) = CStr(install_setup.C_Natural)
        UserLevel(3) = CStr(install_setup.C_Tunnel)
        Return UserLevel
    End Function

    ''' <summary>
    ''' Appends eleven values, unit bytes first and the pressure failure flag last. The order
    ''' differs from the structure's field order.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(install_setup.Temp_Unit)
        VariablesList.Add(install_setup.Weight_Unit)
        VariablesList.Add(install_setup.Pressure_Unit)
        VariablesList.Add(install_setup.Capacity_unit)
        VariablesList.Add(install_setup.Length_Unit)
        VariablesList.Add(install_setup.Growing_Zone)
        VariablesList.Add(install_setup.MinimumVent)
        VariablesList.Add(install_setup.C_Natural)
        VariablesList.Add(install_setup.C_Tunnel)
        VariablesList.Add(install_setup.Vent_Mode)
        VariablesList.Add(m_objStaticPressureFailed.PressureCardFailed)
    End Sub
End Class

#Region "אילוצי קבלה"
''' <summary>
''' A Setup variant that reads through fixed arguments and copies only three bytes: minimum, natural
''' and tunnel ventilation. The first two are also stored in m_enumMinimumVentilation and
''' m_enumNaturalVentilation.
''' </summary>
Public Class VentsModeForReceiveOnce
    Inherits Setup

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Passes the fixed values 3 and 5 to the base read, whatever offset was given.
        Return MyBase.ReadData(Primary, Secondery, 3, 5)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim val_buff As Byte
        Dim element_pos As Integer = 1


        ' The three calls share element_pos from 1, so the bytes map in the order minimum vent,
        ' natural, tunnel. val_buff is reused, so each value is stored before the next call.
        Utilities.ElementConverterA(conv_buf, val_buff, data_direction, element_pos)
        m_enumMinimumVentilation = val_buff
        install_setup.MinimumVent = val_buff
        Utilities.ElementConverterA(conv_buf, val_buff, data_direction, element_pos)
        m_enumNaturalVentilation = val_buff
        install_setup.C_Natural = val_buff
        Utilities.ElementConverterA(conv_buf, val_buff, data_direction, element_pos)
        install_setup.C_Tunnel = val_buff
    End Sub

End Class
#End Region
