' Three controller tables are mapped here between a fixed in-memory record and an editable grid,
' and an enum of ventilation modes ends the file. In each table class, CopyData moves every record
' field in order through the base class's conv_buf in the requested DataDirection, and
' SetRowsAndColsNum fixes the grid size that the display and copy loops then rely on.
' ConvertDataFromStructureToDataTable fills the grid from the record and snapshots it into
' help_array through UpdateHelpArray. ValueValidation checks one edited cell at a time: it
' restores the snapshot value on rejection and stores accepted values back into help_array.
' UpdateStruct then copies the grid cells back into the record before transmission.
Imports DalnoMex
''' <summary>
''' Table of eleven day/on/off/curtain records, of which only records 1 to 10 and only their day, on
''' and off values reach the grid.
''' </summary>
Public Class MinimumVentTimer
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Field order here matches the order CopyData serializes, which is the record layout in
    ''' conv_buf.
    ''' </summary>
    Private Structure MinimumVentTimer_Struct
        Dim Day As Short
        Dim Onn As Short
        Dim Off As Short
        Dim curtains_min As Byte
        Dim curtains_max As Byte
    End Structure

#Region "Variables"

    ''' <summary>
    ''' Used as the upper bound of the array declaration, so VentTimer holds 11 elements (0 to 10),
    ''' while the grid shows ARRAY_SIZE rows.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 10

    Private VentTimer(ARRAY_SIZE) As MinimumVentTimer_Struct
    Private my_dt As datagridTable


#End Region

    Public Sub New()

        m_intTableCommandID = 243
        _ShowColumnsHeader = True
        enable_send_to = True
        VentTimer.Initialize()
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim i As Integer

        Dim adjustment As Integer = 1
        ' Loops over all 11 elements, including element 0 that the grid never shows, so each
        ' element's five fields keep their place in the buffer.
        For i = 0 To ARRAY_SIZE
            'Day, ONN
            Call ElementConverter(conv_buf, VentTimer(i).Day, data_direction, adjustment, IsBigEndian)
            Call ElementConverter(conv_buf, VentTimer(i).Onn, data_direction, adjustment, IsBigEndian)
            Call ElementConverter(conv_buf, VentTimer(i).Off, data_direction, adjustment, IsBigEndian)
            Call ElementConverter(conv_buf, VentTimer(i).curtains_min, data_direction, adjustment, IsBigEndian)
            Call ElementConverter(conv_buf, VentTimer(i).curtains_max, data_direction, adjustment, IsBigEndian)
        Next i
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        For i = 0 To m_intTableTotalColumns - 1
            ' Each column first gets a numbered text key (PP_Min_Vent0, PP_Min_Vent1, ...) and
            ' centered alignment.
            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PP_Min_Vent" & i))
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Column 0 is then relabeled as the day column, overriding the numbered header set in the
        ' loop.
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_Day"))
        
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Ten rows for elements 1 to 10; three columns for Day, Onn and Off, so the curtain fields
        ' are not editable here.
        m_intTableTotalRows = ARRAY_SIZE
        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Grid row r shows element r + 1, e.g. row 0 is VentTimer(1) and row 9 is VentTimer(10).
        For row = 0 To m_intTableTotalRows - 1
            dg_table.AddData(VentTimer(row + 1).Day, row, 0)
            dg_table.AddData(VentTimer(row + 1).Onn, row, 1)
            dg_table.AddData(VentTimer(row + 1).Off, row, 2)
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Writes back with the same r + 1 offset used when filling the grid; element 0 and the
        ' curtain fields keep their last copied values.
        For i = 0 To m_intTableTotalRows - 1
            VentTimer(i + 1).Day = CShort(dg_table.Cell(i, 0))
            VentTimer(i + 1).Onn = CShort(dg_table.Cell(i, 1))
            VentTimer(i + 1).Off = CShort(dg_table.Cell(i, 2))
        Next

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim LowLevel As Object = 0
        Dim HighLevel As Object = 0
        Dim VALUEtoCHECK As Object = dg_table.Cell(row_num, col_num)
        ' An empty cell is not accepted; the last accepted value from help_array is put back.
        If VALUEtoCHECK.ToString = "" Then
            dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
            Exit Sub
        Else
            ' Both branches apply the same test, so any non-numeric value or one rejected by
            ' CheckMinus is replaced by the stored value.
            If MemoryVersion >= 24 And col_num = 0 Then
                If Utilities.CheckMinus(CType(VALUEtoCHECK, Object)) = False Or (IsNumeric(VALUEtoCHECK) = False) Then
                    dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
                    Exit Sub
                End If
            Else
                If Utilities.CheckMinus(CType(VALUEtoCHECK, Object)) = False Or (IsNumeric(VALUEtoCHECK) = False) Then
                    dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
                    Exit Sub
                End If
            End If
        End If

        ' Limits per column: day 0 to 999, or -7 to 999 when MemoryVersion is 24 or higher; on and
        ' off 0 to 999.
        Select Case col_num
            Case 0
                HighLevel = 999
                If MemoryVersion >= 24 Then
                    LowLevel = -7
                Else
                    LowLevel = 0
                End If
            Case 1, 2
                HighLevel = 999
                LowLevel = 0
            Case 3, 4
                HighLevel = 100
                LowLevel = 0
        End Select

        ' On an out-of-range value the user is shown the limits and the cell reverts, leaving
        ' help_array unchanged.
        If Utilities.CheckMinMaxValue(VALUEtoCHECK, LowLevel, HighLevel) = False Then
            Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), LowLevel, HighLevel)
            dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
            Exit Sub
        End If
        ' Recording the accepted value makes it the one restored on the next rejected edit of this
        ' cell.
        CType(help_array, Object(,)).SetValue(VALUEtoCHECK, row_num, col_num)

    End Sub

End Class

''' <summary>
''' Table of five on/off timer pairs, of which timers 1 to 4 are shown and edited in seconds.
''' </summary>
Public Class TimerSettings
    Inherits cPlatinumProTable

    Public Structure TimerSettings_Struct
        Dim Off As Short
        Dim Onn As Short
    End Structure

