''' <summary>
''' Holds one device settings table in three layouts, selected by Table_Version, and moves it
''' between conv_buf, a field struct and a two-column label/value grid. InitializeTable must run
''' first because it creates the struct that every later call reads. CopyData fills or drains the
''' struct, and ConvertDataFromStructureToDataTable puts its values into the grid. ValueValidation
''' checks each edited cell against per-row limits and restores rejected input from help_array.
''' UpdateStruct writes grid values back into the struct. Version 1 and 2 share m_StructMinMaxLevel,
''' other versions use m_StructMinMaxLevelVer3, and m_enumByWeightCurvePoint carries the curve point
''' count between these steps and into UpdateVariables.
''' </summary>
Public Class Sys_ByWeightMinMaxLevel
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Version 1 fields. CopyDataVer1's call order, not this declaration, sets their order in
    ''' conv_buf.
    ''' </summary>
    Public Class Sys_ByWeightMinMaxLevel_Struct
        Public OnTime As UInt16
        Public OffTime As UInt16
        Public CycleTime As UInt16
        Public AirChange As Single
        Public WarmTemperature As Single
        Public ColdTemperature As Single
    End Class
    ''' <summary>
    ''' Version 2 derives from the version 1 class, so its instance is stored in
    ''' m_StructMinMaxLevel. Version 2 code reaches the two extra fields by casting down with CType,
    ''' which throws InvalidCastException if the instance was created as version 1.
    ''' </summary>
    Public Class Sys_ByWeightMinMaxLevel_StructVer2
        Inherits Sys_ByWeightMinMaxLevel_Struct
        Public HumCo2Percent As UInt16
        Public NumOfCurvePoints As Integer
    End Class
    ''' <summary>
    ''' Version 3 layout is a separate class, not derived, with MedTemperature added, so it lives in
    ''' its own field.
    ''' </summary>
    Public Class Sys_ByWeightMinMaxLevel_StructVer3
        Public OnTime As UInt16
        Public OffTime As UInt16
        Public HumCo2Percent As UInt16
        Public CycleTime As UInt16
        Public AirChange As Single
        Public WarmTemperature As Single
        Public ColdTemperature As Single
        Public MedTemperature As Single
        Public NumOfCurvePoints As Integer

    End Class

    ''' <summary>
    ''' Created by InitializeTable for versions 1 and 2 only. For other versions it is never
    ''' created.
    ''' </summary>
    Public m_StructMinMaxLevel As Sys_ByWeightMinMaxLevel_Struct
    ''' <summary>
    ''' Created by InitializeTable only for versions other than 1 and 2.
    ''' </summary>
    Public m_StructMinMaxLevelVer3 As Sys_ByWeightMinMaxLevel_StructVer3
    ''' <summary>The curve point count last read or taken from the grid.</summary>
    Private m_enumByWeightCurvePoint As DalnoMex.CurvePoint
    ''' <summary>
    ''' Entry 0 is the caption key and entries 1 onward are row labels.
    ''' ConvertDataFromStructureToDataTableVer1 caps the loop at Math.Min(9, 6), so only entries 1
    ''' to 6 are written for the 6 rows.
    ''' </summary>
    Protected m_listStrParamsNames As New List(Of String)({"MinMaxLevelByWeightSetTitle", "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointCold",
                                                           "MinMaxLevelByWeightSetPointAirChange", "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                                                           "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime"})
    ''' <summary>
    ''' After the caption there are 8 labels, one per version 2 row, so the version 2 loop needs no
    ''' cap.
    ''' </summary>
    Protected m_listStrParamsNamesVer2 As New List(Of String)({"MinMaxLevelByWeightSetTitle", "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointCold",
                                                           "MinMaxLevelByWeightSetPointAirChange", "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                                                           "MinMaxLevelByWeightAirChangeByHumidity", "MinMaxLevelByWeightAirPerWeight"})
    ''' <summary>
    ''' Labels follow the version 3 row order Warm, Med, Cold. There are 10 labels after the caption
    ''' but 9 rows, so Math.Min(10, 9) writes entries 1 to 9 and the last entry is never placed.
    ''' </summary>
    Protected m_listStrParamsNamesVer3 As New List(Of String)({"MinMaxLevelByWeightSetTitle", "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointMed", "MinMaxLevelByWeightSetPointCold",
                                                           "MinMaxLevelByWeightSetPointAirChange", "MinMaxLevelByWeightSetPointCycleTime", "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime",
                                                           "MinMaxLevelByWeightAirChangeByHumidity", "MinMaxLevelByWeightAirPerWeight", "MinMaxLevelByLevelsSetTitle"})
    ''' <summary>
    ''' Sets the table command ID (&amp;H9BS is a Short literal), hides column headers and sets
    ''' enable_send_to.
    ''' </summary>
    Sub New()

        Me.m_intTableCommandID = &H9BS
        Me._ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' The base initialisation runs first, and Table_Version is read only after it. CopyData and
    ''' the conversions need the struct created here, otherwise their field accesses hit Nothing.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        If Me.Table_Version = 1 Then
            m_StructMinMaxLevel = New Sys_ByWeightMinMaxLevel_Struct()
        ElseIf Me.Table_Version = 2 Then
            m_StructMinMaxLevel = New Sys_ByWeightMinMaxLevel_StructVer2()
        Else
            m_StructMinMaxLevelVer3 = New Sys_ByWeightMinMaxLevel_StructVer3()
        End If


    End Sub
    ''' <summary>
    ''' Versions 1 and 2 are matched exactly, and every other version value takes the version 3
    ''' layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer3(data_direction)
        End If

    End Sub
    ''' <summary>
    ''' start_byte starts at 1. The order of these calls is the layout of conv_buf, so reordering
    ''' them changes which bytes each field maps to.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim start_byte As Integer = 1

        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OnTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OffTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.CycleTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.AirChange, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.WarmTemperature, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.ColdTemperature, data_direction, start_byte)

        ' The caption is set on every copy, whichever way data_direction points.
        MyBase.m_strTableCaption = Language(m_listStrParamsNames(0))

    End Sub
    ''' <summary>
    ''' HumCo2Percent sits between OffTime and CycleTime in the buffer, although it is declared
    ''' last. NumOfCurvePoints goes at the end.
    ''' </summary>
    Public Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim start_byte As Integer = 1


        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OnTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.OffTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.CycleTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.AirChange, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.WarmTemperature, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.ColdTemperature, data_direction, start_byte)


        ' Unlike CopyDataVer3, m_enumByWeightCurvePoint is not set here. For version 2 it is
        ' assigned only in UpdateStructVer2.
        DalnoMex.Utilities.ElementConverterA(conv_buf, CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints, data_direction, start_byte)

        MyBase.m_strTableCaption = Language(m_listStrParamsNamesVer2(0))

    End Sub
    ''' <summary>
    ''' MedTemperature follows ColdTemperature in the buffer, and NumOfCurvePoints is last.
    ''' </summary>
    Public Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)
        Dim start_byte As Integer = 1


        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.OnTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.OffTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.HumCo2Percent, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.CycleTime, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.AirChange, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.WarmTemperature, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.ColdTemperature, data_direction, start_byte)
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.MedTemperature, data_direction, start_byte)


        DalnoMex.Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevelVer3.NumOfCurvePoints, data_direction, start_byte)

        MyBase.m_strTableCaption = Language(m_listStrParamsNamesVer3(0))

        ' Converting an Integer to an enum with CType does not check the value, so any count read
        ' from the buffer is kept. This value decides whether the Med row is shown and sent.
        m_enumByWeightCurvePoint = CType(m_StructMinMaxLevelVer3.NumOfCurvePoints, DalnoMex.CurvePoint)

    End Sub

    ''' <summary>
    ''' CellFormat is addressed as (row, column), and only the value column 1 gets formats. Column 0
    ''' holds labels and is made read-only.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        dg_display.CellFormat(0, 1) = "{0:0.0}"
        ' Version 3 rows sit one lower than versions 1 and 2 because Med is inserted at row 1. As
        ' a result, the air change two-decimal format moves from row 2 to row 3, and the integer
        ' rows move from 6 and 7 to 7 and 8.
        Select Case Me.Table_Version
            Case 1, 2
                dg_display.CellFormat(1, 1) = "{0:0.0}"
                dg_display.CellFormat(2, 1) = "{0:0.00}"

                If Me.Table_Version = 2 Then
                    dg_display.CellFormat(6, 1) = "{0:0}"
                    dg_display.CellFormat(7, 1) = "{0:0}"

                End If
            Case Else

                dg_display.CellFormat(1, 1) = "{0:0.0}"
                dg_display.CellFormat(2, 1) = "{0:0.0}"

                dg_display.CellFormat(3, 1) = "{0:0.00}"
                dg_display.CellFormat(7, 1) = "{0:0}"
                dg_display.CellFormat(8, 1) = "{0:0}"

        End Select

        Return True

    End Function


    ''' <summary>
    ''' One label column and one value column. The row counts 6, 8 and 9 match the number of labels
    ''' each version places.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2

        If Me.Table_Version = 1 Then
            m_intTableTotalRows = 6
        ElseIf Me.Table_Version = 2 Then
            m_intTableTotalRows = 8
        Else
            m_intTableTotalRows = 9
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            ConvertDataFromStructureToDataTableVer1(dg_table)
        ElseIf Me.Table_Version = 2 Then
            ConvertDataFromStructureToDataTableVer2(dg_table)
        Else
            ConvertDataFromStructureToDataTableVer3(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Labels are written first, then values by row. Warm goes through DiffToView while Cold goes
    ''' through TempToView, and ValueValidation builds its limits with the same helpers, so limits
    ''' and shown values use the same conversion. UpdateHelpArray runs after every cell is filled.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As DalnoMex.datagridTable)


        For i As Integer = 1 To Math.Min(m_listStrParamsNames.Count - 1, m_intTableTotalRows)
            dg_table(i - 1, 0) = Language(m_listStrParamsNames(i))
        Next

        dg_table(0, 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
        dg_table(1, 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, True)

        ' AirChange is converted for display with two decimals, matching the "{0:0.00}" cell
        ' format set for row 2.
        dg_table(2, 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")

        dg_table(3, 1) = m_StructMinMaxLevel.CycleTime
        dg_table(4, 1) = m_StructMinMaxLevel.OnTime
        dg_table(5, 1) = m_StructMinMaxLevel.OffTime
        Me.UpdateHelpArray(dg_table)

    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As DalnoMex.datagridTable)


        ' No Math.Min here, because the 8 labels equal the 8 rows.
        For i As Integer = 1 To m_listStrParamsNamesVer2.Count - 1
            dg_table(i - 1, 0) = Language(m_listStrParamsNamesVer2(i))
        Next

        dg_table(0, 1) = DiffToView(m_StructMinMaxLevel.WarmTemperature)
        dg_table(1, 1) = TempToView(m_StructMinMaxLevel.ColdTemperature, True)
        dg_table(2, 1) = AirWeightConvertor(m_StructMinMaxLevel.AirChange, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")

        dg_table(3, 1) = m_StructMinMaxLevel.CycleTime
        dg_table(4, 1) = m_StructMinMaxLevel.OnTime
        dg_table(5, 1) = m_StructMinMaxLevel.OffTime

        dg_table(6, 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent
        dg_table(7, 1) = CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints

        Me.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Same steps as version 1, shifted by the Med row at index 1. Humidity/CO2 and curve point
    ''' count occupy rows 7 and 8.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As DalnoMex.datagridTable)


        For i As Integer = 1 To Math.Min(m_listStrParamsNamesVer3.Count - 1, m_intTableTotalRows)
            dg_table(i - 1, 0) = Language(m_listStrParamsNamesVer3(i))
        Next

        dg_table(0, 1) = DiffToView(m_StructMinMaxLevelVer3.WarmTemperature)

        ' m_enumByWeightCurvePoint comes from the last CopyDataVer3 or UpdateStructVer3. Only a
        ' three-point curve shows a Med value.
        If m_enumByWeightCurvePoint = DalnoMex.CurvePoint.TCurvePoint_3 Then
            dg_table(1, 1) = TempToView(m_StructMinMaxLevelVer3.MedTemperature, True)
        Else
            ' This non-numeric placeholder is never parsed on the way back, because
            ' UpdateStructVer3 stores 0 for Med unless the curve has three points.
            dg_table(1, 1) = "---"
        End If
        dg_table(2, 1) = TempToView(m_StructMinMaxLevelVer3.ColdTemperature, True)
        dg_table(3, 1) = AirWeightConvertor(m_StructMinMaxLevelVer3.AirChange, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")

        dg_table(4, 1) = m_StructMinMaxLevelVer3.CycleTime
        dg_table(5, 1) = m_StructMinMaxLevelVer3.OnTime
        dg_table(6, 1) = m_StructMinMaxLevelVer3.OffTime

        dg_table(7, 1) = m_StructMinMaxLevelVer3.HumCo2Percent
        dg_table(8, 1) = m_StructMinMaxLevelVer3.NumOfCurvePoints

        Me.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Each versioned update is passed False as its AbortTransmit argument.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, False)
        ElseIf Me.Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display, False)
        Else
            UpdateStructVer3(dg_table, dg_display, False)
        End If

    End Sub

    Public Sub UpdateStructVer1(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        ' DiffToTransmit and TempToTransmit reverse the DiffToView and TempToView calls used when
        ' filling the grid.
        m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(dg_table(0, 1))

        m_StructMinMaxLevel.ColdTemperature = TempToTransmit(dg_table(1, 1))

        m_StructMinMaxLevel.AirChange = AirWeightConvertor(dg_table(2, 1), DalnoMex.DataDirection.fromDataTableToDevice, "{0:0.00}")
        ' Assigning a grid Object straight to UInt16 compiles only with Option Strict Off, and a
        ' value outside 0 to 65535 raises OverflowException. ValueValidation keeps this row within
        ' 0 to 9999.
        m_StructMinMaxLevel.CycleTime = dg_table(3, 1)
        m_StructMinMaxLevel.OnTime = dg_table(4, 1)
        m_StructMinMaxLevel.OffTime = dg_table(5, 1)

    End Sub
    Public Sub UpdateStructVer2(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(dg_table(0, 1))

        m_StructMinMaxLevel.ColdTemperature = TempToTransmit(dg_table(1, 1))

        m_StructMinMaxLevel.AirChange = AirWeightConvertor(dg_table(2, 1), DalnoMex.DataDirection.fromDataTableToDevice, "{0:0.00}")
        m_StructMinMaxLevel.CycleTime = dg_table(3, 1)
        m_StructMinMaxLevel.OnTime = dg_table(4, 1)
        m_StructMinMaxLevel.OffTime = dg_table(5, 1)

        CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent = dg_table(6, 1)

        CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints = dg_table(7, 1)
        ' For version 2 this is where the curve point value is set from the grid, since
        ' CopyDataVer2 leaves it alone.
        m_enumByWeightCurvePoint = CType(CType(m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints, DalnoMex.CurvePoint)


    End Sub

    Public Sub UpdateStructVer3(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        m_StructMinMaxLevelVer3.WarmTemperature = DiffToTransmit(dg_table(0, 1))
        ' The enum still holds the count from before this edit, because it is refreshed only at
        ' the end of this method. For example, changing row 8 from 2 to 3 still stores 0 for Med
        ' on this pass, and the new count applies from the next pass.
        If m_enumByWeightCurvePoint = DalnoMex.CurvePoint.TCurvePoint_3 Then
            m_StructMinMaxLevelVer3.MedTemperature = TempToTransmit(dg_table(1, 1))
        Else
            m_StructMinMaxLevelVer3.MedTemperature = 0
        End If

        m_StructMinMaxLevelVer3.ColdTemperature = TempToTransmit(dg_table(2, 1))
        m_StructMinMaxLevelVer3.AirChange = AirWeightConvertor(dg_table(3, 1), DalnoMex.DataDirection.fromDataTableToDevice, "{0:0.00}")
        m_StructMinMaxLevelVer3.CycleTime = dg_table(4, 1)
        m_StructMinMaxLevelVer3.OnTime = dg_table(5, 1)
        m_StructMinMaxLevelVer3.OffTime = dg_table(6, 1)

        m_StructMinMaxLevelVer3.HumCo2Percent = dg_table(7, 1)

        m_StructMinMaxLevelVer3.NumOfCurvePoints = dg_table(8, 1)
        ' Feeds the Med row decision in ConvertDataFromStructureToDataTableVer3 and the value
        ' UpdateVariables hands out.
        m_enumByWeightCurvePoint = CType(m_StructMinMaxLevelVer3.NumOfCurvePoints, DalnoMex.CurvePoint)

    End Sub

    ''' <summary>
    ''' Checks one edited cell. Empty, non-numeric or CheckMinus-rejected input is restored from
    ''' help_array. Otherwise the cell is checked against per-row limits built in display units.
    ''' When an on or off time is accepted, the cycle time row is raised to at least their sum.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim min As Object = 0
        Dim max As Object = 0

        Dim tempNum As Object = dg_table(row_num, col_num)
        Dim IsBitmask As Boolean = False

        If tempNum.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            If DalnoMex.Utilities.CheckMinus(tempNum) = False Or IsNumeric(tempNum) = False Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        End If


        ' Only this method uses ">= 3" for the shifted layout. Other versions use the unshifted
        ' row numbers.
        If Me.Table_Version >= 3 Then
            Select Case row_num

                Case 0
                    min = DiffToView(-20.0F)
                    max = DiffToView(50.0F)

                Case 1
                    ' Med's lower bound is whatever the Cold cell currently holds. For example, if
                    ' row 2 shows 18.0, row 1 must lie between 18.0 and TempToView(25.6).
                    min = dg_table(row_num + 1, col_num)
                    max = TempToView(25.6F, False)

                Case 2
                    min = TempToView(-20.0F, False)
                    max = TempToView(50.0F, False)


                Case 3
                    min = AirWeightConvertor(0.1F, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")
                    max = AirWeightConvertor(20.0F, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")


                Case 4
                    ' Cycle time must cover on plus off time. With on 30 and off 60, the accepted
                    ' range is 90 to 9999.
                    min = Int(dg_table(5, col_num)) + Int(dg_table(6, col_num))
                    max = 9999


                Case 5, 6
                    ' Marks the on and off rows so that, after acceptance, the cycle time row can
                    ' be pushed up below.
                    IsBitmask = True
                    min = 10
                    max = 1000

                Case 7
                    min = 0
                    max = 100


                Case 8
                    ' The curve point count is limited to 2 or 3, the only values the Med row
                    ' logic distinguishes between.
                    min = 2
                    max = 3

            End Select

        Else

            Select Case row_num


                Case 0
                    min = DiffToView(-20.0F)
                    max = DiffToView(50.0F)


                Case 1
                    min = TempToView(-20.0F, False)
                    max = TempToView(50.0F, False)


                Case 2
                    min = AirWeightConvertor(0.1F, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")
                    max = AirWeightConvertor(20.0F, DalnoMex.DataDirection.fromDeviceToDataTable, "{0:0.00}")


                Case 3
                    ' Same rule as version 3 row 4, using the unshifted rows 4 and 5 for on and
                    ' off time.
                    min = Int(dg_table(4, col_num)) + Int(dg_table(5, col_num))
                    max = 9999


                Case 4, 5
                    IsBitmask = True
                    min = 10
                    max = 1000

                Case 6
                    min = 0
                    max = 100


                Case 7
                    min = 2
                    max = 3


            End Select
        End If


        ' On failure the message shows the bounds and the cell returns to its help_array value. On
        ' success the new value becomes the help_array entry that later reverts fall back to.
        If Not DalnoMex.Utilities.CheckMinMaxValue(tempNum, min, max) Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = tempNum
            If Me.Table_Version >= 3 Then

                ' tempNum was read from the grid, so the sum already includes the new value. With
                ' on 30, off 60 and cycle 80, cycle becomes 90, and help_array is updated so a
                ' later rejected cycle edit reverts to 90.
                If IsBitmask = True And (Int(dg_table(5, col_num)) + Int(dg_table(6, col_num)) > Int(dg_table(4, col_num))) Then
                    dg_table(4, col_num) = Int(dg_table(5, col_num)) + Int(dg_table(6, col_num))
                    help_array(4, col_num) = dg_table(4, col_num)
                End If
            Else

                ' Same adjustment for versions below 3, where cycle, on and off are rows 3, 4 and
                ' 5.
                If IsBitmask = True And (Int(dg_table(4, col_num)) + Int(dg_table(5, col_num)) > Int(dg_table(3, col_num))) Then
                    dg_table(3, col_num) = Int(dg_table(4, col_num)) + Int(dg_table(5, col_num))
                    help_array(3, col_num) = dg_table(3, col_num)
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Version 1 adds nothing. Later versions append the curve point count last set by a copy or
    ''' update.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        If Me.Table_Version >= 2 Then
            VariablesList.Add(m_enumByWeightCurvePoint)

        End If
    End Sub


End Class
