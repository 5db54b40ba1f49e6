
''' <summary>
''' Minimum ventilation level by bird weight (command &amp;H9B): warm and cold set points, air change per
''' weight, cycle, on and off times. m_listStrParamsNames holds the caption, then one label per row.
''' </summary>
Public Class Sys_ByWeightMinMaxLevel
    Inherits cSystemSubTable

    ''' <summary>
    ''' The field order is the buffer order in CopyData: the three UInt16 times, then the three
    ''' Singles. The grid rows list them in a different order: warm, cold, air change, cycle, on,
    ''' off.
    ''' </summary>
    Protected Structure Sys_ByWeightMinMaxLevel_Struct
        Dim OnTime As UInt16
        Dim OffTime As UInt16
        Dim CycleTime As UInt16
        Dim AirChange As Single
        Dim WarmTemperature As Single
        Dim ColdTemperature As Single
    End Structure

    Protected m_structMinMaxLevel As Sys_ByWeightMinMaxLevel_Struct
    ''' <summary>
    ''' Entry 0 is the caption key, and entry i is the label key of grid row i - 1.
    ''' </summary>
    Protected m_listStrParamsNames As New List(Of String)

    Public Sub New()
        m_intTableCommandID = &H9B
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Cleared first so that a repeated InitializeTable does not leave duplicate keys.
        m_listStrParamsNames.Clear()
        m_listStrParamsNames.AddRange({"MinMaxLevelByWeightSetTitle", "MinMaxLevelByWeightSetPointWarm", "MinMaxLevelByWeightSetPointCold",
                                       "MinMaxLevelByWeightSetPointAirChange", "MinMaxLevelByWeightSetPointCycleTime",
                                       "MinMaxLevelByWeightSetPointOnTime", "MinMaxLevelByWeightSetPointOffTime"})
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim start_byte As Integer = 1
        ElementConverterA(conv_buf, m_structMinMaxLevel.OnTime, data_direction, start_byte)
        ElementConverterA(conv_buf, m_structMinMaxLevel.OffTime, data_direction, start_byte)
        ElementConverterA(conv_buf, m_structMinMaxLevel.CycleTime, data_direction, start_byte)
        ElementConverterA(conv_buf, m_structMinMaxLevel.AirChange, data_direction, start_byte)
        ElementConverterA(conv_buf, m_structMinMaxLevel.WarmTemperature, data_direction, start_byte)
        ElementConverterA(conv_buf, m_structMinMaxLevel.ColdTemperature, data_direction, start_byte)
        ' The caption is refreshed on every copy, in either direction.
        m_strTableCaption = Language(m_listStrParamsNames(0))
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' Six value rows; the base call sets the two columns.
        m_intTableTotalRows = 6
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        ' Warm and cold show one decimal and air change shows two, matching rows 0 to 2 of the
        ' conversion.
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.00}"
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 1 To m_intTableTotalRows
            dg_table(i - 1, 0) = Language(m_listStrParamsNames(i))
        Next
        ' The warm set point converts as a temperature difference and the cold one as an absolute
        ' temperature. Air change goes through AirWeightConvertor with the same two-decimal format
        ' that UpdateStruct uses to read it back.
        dg_table(0, 1) = DiffToView(m_structMinMaxLevel.WarmTemperature)
        dg_table(1, 1) = TempToView(m_structMinMaxLevel.ColdTemperature, True)
        dg_table(2, 1) = AirWeightConvertor(m_structMinMaxLevel.AirChange, DataDirection.fromDeviceToDataTable, "{0:0.00}")
        dg_table(3, 1) = m_structMinMaxLevel.CycleTime
        dg_table(4, 1) = m_structMinMaxLevel.OnTime
        dg_table(5, 1) = m_structMinMaxLevel.OffTime
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structMinMaxLevel.WarmTemperature = DiffToTransmit(dg_table(0, 1))
        m_structMinMaxLevel.ColdTemperature = TempToTransmit(dg_table(1, 1))
        m_structMinMaxLevel.AirChange = AirWeightConvertor(dg_table(2, 1), DataDirection.fromDataTableToDevice, "{0:0.00}")
        ' The times are assigned from the cell objects by implicit conversion to UInt16.
        m_structMinMaxLevel.CycleTime = dg_table(3, 1)
        m_structMinMaxLevel.OnTime = dg_table(4, 1)
        m_structMinMaxLevel.OffTime = dg_table(5, 1)
    End Sub

    ''' <summary>The cycle time is at least on plus off time, and is raised to it when they grow.</summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table(row_num, col_num)
        ' Empty text, a value that CheckMinus rejects, or a non-number is put back before any
        ' range is checked.
        If value.ToString = "" OrElse Not CheckMinus(value) OrElse Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case row_num
            ' The limits are device values (-20 to 50 for temperatures, 0.1 to 20 for air change)
            ' converted to display units, so they compare with what the user typed.
            Case 0
                min = DiffToView(-20.0F)
                max = DiffToView(50.0F)
            Case 1
                min = TempToView(-20.0F, False)
                max = TempToView(50.0F, False)
            Case 2
                min = AirWeightConvertor(0.1F, DataDirection.fromDeviceToDataTable, "{0:0.00}")
                max = AirWeightConvertor(20.0F, DataDirection.fromDeviceToDataTable, "{0:0.00}")
            Case 3
                ' The cycle may not be shorter than on plus off. With on 30 and off 40 in the same
                ' column, a cycle below 70 is refused. Int truncates each part.
                min = Int(dg_table(4, col_num)) + Int(dg_table(5, col_num))
                max = 9999
            Case 4, 5
                min = 10
                max = 1000
        End Select
        If Not CheckMinMaxValue(value, min, max) Then
            ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        help_array(row_num, col_num) = value
        ' Once on or off is accepted, a cycle shorter than their sum is raised to it. With cycle
        ' 60 and off 40, raising on from 30 to 50 sets the cycle to 90. The new cycle is also
        ' stored in help_array, so a later rejected edit restores 90.
        If (row_num = 4 Or row_num = 5) AndAlso Int(dg_table(4, col_num)) + Int(dg_table(5, col_num)) > Int(dg_table(3, col_num)) Then
            dg_table(3, col_num) = Int(dg_table(4, col_num)) + Int(dg_table(5, col_num))
            help_array(3, col_num) = dg_table(3, col_num)
        End If
    End Sub
End Class
