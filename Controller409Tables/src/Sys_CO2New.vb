' Edits a newer five-row layout of command 134 that mixes humidity yes/no flags, a fan choice and
' two temperature differences. All values live in m_structCO2, and CopyDataVer5 moves them into
' and out of conv_buf in field order. As in Sys_CO2, InitializeTable builds the code-to-text and
' position-to-code maps that the fan combo and UpdateStructVer5 rely on. The grid shows
' temperatures through DiffToView and stores them back through DiffToTransmit. ValueValidationVer5
' checks only the two numeric rows and rolls bad input back to the last accepted value in
' help_array.
Imports System.Windows.Forms
Imports DalnoMex.Utilities

Public Class Sys_CO2New
    Inherits SolnoLio.cPlatinumTable

    Private m_ListEnumFanCombo As New List(Of modConsts.Relays)
    ''' <summary>
    ''' Holds the values in the order CopyDataVer5 sends them; the grid rows use a different order.
    ''' </summary>
    Private Structure Sys_CO2_struct_New
        Dim Outside_Temp_to_Treat_by_Heaters As Single 'Diff
        Dim Diff_to_Stop_Treatment_by_Heaters As Single 'Diff
        Dim Fan As Short
        Dim Humidity_Below_heat As Byte
        Dim Humidity_Treatment_by_Heaters As Byte
    End Structure
    Private m_structCO2 As Sys_CO2_struct_New

    Private m_strComboList As New Dictionary(Of Short, String)
    Private m_intComboList As New Dictionary(Of Short, Short)
    Private m_strSelectedDevice As String

    Public Sub New()
        m_intTableCommandID = 134
        _ShowColumnsHeader = False
    End Sub

#Region "StructProperty"

    ''' <summary>
    ''' Returns the text for a relay code taken from m_ListEnumFanCombo at the given position.
    ''' </summary>
    Default Public ReadOnly Property ListEnumFanCombo(ByVal Index As Short) As String
        Get
            Return GetRelayLanguageString(m_ListEnumFanCombo.Item(Index))
        End Get
    End Property
    Public ReadOnly Property ComboListItem(ByVal Index As Short) As String
        Get
            Return m_strComboList.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Index is a combo position; the code comes back converted to String.
    ''' </summary>
    Public ReadOnly Property ComboIntItem(ByVal Index As Short) As String
        Get
            Return m_intComboList.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' The count includes the two fixed entries, codes 0 and 1.
    ''' </summary>
    Public ReadOnly Property TotalComboItems() As Short
        Get
            Return m_strComboList.Count
        End Get
    End Property

    Public ReadOnly Property TotalFan() As Short
        Get
            Return m_ListEnumFanCombo.Count - 1
        End Get
    End Property
    Public Property strSelectedDevice() As String
        Get
            Return m_strSelectedDevice
        End Get
        Set(ByVal Value As String)
            m_strSelectedDevice = Value
        End Set
    End Property

    Public Property Fan() As Short
        Get
            Return m_structCO2.Fan
        End Get
        Set(ByVal Value As Short)
            ' The value given is a combo position, mapped to its code; 1 stores 1, and an unknown
            ' position throws KeyNotFoundException.
            m_structCO2.Fan = m_intComboList.Item(Value)
        End Set
    End Property

    Public Property HumidityBelowheat_New() As Byte
        Get
            Return m_structCO2.Humidity_Below_heat
        End Get
        Set(ByVal Value As Byte)
            m_structCO2.Humidity_Below_heat = Value
        End Set
    End Property

    Public Property HumidityTreatmentbyHeaters_New() As Byte
        Get
            Return m_structCO2.Humidity_Treatment_by_Heaters
        End Get
        Set(ByVal Value As Byte)
            m_structCO2.Humidity_Treatment_by_Heaters = Value
        End Set
    End Property

    Public Property OutsideTemptoTreatbyHeaters_New() As Single
        Get
            Return m_structCO2.Outside_Temp_to_Treat_by_Heaters
        End Get
        Set(ByVal Value As Single)
            m_structCO2.Outside_Temp_to_Treat_by_Heaters = Value
        End Set
    End Property

    Public Property DifftoStopTreatmentbyHeaters_New() As Single
        Get
            Return m_structCO2.Diff_to_Stop_Treatment_by_Heaters
        End Get
        Set(ByVal Value As Single)
            m_structCO2.Diff_to_Stop_Treatment_by_Heaters = Value
        End Set
    End Property

