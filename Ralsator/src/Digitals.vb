' Three device setup tables built on cPlatinumTable (digital sensor functions, analog outputs and
' curtain open and close times) plus a small fixed-size struct. Each table runs the same cycle:
' CopyData moves its fields to or from conv_buf in the given data_direction, SetRowsAndColsNum
' sets the grid size, PrepareGridForDisplay sets headers and combo lists, and
' ConvertDataFromStructureToDataTable fills the grid. ValueValidation then checks each edit
' against the help_array snapshot, and UpdateStruct writes the grid back into the fields. The row
' count set by SetRowsAndColsNum bounds the fill and write-back loops, so it must be set before
' they run. Table_Version picks which layout is handled, and unsupported versions are left
' untouched.
Imports System.Runtime.InteropServices
Imports SolnoLio
Imports DalnoMex.Utilities


''' <summary>
''' Holds nine function bytes but exposes only sensors 1 to 8, as an eight-row, two-column grid
''' whose second column is a combo of sensor codes.
''' </summary>
Public Class DigitalSensors
    Inherits cPlatinumTable

    Private Const ARRAY_SIZE As Int16 = 9

    Default Public ReadOnly Property Sensor(ByVal index As Integer) As Object
        Get
            If (index >= 1 And index <= 8) Then
                ' Sensor n maps to element n, the element grid row n - 1 shows. An index
                ' outside 1 to 8 shows a message and returns 0 instead of throwing.
                Return digital_sensors(index)
            Else
                MessageBox.Show("No sensor " & index)
                Return 0
            End If
        End Get
    End Property


    ''' <summary>
    ''' Nine elements, 0 to 8. Element 0 is transferred by CopyData and returned by ToArray, but it
    ''' has no grid row and UpdateStruct never writes it.
    ''' </summary>
    Protected digital_sensors(ARRAY_SIZE - 1) As Byte


    Public Sub New()
        m_intTableCommandID = 52
        _ShowColumnsHeader = True
    End Sub

    'ReadConfiguration , AskConfiguration
#Region " CopyData() "
    ''' <summary>
    ''' Only versions 6 and 70 are handled. For any other version the buffer and array are left as
    ''' they are.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Or Table_Version = 70 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)

        For i = 0 To 8
            ' The position argument runs 1 to 9 in steps of one, so element i is paired with
            ' position i + 1, including the hidden element 0.
            ElementConverter(conv_buf, digital_sensors(i), data_direction, i + 1)
        Next i

    End Sub
#End Region

#Region " PrepareGridForDisplay() "
    ''' <summary>
    ''' For a version other than 6 or 70 the function falls through and returns the Boolean default,
    ''' False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 6 Or Table_Version = 70 Then
            Return DisplayDataGridVer6(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim index As DigitalSensorsCodes
        Dim last_code As Int16

        ' Version 6 offers codes up to 12. Version 70 adds one more code, so its list ends at 13.
        last_code = 12

        If Table_Version = 70 Then
            last_code += 1
        End If

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_In").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_in_fun").ToString

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

        ' m_intTableTotalRows is 8 once SetRowsAndColsNum has run. If it is still 0, no row gets a
        ' list.
        For i = 0 To m_intTableTotalRows - 1
            ' Every row offers the same list, codes None to last_code, each looked up as
            ' "DigitalSensorsCodes_" plus the enum name.
            For index = DigitalSensorsCodes.None To last_code
                dg_display.ComboCellList(i, 1) = Language("DigitalSensorsCodes_" & index.ToString)
            Next
        Next
        Return True

    End Function

#End Region

#Region " SetRowsAndColsNum "


    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Or Table_Version = 70 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 8
        End If
    End Sub
#End Region

