' Moves one curve record between a byte buffer and one of two private structures, then lays that
' record out as a two-column label/value grid. The constructor picks the table command ID from the
' memory version. InitializeTable sizes the record from the layout that version uses, and CopyData
' walks the structure fields in buffer order. SetRowsAndColsNum sizes the grid and
' ConvertDataFromStructureToDataTable fills it, both steered by the memory version range (up to
' R22B, R23 to R25, or later), the vent mode and the controller type. The row counts set in
' SetRowsAndColsNum must stay in step with the highest row index each Convert routine writes.
Imports DalnoMex
Public Class HK_Curve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Versions at or above PRE_R31 use command 301 and all older ones use 82. The comparison
    ''' relies on the enum's numeric ordering, so a new Memory_Version member must be declared in
    ''' order for this split to hold.
    ''' </summary>
    Public Sub New(ByVal memory_version As Memory_Version)
        If memory_version >= Memory_Version.PRE_R31 Then
            Me.m_intTableCommandID = 301
        Else
            Me.m_intTableCommandID = 82
        End If
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Base initialization runs first. The Select below then reads m_intMemoryVersion, and the
        ' size it picks decides how long a record this table expects.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Me.m_intMemoryVersion
            ' Case ranges compare the enum's underlying values, so PRE_R20 through R25 covers
            ' every member declared numerically between them. All of these share the older
            ' structure, including the versions up to R22B, whose CopyData branch skips the
            ' floor-heat fields.
            Case Memory_Version.PRE_R20 To Memory_Version.R25
                ' The size comes from the declared structure, so adding a field to a structure
                ' changes the record size too.
                Me.struct_size = Utilities.sizeof(m_structHK)
            Case Else
                Me.struct_size = Utilities.sizeof(Me.m_structHK_New)
        End Select
        ' The record size is the whole structure's size for the chosen layout. It does not change
        ' with vent mode, even though CopyData moves the six Standard fields only in STANDARD
        ' mode.
        Me.m_intRecordSize = Me.struct_size
    End Sub

#Region "CopyData"

    ''' <summary>
    ''' Holds the record for versions up to R25. Only one of these two fields is read or written for
    ''' a given memory version.
    ''' </summary>
    Private m_structHK As HK_GeneralCurve_Struct
    ''' <summary>
    ''' Holds the record for versions after R25, whose layout adds TunnelAlarmTemp after
    ''' HighAlarmTemp.
    ''' </summary>
    Private m_structHK_New As HK_GeneralCurve_StructNew

    ''' <summary>
    ''' Every branch passes the same index to ElementConverterA call after call, so the call order
    ''' is the field order in conv_buf and must not be rearranged. The same sequence serves both
    ''' directions, which data_direction selects.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1 'Offset 0 is CommandID
        Select Case Me.m_intMemoryVersion
            ' Oldest layout: four header values, then HeatTemp, TunnelTemp, MinLevel and MaxLevel.
            ' FloorHeat_1 and FloorHeat_2 exist in the structure but are not transferred here.
            Case Memory_Version.PRE_R20 To Memory_Version.R22B
                Utilities.ElementConverterA(conv_buf, m_structHK.TargetTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.LowAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.HighAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.TargetPressure, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.HeatTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.TunnelTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.MinLevel, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.MaxLevel, data_direction, index)
                ' The six Standard fields are transferred only in STANDARD vent mode. In any other
                ' mode they keep whatever the structure already held and take no part in the
                ' buffer walk.
                If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.MinVentOn, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.MinVentOff, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainMin, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainMax, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainOpen, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainClose, data_direction, index)
                End If
            ' Same as the oldest layout, except that FloorHeat_1 and FloorHeat_2 sit between
            ' TunnelTemp and MinLevel, so every later field moves along by their width.
            Case Memory_Version.R23 To Memory_Version.R25
                Utilities.ElementConverterA(conv_buf, m_structHK.TargetTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.LowAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.HighAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.TargetPressure, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.HeatTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.TunnelTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.FloorHeat_1, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.FloorHeat_2, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.MinLevel, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK.Precision.MaxLevel, data_direction, index)
                If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.MinVentOn, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.MinVentOff, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainMin, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainMax, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainOpen, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Standard.CurtainClose, data_direction, index)
                End If
            ' Newer layout follows HK_GeneralCurve_StructNew's declaration order exactly, with
            ' TunnelAlarmTemp inserted before TargetPressure.
            Case Else
                Utilities.ElementConverterA(conv_buf, m_structHK_New.TargetTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.LowAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.HighAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.TunnelAlarmTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.TargetPressure, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.HeatTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.TunnelTemp, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.FloorHeat_1, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.FloorHeat_2, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.MinLevel, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_structHK_New.Precision.MaxLevel, data_direction, index)
                If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.MinVentOn, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.MinVentOff, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainMin, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainMax, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainOpen, data_direction, index)
                    Utilities.ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainClose, data_direction, index)
                End If
        End Select
    End Sub
#End Region

#Region "Query"

    ''' <summary>
    ''' Column 0 carries the row labels and gets an empty header. Column 1 carries the values,
    ''' centred under the heading text returned by Language. The grid is made read-only, and the
    ''' function returns True on every path.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Current")
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function

    ''' <summary>
    ''' Shared by both layouts. The two Byte level fields are displayed raw, while the four Int16
    ''' values go through TempToView_Int unless they equal 10000.
    ''' </summary>
    Private Structure HK_CurvePrecision_Struct
        Dim HeatTemp As Int16
        Dim TunnelTemp As Int16
        Dim FloorHeat_1 As Int16
        Dim FloorHeat_2 As Int16
        Dim MinLevel As Byte
        Dim MaxLevel As Byte
    End Structure

    ''' <summary>
    ''' Filled only in STANDARD vent mode. The display shows MinVentOn and MinVentOff, plus
    ''' CurtainMin and CurtainMax in the newer layout with natural ventilation, all as raw numbers.
    ''' </summary>
    Private Structure HK_CurveStandard_Struct
        Dim MinVentOn As Int16
        Dim MinVentOff As Int16
        Dim CurtainMin As Int16
        Dim CurtainMax As Int16
        Dim CurtainOpen As Int16
        Dim CurtainClose As Int16
    End Structure

    ''' <summary>
    ''' Layout for versions up to R25. TargetPressure is unsigned, so the display's &lt;= 0 test
    ''' only ever matches exactly 0.
    ''' </summary>
    Private Structure HK_GeneralCurve_Struct
        Dim TargetTemp As Int16
        Dim LowAlarmTemp As Int16
        Dim HighAlarmTemp As Int16
        Dim TargetPressure As UInt16
        Dim Precision As HK_CurvePrecision_Struct
        Dim Standard As HK_CurveStandard_Struct
    End Structure

    ''' <summary>
    ''' Layout for versions after R25. It matches the older one apart from TunnelAlarmTemp, which
    ''' sits between HighAlarmTemp and TargetPressure.
    ''' </summary>
    Private Structure HK_GeneralCurve_StructNew
        Dim TargetTemp As Int16
        Dim LowAlarmTemp As Int16
        Dim HighAlarmTemp As Int16
        Dim TunnelAlarmTemp As Int16
        Dim TargetPressure As UInt16
        Dim Precision As HK_CurvePrecision_Struct
        Dim Standard As HK_CurveStandard_Struct
    End Structure

    ''' <summary>
    ''' Each row count is one more than the highest row index the matching Convert routine writes,
    ''' so adding or moving a row there means updating the count here. For example, the pig layout
    ''' after R25 writes up to row 12, giving 13 rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        '------------Initialize Table's size
        m_intTableTotalColumns = 2
        ' STANDARD vent mode ignores memory version and controller type here, giving 8 rows, or 10
        ' when natural ventilation is YES. ConvertForStandard fills rows 8 and 9 only for layouts
        ' after R25, so in older layouts those two rows are not assigned.
        If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then
            If m_enumNaturalVentilation = YES_NO.YES Then
                m_intTableTotalRows = 10
            Else
                m_intTableTotalRows = 8
            End If
        Else
            Select Case Me.m_intMemoryVersion
                ' The oldest layout gives 10 rows for every controller type. This matches
                ' ConvertForPig's oldest branch, which reuses the precision rows without floor
                ' heat.
                Case Memory_Version.PRE_R20 To Memory_Version.R22B
                    m_intTableTotalRows = 10
                Case Memory_Version.R23 To Memory_Version.R25
                    Select Case Me.m_enumPlatinumType
                        Case ControllerType.PLATINUM_PIG, ControllerType.PLATINUM_PIG_HACCP
                            ' Pig types add two floor-heat rows to the 10-row precision table.
                            m_intTableTotalRows = 12
                        Case Else
                            m_intTableTotalRows = 10
                    End Select
                Case Else
                    Select Case Me.m_enumPlatinumType
                        Case ControllerType.PLATINUM_PIG, ControllerType.PLATINUM_PIG_HACCP
                            ' The newer layout adds the TunnelAlarmTemp row, giving 11 for
                            ' precision and 13 for pig.
                            m_intTableTotalRows = 13
                        Case Else
                            m_intTableTotalRows = 11
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Vent mode is checked before controller type, so a pig controller in STANDARD mode still gets
    ''' the standard rows.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then
            ConvertForStandard(dg_table)
        Else
            Select Case Me.m_enumPlatinumType
                Case ControllerType.PLATINUM_PIG, ControllerType.PLATINUM_PIG_HACCP
                    ConvertForPig(dg_table)
                Case Else
                    ConvertForPrecision(dg_table)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes labels into column 0 and values into column 1. Unassigned rows (5 and 7 in the older
    ''' layouts, 6 and 8 in the newer) are left as the table holds them. A stored 10000 is shown as
    ''' ---- instead of being converted, but TargetTemp has no such check. FloorHeat_1 and
    ''' FloorHeat_2 are never shown here, even when they were copied.
    ''' </summary>
    Private Sub ConvertForPrecision(ByRef dg_table As datagridTable)
        
        Select Case Me.m_intMemoryVersion
            ' The first two branches are identical and both read m_structHK.
            Case Memory_Version.PRE_R20 To Memory_Version.R22B

                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                dg_table(2, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(3, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(4, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(6, 0) = Language("HK_CurveTargetPressure")
                dg_table(8, 0) = Language("MinLevel")
                dg_table(9, 0) = Language("MaxLevel")

                ' Example: a HeatTemp of 10000 yields ----, while any other value, such as 250, is
                ' passed through TempToView_Int.
                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If m_structHK.Precision.TunnelTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                ' Pressure is divided by 1000 before PressureToView, so 2500 is passed as 2.5, and
                ' the / operator yields a Double. IIf is an ordinary function that evaluates both
                ' arguments, so PressureToView still runs when the stored value is 0 and ---- is
                ' chosen.
                dg_table(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table(8, 1) = m_structHK.Precision.MinLevel
                dg_table(9, 1) = m_structHK.Precision.MaxLevel
            Case Memory_Version.R23 To Memory_Version.R25
                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                dg_table(2, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(3, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(4, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(6, 0) = Language("HK_CurveTargetPressure")
                dg_table(8, 0) = Language("MinLevel")
                dg_table(9, 0) = Language("MaxLevel")

                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If m_structHK.Precision.TunnelTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table(8, 1) = m_structHK.Precision.MinLevel
                dg_table(9, 1) = m_structHK.Precision.MaxLevel
            ' Newer layout: TunnelAlarmTemp takes row 5, which pushes pressure to row 7 and the
            ' level rows to 9 and 10.
            Case Else
                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                ' The tunnel row uses a different label key from the older branches.
                dg_table(2, 0) = Language("HK_TempAndRHTunnelTemperature")
                dg_table(3, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(4, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(5, 0) = Language("PP_Temp_Curve6")
                dg_table(7, 0) = Language("HK_CurveTargetPressure")
                dg_table(9, 0) = Language("MinLevel")
                dg_table(10, 0) = Language("MaxLevel")

                dg_table(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If m_structHK_New.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK_New.Precision.HeatTemp)
                End If
                If m_structHK_New.Precision.TunnelTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK_New.Precision.TunnelTemp)
                End If
                If m_structHK_New.LowAlarmTemp = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table(5, 1) = "----"
                Else
                    dg_table(5, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table(7, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                ' MinLevel and MaxLevel are Bytes assigned without conversion.
                dg_table(9, 1) = m_structHK_New.Precision.MinLevel
                dg_table(10, 1) = m_structHK_New.Precision.MaxLevel
        End Select
    End Sub

    ''' <summary>
    ''' The oldest branch matches ConvertForPrecision's oldest branch exactly, since that layout
    ''' carries no floor-heat values. Later branches put FloorHeat_1 and FloorHeat_2 at rows 2 and
    ''' 3, shifting the tunnel and alarm rows down by two.
    ''' </summary>
    Private Sub ConvertForPig(ByRef dg_table As datagridTable)
        
        Select Case Me.m_intMemoryVersion
            Case Memory_Version.PRE_R20 To Memory_Version.R22B
                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                dg_table(2, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(3, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(4, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(6, 0) = Language("HK_CurveTargetPressure")
                dg_table(8, 0) = Language("MinLevel")
                dg_table(9, 0) = Language("MaxLevel")

                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If m_structHK.Precision.TunnelTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table(8, 1) = m_structHK.Precision.MinLevel
                dg_table(9, 1) = m_structHK.Precision.MaxLevel
            ' Rows 7 and 9 are not assigned here. The 12 rows set in SetRowsAndColsNum end at
            ' MaxLevel on row 11.
            Case Memory_Version.R23 To Memory_Version.R25
                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                dg_table(2, 0) = Language("HK_FloorHeat1")
                dg_table(3, 0) = Language("HK_FloorHeat2")
                dg_table(4, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(5, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(6, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(8, 0) = Language("HK_CurveTargetPressure")
                dg_table(10, 0) = Language("MinLevel")
                dg_table(11, 0) = Language("MaxLevel")

                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                ' Floor-heat values use the same 10000 check as the other temperatures.
                If m_structHK.Precision.FloorHeat_1 = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.Precision.FloorHeat_1)
                End If
                If m_structHK.Precision.FloorHeat_2 = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK.Precision.FloorHeat_2)
                End If
                If m_structHK.Precision.TunnelTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(5, 1) = "----"
                Else
                    dg_table(5, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(6, 1) = "----"
                Else
                    dg_table(6, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table(8, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table(10, 1) = m_structHK.Precision.MinLevel
                dg_table(11, 1) = m_structHK.Precision.MaxLevel
            ' The newer layout adds TunnelAlarmTemp at row 7, which moves pressure to row 9 and
            ' the levels to rows 11 and 12. Rows 8 and 10 are left unassigned.
            Case Else
                dg_table(0, 0) = Language("HK_CurveTargetTemperature")
                dg_table(1, 0) = Language("HK_CurveHeatTemperature")
                dg_table(2, 0) = Language("HK_FloorHeat1")
                dg_table(3, 0) = Language("HK_FloorHeat2")
                dg_table(4, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(5, 0) = Language("HK_CurveLowAlarmTemperature")
                dg_table(6, 0) = Language("HK_CurveHiAlarmTemperature")
                dg_table(7, 0) = Language("PP_Temp_Curve6")
                dg_table(9, 0) = Language("HK_CurveTargetPressure")
                dg_table(11, 0) = Language("MinLevel")
                dg_table(12, 0) = Language("MaxLevel")

                dg_table(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If m_structHK_New.Precision.HeatTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK_New.Precision.HeatTemp)
                End If
                If m_structHK_New.Precision.FloorHeat_1 = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK_New.Precision.FloorHeat_1)
                End If
                If m_structHK_New.Precision.FloorHeat_2 = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK_New.Precision.FloorHeat_2)
                End If
                If m_structHK_New.Precision.TunnelTemp = 10000 Then
                    dg_table(4, 1) = "----"
                Else
                    dg_table(4, 1) = TempToView_Int(m_structHK_New.Precision.TunnelTemp)
                End If
                If m_structHK_New.LowAlarmTemp = 10000 Then
                    dg_table(5, 1) = "----"
                Else
                    dg_table(5, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table(6, 1) = "----"
                Else
                    dg_table(6, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table(7, 1) = "----"
                Else
                    dg_table(7, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table(9, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                dg_table(11, 1) = m_structHK_New.Precision.MinLevel
                dg_table(12, 1) = m_structHK_New.Precision.MaxLevel
        End Select
    End Sub


    ''' <summary>
    ''' Labels shared by all layouts are written before the version switch. Row 3's label and value,
    ''' and the curtain rows, come only in the newer layout. Rows 3 and 5 in the older layouts, and
    ''' row 5 in the newer, are not assigned.
    ''' </summary>
    Private Sub ConvertForStandard(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("HK_CurveSetTemperature")
        dg_table(1, 0) = Language("HK_CurveLowAlarmTemperature")
        dg_table(2, 0) = Language("HK_CurveHiAlarmTemperature")
        dg_table(4, 0) = Language("HK_CurveTargetPressure")
        dg_table(6, 0) = Language("HK_CurveMinVentOn")
        dg_table(7, 0) = Language("HK_CurveMinVentOff")

        Select Case Me.m_intMemoryVersion
            Case Memory_Version.PRE_R20 To Memory_Version.R22B
                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table(4, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                ' MinVentOn and MinVentOff are shown as raw Int16 values, with no 10000 check.
                dg_table(6, 1) = m_structHK.Standard.MinVentOn
                dg_table(7, 1) = m_structHK.Standard.MinVentOff
            ' Identical to the oldest branch; these two versions differ only in CopyData, not in
            ' what is shown.
            Case Memory_Version.R23 To Memory_Version.R25
                dg_table(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table(4, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table(6, 1) = m_structHK.Standard.MinVentOn
                dg_table(7, 1) = m_structHK.Standard.MinVentOff
            Case Else
                ' Row 3 is labelled with the tunnel temperature key but shows TunnelAlarmTemp.
                dg_table(3, 0) = Language("HK_CurveTunnelTemperature")
                dg_table(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If m_structHK_New.LowAlarmTemp = 10000 Then
                    dg_table(1, 1) = "----"
                Else
                    dg_table(1, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table(2, 1) = "----"
                Else
                    dg_table(2, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table(3, 1) = "----"
                Else
                    dg_table(3, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table(4, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                dg_table(6, 1) = m_structHK_New.Standard.MinVentOn
                dg_table(7, 1) = m_structHK_New.Standard.MinVentOff

                ' The curtain values fill rows 8 and 9, which exist only because SetRowsAndColsNum
                ' gave 10 rows when natural ventilation is YES. CurtainOpen and CurtainClose are
                ' copied but not displayed.
                If m_enumNaturalVentilation = YES_NO.YES Then
                    dg_table(8, 0) = Language("HK_CurveCurtainMin")
                    dg_table(9, 0) = Language("HK_CurveCurtainMax")
                    dg_table(8, 1) = m_structHK_New.Standard.CurtainMin
                    dg_table(9, 1) = m_structHK_New.Standard.CurtainMax
                End If
        End Select
    End Sub

#End Region

End Class
