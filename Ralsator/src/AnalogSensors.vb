' Maps the analog input slots of a unit with one or two input cards onto an editable two-column
' grid, using a byte array of sensor codes and a list of localized sensor names. InitializeTable
' must run first: it builds the 30-entry name list (15 names per card, keyed "0" to "29") and
' sizes the array for two cards. SetRowsAndColsNum then fixes 11 rows, or 22 for two cards. Stored
' codes become list names for display, chosen combo positions become codes again on update, and
' CopyData moves the array to or from conv_buf. Grid row i always corresponds to array element i +
' 1.
Option Explicit On

Imports System.Math

Public Class AnalogSensors
    Inherits SolnoLio.cPlatinumTable

    Private ARRAY_SIZE As Short = 12
    ''' <summary>
    ''' Sized from ARRAY_SIZE, so ARRAY_SIZE must stay declared above it: field initializers run in
    ''' declaration order, giving 12 elements (0 to 11). Element 0 is carried by CopyData and
    ''' ToArray but never shown in the grid.
    ''' </summary>
    Protected analog_sensors(ARRAY_SIZE - 1) As Byte
    ''' <summary>
    ''' Inclusive upper bound of the one-card combo fill loop: 14 gives 15 names, positions 0 to 14.
    ''' With two cards it becomes 23 and also sizes the redimensioned array.
    ''' </summary>
    Private NOF_SENSORS As Short = 14
    ''' <summary>
    ''' Localized sensor names in card order, filled by InitializeTable; the grid code reads them by
    ''' 1-based position (list index + 1), not by key.
    ''' </summary>
    Protected m_strListSensorsNames As New Collection

    ''' <summary>
    ''' The position in this array is the combo index in card 1's list and, for a one-card unit, the
    ''' stored code: 0 None, 1 to 9 temperatures, 10 to 14 humidity, breaker and vents.
    ''' </summary>
    Protected CARD_1_SENORS() As String = New String() {modConsts.AnalogSensorsCodes.None.ToString, modConsts.AnalogSensorsCodes.Temperature1.ToString, modConsts.AnalogSensorsCodes.Temperature2.ToString, modConsts.AnalogSensorsCodes.Temperature3.ToString,
                                                        modConsts.AnalogSensorsCodes.Temperature4.ToString, modConsts.AnalogSensorsCodes.Temperature5.ToString, modConsts.AnalogSensorsCodes.Temperature6.ToString, modConsts.AnalogSensorsCodes.Temperature7.ToString,
                                                        modConsts.AnalogSensorsCodes.Temperature8.ToString, modConsts.AnalogSensorsCodes.Temperature9.ToString,
                                                        modConsts.AnalogSensorsCodes.HumidityIn.ToString, modConsts.AnalogSensorsCodes.HumidityOut.ToString, modConsts.AnalogSensorsCodes.CircuitBreaker.ToString,
                                                        modConsts.AnalogSensorsCodes.VentPosition1.ToString, modConsts.AnalogSensorsCodes.VentPosition2.ToString}

    ''' <summary>
    ''' Card 2 uses the same shape: its temperatures 10 to 18 sit at positions 1 to 9 and the shared
    ''' entries again at 10 to 14, which the conversions below offset by 9.
    ''' </summary>
    Protected CARD_2_SENORS() As String = New String() {modConsts.AnalogSensorsCodes.None.ToString, modConsts.AnalogSensorsCodes.Temperature10.ToString, modConsts.AnalogSensorsCodes.Temperature11.ToString, modConsts.AnalogSensorsCodes.Temperature12.ToString,
                                                        modConsts.AnalogSensorsCodes.Temperature13.ToString, modConsts.AnalogSensorsCodes.Temperature14.ToString, modConsts.AnalogSensorsCodes.Temperature15.ToString, modConsts.AnalogSensorsCodes.Temperature16.ToString,
                                                        modConsts.AnalogSensorsCodes.Temperature17.ToString, modConsts.AnalogSensorsCodes.Temperature18.ToString,
                                                        modConsts.AnalogSensorsCodes.HumidityIn.ToString, modConsts.AnalogSensorsCodes.HumidityOut.ToString, modConsts.AnalogSensorsCodes.CircuitBreaker.ToString,
                                                        modConsts.AnalogSensorsCodes.VentPosition1.ToString, modConsts.AnalogSensorsCodes.VentPosition2.ToString}

    Sub New()

        'set the commandId for class cPlatinumTable
        m_intTableCommandID = 51

    End Sub

    ''' <summary>
    ''' Raw stored code by zero-based array index, with no remapping.
    ''' </summary>
    Default ReadOnly Property Sensor(ByVal index As Integer) As Byte
        Get
            Return analog_sensors(index)
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        'now call the base procedure with the same parameters
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Clearing first lets InitializeTable run again without duplicate keys, which
        ' Collection.Add rejects with an exception.
        m_strListSensorsNames.Clear()

        'fill the list with all possible sensors for using on the combo column
        For i = 0 To CARD_1_SENORS.Length - 1
            m_strListSensorsNames.Add(Language("AnalogSensor_" & CARD_1_SENORS(i).ToString), i.ToString)
        Next
        For i = 0 To CARD_2_SENORS.Length - 1
            ' Card 2 keys continue after card 1: position p gets key p + 15, so card 2's None has
            ' key "15" and is item 16.
            m_strListSensorsNames.Add(Language("AnalogSensor_" & CARD_2_SENORS(i).ToString), (i + CARD_1_SENORS.Length).ToString)
        Next
        If Me._NofAnalogInputCards = 2 Then 'in version 6 and above
            ' 23 elements hold the 22 two-card rows at elements 1 to 22. ReDim without Preserve
            ' discards any values already in the array.
            NOF_SENSORS += 9 'max 23 
            ARRAY_SIZE *= 2
            ReDim analog_sensors((NOF_SENSORS) - 1)
        End If

        ' Only the counters grow here; analog_sensors keeps the length it already has.
        If Table_Version = 70 Then
            NOF_SENSORS = NOF_SENSORS + 1
            ARRAY_SIZE = ARRAY_SIZE + 1
        End If

        'set if to show column header names
        Me._ShowColumnsHeader = True
        Me.m_strTableName = "TableName_AnalogSensors"
    End Sub

