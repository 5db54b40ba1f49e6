' Moves one humidity settings table between the controller data buffer conv_buf and a two-column
' grid. Table_Version picks the layout: versions 1 to 3 use a three-field structure, and later
' versions use a six-field structure. InitializeTable builds the fan choice lists from the relay
' layout, and the grid and structure conversions both index into those lists. CopyData fills or
' reads the active structure, ConvertDataFromStructureToDataTable shows it, ValueValidation checks
' edited text cells against help_array, and UpdateStruct reads the grid back. In version 4 and
' later, CopyData also sets m_strSelectedDevice, which the grid fill only displays, so a read
' should come before the display.
Imports Ralsator
Imports SolnoLio
Imports DalnoMex
Imports System.Windows.Forms

Public Class Sys_Humidity
    Inherits cPlatinumTable

    ''' <summary>
    ''' Fields for table versions 1 to 3. CopyDataVer1 fixes the order they take in conv_buf; this
    ''' declaration does not.
    ''' </summary>
    Private Structure Sys_Humidity_struct
        Dim Ventilation_Compensation As Short
        Dim Humidity_Hyst As Byte
        Dim Humidity_Below_heat As Byte
    End Structure

    ''' <summary>
    ''' Fields for version 4 and later. The two Single values are stored as DiffToTransmit returns
    ''' them and are shown through DiffToView.
    ''' </summary>
    Private Structure Sys_Humidity_struct_New
        Dim Outside_Temp_to_Treat_by_Heaters As Single
        Dim Diff_to_Stop_Treatment_by_Heaters As Single
        Dim Fan As Short
        Dim Humidity_Hyst As Byte
        Dim Humidity_Below_heat As Byte
        Dim Humidity_Treatment_by_Heaters As Byte
    End Structure

    ''' <summary>
    ''' Choice list for versions 1 to 3. Entry 0 holds the value 0, followed by each relay from
    ''' TUN_FAN1 to EXH_FAN10 that exists in the layout, so a combo position maps straight to a
    ''' stored relay value.
    ''' </summary>
    Private m_ListEnumFanCombo As New List(Of Relays)
    Private m_structHumidty As Sys_Humidity_struct
    Private m_structHumidty_New As Sys_Humidity_struct_New
    ''' <summary>
    ''' Text for each stored value in version 4 and later. Keys 0 and 1 are fixed entries, and the
    ''' other keys are the relay enum values themselves, not positions.
    ''' </summary>
    Private m_strComboList As New Dictionary(Of Short, String)
    ''' <summary>
    ''' Maps a combo position to a stored value. Positions 0 and 1 map to themselves, and later
    ''' positions take the existing relays in enum order. For example, if only TUN_FAN2 and EXH_FAN1
    ''' exist, position 2 gives TUN_FAN2 and position 3 gives EXH_FAN1.
    ''' </summary>
    Private m_intComboList As New Dictionary(Of Short, Short)

    ''' <summary>
    ''' Text for the treatment row in version 4 and later. CopyDataVer4 sets it after a read,
    ''' strSelectedDevice can overwrite it, and ConvertDataFromStructureToDataTableVer4 shows it.
    ''' </summary>
    Private m_strSelectedDevice As String

    ''' <summary>
    ''' Takes a position in the versions 1 to 3 list, not a relay value. A position past the end
    ''' throws from the List indexer.
    ''' </summary>
    Default ReadOnly Property ListEnumFanCombo(Index As Short) As String
        Get
            Return GetRelayLanguageString(m_ListEnumFanCombo(Index))
        End Get
    End Property

    ''' <summary>
    ''' Keyed by stored value, not by combo position. A missing key throws KeyNotFoundException.
    ''' </summary>
    ReadOnly Property ComboListItem(Index As Short) As String
        Get
            Return m_strComboList.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Keyed by combo position, and returns the mapped stored value as text.
    ''' </summary>
    ReadOnly Property ComboIntItem(Index As Short) As String
        Get
            Return m_intComboList.Item(Index)
        End Get
    End Property

    ReadOnly Property TotalComboItems As Short
        Get
            Return m_strComboList.Count
        End Get
    End Property

    ''' <summary>
    ''' Subtracting one leaves out the leading 0 entry, so the result is both the highest valid
    ''' position and the number of relays found.
    ''' </summary>
    ReadOnly Property TotalFan As Short
        Get
            Return m_ListEnumFanCombo.Count - 1
        End Get
    End Property

    Property strSelectedDevice As String
        Set(value As String)
            m_strSelectedDevice = value
        End Set
        Get
            Return m_strSelectedDevice
        End Get
    End Property

    'List(ListEnumFanCombo(1000))
    Property VentilationCompensation() As Short
        Set(value As Short)
            'validate Number to set
            If value >= m_ListEnumFanCombo.Count Then
                ' A value at or above Count is taken as a relay value. It is kept only if the list
                ' contains it and is otherwise ignored without notice.
                If m_ListEnumFanCombo.Contains(value) Then
                    m_structHumidty.Ventilation_Compensation = value
                End If
            Else
                ' A smaller value is taken as a position. For example, with the list {0, TUN_FAN1,
                ' EXH_FAN2}, the value 2 stores the value of EXH_FAN2.
                m_structHumidty.Ventilation_Compensation = m_ListEnumFanCombo(value)
            End If
        End Set
        Get
            Return m_structHumidty.Ventilation_Compensation
        End Get
    End Property

    'List(ComboIntItem(1000))
    Property Fan() As Short
        Set(value As Short)
            ' The value is a combo position, converted to the stored value through m_intComboList.
            ' An unknown position throws KeyNotFoundException, so InitializeTable must have built
            ' the map first.
            m_structHumidty_New.Fan = m_intComboList(value)
        End Set
        Get
            Return m_structHumidty_New.Fan
        End Get
    End Property

    ''' <summary>
    ''' Properties without the _New suffix use the versions 1 to 3 structure, and those with _New
    ''' use the later one. CopyData transfers only the structure that matches Table_Version.
    ''' </summary>
    Property HumidityHyst() As Byte
        Set(value As Byte)
            m_structHumidty.Humidity_Hyst = value
        End Set
        Get
            Return m_structHumidty.Humidity_Hyst
        End Get
    End Property

    Property HumidityHyst_New() As Byte
        Set(value As Byte)
            m_structHumidty_New.Humidity_Hyst = value
        End Set
        Get
            Return m_structHumidty_New.Humidity_Hyst
        End Get
    End Property

    Property HumidityBelowheat() As Byte
        Set(value As Byte)
            m_structHumidty.Humidity_Below_heat = value
        End Set
        Get
            Return m_structHumidty.Humidity_Below_heat
        End Get
    End Property

    Property HumidityBelowheat_New() As Byte
        Set(value As Byte)
            m_structHumidty_New.Humidity_Below_heat = value
        End Set
        Get
            Return m_structHumidty_New.Humidity_Below_heat
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 108
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' Base initialization runs first, and the code below then reads Table_Version and
        ' _RelaysLayout.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Table_Version
            Case 1 To 3

                ' Clearing first keeps a repeated InitializeTable call from appending the same
                ' relays again.
                m_ListEnumFanCombo.Clear()
                m_ListEnumFanCombo.Add(0)

                For i As Relays = Relays.TUN_FAN1 To Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, i) Then
                        m_ListEnumFanCombo.Add(i)
                    Else
                    End If
                Next
            Case Else
                ' Both dictionaries must be cleared, because Dictionary.Add throws on an existing
                ' key and a second initialization would otherwise fail.
                m_strComboList.Clear()
                m_intComboList.Clear()
                Dim _InsertIntValue As Byte
                m_strComboList.Add(0, [Language]("PP_TreatmentBy0"))
                m_strComboList.Add(1, [Language]("PP_Level"))
                For i As Relays = Relays.TUN_FAN1 To Relays.TUN_FAN10
                    If RelayExist(_RelaysLayout, i) Then
                        ' The suffix counts from TUN_FAN1, so TUN_FAN1 is labelled 1, while the
                        ' key stays the relay enum value.
                        m_strComboList.Add(i, [Language]("Relay_layout_TunnelFan") & (i - Relays.TUN_FAN1 + 1))
                    Else
                    End If
                Next
                For i As Relays = Relays.EXH_FAN1 To Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, i) Then
                        m_strComboList.Add(i, [Language]("Relay_layout_ExhFan") & (i - Relays.EXH_FAN1 + 1))
                    Else
                    End If
                Next

                ' Positions 0 and 1 already hold the fixed entries, so relay positions start at 2.
                _InsertIntValue = 2
                m_intComboList.Add(0, 0)
                m_intComboList.Add(1, 1)
                ' One pass in enum order gives the position order that PrepareGridForDisplay lists
                ' and that UpdateStructVer4 maps back from.
                For i As Relays = Relays.TUN_FAN1 To Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, i) Then
                        m_intComboList.Add(_InsertIntValue, i)
                        _InsertIntValue += 1
                    Else
                    End If
                Next
        End Select
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Every version switch in the class uses the same ranges, 1 To 3 versus the rest, so
        ' buffer layout, row count, grid setup and validation stay consistent.
        Select Case Table_Version
            Case 1 To 3
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer4(data_direction)
        End Select
    End Sub

    Public Sub CopyDataVer1(data_direction As DataDirection)
        ' The index starts at 1 and the same variable goes to each call, so call order sets the
        ' field order in conv_buf for both directions. Reordering or inserting a call changes that
        ' layout.
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structHumidty.Ventilation_Compensation, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, index)
    End Sub

    Public Sub CopyDataVer4(data_direction As DataDirection)
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structHumidty_New.Outside_Temp_to_Treat_by_Heaters, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty_New.Diff_to_Stop_Treatment_by_Heaters, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty_New.Fan, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty_New.Humidity_Hyst, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty_New.Humidity_Below_heat, data_direction, index)
        ElementConverterA(conv_buf, m_structHumidty_New.Humidity_Treatment_by_Heaters, data_direction, index)
        ' The reserved byte lives in a local. A read discards it, and a write sends the Byte
        ' default of 0.
        Dim _reserved_02 As Byte
        ElementConverterA(conv_buf, _reserved_02, data_direction, index)
        ' After reading, the text shown in the treatment row is rebuilt. Value 0 uses the fixed
        ' PP_TreatmentBy0 key, and any other value is looked up in the combo list. A Fan value
        ' with no entry in m_strComboList makes the Dictionary lookup throw KeyNotFoundException.
        If data_direction = DataDirection.FromTableToStruct Then
            Select Case m_structHumidty_New.Fan
                Case 0
                    m_strSelectedDevice = [Language]("PP_TreatmentBy" & m_structHumidty_New.Fan)
                Case Else
                    m_strSelectedDevice = m_strComboList(m_structHumidty_New.Fan)
            End Select

        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Select Case Table_Version
            Case 1 To 3
                With dg_display
                    ' Column 0 holds the read-only labels, and column 1 holds the centred values.
                    .ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                    .TheDataGrid.Columns(0).ReadOnly = True

                    ' The two assignments to ComboCellList(1, 1) add the Yes/No items in order 0
                    ' then 1. This matches the PP_Yes_No key that the conversion builds from the
                    ' stored byte.
                    .CellPresentation(1, 1) = New DataGridViewComboBoxCell
                    .CellPresentation(2, 1) = New DataGridViewComboBoxCell
                    .ComboCellList(1, 1) = [Language]("PP_Yes_No0")
                    .ComboCellList(1, 1) = [Language]("PP_Yes_No1")
                    ' Items are added in m_ListEnumFanCombo order, so UpdateStructVer1 can turn
                    ' the selected position back into a relay value with that same list.
                    For i As Integer = 0 To m_ListEnumFanCombo.Count - 1
                        .ComboCellList(2, 1) = GetRelayLanguageString(m_ListEnumFanCombo(i))
                    Next i
                End With

            Case Else
                With dg_display
                    .ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                    .TheDataGrid.Columns(0).ReadOnly = True
                    .CellPresentation(1, 1) = New DataGridViewComboBoxCell
                    .ComboCellList(1, 1) = [Language]("PP_Yes_No0")
                    .ComboCellList(1, 1) = [Language]("PP_Yes_No1")
                    .CellPresentation(2, 1) = New DataGridViewComboBoxCell

                    ' The loop walks positions and turns each into a stored value through
                    ' m_intComboList, then into text. The combo order therefore follows
                    ' m_intComboList, the same map UpdateStructVer4 uses.
                    For i As Integer = 0 To m_strComboList.Count - 1
                        .ComboCellList(2, 1) = m_strComboList(m_intComboList(i))
                    Next i

                    .CellPresentation(3, 1) = New DataGridViewComboBoxCell
                    .ComboCellList(3, 1) = [Language]("PP_Yes_No0")
                    .ComboCellList(3, 1) = [Language]("PP_Yes_No1")
                    ' Rows 4 and 5 show one decimal place, the same pattern ValueValidationVer4
                    ' applies.
                    .CellFormat(4, 1) = "{0:0.0}"
                    .CellFormat(5, 1) = "{0:0.0}"

                End With
        End Select
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The two columns are label and value. The row counts match the rows the conversion
        ' methods fill: 0 to 2, or 0 to 5.
        m_intTableTotalColumns = 2

        Select Case Table_Version
            Case 1 To 3
                m_intTableTotalRows = 3
            Case Else
                m_intTableTotalRows = 6
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1 To 3
                ConvertDataFromStructureToDataTableVer1(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableVer4(dg_table)
        End Select

    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
        ' This row order must match the row numbers that PrepareGridForDisplay, UpdateStructVer1
        ' and ValueValidationVer1 test.
        dg_table(0, 0) = [Language]("Sys_Humidity_struct.Humidity_Hyst")
        dg_table(1, 0) = [Language]("Sys_Humidity_struct.Humidity_Below_heat")
        dg_table(2, 0) = [Language]("Sys_Humidity_struct.Ventilation_Compensation")

        dg_table(0, 1) = m_structHumidty.Humidity_Hyst
        ' The byte 0 or 1 builds the key PP_Yes_No0 or PP_Yes_No1.
        dg_table(1, 1) = [Language]("PP_Yes_No" & m_structHumidty.Humidity_Below_heat)
        dg_table(2, 1) = GetRelayLanguageString(m_structHumidty.Ventilation_Compensation)

        ' Refreshed after filling, because the validation methods restore rejected cells from
        ' help_array.
        UpdateHelpArray(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer4(ByRef dg_table As datagridTable)
        dg_table(0, 0) = [Language]("Sys_Humidity_struct.Humidity_Hyst")
        dg_table(1, 0) = [Language]("Sys_Humidity_struct.Humidity_Below_heat")
        dg_table(2, 0) = [Language]("Sys_Humidity_Treatment")
        dg_table(3, 0) = [Language]("Sys_Humidity_Treatment_By_Heaters")
        dg_table(4, 0) = [Language]("Sys_Humidity_Treatment_Out_Temp")
        dg_table(5, 0) = [Language]("Sys_Diff_to_Stop_Treat_By_Heaters")

        dg_table(0, 1) = m_structHumidty_New.Humidity_Hyst
        dg_table(1, 1) = [Language]("PP_Yes_No" & m_structHumidty_New.Humidity_Below_heat)
        ' This shows the cached text rather than looking Fan up. Setting Fan through
        ' UpdateStructVer4 or the Fan property leaves this text as it was.
        dg_table(2, 1) = m_strSelectedDevice
        dg_table(3, 1) = [Language]("PP_Yes_No" & m_structHumidty_New.Humidity_Treatment_by_Heaters)
        ' DiffToView is used for display here, and UpdateStructVer4 applies DiffToTransmit on the
        ' way back.
        dg_table(4, 1) = DiffToView(m_structHumidty_New.Outside_Temp_to_Treat_by_Heaters)
        dg_table(5, 1) = DiffToView(m_structHumidty_New.Diff_to_Stop_Treatment_by_Heaters)

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1 To 3
                UpdateStructVer1(dg_table, dg_display)
            Case Else
                UpdateStructVer4(dg_table, dg_display)
        End Select
    End Sub

    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The text row is read from dg_table, and the combo rows from dg_display, where row 2
        ' serves as a position into m_ListEnumFanCombo.
        m_structHumidty.Humidity_Hyst = dg_table(0, 1)
        m_structHumidty.Humidity_Below_heat = dg_display(1, 1)
        m_structHumidty.Ventilation_Compensation = m_ListEnumFanCombo(dg_display(2, 1))
    End Sub

    Public Sub UpdateStructVer4(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structHumidty_New.Humidity_Hyst = dg_table(0, 1)
        m_structHumidty_New.Humidity_Below_heat = dg_display(1, 1)
        ' The selected position goes through the same map that ordered the combo items.
        m_structHumidty_New.Fan = m_intComboList(dg_display(2, 1))
        m_structHumidty_New.Humidity_Treatment_by_Heaters = dg_display(3, 1)
        m_structHumidty_New.Outside_Temp_to_Treat_by_Heaters = DiffToTransmit(dg_table(4, 1))
        m_structHumidty_New.Diff_to_Stop_Treatment_by_Heaters = DiffToTransmit(dg_table(5, 1))
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1 To 3
                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else
                ValueValidationVer4(row_num, col_num, dg_table)
        End Select
    End Sub

    Public Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim _min As Object = 0
        Dim _max As Object = 0
        Dim _value = dg_table(row_num, col_num)

        ' Rows 1 and 2 are combo cells, and this empty branch leaves them unchecked.
        If row_num = 1 Or row_num = 2 Then

        ElseIf _value.ToString = "" Then
            ' An empty cell is restored to the last accepted value.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not CheckMinus(_value) Or Not IsNumeric(_value) Then
            ' Input that fails CheckMinus or is not numeric is also restored.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0 'Humidity_Hyst_View
                    ' Row 0 is the only free-text row in this layout, checked against the bounds 1
                    ' and 10.
                    _min = 1
                    _max = 10
            End Select
            If CheckMinMaxValue(_value, _min, _max) Then
                ' An accepted value becomes the new fallback, so the next bad entry reverts to it.
                help_array(row_num, col_num) = _value
            Else
                ' On rejection the message shows the bounds and the cell reverts.
                ShowMinMaxMsg([Language]("PP_Message5"), _min, _max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
        End If
    End Sub

    Public Sub ValueValidationVer4(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim _min As Object = 0
        Dim _max As Object = 0
        Dim _value = dg_table(row_num, col_num)

        ' Rows 1 to 3 are combo cells and are skipped.
        If row_num = 1 Or row_num = 2 Or row_num = 3 Then

        ElseIf _value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not CheckMinus(_value) Or Not IsNumeric(_value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0 'Humidity_Hyst_View
                    _min = 1
                    _max = 10
                Case 4 'Outside_Temp_to_Treat_by_Heaters
                    ' The lower bound goes through DiffToView, so it is in the units the grid
                    ' shows. The upper bound of 0 is used as it stands.
                    _min = DiffToView(-40)
                    _max = 0
                    ' The value passes through the same "{0:0.0}" pattern as the cell format
                    ' before the range check. That form is what help_array keeps on success.
                    _value = String.Format("{0:0.0}", _value)
                Case 5 'Diff_to_Stop_Treatment_by_Heaters
                    _min = DiffToView(-10)
                    _max = DiffToView(10)
                    _value = String.Format("{0:0.0}", _value)
            End Select

            ' Only rows 0, 4 and 5 reach this point, and each one has set its own bounds.
            If CheckMinMaxValue(_value, _min, _max) Then
                help_array(row_num, col_num) = _value
            Else
                ShowMinMaxMsg([Language]("PP_Message5"), _min, _max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
        End If
    End Sub

End Class
