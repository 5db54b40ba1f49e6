' Keeps three controller settings tables: a humidity/CO2 target, five cooling program rows and
' fifty lighting program rows. Each moves its values between a conversion buffer, a grid table and
' its private fields. In each class, CopyData exchanges the fields with conv_buf one element at a
' time in a fixed order. SetRowsAndColsNum and PrepareGridForDisplay shape and label the grid, and
' ConvertDataFromStructureToDataTable fills it and then snapshots it with UpdateHelpArray.
' ValueValidation checks each edited cell and falls back to that snapshot, and UpdateStruct copies
' the grid values back into the fields. Humidity and cooling pick their layout by Table_Version;
' lighting has a single layout.
Imports DalnoMex
Imports SolnoLio

Public Class ControlHumidity
    Inherits cTable
    ''' <summary>
    ''' Humidity target, shown in grid row 0; validation holds it to 0–100, inside the Byte range.
    ''' </summary>
    Private m_intTargetHumidity As Byte
    ''' <summary>
    ''' CO2 target, used only by table version 2, where it is grid row 1 with a range of 0–5000.
    ''' </summary>
    Private m_intTargetCO2 As Short

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 12
        m_strTableName = "Humidity"
        Enable_Send_To = True
    End Sub

    ''' <summary>
    ''' Dispatches on Table_Version; any version other than 1 or 2 leaves both the fields and the
    ''' buffer untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Table_Version

            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The version 1 record is a single element, the humidity byte.
        Dim array_size As Integer = 1

        Utilities.ElementConverter(conv_buf, m_intTargetHumidity, data_direction, array_size, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Version 2 exchanges CO2 before humidity, so the call order fixes the record layout; swapping
    ''' the two calls would mis-assign both values.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim array_size As Integer = 1
        Utilities.ElementConverter(conv_buf, m_intTargetCO2, data_direction, array_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_intTargetHumidity, data_direction, array_size, IsBigEndian)

    End Sub

    ''' <summary>
    ''' Returns False for an unknown version, so the caller can tell that the grid was not set up.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Select Case Table_Version

            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case 2
                Return DisplayDataGridVer2(dg_display)
            Case Else
                Return False
        End Select


    End Function

    ''' <summary>
    ''' Column 0 holds the read-only row label and column 1 the editable value, shown as a whole
    ''' number.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language.Item("ControlHumidity").ToString

        dg_display.CellFormat(0, 1) = "{0:0}"

        Return True
    End Function

    ''' <summary>
    ''' Same layout as version 1 plus a whole-number format for the CO2 row; the column header stays
    ''' the humidity text for both rows.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language.Item("ControlHumidity").ToString

        dg_display.CellFormat(0, 1) = "{0:0}"
        dg_display.CellFormat(1, 1) = "{0:0}"

        Return True
    End Function
    ''' <summary>
    ''' Two columns (label, value) in every version; the row count follows the version, and an
    ''' unknown version leaves m_intTableTotalRows as it was.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 1
            Case 2
                m_intTableTotalRows = 2
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version

            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select


    End Sub

    ''' <summary>
    ''' Fills the label and value, then snapshots the grid into help_array, which validation uses to
    ''' restore rejected edits.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.Value(0, 0) = Language.Item("Ac2_Hum_Row").ToString
        dg_table.Value(0, 1) = m_intTargetHumidity
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Row 0 is humidity and row 1 is CO2; these indices must match UpdateStructVer2 and the row
    ''' cases in ValueValidationVer2.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        dg_table.Value(0, 0) = Language.Item("Ac2_Hum_Row").ToString
        dg_table.Value(1, 0) = Language.Item("Ac2_Hum_Row1").ToString
        dg_table.Value(0, 1) = m_intTargetHumidity
        dg_table.Value(1, 1) = m_intTargetCO2

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version

            Case 1
                UpdateStructVer1(dg_table, dg_display)
            Case 2
                UpdateStructVer2(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' The cell value converts implicitly to Byte; ValueValidationVer1 keeps this cell within
        ' 0–100.
        m_intTargetHumidity = dg_table.Value(0, 1)

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        m_intTargetHumidity = dg_table.Value(0, 1)
        m_intTargetCO2 = dg_table.Value(1, 1)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Select Case Table_Version

            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
            Case 2
                ValueValidationVer2(row_num, col_num, dg_table)
        End Select

    End Sub

    ''' <summary>
    ''' A value that fails CheckMinus or IsNumeric, or lies outside its row's range, is replaced by
    ''' the last accepted value in help_array. An accepted value becomes the new help_array entry.
    ''' Example: entering 120 shows the range message with 0 and 100, and the previous value comes
    ''' back.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim minVal As Object = 0
        Dim maxVal As Object = 0

        Dim tmp_val As Object = dg_table.Value(row_num, col_num)

        ' Or does not short-circuit, so IsNumeric is evaluated even when CheckMinus already
        ' failed.
        If Utilities.CheckMinus(tmp_val) = False Or IsNumeric(tmp_val) = False Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' A row with no case here keeps min and max at 0, so only 0 would pass the range
            ' check.
            Select Case row_num
                Case 0                      ' Optimun humidity
                    minVal = 0
                    maxVal = 100
            End Select

            If Utilities.CheckMinMaxValue(tmp_val, minVal, maxVal) = False Then
                Utilities.ShowMinMaxMsg(CStr(Language.Item("Ac2_Msg0")), minVal, maxVal)
                dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = tmp_val
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same flow as version 1 with a second row. Example: a CO2 entry of 6000 is rejected against
    ''' 0–5000 and restored, while 4500 is accepted and stored in help_array.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim minVal As Object = 0
        Dim maxVal As Object = 0

        Dim tmp_val As Object = dg_table.Value(row_num, col_num)

        If Utilities.CheckMinus(tmp_val) = False Or IsNumeric(tmp_val) = False Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0                      ' Optimun humidity
                    minVal = 0
                    maxVal = 100
                Case 1                      ' Target CO2 level
                    minVal = 0
                    maxVal = 5000
            End Select

            If Utilities.CheckMinMaxValue(tmp_val, minVal, maxVal) = False Then
                Utilities.ShowMinMaxMsg(CStr(Language.Item("Ac2_Msg0")), minVal, maxVal)
                dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = tmp_val
            End If
        End If

    End Sub
End Class

Partial Public Class ControlCooling
    Inherits cAC2000Table

    ''' <summary>
    ''' One cooling program row: a time pair, a temperature (a difference in version 2), a humidity
    ''' limit and an on/off pair held in tenths.
    ''' </summary>
    Public Structure Cooling
        Dim time() As Short
        Dim from_temp As Single
        Dim till_humid As Short
        Dim on_off() As Short

        ''' <summary>
        ''' Arrays in a Structure start as Nothing, so this must run before any element is used;
        ''' ReDim with upper bound 1 gives each array indices 0 and 1.
        ''' </summary>
        Sub initialize()
            ReDim time(1)
            ReDim on_off(1)
        End Sub

    End Structure

    ''' <summary>
    ''' Five rows (indices 0–4), matching the five grid rows set in SetRowsAndColsNum.
    ''' </summary>
    Private m_structCooling(4) As Cooling

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 13
        For idx As Integer = 0 To m_structCooling.Length - 1
            m_structCooling(idx).initialize()
        Next

        m_strTableName = "Cooling"
        Enable_Send_To = True
    End Sub

    ''' <summary>
    ''' Versions 1 and 2 share one binary layout, and only the meaning of from_temp differs; any
    ''' other version does nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 1 Or Table_Version = 2 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim array_size As Integer = 1

        ' Per row the order is start time, end time, from_temp, till_humid, on_off(0), on_off(1),
        ' and the buffer layout depends on this order.
        For row_idx As Integer = 0 To m_structCooling.Length - 1

            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).time(0), data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).time(1), data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).from_temp, data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).till_humid, data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).on_off(0), data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structCooling(row_idx).on_off(1), data_direction, array_size, IsBigEndian)
        Next

    End Sub
    ''' <summary>
    ''' For a version other than 1 or 2 no Return runs, so the function yields False, the Boolean
    ''' default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = 1 Or Table_Version = 2 Then

            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = "###"
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        ' Columns 1 to 6 take headers Ac2_Cool_Col0 to Ac2_Cool_Col5, offset by one because column
        ' 0 holds the row number.
        For t As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns.Item(t).HeaderText = Language.Item("Ac2_Cool_Col" & t - 1).ToString
            dg_display.ColumnAlignment(t) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next

        ' Version 2 relabels the temperature column because it then holds a difference rather than
        ' an absolute temperature.
        If Table_Version = 2 Then
            dg_display.TheDataGrid.Columns.Item(3).HeaderText = Language.Item("CoolTemperatueDiffTunnel").ToString()
        End If
        dg_display.ColumnFormat(1) = "{00:00}"
        dg_display.ColumnFormat(2) = "{00:00}"
        dg_display.ColumnFormat(3) = "{0:0.0}"
        dg_display.ColumnFormat(5) = "{0:0.0}"
        dg_display.ColumnFormat(6) = "{0:0.0}"
        dg_display.ColumnFormat(7) = "{0.0}"

        Return True
    End Function

    ''' <summary>
    ''' The grid shape is the same for both versions: seven columns and one row per element of
    ''' m_structCooling.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 7
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Or Table_Version = 2 Then

            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For row_idx As Integer = 0 To m_intTableTotalRows - 1

            ' Column 0 shows a 1-based row number.
            dg_table.Value(row_idx, 0) = row_idx + 1
            dg_table.Value(row_idx, 1) = Utilities.FromNumToTime(m_structCooling(row_idx).time(0))
            dg_table.Value(row_idx, 2) = Utilities.FromNumToTime(m_structCooling(row_idx).time(1))
            ' In version 2 this cell is overwritten at once with from_temp converted as a
            ' difference instead of a temperature.
            dg_table.Value(row_idx, 3) = TempToView(m_structCooling(row_idx).from_temp, False)
            If Table_Version = 2 Then
                dg_table.Value(row_idx, 3) = DiffToView(m_structCooling(row_idx).from_temp)
            End If
            dg_table.Value(row_idx, 4) = m_structCooling(row_idx).till_humid
            ' on_off is held in tenths, so a stored 125 shows as 12.5; UpdateStructVer1 multiplies
            ' by 10 to reverse this.
            dg_table.Value(row_idx, 5) = m_structCooling(row_idx).on_off(0) / 10
            dg_table.Value(row_idx, 6) = m_structCooling(row_idx).on_off(1) / 10
        Next

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Or Table_Version = 2 Then

            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Runs over m_intTableTotalRows, which is 5 and so matches the five elements of
        ' m_structCooling.
        For row_idx As Integer = 0 To m_intTableTotalRows - 1

            m_structCooling(row_idx).time(0) = Utilities.FromTimeToNum(dg_table.Value(row_idx, 1))
            m_structCooling(row_idx).time(1) = Utilities.FromTimeToNum(dg_table.Value(row_idx, 2))
            ' As in the grid fill, version 2 replaces the temperature conversion with the
            ' difference conversion for the same cell.
            m_structCooling(row_idx).from_temp = TempToTransmit(dg_table.Value(row_idx, 3))
            If Table_Version = 2 Then
                m_structCooling(row_idx).from_temp = DiffToTransmit(dg_table.Value(row_idx, 3))
            End If

            m_structCooling(row_idx).till_humid = dg_table.Value(row_idx, 4)
            ' Val parses the cell and the factor of 10 restores tenths: 12.5 becomes 125. The
            ' 999.9 limit keeps the result at most 9999, within the Short range.
            m_structCooling(row_idx).on_off(0) = Val(dg_table.Value(row_idx, 5)) * 10
            m_structCooling(row_idx).on_off(1) = Val(dg_table.Value(row_idx, 6)) * 10
        Next

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If Table_Version = 1 Or Table_Version = 2 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub


    ''' <summary>
    ''' Times go through Check_Time; numbers must lie in their range. A rejected entry returns to the
    ''' last accepted value in help_array.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim min As Object = 0
        Dim max As Object = 0
        ' Time cells skip the numeric checks. The new value goes to Check_Time together with the
        ' previous accepted value, and its result is written to the cell and recorded in
        ' help_array.
        If col_num = 1 Or col_num = 2 Then
            dg_table.Value(row_num, col_num) = Utilities.Check_Time(new_val, help_array(row_num, col_num))
            help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Exit Sub
        End If
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' min stays 0 unless column 3 sets it; a column not listed here also keeps max at 0.
        Select Case col_num
            Case 3
                ' Version 1 uses ACTempToView(0) to ACTempToView(50); version 2 replaces this with
                ' a difference range of DiffToView(0) to DiffToView(20).
                min = ACTempToView(0)
                max = ACTempToView(50)
                If Table_Version = 2 Then
                    min = DiffToView(0)
                    max = DiffToView(20)
                End If
            Case 4
                max = 100
            ' The on/off columns are shown in tenths, so 999.9 is the largest value that still
            ' fits the Short field once multiplied by 10.
            Case 5, 6
                max = 999.9
        End Select
        If Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = new_val
        End If
    End Sub
