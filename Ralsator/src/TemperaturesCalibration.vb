' Converts temperature calibration tables between the controller byte buffer and a three-column
' grid of sensor number, temperature and factor, and checks each factor edit.
' TempCalibrationVersion6 handles one block of nine Single factors and reads temperatures from the
' inherited m_intArrayTemperatureSensors. TempCalibrationVersion3 extends it to one or two analog
' input cards, whose Short factors and temperatures are held in a Temp_Calibration structure. Data
' goes through CopyData into the fields, ConvertDataFromStructureToDataTable into the table and
' help array, and PrepareGridForDisplay to lock and grey cells, then ValueValidation on each edit
' and UpdateStruct back into the fields. Throughout, a temperature of 10000 marks a sensor with no
' reading.
Imports SolnoLio
Imports DalnoMex
''' <summary>
''' Holds per-card factor and temperature arrays as raw Shorts; the arrays stay Nothing until init
''' is called.
''' </summary>
Public Structure Temp_Calibration
    Dim card_1_temprature_calibration() As Short
    Dim card_2_temprature_calibration() As Short
    Dim card_1_temprature_value() As Short
    Dim card_2_temprature_value() As Short

    ''' <summary>
    ''' ReDim takes an upper bound, so nof_sensors n gives n + 1 elements; the caller passes
    ''' ARRAY_SIZE - 1, which is 8, for nine slots per array.
    ''' </summary>
    Public Sub init(ByVal nof_sensors As Integer)
        ReDim card_1_temprature_calibration(nof_sensors)
        ReDim card_2_temprature_calibration(nof_sensors)
        ReDim card_1_temprature_value(nof_sensors)
        ReDim card_2_temprature_value(nof_sensors)
    End Sub
