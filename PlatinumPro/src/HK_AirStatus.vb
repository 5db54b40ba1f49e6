' Holds one air-status record from the controller (temperatures, humidity, weight and three sets
' of air settings) and lays it out as a read-only 4×10 grid. The constructor sizes the record from
' the structure, and CopyData moves every field between conv_buf and that structure in a fixed
' order. SetRowsAndColsNum fixes the grid shape. PrepareGridForDisplay styles it, and
' ConvertDataFromStructureToDataTable fills it from the copied values. The grid fill only gives
' meaningful values after CopyData has read from the device.
Imports DalnoMex
Imports DevicesGroupsManager
Imports ZalviNo
Public Class HK_AirStatus
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One air setting set: level, cycle on/off times, total air and air per weight; -1 in a cycle
    ''' time means no value to show.
    ''' </summary>
    Private Structure AirProperty
        Dim Level As UInt16
        Dim CycleOnTime As Int32
        Dim CycleOffTime As Int32
        Dim TotalAir As Int32
        Dim AirPerKg As Single
    End Structure

    ''' <summary>
    ''' Temperatures and humidity are held in hundredths and weight in thousandths; the field order
    ''' mirrors the sequence CopyData walks.
    ''' </summary>
    Private Structure HK_AirStatusStruct
        Dim AverageTemperature As Int16
        Dim OutsideTemperature As Int16
        Dim InsideHumidiy As Int16
        Dim Weight As Int32
        Dim MinimumAir As AirProperty
        Dim MaxsimumAir As AirProperty
        Dim CurrentAir As AirProperty
        Dim FanDefineInCurrentLevel As Byte
    End Structure
    Private m_structHK As HK_AirStatusStruct
    Public Sub New()
        MyBase.New()

        ' Command number under which this table is requested from the controller.
        m_intTableCommandID = 156

        m_structHK = New HK_AirStatusStruct
        ' Record size comes from the structure itself, so adding or removing a field changes the
        ' expected record length.
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size

        _ShowColumnsHeader = False
    End Sub
    ''' <summary>
    ''' The same routine serves both directions, so the buffer layout is defined only by this call
    ''' order; each call receives the shared cursor m, starting at 1.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'copy table data from original variables to conv_buf or from conv_buf to original variables

        Dim m As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structHK.AverageTemperature, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutsideTemperature, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.InsideHumidiy, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, data_direction, m)
        ' Minimum, maximum and current air sets follow in that order, each field by field;
        ' reordering any line shifts every later field in the buffer.
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.Level, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOnTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.CycleOffTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.TotalAir, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MinimumAir.AirPerKg, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.Level, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOnTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.CycleOffTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.TotalAir, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.MaxsimumAir.AirPerKg, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.Level, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOnTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.CycleOffTime, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.TotalAir, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.CurrentAir.AirPerKg, data_direction, m)
        Utilities.ElementConverterA(conv_buf, m_structHK.FanDefineInCurrentLevel, data_direction, m)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim l_showment_layout As Boolean = True 'if o.k. return True
        'modify layout

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        ' Row 4 carries the Current/Min/Max captions, so it is styled as a header row.
        dg_display.SetRowAsHeader(4, 0)
        Return l_showment_layout

    End Function
    Public Overrides Sub SetRowsAndColsNum()


        m_intTableTotalColumns = 4
        ' Four single-value rows, then one caption row and five air rows: 10 rows in all, indexed
        ' 0 to 9.
        m_intTableTotalRows = 1 + 6 + 1 + 1 + 1

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("PP_Avg") & " " & Language("PP_Temperature")
        dg_table(1, 0) = Language("HK_TempAndRHOutTemperature")
        dg_table(2, 0) = Language("PP_Humidity")
        ' The unit caption key is built from the unit setting, e.g. "PP_Weight_Unit" followed by
        ' its numeric value.
        dg_table(3, 0) = Language("PP_Weight") & " " & Language("PP_Weight_Unit" & CStr(Val(weight_unit)))

        ' Row 4 is the caption row for the columns below it: column 1 is current, 2 minimum and 3
        ' maximum.
        dg_table(4, 0) = ""
        dg_table(4, 1) = Language("PP_Current") '1
        dg_table(4, 2) = Language("PP_Min") '2
        dg_table(4, 3) = Language("PP_Max") '3

        dg_table(5, 0) = Language("PP_Level")
        dg_table(6, 0) = Language("PP_Cycle") & " " & Language("PP_ONN")
        dg_table(7, 0) = Language("PP_Cycle") & " " & Language("PP_OFF")
        dg_table(8, 0) = Language("PP_TotalAir") & "   " & Language("PP_Capacity_Unit" & CStr(Val(capacity_unit)))
        dg_table(9, 0) = Language("PP_Air") & " / " & Language("PP_Weight") & "   " & Language("PP_Capacity_UnitHotKey" & CStr(Val(capacity_unit))) & "/ " & Language("PP_Weight_Unit" & CStr(Val(weight_unit)))

        ' A stored 10000 (100.00 degrees) marks a missing reading and shows as "---"; otherwise
        ' 2350 becomes 23.5 before TempToView converts it.
        If m_structHK.AverageTemperature / 100 = 100 Then
            dg_table(0, 1) = "---"
        Else
            dg_table(0, 1) = TempToView(CSng(m_structHK.AverageTemperature / 100))
        End If
        If m_structHK.OutsideTemperature / 100 = 100 Then
            dg_table(1, 1) = "---"
        Else
            dg_table(1, 1) = TempToView(CSng(m_structHK.OutsideTemperature / 100))
        End If
        ' -100 (i.e. -1.00) marks missing humidity; otherwise 4567 becomes 45.67 and the "{0:0}"
        ' format rounds it to "46%".
        If m_structHK.InsideHumidiy / 100 = -1 Then
            dg_table(2, 1) = "---"
        Else
            dg_table(2, 1) = String.Format("{0:0}", m_structHK.InsideHumidiy / 100) & "%"
        End If
        ' Weight arrives in thousandths, so 12500 is passed as 12.5.
        dg_table(3, 1) = WeightToView(CSng(m_structHK.Weight / 1000))

        dg_table(5, 1) = m_structHK.CurrentAir.Level
        ' Current cycle times are shown only when the flag is exactly 1; any other value blanks
        ' both rows. Minimum and maximum cycle times below are shown without this check.
        If m_structHK.FanDefineInCurrentLevel = 1 Then
            If m_structHK.CurrentAir.CycleOnTime = -1 Then
                dg_table(6, 1) = "---"
            Else
                dg_table(6, 1) = m_structHK.CurrentAir.CycleOnTime
            End If
            If m_structHK.CurrentAir.CycleOffTime = -1 Then
                dg_table(7, 1) = "---"
            Else
                dg_table(7, 1) = m_structHK.CurrentAir.CycleOffTime
            End If
        Else
            dg_table(6, 1) = "---"
            dg_table(7, 1) = "---"
        End If

        dg_table(8, 1) = String.Format("{0:0}", CapacityToView(m_structHK.CurrentAir.TotalAir))
        ' Air per weight is converted for display with the read-from-device direction and shown
        ' with two decimals.
        dg_table(9, 1) = Format(AirWeightConvertor(m_structHK.CurrentAir.AirPerKg, DataDirection.ReadFromDevice), "0.00")

        dg_table(5, 2) = m_structHK.MinimumAir.Level
        If m_structHK.MinimumAir.CycleOnTime = -1 Then
            dg_table(6, 2) = "---"
        Else
            dg_table(6, 2) = m_structHK.MinimumAir.CycleOnTime
        End If
        If m_structHK.MinimumAir.CycleOffTime = -1 Then
            dg_table(7, 2) = "---"
        Else
            dg_table(7, 2) = m_structHK.MinimumAir.CycleOffTime
        End If

        dg_table(8, 2) = Format(CapacityToView(m_structHK.MinimumAir.TotalAir), "0")
        dg_table(9, 2) = Format(AirWeightConvertor(m_structHK.MinimumAir.AirPerKg, DataDirection.ReadFromDevice), "0.00")

        dg_table(5, 3) = m_structHK.MaxsimumAir.Level
        If m_structHK.MaxsimumAir.CycleOnTime = -1 Then
            dg_table(6, 3) = "---"
        Else
            dg_table(6, 3) = m_structHK.MaxsimumAir.CycleOnTime
        End If
        If m_structHK.MaxsimumAir.CycleOffTime = -1 Then
            dg_table(7, 3) = "---"
        Else
            dg_table(7, 3) = m_structHK.MaxsimumAir.CycleOffTime
        End If
        dg_table(8, 3) = Format(CapacityToView(m_structHK.MaxsimumAir.TotalAir), "0")
        dg_table(9, 3) = Format(AirWeightConvertor(m_structHK.MaxsimumAir.AirPerKg, DataDirection.ReadFromDevice), "0.00")

    End Sub

End Class