#Region " Update  "
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Or Table_Version = 70 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Column 0 shows the 1-based sensor number. Column 1 shows the localized name of the code in
    ''' element i + 1.
    ''' </summary>
    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)

        For i = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            ' If a byte matches no DigitalSensorsCodes member, the enum's ToString gives its
            ' digits, so the lookup key becomes "DigitalSensorsCodes_" followed by that number.
            dg_table.AddData(Language.Item("DigitalSensorsCodes_" & CType(digital_sensors(i + 1), DigitalSensorsCodes).ToString), i, 1)
        Next
    End Sub
#End Region

#Region " Update structs "

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Or Table_Version = 70 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For i = 0 To m_intTableTotalRows - 1
            ' Row i goes back to element i + 1, so row 0 fills sensor 1. The display value is
            ' converted to Byte on assignment.
            digital_sensors(i + 1) = dg_display.Item(i, 1)
        Next

    End Sub

#End Region

#Region " ValueValidation "
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)


    End Sub
#End Region

    ''' <summary>
    ''' Returns all nine elements as decimal text, element 0 first, so the array is offset by one
    ''' from the sensor numbering.
    ''' </summary>
    Public Function ToArray() As String()
        Dim array(8) As String
        Dim i As Integer
        Dim index As Integer = 0

        For i = 0 To 8
            array(i) = digital_sensors(i)
        Next

        Return array
    End Function

End Class

#Region " AnalogOutput "
''' <summary>
''' Eight analog outputs. Each has a function code and a minimum and maximum output voltage, shown
''' as a four-column grid whose function column is a combo.
''' </summary>
Public Class AnalogOutput
    Inherits cPlatinumTable
    Protected Const ARRAY_SIZE As Int16 = 8

#Region " struct "

    ''' <summary>
    ''' One record per output. In the transfer a single padding byte sits between Func and the two
    ''' Single values.
    ''' </summary>
    Protected Structure AnalogOutput_Struct
        Dim Func As Byte
        Dim MinimumVolt_Out As Single
        Dim MaxsimumVolt_Out As Single
    End Structure
#End Region

#Region " Variables "
    Protected m_objArrayAnalogOutput(ARRAY_SIZE - 1) As AnalogOutput_Struct
    ''' <summary>
    ''' Maps each function code to its localized text. The same list feeds the combo entries and the
    ''' reverse lookup when the grid is filled.
    ''' </summary>
    Protected m_listStrAnalogOutput As New SortedList(Of Analog_Outputs, String)