End Class

Partial Public Class ControlLighting
    Inherits cTable

    ''' <summary>
    ''' One lighting program row: a day, a start and end time pair and an intensity.
    ''' </summary>
    Public Structure Lighting
        Dim day As Short
        Dim Time() As Short
        Dim intensity As Byte

        ''' <summary>
        ''' Gives Time indices 0 and 1; it must run before CopyData or the grid methods touch Time.
        ''' </summary>
        Public Sub init()
            ReDim Time(1)
        End Sub
    End Structure

    ''' <summary>
    ''' Fifty rows (0–49). The constructor, grid setup, grid fill and struct update all use 49 or 50
    ''' directly, so changing the count means changing each of those.
    ''' </summary>
    Private m_structLighting(49) As Lighting

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 14
        m_strTableName = "Lighting"
        Enable_Send_To = True

        For i As Integer = 0 To 49
            m_structLighting(i).init()
        Next

        ' Measured after the init loop, so the first row's Time array already exists when Len is
        ' taken.
        m_intRecordSize = Len(m_structLighting(0))

    End Sub

    ''' <summary>
    ''' Lighting has one layout, so Table_Version is not consulted here or in the other overrides.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim array_size As Integer = 1

        ' Per row the order is day, start time, end time, intensity; this order fixes the buffer
        ' layout.
        For row_idx As Integer = 0 To m_structLighting.Length - 1

            Utilities.ElementConverter(conv_buf, m_structLighting(row_idx).day, data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structLighting(row_idx).Time(0), data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structLighting(row_idx).Time(1), data_direction, array_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structLighting(row_idx).intensity, data_direction, array_size, IsBigEndian)

        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return DisplayDataGridVer1(dg_display)
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(4) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = "###"
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language.Item("Ac2_Lighting_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language.Item("Ac2_Lighting_Col2").ToString
        dg_display.TheDataGrid.Columns.Item(3).HeaderText = Language.Item("Ac2_Lighting_Col3").ToString
        dg_display.TheDataGrid.Columns.Item(4).HeaderText = Language.Item("Ac2_Lighting_Col4").ToString

        ' Formats are set cell by cell for all 50 rows: day as a whole number, both times with the
        ' time pattern, intensity as is.
        For i As Integer = 0 To 49
            dg_display.CellFormat(i, 1) = "{0:0}"
            dg_display.CellFormat(i, 2) = "{00:00:00}"
            dg_display.CellFormat(i, 3) = "{00:00:00}"
            dg_display.CellFormat(i, 4) = "{0}"
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 50
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        UpdateDataGridVer1(dg_table)

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For row_idx As Integer = 0 To 49

            ' Column 0 shows a 1-based row number.
            dg_table.Value(row_idx, 0) = row_idx + 1
            dg_table.Value(row_idx, 1) = m_structLighting(row_idx).day
            dg_table.Value(row_idx, 2) = Utilities.FromNumToTime(m_structLighting(row_idx).Time(0))
            dg_table.Value(row_idx, 3) = Utilities.FromNumToTime(m_structLighting(row_idx).Time(1))
            dg_table.Value(row_idx, 4) = m_structLighting(row_idx).intensity
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        For row_idx As Integer = 0 To 49

            m_structLighting(row_idx).day = dg_table.Value(row_idx, 1)
            ' The times are read from the display grid's Item, while day and intensity come from
            ' dg_table.
            m_structLighting(row_idx).Time(0) = Utilities.FromTimeToNum(dg_display.Item(row_idx, 2))
            m_structLighting(row_idx).Time(1) = Utilities.FromTimeToNum(dg_display.Item(row_idx, 3))
            m_structLighting(row_idx).intensity = dg_table.Value(row_idx, 4)

        Next
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ValueValidationVer1(row_num, col_num, dg_table)
    End Sub


    ''' <summary>
    ''' Times go through Check_Time; numbers must lie in their range. A rejected entry returns to the
    ''' last accepted value in help_array.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim min As Object = 0
        Dim max As Object = 0
        ' Time columns go through Check_Time with the previous accepted value, and its result is
        ' stored both in the cell and in help_array.
        If col_num = 2 Or col_num = 3 Then
            dg_table.Value(row_num, col_num) = Utilities.Check_Time(new_val, help_array(row_num, col_num))
            help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Exit Sub
        End If
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Day is limited to 0–MAX_DAY and intensity to 0–100; min stays 0 for both, and any other
        ' column keeps max at 0.
        Select Case col_num
            Case 1
                max = MAX_DAY
            Case 4
                max = 100
        End Select
        If Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = new_val
        End If
    End Sub
End Class