#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Unlike Sys_CO2, this passes RelatedObjects on to the base class.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strComboList.Clear()
        m_intComboList.Clear()

        ' Codes 0 and 1 are fixed entries that are present whatever the relay layout holds.
        m_strComboList.Add(0, Language.Item("PP_TreatmentBy0"))
        m_strComboList.Add(1, Language.Item("PP_Level"))

        Dim relay As modConsts.Relays
        For relay = modConsts.Relays.TUN_FAN1 To modConsts.Relays.TUN_FAN20
            If RelayExist(_RelaysLayout, relay) Then m_strComboList.Add(relay, Language("Relay_layout_TunnelFan") & relay - 64)
        Next
        For relay = modConsts.Relays.EXH_FAN1 To modConsts.Relays.EXH_FAN10
            If RelayExist(_RelaysLayout, relay) Then m_strComboList.Add(relay, Language("Relay_layout_ExhFan") & relay - 84)
        Next
        ' Positions start at 2: with only exhaust fan E present, the map becomes 0→0, 1→1, 2→E.
        Dim i As Byte = 2
        m_intComboList.Add(0, 0)
        m_intComboList.Add(1, 1)
        For relay = modConsts.Relays.TUN_FAN1 To modConsts.Relays.EXH_FAN10
            If RelayExist(_RelaysLayout, relay) Then
                m_intComboList.Add(i, relay)
                i += 1
            End If
        Next
    End Sub