#End Region

    Public Sub New()
        m_intTableCommandID = 64
        _ShowColumnsHeader = True
    End Sub

    Default Public ReadOnly Property AnalogOut(ByVal index As Integer) As Byte
        Get
            ' Index is 1-based with no range check. Index 0 or 9 raises IndexOutOfRangeException,
            ' where DigitalSensors shows a message instead.
            Return m_objArrayAnalogOutput(index - 1).Func
        End Get
    End Property

    Public ReadOnly Property AnalogOutCount() As Byte
        Get
            Return ARRAY_SIZE
        End Get
    End Property

    ''' <summary>
    ''' The list is filled with Add, so a second call on the same object would throw
    ''' ArgumentException for the duplicate keys.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Analog_Outputs

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Initialize local lists,arrays
        If m_enumVentMode = DalnoMex.VentMode.Slave Then

            ' Slave mode offers NONE followed by LIGHT_DIMMER_1 through code 8. Other modes offer
            ' every code from NONE through 10.
            m_listStrAnalogOutput.Add(Analog_Outputs.NONE, CStr(Language.Item("PP_AnalogOutput" & Analog_Outputs.NONE.ToString)))

            For i = Analog_Outputs.LIGHT_DIMMER_1 To 8
                m_listStrAnalogOutput.Add(i, CStr(Language.Item("PP_AnalogOutput" & i.ToString)))
            Next

        Else

            For i = Analog_Outputs.NONE To 10
                m_listStrAnalogOutput.Add(i, CStr(Language.Item("PP_AnalogOutput" & i.ToString)))
            Next

        End If

    End Sub

#Region " CopyData() "
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim dummy As Byte
        Dim byte_index As Integer = 1
        Dim index As Integer = 0

        ' Each output is transferred as Func, one padding byte held in dummy, minimum, then
        ' maximum. This loop never changes byte_index itself.
        For index = 0 To ARRAY_SIZE - 1

            With m_objArrayAnalogOutput(index)
                ElementConverterA(conv_buf, .Func, data_direction, byte_index)
                ' The value read into dummy is discarded. On the way out it sends whatever dummy
                ' holds, which is 0 because it is never assigned.
                ElementConverterA(conv_buf, dummy, data_direction, byte_index)

                '  Single Mantissa: Bits 22-0, Sign Mantissa: Bit 23
                '  Exponent (10-3=7 bits): Bits 30-24
                '  Sign exponent: Bit 31
                'We Get 8 bits from Velvono
                '1,0,X,X,X,X,X,Sign

                ElementConverterA(conv_buf, .MinimumVolt_Out, data_direction, byte_index)
                ElementConverterA(conv_buf, .MaxsimumVolt_Out, data_direction, byte_index)

            End With


        Next index


    End Sub

#End Region

#Region " PrepareGridForDisplay() "
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim str As String


        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Analog Output").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Ana_Out0").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_Ana_Out1").ToString
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("PP_Ana_Out2").ToString

        '1st Column is Read only
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"
        For i = 0 To m_intTableTotalRows - 1
            ' SortedList returns values in ascending key order, so the combo follows enum order
            ' rather than alphabetical order.
            For Each str In m_listStrAnalogOutput.Values
                dg_display.ComboCellList(i, 1) = str
            Next
        Next

        Return True


    End Function


#End Region

#Region " SetRowsAndColsNum "
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 4
        m_intTableTotalRows = ARRAY_SIZE
    End Sub
#End Region

#Region " Update GUI  "
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Analog_Outputs

        'Go over all 8 analog outputs
        For i = 0 To m_intTableTotalRows - 1

            index = m_objArrayAnalogOutput(i).Func
            dg_table.AddData(i + 1, i, 0)

            ' SortedList.Item throws KeyNotFoundException if Func is not a key of the list built
            ' for the current vent mode.
            dg_table.AddData(m_listStrAnalogOutput.Item(index), i, 1)
            dg_table.AddData(m_objArrayAnalogOutput(i).MinimumVolt_Out, i, 2)
            dg_table.AddData(m_objArrayAnalogOutput(i).MaxsimumVolt_Out, i, 3)

        Next
        ' Snapshot of the freshly filled grid. ValueValidation restores rejected cells from it and
        ' records accepted ones in it.
        UpdateHelpArray(dg_table)


    End Sub
#End Region

#Region " UpdateStruct "
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim index As Analog_Outputs

        'Go over all 8 Analog outputs
        For i = 0 To m_intTableTotalRows - 1
            'Convert From string to ENUM , Enum= KEY
            index = (CByte(dg_display.Item(i, 1)))

            m_objArrayAnalogOutput(i).Func = index
            If index > 0 And m_enumVentMode = DalnoMex.VentMode.Slave Then

                m_objArrayAnalogOutput(i).Func = index + 4
            End If
            ' Grid cells are converted to Single on assignment, so a non-numeric cell that got
            ' past validation throws here.
            m_objArrayAnalogOutput(i).MinimumVolt_Out = dg_table(i, 2)
            m_objArrayAnalogOutput(i).MaxsimumVolt_Out = dg_table(i, 3)

        Next
    End Sub
#End Region

#Region " ValueValidation "
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim analog_output_index As Analog_Outputs
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim user_choice As Object


        user_choice = dg_table(row_num, col_num)


        Select Case col_num
            Case 1
                ' Turns the cell text into an Analog_Outputs member by name. Enum.Parse throws
                ' ArgumentException if the text is not a member name.
                user_choice = System.Enum.Parse(GetType(Analog_Outputs), user_choice)
                Dim flag_short_minimum_seconds As Boolean = False

                ' The choice is flagged if it falls in VARIABLE_SPEED_1 through 4 or in
                ' VARIABLE_STIR_FAN_1 through 12.
                For analog_output_index = Analog_Outputs.VARIABLE_SPEED_1 To 4
                    If user_choice = analog_output_index Then
                        flag_short_minimum_seconds = True
                    End If
                Next


                For analog_output_index = Analog_Outputs.VARIABLE_STIR_FAN_1 To 12

                    If user_choice = analog_output_index Then
                        flag_short_minimum_seconds = True
                    End If
                Next

                ' A flagged choice is refused only for a 301-and-up unit in slave mode. The
                ' message is shown and the cell goes back to its snapshot.
                If m_boolPlatinumVersion301AndUp = True And m_enumVentMode = DalnoMex.VentMode.Slave And flag_short_minimum_seconds Then
                    MessageBox.Show(Language.Item("Analog_output_Precision_only_msg"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

            ' Voltage columns: non-numeric input, or input rejected by CheckMinus, is reverted
            ' silently. Otherwise the allowed range is 0 to 10.
            Case 2, 3
                If DalnoMex.Utilities.CheckMinus(user_choice) = False Or IsNumeric(user_choice) = False Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    min_value = 0
                    max_value = 10
                End If


            Case Else
                Exit Sub


        End Select

        ' Shared range check. For example, 12.5 in column 2 fails 0 to 10, so the message shows
        ' and the cell reverts. 7.5 passes and becomes the new snapshot value.
        If DalnoMex.Utilities.CheckMinMaxValue(user_choice, min_value, max_value) = False Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = user_choice
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Copies each Func into the caller's array as an Analog_Outputs value. The array must hold at
    ''' least eight elements.
    ''' </summary>
    Public Overridable Sub UpdateAnalogOutputArray(ByRef analog_output_array() As Object)

        For i = 0 To m_objArrayAnalogOutput.Length - 1

            analog_output_array(i) = CType(m_objArrayAnalogOutput(i).Func, Analog_Outputs)

        Next

    End Sub


End Class

#End Region

#Region " CurtainSetup "
''' <summary>
''' Curtain open and close times as a three-column grid. The row count depends on table version and
''' vent mode.
''' </summary>
Public Class CurtainSetup
    Inherits cPlatinumTable

#Region " Variables "
    ''' <summary>
    ''' Seven records. That is enough for version 3, where Precision mode shows seven rows and other
    ''' modes six.
    ''' </summary>
    Private curtain_setup(6) As CurtainSetup_Struct

#End Region

    Public Sub New()
        m_intTableCommandID = 54
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        If Table_Version = 4 Then
            ' Version 4 shows up to eight rows. ReDim without Preserve replaces the array with
            ' eight empty records.
            ReDim curtain_setup(7)
        End If

    End Sub
#Region " CopyData() "
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 3 Or Table_Version = 4 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)
        Dim struct_size As Integer
        Dim byte_index As Integer
        Dim index As Integer

        ' Len of a structure variable gives its size in bytes, which is the stride of one record
        ' in the buffer.
        struct_size = Len(curtain_setup(0))

        index = 0

        ' The record count comes from m_intTotalTableDataSize, not from the array length. For
        ' example, with a 4-byte record and 28 data bytes, byte_index takes 1, 5, up to 25,
        ' filling records 0 to 6.
        For byte_index = 1 To m_intTotalTableDataSize Step struct_size
            With curtain_setup(index)

                ElementConverter(conv_buf, .Curtain_Open, data_direction, byte_index)
                ' Curtain_Close sits two bytes after Curtain_Open within each record.
                ElementConverter(conv_buf, .Curtain_Close, data_direction, byte_index + 2)

            End With

            index += 1
        Next byte_index


    End Sub
#End Region

#Region " PrepareGridForDisplay() "
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'שרפרף	פתיחה (שניות)	סגירה (שניות)

        If Table_Version = 3 Or Table_Version = 4 Then
            Return DisplayDataGridVer3(dg_display)
        Else

        End If


    End Function

    Private Function DisplayDataGridVer3(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        'שרפרף	פתיחה (שניות)	סגירה (שניות)
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Curtain")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Open_sec")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_Close_sec")


        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True

    End Function
#End Region

#Region " SetRowsAndColsNum "
    ''' <summary>
    ''' Precision mode gets one more row than other modes: 7 against 6 in version 3, and 8 against 7
    ''' in version 4.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3

        If Table_Version = 3 Then

            If m_enumVentMode = DalnoMex.VentMode.Precision Then
                m_intTableTotalRows = 7
            Else
                m_intTableTotalRows = 6

            End If

        ElseIf Table_Version = 4 Then
            If m_enumVentMode = DalnoMex.VentMode.Precision Then
                m_intTableTotalRows = 8
            Else
                m_intTableTotalRows = 7
            End If
        End If


    End Sub