#Region "Copy data between array and header structure (CopyData, Update..)"

    'Copy data between array and header structure
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Tables below version 6 transfer nothing.
        If Me.Table_Version >= 6 Then CopyDataVer6(data_direction)

    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)

        ' Elements go in array order, element 0 first, one Byte per call, all through the same
        ' buf_offset starting at 1.
        Dim buf_offset As Integer = 1

        For i = 1 To analog_sensors.Length
            DalnoMex.Utilities.ElementConverterA(conv_buf, analog_sensors(i - 1), data_direction, buf_offset)
        Next i

    End Sub

#End Region

#Region "data grid display (Prepare the presentation grid properties and values.)"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Below version 6 the function falls through and returns False, the Boolean default.
        If Me.Table_Version >= 6 Then Return DisplayDataGridVer6(dg_display)

    End Function

    'Display the grid for version 6 and higher:
    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim j As Short = 0

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_In").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Analog_Input").ToString
        'create the column for "pp" and allow to edit relay number to can change place
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell


        ' One card: every row gets the same names; the inclusive bound 0 To NOF_SENSORS (14) reads
        ' items 1 to 15, card 1's list.
        If _NofAnalogInputCards = 1 Then
            For i = 0 To m_intTableTotalRows - 1
                For p As Integer = 0 To NOF_SENSORS
                    dg_display.ComboCellList(i, 1) = m_strListSensorsNames.Item(p + 1).ToString
                Next
            Next
        Else
            ' Two cards with 22 rows: rows 0 to 10 get card 1's names (items 1 to 15) and rows 11
            ' to 21 get card 2's (items 16 to 30). The / operator yields a Double, so this bound
            ' is 10.0.
            For i As Integer = 0 To m_intTableTotalRows / 2 - 1
                For p As Integer = 0 To CARD_1_SENORS.Length - 1
                    dg_display.ComboCellList(i, 1) = m_strListSensorsNames.Item(p + 1).ToString
                Next
            Next
            For i As Integer = CInt(m_intTableTotalRows / 2) To m_intTableTotalRows - 1
                For p As Integer = 0 To CARD_2_SENORS.Length - 1
                    dg_display.ComboCellList(i, 1) = m_strListSensorsNames.Item(p + CARD_1_SENORS.Length + 1).ToString
                Next
            Next
        End If

        Return True

    End Function
    ''' <summary>
    ''' Needs the card count already set; the doubling runs after the version check whatever the
    ''' version.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version >= 6 Then
            'set the rows num
            Me.m_intTableTotalRows = 11
            'set the cols num
            Me.m_intTableTotalColumns = 2
        End If
        If Me._NofAnalogInputCards = 2 Then
            Me.m_intTableTotalRows = Me.m_intTableTotalRows * 2
        End If
    End Sub

#End Region

#Region "Copy data between array and presentation grid "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version >= 6 Then UpdateDataGridVer6(dg_table)

    End Sub

    'Update the datagrid with the struct data:
    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)

        Dim j As Short = 0
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            ' Two-card codes are 1 to 9 for card 1 temperatures, 10 to 18 for card 2 temperatures
            ' and 19 to 23 for shared entries. Subtracting 9 from codes 10 and up gives the
            ' per-card list index, and the second half adds 15 to reach card 2's names. Example:
            ' code 12 in row 15 gives 3, then 18, item 19, Temperature12; code 20 in row 2 gives
            ' 11, item 12, HumidityOut.
            j = Me.analog_sensors(i + 1)
            If Me._NofAnalogInputCards = 2 And j >= 10 Then j -= 9
            If Me._NofAnalogInputCards = 2 And i > m_intTableTotalRows / 2 - 1 Then j += CARD_1_SENORS.Length
            ' The stored code is mapped to a position in the combined 30-entry list. A position above
            ' 29 has no entry and raises an exception.
            dg_table.AddData(m_strListSensorsNames.Item(j + 1).ToString, i, 1)
            j = 0
        Next

    End Sub

#End Region

#Region "Set data presentation parameters and copy data between grid and array "

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Below version 6 the array is left untouched.
        If Me.Table_Version >= 6 Then UpdateStructVer6(dg_table, dg_display)

    End Sub
    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim temp_index As Byte

        'copy the data to the array
        For i As Integer = 0 To m_intTableTotalRows - 1
            If _NofAnalogInputCards = 2 Then
                ' This is the selected position within the row's 15-entry list and inverts
                ' UpdateDataGridVer6. The first half keeps 1 to 9 and turns 10 to 14 into 19 to
                ' 23; the second half turns 1 to 14 into 10 to 23 and keeps 0 for None. Example:
                ' HumidityIn (10) in row 3 stores 19, and Temperature12 (3) in row 15 stores 12.
                temp_index = dg_display.Item(i, 1)
                If i <= m_intTableTotalRows / 2 - 1 And temp_index > 9 Then temp_index += 9 ' Get the right analog_sensor reading (1 - 9 , 19 - 23)
                If i > m_intTableTotalRows / 2 - 1 And temp_index > 0 Then temp_index += 9 ' Get the right analog_sensor reading (10 - 18)
                analog_sensors(i + 1) = temp_index
            Else
                ' One card: the list position is stored as is, so each code equals its position, 0
                ' to 14.
                analog_sensors(i + 1) = dg_display.Item(i, 1)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Performs no checks.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    ''' <summary>
    ''' Returns every element as a string; CopyData sends the same elements.
    ''' </summary>
    Public Function ToArray() As String()
        ' Each Byte becomes its decimal text through implicit conversion; the length follows the
        ' current array, 12 or 23.
        Dim arr_to_return(analog_sensors.Length - 1) As String

        For i = 0 To analog_sensors.Length - 1
            arr_to_return(i) = analog_sensors(i)
        Next
        Return arr_to_return
    End Function
#End Region

End Class