#Region "Communication Required FUNCTIONS"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only one layout exists here, whatever the table version.
        CopyDataVer5(data_direction)
    End Sub

    Public Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        ' Each call takes the next field, so the call order fixes the byte layout: two Singles, an
        ' Int16, then two bytes.
        Dim Index As Integer = 1
        ElementConverterA(conv_buf, m_structCO2.Outside_Temp_to_Treat_by_Heaters, data_direction, Index)    '' 0x01 Single
        ElementConverterA(conv_buf, m_structCO2.Diff_to_Stop_Treatment_by_Heaters, data_direction, Index)    '' 0x02 Single
        ElementConverterA(conv_buf, m_structCO2.Fan, data_direction, Index)   '' 0x03 System.Int16
        ElementConverterA(conv_buf, m_structCO2.Humidity_Below_heat, data_direction, Index)   '' 0x04 System.Byte
        ElementConverterA(conv_buf, m_structCO2.Humidity_Treatment_by_Heaters, data_direction, Index)   '' 0x05 System.Byte


        '' \/ return completed String if the Direction is TargetToHost \/
        If data_direction = DalnoMex.DataDirection.TargetToHost Then
            ' Code 0 has its own text and code 1 takes the level entry. Any other code must be a
            ' fan in the current layout, or the lookup throws KeyNotFoundException.
            Select Case m_structCO2.Fan
                Case 0
                    ' The key built here is PP_TreatmentBy0, the same text m_strComboList holds
                    ' for code 0.
                    m_strSelectedDevice = Language("PP_TreatmentBy" & m_structCO2.Fan)
                Case Else
                    m_strSelectedDevice = m_strComboList.Item(m_structCO2.Fan)
            End Select
            
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Column 0 holds the labels and stays read-only, and column 1 holds the values.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

        dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No1")
        ' Fan entries go in position order, so the index the user picks maps back through
        ' m_intComboList in UpdateStructVer5.
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        For i As Integer = 0 To m_strComboList.Count - 1
            dg_display.ComboCellList(1, 1) = m_strComboList(m_intComboList(i))
        Next

        ' Row 2 is the humidity treatment by heaters yes/no flag.
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(2, 1) = Language.Item("PP_Yes_No0")
        dg_display.ComboCellList(2, 1) = Language.Item("PP_Yes_No1")

        ' The two temperature rows show one decimal place.
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' The row count must match the five rows that ConvertDataFromStructureToDataTableVer5
        ' fills.
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ConvertDataFromStructureToDataTableVer5(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer5(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
        dg_table(1, 0) = Language("Sys_Humidity_Treatment")
        dg_table(2, 0) = Language("Sys_Humidity_Treatment_By_Heaters")
        dg_table(3, 0) = Language("Sys_Humidity_Treatment_Out_Temp")
        dg_table(4, 0) = Language("Sys_Diff_to_Stop_Treat_By_Heaters")

        ' A flag of 0 or 1 is appended to build the key PP_Yes_No0 or PP_Yes_No1.
        dg_table(0, 1) = Language("PP_Yes_No" & m_structCO2.Humidity_Below_heat)
        ' Set only by a TargetToHost copy, so a fan chosen in the grid is not shown here until it
        ' is read back.
        dg_table(1, 1) = m_strSelectedDevice
        dg_table(2, 1) = Language("PP_Yes_No" & m_structCO2.Humidity_Treatment_by_Heaters)
        ' Stored differences are converted to display units, and UpdateStructVer5 reverses this
        ' with DiffToTransmit.
        dg_table(3, 1) = DiffToView(m_structCO2.Outside_Temp_to_Treat_by_Heaters)
        dg_table(4, 1) = DiffToView(m_structCO2.Diff_to_Stop_Treatment_by_Heaters)

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer5(dg_table, dg_display)
    End Sub

    Public Sub UpdateStructVer5(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The combo rows read their selected positions from dg_display.
        m_structCO2.Humidity_Below_heat = dg_display.Item(0, 1)
        m_structCO2.Fan = m_intComboList(dg_display.Item(1, 1))
        m_structCO2.Humidity_Treatment_by_Heaters = dg_display.Item(2, 1)
        ' The numeric rows read the text in dg_table instead and convert it back to stored units.
        m_structCO2.Outside_Temp_to_Treat_by_Heaters = DiffToTransmit(dg_table(3, 1))
        m_structCO2.Diff_to_Stop_Treatment_by_Heaters = DiffToTransmit(dg_table(4, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5(row_num, col_num, dg_table)
    End Sub

    Public Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim minValue As Object = 0
        Dim maxValue As Object = 0
        Dim tmpData As Object = dg_table(row_num, col_num)
        ' Rows 0 to 2 are combo cells and need no range check.
        If row_num = 0 Or row_num = 1 Or row_num = 2 Then
            Exit Sub
        End If

        ' An empty cell gets back the last accepted value.
        If tmpData.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Text that fails CheckMinus or is not numeric is rolled back the same way.
        If Not CheckMinus(tmpData) Or Not IsNumeric(tmpData) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 3
                ' Row 3 allows DiffToView(-40) up to 0, and row 4 allows DiffToView(-10) to
                ' DiffToView(10), so the limits follow the display units.
                minValue = DiffToView(-40)
                maxValue = 0
                tmpData = String.Format("{0:0.0}", tmpData)
            Case 4
                minValue = DiffToView(-10)
                maxValue = DiffToView(10)
                tmpData = String.Format("{0:0.0}", tmpData)
        End Select

        ' Out-of-range input shows the limits, then restores the previous value.
        If Not CheckMinMaxValue(tmpData, minValue, maxValue) Then
            ShowMinMaxMsg(Language("PP_Message5"), minValue, maxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Storing the accepted value makes it the rollback target for the next bad entry.
        help_array(row_num, col_num) = tmpData
        Exit Sub
    End Sub
#End Region

End Class