#End Region

#Region " Update  "
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 3 Or Table_Version = 4 Then
            UpdateDataGridVer3(dg_table)
        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)

        'Go over all curtain_setup rows
        For i = 0 To m_intTableTotalRows - 1
            If m_enumVentMode = DalnoMex.VentMode.Precision Then
                ' Row labels are looked up by mode prefix and row number, for example
                ' "PP_Curtain_setup_P0" for the first Precision row.
                dg_table.AddData(Language.Item("PP_Curtain_setup_P" & i), i, 0)
            Else
                dg_table.AddData(Language.Item("PP_Curtain_setup_S" & i), i, 0)
            End If


            dg_table.AddData(curtain_setup(i).Curtain_Open, i, 1)
            dg_table.AddData(curtain_setup(i).Curtain_Close, i, 2)

        Next
        UpdateHelpArray(dg_table)
    End Sub

#End Region

#Region " Update structs "

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 3 Or Table_Version = 4 Then
            UpdateStructVer3(dg_table, dg_display)
        Else

        End If

    End Sub

    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)


        'Go over all curtain_setup rows
        For i = 0 To m_intTableTotalRows - 1
            ' CShort rounds a fractional entry to the nearest whole number, with halves going to
            ' even, so 2.5 becomes 2.
            curtain_setup(i).Curtain_Open = CShort(dg_table(i, 1))
            curtain_setup(i).Curtain_Close = CShort(dg_table(i, 2))
        Next
    End Sub