End Structure
Public Class TempCalibrationVersion3
    Inherits TempCalibrationVersion6
    Public Sub New()
        MyBase.New()
        ' Replaces the command ID 15 set by the base constructor, which also turns on the column
        ' header.
        m_intTableCommandID = 19
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The arrays are sized before the widening below, so each card array keeps nine slots
        ' while ARRAY_SIZE becomes 18 with two cards; CopyDataVer3 halves it back to nine per
        ' card, and SetRowsAndColsNum turns it into one row per sensor of both cards.
        temp_calibration_data_struct.init(ARRAY_SIZE - 1)
        If _NofAnalogInputCards = 2 Then ARRAY_SIZE += 9
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of CopyData mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer3(data_direction)
    End Sub
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim element_count As Integer
        Dim arr_size As Integer
        Dim i As Integer = 1
        ' Both lists are rebuilt on every copy and end up holding one array reference per card, so
        ' their Count (1 or 2) drives the row loops in the display and table methods.
        _factorsData.Clear()
        _tempratureData.Clear()
        arr_size = ARRAY_SIZE
        ' arr_size is the count per card: 18 halves to 9 with two cards, while one card leaves it
        ' at 9.
        If _NofAnalogInputCards = 2 Then arr_size /= 2
        ' The buffer offset i starts at 1 and is shared by all four loops, so the blocks come in
        ' this order: card 1 factors, card 2 factors, card 1 temperatures, card 2 temperatures.
        For element_count = 0 To arr_size - 1
            Utilities.ElementConverterA(Me.conv_buf, temp_calibration_data_struct.card_1_temprature_calibration(element_count), data_direction, i)
        Next
        _factorsData.Add(temp_calibration_data_struct.card_1_temprature_calibration)
        If _NofAnalogInputCards = 2 Then
            For element_count = 0 To arr_size - 1
                Utilities.ElementConverterA(Me.conv_buf, temp_calibration_data_struct.card_2_temprature_calibration(element_count), data_direction, i)
            Next            
            _factorsData.Add(temp_calibration_data_struct.card_2_temprature_calibration)
        Else
            ' With one card, the nine 2-byte Short factors of card 2 are absent, so i moves 18
            ' bytes forward and card 1 temperatures are read at the same offset as in the two-card
            ' layout.
            i += 18
        End If
        For element_count = 0 To arr_size - 1
            Utilities.ElementConverterA(Me.conv_buf, temp_calibration_data_struct.card_1_temprature_value(element_count), data_direction, i)
        Next
        _tempratureData.Add(temp_calibration_data_struct.card_1_temprature_value)
        If _NofAnalogInputCards = 2 Then
            For element_count = 0 To arr_size - 1
                Utilities.ElementConverterA(Me.conv_buf, temp_calibration_data_struct.card_2_temprature_value(element_count), data_direction, i)
            Next
            _tempratureData.Add(temp_calibration_data_struct.card_2_temprature_value)
        End If
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of PrepareGridForDisplay mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True 'this table's grid is read only 
        Return DisplayDataGridVer3(dg_display)
    End Function
    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        Dim row As Integer
        Dim cards_num As Short = 1

        ' cards_num divides the total rows, so each card covers one unbroken run of rows.
        If _NofAnalogInputCards = 2 Then cards_num += 1

        For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        '--------------indicator column---------------------
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(1).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = CStr(Language.Item("PP_Sensor"))
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = CStr(Language.Item("PP_Temperature"))
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = CStr(Language.Item("PP_Factor"))

        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"
        row = 0
        ' row keeps counting across cards: with two cards and 18 rows, card 1 fills rows 0-8 and
        ' card 2 fills rows 9-17.
        For n As Integer = 0 To (_tempratureData.Count - 1)
            For data As Integer = 0 To (Me.m_intTableTotalRows / cards_num) - 1
                dg_display.TheDataGrid.Rows.Item(row).Cells(2).ReadOnly = False
                dg_display.TheDataGrid.Rows.Item(row).Cells(2).Style.BackColor = Color.Empty
                ' A sensor reporting 10000 has no reading, so its factor cell is locked and
                ' greyed; every cell is reset first, so a sensor that reports again becomes
                ' editable.
                If _tempratureData(n)(data) = 10000 Then
                    dg_display.TheDataGrid.Rows.Item(row).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows.Item(row).Cells(2).Style.BackColor = Color.LightGray
                End If
                row += 1
            Next
        Next

        'diff
        For i = 0 To Me.m_intTableTotalRows - 1
            ' Replaces any non-numeric factor, such as the n/a text written for missing sensors,
            ' with dashes.
            If Not IsNumeric(dg_display.Item(i, 2)) Then
                dg_display.Item(i, 2) = "-----"
            End If
        Next
        Return True
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Only version V67 converts the factor with DiffToView; every other version uses fixed
        ' thousandths scaling with a 1.8 multiplier for Fahrenheit.
        If m_enumTableVersion = TableVersion.V67 Then UpdateDataGridVer43(dg_table) Else UpdateDataGridVer3(dg_table)
    End Sub
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        Dim col As Integer
        Dim row As Integer
        Dim min_index As Integer
        Dim temp As Single
        ' Nine sensors per card; with two cards the rows run from 0 to 17 and the indicator column
        ' shows 1 to 18.
        Dim initial_value As Object = 9
        Try
            row = 0
            For min_index = 0 To (_tempratureData.Count - 1)
                For col = 0 To initial_value - 1
                    dg_table.AddData(row + 1, row, 0) 'column's indicator
                    If _tempratureData(min_index)(col) = 10000 Then
                        dg_table.AddData(Language.Item("PP_na"), row, 1)  'temp value
                        dg_table.AddData(Language.Item("PP_na"), row, 2) 'temp unit factor
                    Else
                        ' Temperatures are in hundredths of a degree, so 2350 becomes 23.5 before
                        ' TempToView applies the display unit.
                        dg_table.AddData(TempToView(_tempratureData(min_index)(col) / 100), row, 1)  'temp value
                        temp = _factorsData(min_index)(col) / 1000.0
                        ' Factors are thousandths of a degree Celsius, and in Fahrenheit the shown
                        ' factor is 1.8 times that. For example, 1500 shows 1.5, or 2.7 in Fahrenheit.
                        If temp_unit = TempUnits.Farenheit Then temp *= 1.8
                        dg_table.AddData(temp, row, 2) 'temp unit factor
                    End If

                    row += 1
                Next
            Next
        Catch ex As Exception
            ' An exception stops filling the table but is only logged; the help array is still
            ' refreshed from whatever was added.
            Utilities.WriteErrorToFile("2.23-Service-TempCalibration", "UpdateDataGridVer3", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try
        ' The help array keeps the shown values, so ValueValidation can restore a rejected entry
        ' and compute the factor change.
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer43(ByRef dg_table As datagridTable)
        Dim col As Integer
        Dim row As Integer
        Dim min_index As Integer
        Dim temp As Single
        Dim initial_value As Object = 9
        Try
            row = 0
            For min_index = 0 To (_tempratureData.Count - 1)
                For col = 0 To initial_value - 1
                    dg_table.AddData(row + 1, row, 0) 'column's indicator
                    If _tempratureData(min_index)(col) = 10000 Then
                        dg_table.AddData(Language.Item("PP_na"), row, 1)  'temp value
                        dg_table.AddData(Language.Item("PP_na"), row, 2) 'temp unit factor
                    Else
                        dg_table.AddData(TempToView(_tempratureData(min_index)(col) / 100), row, 1)  'temp value
                        ' Same as UpdateDataGridVer3 except that the factor, still in thousandths
                        ' (1500 gives 1.5), goes through DiffToView for the unit conversion.
                        temp = DiffToView(_factorsData(min_index)(col) / 1000.0)
                        dg_table.AddData(temp, row, 2) 'temp unit factor
                    End If

                    row += 1
                Next
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("2.23-Service-TempCalibration", "UpdateDataGridVer3", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try
        UpdateHelpArray(dg_table)
    End Sub
End Class
Public Class TempCalibrationVersion6
    Inherits cPlatinumTable
    ''' <summary>
    ''' Nine sensors by default; the derived class adds nine more when two cards are present.
    ''' </summary>
    Protected ARRAY_SIZE As Short = 9
    ''' <summary>
    ''' Factors for this version are stored in Singles as hundredths, one per sensor.
    ''' </summary>
    Protected temp_calib(ARRAY_SIZE - 1) As Single
    Protected temp_calibration_data_struct As Temp_Calibration
    ''' <summary>
    ''' These per-card lists are filled only by the derived class's CopyData; this class never reads
    ''' them.
    ''' </summary>
    Protected _factorsData As New List(Of Object)
    Protected _tempratureData As New List(Of Object)
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 15
        _ShowColumnsHeader = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of CopyData mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer6(data_direction)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' CopyData with Table_Version =6  Loop CH Init Page
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        ' Nine Singles are read from or written to conv_buf starting at offset 1, in sensor order.
        Dim i As Integer = 1
        For index As Integer = 0 To ARRAY_SIZE - 1
            Utilities.ElementConverterA(Me.conv_buf, temp_calib(index), data_direction, i)
        Next
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of PrepareGridForDisplay mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True 'this table's grid is read only 
        Return DisplayDataGridVer6(dg_display)
    End Function
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' DisplayDataGrid with Table_Version =6  Temperature Calibration (Loop, CH. Init.)    
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        Dim row As Integer

        For i As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = CStr(Language.Item("PP_Sensor"))
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = CStr(Language.Item("PP_Temperature"))
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = CStr(Language.Item("PP_Factor"))

        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(1).ReadOnly = True

        ' The row index matches the sensor index in m_intArrayTemperatureSensors; a value of 10000
        ' means no reading and locks the factor cell.
        For row = 0 To ARRAY_SIZE - 1
            dg_display.TheDataGrid.Rows.Item(row).Cells(2).ReadOnly = False
            dg_display.TheDataGrid.Rows.Item(row).Cells(2).Style.BackColor = Color.Empty
            If m_intArrayTemperatureSensors(row) = 10000 Then
                dg_display.TheDataGrid.Rows.Item(row).Cells(2).ReadOnly = True
                dg_display.TheDataGrid.Rows.Item(row).Cells(2).Style.BackColor = Color.LightGray
            End If
        Next

        'diff
        For index As Integer = 0 To Me.m_intTableTotalRows - 1
            If Not IsNumeric(dg_display.Item(index, 2)) Then
                dg_display.Item(index, 2) = "-----"
            End If

        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3 'sensor,temprature,factor
        ' ARRAY_SIZE is read when this is called, so in the derived class it yields 18 rows only
        ' after InitializeTable has widened it for two cards.
        m_intTableTotalRows = Me.ARRAY_SIZE
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of ConvertDataFromStructureToDataTable mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        UpdateDataGridVer6(dg_table)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' UpdateDataGrid with Table_Version =6 Temperature Calibration (Loop, CH. Init.)
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To Me.m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0) 'column's indicator
            If m_intArrayTemperatureSensors(i) = 10000 Then

                dg_table.AddData(Language.Item("PP_na"), i, 1)
                dg_table.AddData(Language.Item("PP_na"), i, 2)
            Else
                dg_table.AddData(Me.TempToView(m_intArrayTemperatureSensors(i) / 100), i, 1)
                ' Temperatures and factors are both in hundredths here; a stored factor of 150 is
                ' shown as DiffToView(1.5).
                dg_table.AddData(Me.DiffToView(temp_calib(i) / 100), i, 2)
            End If
        Next
        UpdateHelpArray(dg_table)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of UpdateStruct mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Only version 6 writes edits back; for any other version the grid edits leave the fields
        ' unchanged.
        If Me.Table_Version = 6 Then UpdateStructVer6(dg_table, dg_display)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' UpdateStruct with Table_Version =6  Temperature Calibration (Loop, CH. Init.) 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer
        For i = 0 To Me.ARRAY_SIZE - 1
            ' Reverses the display scaling: DiffToTransmit returns the value to the stored unit
            ' and multiplying by 100 gives hundredths, so 1.5 becomes 150. Non-numeric cells such
            ' as n/a or dashes leave the previous factor in place.
            If IsNumeric(dg_table.Item(i, 2)) Then temp_calib(i) = Me.DiffToTransmit(dg_table.Item(i, 2)) * 100
        Next

    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of ValueValidation mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Both versions 6 and 7 are validated, although UpdateStruct writes back only version 6.
        If Me.Table_Version = 6 Or Me.Table_Version = 7 Then ValueValidationVer6(row_num, col_num, dg_table)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' ValueValidation with Table_Version =6  Temperature Calibration (Loop, CH. Init.) 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0, max_val As Object = 0, cur_val As Object 'range is +- 5 or 9 as required

        cur_val = dg_table.Item(row_num, col_num)
        ' Input that fails CheckMinus or is not numeric is discarded by restoring the last
        ' accepted value from help_array.
        If Not CheckMinus(cur_val) Or Not IsNumeric(cur_val) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else

            ' The two limits agree: a difference of 5 degrees Celsius equals 9 degrees Fahrenheit.
            If (Me.temp_unit = TempUnits.Farenheit) Then
                max_val = 9
                min_val = -9
            Else
                max_val = 5
                min_val = -5
            End If
            If CheckMinMaxValue(cur_val, min_val, max_val) Then
                ' An accepted factor shifts the temperature column by the amount it changed: a
                ' previous factor of 0.5, a new one of 1.5 and a temperature of 23.0 give 24.0.
                ' help_array then stores the new factor as the base for the next edit.
                dg_table.Item(row_num, col_num - 1) = Val(dg_table.Item(row_num, col_num - 1)) + (Val(cur_val) - help_array(row_num, col_num))
                help_array(row_num, col_num) = cur_val
            Else
                ' An out-of-range value shows the limits and is reverted to the last accepted
                ' factor.
                Utilities.ShowMinMaxMsg(CStr(Language.Item("PP_Message5")), min_val, max_val)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            End If
        End If
    End Sub
End Class