#Region "Variables"

    Private Const ARRAY_SIZE As Short = 5

    ''' <summary>
    ''' Declared with ARRAY_SIZE - 1, so it holds exactly five elements, 0 to 4.
    ''' </summary>
    Private timer_set(ARRAY_SIZE - 1) As TimerSettings_Struct
    Private my_dt As datagridTable


#End Region

    Public Sub New()
        m_intTableCommandID = 244
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim i As Integer

        Dim adjustment As Integer = 1
        ' Each element is serialized Off first, then Onn, for all five elements including element
        ' 0.
        For i = 0 To ARRAY_SIZE - 1
            Call ElementConverter(conv_buf, timer_set(i).Off, data_direction, adjustment, IsBigEndian)
            Call ElementConverter(conv_buf, timer_set(i).Onn, data_direction, adjustment, IsBigEndian)
        Next i
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_Timer"))

        ' On and off headers append the seconds unit text to the translated labels.
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("PP_ONN").ToString + " (" + Language("PP_Sec") + ")")
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language("PP_OFF").ToString + " (" + Language("PP_Sec") + ")")

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Column 0 only holds the timer number generated in ConvertDataFromStructureToDataTable,
        ' so it is locked against edits.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        ' Four rows, one per timer element 1 to 4.
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For row = 0 To m_intTableTotalRows - 1
            ' Column 0 shows row + 1 as the timer number, and row r reads timer_set(r + 1), e.g.
            ' row 3 is timer 4.
            dg_table.AddData(row + 1, row, 0)
            dg_table.AddData(timer_set(row + 1).Onn, row, 1)
            dg_table.AddData(timer_set(row + 1).Off, row, 2)
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        For i = 0 To m_intTableTotalRows - 1

            ' Column 0 is never read back, since it is derived from the row index.
            timer_set(i + 1).Onn = CShort(dg_table.Cell(i, 1))
            timer_set(i + 1).Off = CShort(dg_table.Cell(i, 2))

        Next

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim LowLevel As Object = 0
        Dim HighLevel As Object = 0
        Dim VALUEtoCHECK As Object = dg_table.Cell(row_num, col_num)

        ' Empty, non-numeric or CheckMinus-rejected input reverts to the value in help_array.
        If VALUEtoCHECK.ToString = "" Then
            dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
            Exit Sub
        Else
            If Utilities.CheckMinus(CType(VALUEtoCHECK, Object)) = False Or (IsNumeric(VALUEtoCHECK) = False) Then
                dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
                Exit Sub
            End If
        End If

        ' On and off times share the range 0 to 999.
        HighLevel = 999
        LowLevel = 0
        If Utilities.CheckMinMaxValue(VALUEtoCHECK, LowLevel, HighLevel) = False Then

            Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), LowLevel, HighLevel)
            dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
            Exit Sub
        End If
        ' Only values that pass every check become the new restore point in help_array.
        CType(help_array, Object(,)).SetValue(VALUEtoCHECK, row_num, col_num)

    End Sub

End Class

''' <summary>
''' Egg room thresholds: on/off temperatures for heater, two fans and cooling, plus on/off levels
''' for the humidifier, one device per grid row.
''' </summary>
Public Class EggRoom
    Inherits cPlatinumProTable

#Region "Variables"

    ''' <summary>
    ''' Single record of eight Single temperatures and two Short humidifier values, serialized in
    ''' field order by CopyData.
    ''' </summary>
    Private m_objStruct As EggRoomControlStructure
    Private Const ON_COL As Byte = 1
    Private Const OFF_COL As Byte = 2

    ''' <summary>
    ''' Row indexes match the row order written in ConvertDataFromStructureToDataTable; the
    ''' humidifier must stay last, because PrepareGridForDisplay formats the last row as integers.
    ''' </summary>
    Private Const HEATER_ROW As Byte = 0
    Private Const FAN1_ROW As Byte = 1
    Private Const FAN2_ROW As Byte = 2
    Private Const COOLING_ROW As Byte = 3
    Private Const HUMIDIFIER_ROW As Byte = 4

    Private Structure EggRoomControlStructure
        Dim HeaterOn As Single
        Dim HeaterOff As Single
        Dim Fan1On As Single
        Dim Fan1Off As Single
        Dim Fan2On As Single
        Dim Fan2Off As Single
        Dim CoolingOn As Single
        Dim CoolingOff As Single
        Dim HumidifierOn As Short
        Dim HumidifierOff As Short
    End Structure

#End Region


    Public Sub New()

        m_intTableCommandID = 144
        ' Len gives the record size as written to file: eight Singles at 4 bytes plus two Shorts
        ' at 2 bytes, 36 bytes.
        m_intRecordSize = Len(m_objStruct)
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim adjustment As Integer = 1

        ' Unlike the two tables above, fields go through ElementConverterA with no byte-order
        ' argument.
        ElementConverterA(conv_buf, m_objStruct.HeaterOn, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.HeaterOff, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.Fan1On, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.Fan1Off, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.Fan2On, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.Fan2Off, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.CoolingOn, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.CoolingOff, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.HumidifierOn, data_direction, adjustment)
        ElementConverterA(conv_buf, m_objStruct.HumidifierOff, data_direction, adjustment)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim row As Integer
        ' Rows 0 to 3 (temperatures) get one decimal; when the loop ends, row equals
        ' m_intTableTotalRows - 1, i.e. 4, the humidifier row.
        For row = 0 To m_intTableTotalRows - 2
            dg_display.CellFormat(row, 1) = "{0:0.0}"
            dg_display.CellFormat(row, 2) = "{0:0.0}"
        Next  'humidifier col 1 
        ' Uses row left over from the loop, so the humidifier row is formatted without decimals.
        dg_display.CellFormat(row, 1) = "{0:0}"
        dg_display.CellFormat(row, 2) = "{0:0}"

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_Function"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("PP_ONN"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language("PP_OFF"))
        dg_display.SpecialColumnsText(1) = "xxx.xx"
        dg_display.SpecialColumnsText(2) = "xxx.xx"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.Cell(HEATER_ROW, 0) = Language("EggRoomHeaterTemp")
        ' The same translated fan label is used twice, with its # placeholder replaced by the fan
        ' number.
        dg_table.Cell(FAN1_ROW, 0) = Language("EggRoomFanTemp").ToString.Replace("#", "1")
        dg_table.Cell(FAN2_ROW, 0) = Language("EggRoomFanTemp").ToString.Replace("#", "2")
        dg_table.Cell(COOLING_ROW, 0) = Language("PP_Cooling") & " " & Language("PP_Temperature")
        dg_table.Cell(HUMIDIFIER_ROW, 0) = Language("EggRoomHumidifier")

        ' Temperatures are stored in transmit form and converted with TempToView for display;
        ' UpdateStruct reverses this with TempToTransmit.
        dg_table.Cell(HEATER_ROW, ON_COL) = TempToView(m_objStruct.HeaterOn)
        dg_table.Cell(FAN1_ROW, ON_COL) = TempToView(m_objStruct.Fan1On)
        dg_table.Cell(FAN2_ROW, ON_COL) = TempToView(m_objStruct.Fan2On)
        dg_table.Cell(COOLING_ROW, ON_COL) = TempToView(m_objStruct.CoolingOn)
        ' Humidifier values are shown as stored, without temperature conversion.
        dg_table.Cell(HUMIDIFIER_ROW, ON_COL) = m_objStruct.HumidifierOn 'humidifier col 1

        dg_table.Cell(HEATER_ROW, OFF_COL) = TempToView(m_objStruct.HeaterOff)
        dg_table.Cell(FAN1_ROW, OFF_COL) = TempToView(m_objStruct.Fan1Off)
        dg_table.Cell(FAN2_ROW, OFF_COL) = TempToView(m_objStruct.Fan2Off)
        dg_table.Cell(COOLING_ROW, OFF_COL) = TempToView(m_objStruct.CoolingOff)
        dg_table.Cell(HUMIDIFIER_ROW, OFF_COL) = m_objStruct.HumidifierOff 'humidifier col 2

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Each grid cell is converted back with TempToTransmit into the same field it was filled
        ' from.
        m_objStruct.HeaterOn = TempToTransmit(dg_table.Cell(HEATER_ROW, ON_COL))
        m_objStruct.Fan1On = TempToTransmit(dg_table.Cell(FAN1_ROW, ON_COL))
        m_objStruct.Fan2On = TempToTransmit(dg_table.Cell(FAN2_ROW, ON_COL))
        m_objStruct.CoolingOn = TempToTransmit(dg_table.Cell(COOLING_ROW, ON_COL))
        ' Humidifier cells are assigned directly, so the cell value is converted implicitly to
        ' Short.
        m_objStruct.HumidifierOn = dg_table.Cell(HUMIDIFIER_ROW, ON_COL) ' humidifier col 1

        m_objStruct.HeaterOff = TempToTransmit(dg_table.Cell(HEATER_ROW, OFF_COL))
        m_objStruct.Fan1Off = TempToTransmit(dg_table.Cell(FAN1_ROW, OFF_COL))
        m_objStruct.Fan2Off = TempToTransmit(dg_table.Cell(FAN2_ROW, OFF_COL))
        m_objStruct.CoolingOff = TempToTransmit(dg_table.Cell(COOLING_ROW, OFF_COL))
        m_objStruct.HumidifierOff = dg_table.Cell(HUMIDIFIER_ROW, OFF_COL) 'humidifier col 2

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim LowLevel, HighLevel, diff As Object
        Dim ActiveVal, OtherVal As Object
        LowLevel = 0 : HighLevel = 0 : diff = 0

        'ValueValidation of current cell

        Dim VALUEtoCHECK As Object = dg_table.Cell(row_num, col_num)

        ' Edits in column 0 (the read-only label column) are ignored.
        If col_num <> 0 Then

            If Utilities.CheckMinus(CType(VALUEtoCHECK, Object)) = False Or (IsNumeric(VALUEtoCHECK) = False) Then
                dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
                Exit Sub
            End If

            ' ActiveVal always holds the ON column value and OtherVal the OFF column value,
            ' whichever of the two was edited.
            If col_num = 1 Then
                ActiveVal = VALUEtoCHECK
                OtherVal = dg_table.Cell(row_num, 2)
            Else
                OtherVal = VALUEtoCHECK
                ActiveVal = dg_table.Cell(row_num, 1)
            End If

            ' Temperature rows allow TempToView(0.2) to TempToView(50); the humidifier allows 0 to
            ' 100, but its ON value at most 98.
            If row_num < HUMIDIFIER_ROW Then
                LowLevel = TempToView(0.2)
                HighLevel = TempToView(50)
            Else
                LowLevel = 0
                HighLevel = 100
                If col_num = 1 Then
                    HighLevel = 98
                End If
            End If
            ' Minimum gap between ON and OFF temperatures, converted with DiffToView.
            diff = Val(DiffToView(0.2))

            Select Case row_num
                ' Heater: OFF must be at least ON + diff. Editing ON pushes OFF up, and editing
                ' OFF pulls ON down to keep the gap.
                Case HEATER_ROW
                    If col_num = 1 Then
                        If (ActiveVal + diff) > OtherVal Then OtherVal = Val(ActiveVal) + diff
                    Else
                        If (OtherVal - diff) < ActiveVal Then ActiveVal = Val(OtherVal) - diff
                    End If
                ' Fans and cooling work the other way round: OFF must be at most ON - diff, so the
                ' edited side moves the other one down or up.
                Case FAN1_ROW, FAN2_ROW, COOLING_ROW
                    If col_num = 1 Then
                        If (ActiveVal - diff) < OtherVal Then OtherVal = Val(ActiveVal) - diff
                    Else
                        If (OtherVal + diff) > ActiveVal Then ActiveVal = Val(OtherVal) + diff
                    End If

                ' Humidifier needs a gap of 2: e.g. ON set to 60 with OFF at 61 gives 62 > 61, so
                ' OFF becomes 62.
                Case HUMIDIFIER_ROW
                    If col_num = 1 Then
                        If (ActiveVal + 2) > OtherVal Then OtherVal = Val(ActiveVal) + 2
                    Else
                        If (OtherVal - 2) < ActiveVal Then ActiveVal = Val(OtherVal) - 2
                    End If
            End Select
            ' Checks the edited cell and the possibly adjusted other cell. For the humidifier the
            ' other cell may reach 100, so ON at 98 pushing OFF to 100 is accepted.
            If Utilities.CheckMinMaxValue(VALUEtoCHECK, LowLevel, HighLevel) = False Or Utilities.CheckMinMaxValue(If(col_num = ON_COL, OtherVal, ActiveVal), LowLevel, If(row_num = HUMIDIFIER_ROW, 100, HighLevel)) = False Then
                Utilities.ShowMinMaxMsg(CStr(Language("PP_Message5")), LowLevel, HighLevel)
                dg_table.Cell(row_num, col_num) = CType(help_array, Object(,)).GetValue(row_num, col_num)
                Exit Sub
            End If

            ' Both columns are stored, because the gap rule may have changed the cell that was not
            ' edited.
            CType(help_array, Object(,)).SetValue(ActiveVal, row_num, 1)
            CType(help_array, Object(,)).SetValue(OtherVal, row_num, 2)

            ' Writes the adjusted pair back to the grid; on rejection above, only the edited cell
            ' reverted and the other stayed untouched.
            dg_table.Cell(row_num, 1) = ActiveVal
            dg_table.Cell(row_num, 2) = OtherVal

        End If
    End Sub
End Class

''' <summary>
''' Vent mode of the controller in which variable heater groups are not offered on the variable
''' heater card (cPlatinumProDevicesTableBaseClass).
''' </summary>
Public Enum eReasonStation As Byte
    ''' <summary>
    ''' Numeric value comes from the VentMode member, so the two stay equal as a Byte.
    ''' </summary>
    RS_V1 = VentMode.RVT_1C
End Enum