#End Region

#Region " ValueValidation "
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)


        If Table_Version = 3 Or Table_Version = 4 Then
            ValueValidationVer3(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer3(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim user_input As Object
        Dim max_value As Object
        Dim min_value As Object


        max_value = 0
        min_value = 0
        user_input = dg_table(row_num, col_num)

        ' An empty cell is restored from the snapshot before any numeric check runs.
        If user_input.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If DalnoMex.Utilities.CheckMinus(user_input) = False Or IsNumeric(user_input) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            min_value = 0
            ' Times must be between 0 and 999. For example, 1000 shows the range message and the
            ' cell reverts.
            max_value = 999
        End If

        If DalnoMex.Utilities.CheckMinMaxValue(user_input, min_value, max_value) = False Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' Accepted input becomes the new snapshot, so a later rejection restores this value.
            help_array(row_num, col_num) = user_input
        End If
    End Sub

#End Region

End Class

#End Region

#Region "TempDefinition_Struct"
''' <summary>
''' Two Int16 values in declaration order. The array field stays Nothing until Initialize is called.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Friend Structure TempDefinition_Struct
    ''' <summary>
    ''' VBFixedArray(1) gives bounds 0 to 1, two elements, and the ReDim in Initialize matches that
    ''' size.
    ''' </summary>
    <VBFixedArray(1)> _
    Public Temp_Definition() As Int16

    Public Sub Initialize()
        ReDim Temp_Definition(1)
    End Sub

End Structure
#End Region
