' Maps a controller's program-configuration table onto a DalnoMex.cProgramConfigData object and
' mirrors selected values into fields inherited from cPlatinumProTable. InitializeTable must run
' first: it builds the data object for the current MemoryVersion, picks a table version enum and a
' command ID, and sets TableSize from the data object. CopyData then picks one field-by-field copy
' routine by MemoryVersion, and each routine runs Utilities.ElementConverterA over conv_buf in a
' fixed field sequence. The sequences differ between routines in which fields appear and where.
' Each routine ends by copying values from the data object into the base-class fields.
Imports DalnoMex

''' <summary>
''' One record of program configuration. It relies on the base class for conv_buf, MemoryVersion,
''' Table_Version and the mirrored m_ fields it fills in.
''' </summary>
Public Class ProgramConfig
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Holds the decoded configuration. It stays Nothing until InitializeTable runs, and each
    ''' InitializeTable call replaces it with a fresh object sized for the current MemoryVersion.
    ''' </summary>
    Protected m_objInstallationData As DalnoMex.cProgramConfigData

    ''' <summary>
    ''' Only sets the record size. The data object, table version, command ID and table size all
    ''' depend on MemoryVersion, so they are set later in InitializeTable.
    ''' </summary>
    Sub New()
        'Set the Table Special parameters here:
        m_intRecordSize = 1
    End Sub

    ''' <summary>
    ''' Exposes the live data object, not a copy, so callers see every value the copy routines write
    ''' into it. It returns Nothing if read before InitializeTable.
    ''' </summary>
    ReadOnly Property ConfigData As DalnoMex.cProgramConfigData
        Get
            Return m_objInstallationData
        End Get
    End Property

    ''' <summary>
    ''' Sets up the per-version layout. It must run before CopyData, because every copy routine
    ''' dereferences m_objInstallationData without a null check.
    ''' </summary>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As Generic.List(Of Object) = Nothing)
        'Set the version first:
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The base call above has to come first, because this line and everything below read
        ' MyBase.MemoryVersion, which the comment above ties to that call. CShort raises an
        ' OverflowException if MemoryVersion does not fit in a Short.
        m_objInstallationData = New DalnoMex.cProgramConfigData(CShort(MyBase.MemoryVersion))

        ' Maps the raw memory version to a table version enum. The ranges are not in ascending
        ' order of enum value. For example, memory version 7 gives Version2, while 6 and 8 both
        ' give Version3.
        Select Case MyBase.MemoryVersion
            Case 1 To 4
                m_enumTableVersion = DalnoMex.TableVersion.Version1
            Case 7
                m_enumTableVersion = DalnoMex.TableVersion.Version2
            ' Memory version 6 lands on Version3 even though 7 lands on the lower Version2.
            Case 6, 8
                m_enumTableVersion = DalnoMex.TableVersion.Version3
            ' "9 To 10" covers exactly 9 and 10. CopyDataOld's MemoryVersion > 10 checks still
            ' leave WodReduce, HeatMode, HeatCycle and ExternalDevice out for these two values.
            Case 9 To 10
                m_enumTableVersion = DalnoMex.TableVersion.Version3_65
            Case 11 To 14
                m_enumTableVersion = DalnoMex.TableVersion.Version4
            ' Only 15 and 17 are listed here. Memory version 16 matches no Case and falls through
            ' to Case Else.
            Case 15, 17
                m_enumTableVersion = DalnoMex.TableVersion.version5
            Case 18 To 19
                m_enumTableVersion = DalnoMex.TableVersion.version6
            Case 20 To 21
                m_enumTableVersion = DalnoMex.TableVersion.version7
            Case 22 To 23
                m_enumTableVersion = DalnoMex.TableVersion.version8
            ' Catches every value not listed above: 0, 5, 16, negatives and anything above 23 all
            ' get version9.
            Case Else
                m_enumTableVersion = DalnoMex.TableVersion.version9

        End Select

        ' The threshold is inclusive. Memory version 16 uses command 144 and 17 uses 270, so 17 is
        ' the first version to use the higher ID.
        If MyBase.MemoryVersion >= 17 Then
            Me.m_intTableCommandID = 270
        Else
            Me.m_intTableCommandID = 144
        End If

        ' The size comes from the data object built above for this MemoryVersion. This line must
        ' stay after that construction, or it would read a Nothing reference.
        MyBase.TableSize = m_objInstallationData.DataSize

    End Sub


    ''' <summary>
    ''' Copy routine that CopyData uses for memory versions 1 to 14. Optional fields are gated at
    ''' run time by Table_Version and MemoryVersion, not by separate methods. The same conv_buf and
    ''' intSize are passed to every call in sequence, so the position of each call in the list
    ''' matters.
    ''' </summary>
    Public Sub CopyDataOld(ByVal data_direction As DalnoMex.DataDirection)
        ' The same intSize variable is handed to every ElementConverterA call in this routine.
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        ' ZeroPressure, on the line above, and Reminder are always passed At_Reading, whatever
        ' data_direction the caller gave. In this routine, only the unit and ventilation fields
        ' further down follow the caller's direction.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.Reminder, DalnoMex.DataDirection.At_Reading, intSize)
        ' Both conditions must hold. MemoryVersion 9 or 10 skips WodReduce whatever Table_Version
        ' is. When skipped, every later field sits one call earlier in the sequence.
        If Me.Table_Version >= 4 AndAlso MemoryVersion > 10 Then
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        End If

        ' LevelControl and ThermostatTemperature are also fixed to At_Reading.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ThermostatTemperature, DalnoMex.DataDirection.At_Reading, intSize)
        ' From here through EmptyHouseMode, the eleven calls pass the caller's data_direction.
        ' They are the only calls in this routine that do.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)


        ' From FeedCycleInCycle on, every call goes back to a fixed At_Reading direction.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        ' CurvePoint is gated on Table_Version alone, with no MemoryVersion check, unlike
        ' WodReduce and the heat fields.
        If Table_Version >= 2 Then
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        End If

        ' SpeedUnit is likewise gated on Table_Version only. For example, a table version of 3
        ' includes both CurvePoint and SpeedUnit.
        If Table_Version >= 3 Then
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)
        End If

        ' HeatMode and HeatCycle share the same two-part gate as WodReduce, so the three are
        ' present or absent together.
        If Table_Version >= 4 AndAlso MemoryVersion > 10 Then
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        End If

        ' ExternalDevice is read under a stricter Table_Version test but is not mirrored into any
        ' base-class field below. Its value is only reachable through ConfigData.
        If Table_Version >= 5 AndAlso MemoryVersion > 10 Then
            Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExternalDevice, DalnoMex.DataDirection.At_Reading, intSize)
        End If
        ' Mirroring runs unconditionally, so fields skipped by the gates above pass on whatever
        ' the data object already holds, such as its constructed defaults.
        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        ' Any nonzero stored value becomes True. For example, 0 gives False, and both 1 and 255
        ' give True.
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle
        ' WodReduce is copied into the Single field even when the gate at the top skipped reading
        ' it.
        m_sngWodReduce = m_objInstallationData.WodReduce
    End Sub

    ''' <summary>
    ''' Dispatches on MemoryVersion, and each branch returns right after its routine. The ranges
    ''' here do not line up one-to-one with the table-version mapping in InitializeTable.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)


        'Copy general Data
        Select Case Me.MemoryVersion
            ' Versions 1 to 14 all share CopyDataOld, whose run-time gates handle the differences
            ' between them.
            Case 1 To 14

                CopyDataOld(data_direction)
                Return

            ' 16 is included here, so memory version 16 copies with CopyDataNew even though
            ' InitializeTable assigned it version9.
            Case 15 To 17
                CopyDataNew(data_direction)
                Return
            ' 18 and 19 match the version6 range set in InitializeTable.
            Case 18 To 19
                CopyDataTableVer6(data_direction)
                Return
            ' 20 and 21 match the version7 range.
            Case 20 To 21
                CopyDataTableVer7(data_direction)
                Return
            ' 22 and 23 match the version8 range.
            Case 22 To 23
                CopyDataTableVer8(data_direction)
                Return
            ' Everything else, including 0 and every value above 23, uses the newest layout.
            Case Else

                CopyDataTableVer9(data_direction)
                Return

        End Select

    End Sub

    ''' <summary>
    ''' Fixed layout with no WodReduce, CurvePoint, SpeedUnit or heat fields. It matches CopyDataOld
    ''' when all of that routine's gates are false.
    ''' </summary>
    Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.Reminder, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ThermostatTemperature, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        ' As in CopyDataOld, only the unit and ventilation block above follows data_direction.
        ' FeedCycleInCycle and everything after it are fixed to At_Reading.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)

        ' Only six fields are mirrored. The curve point, speed unit, heat and WodReduce fields are
        ' left untouched.
        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode

    End Sub

    ''' <summary>
    ''' Same as CopyDataVer1, plus CurvePoint appended after FeedByQuantity.
    ''' </summary>
    Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.Reminder, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ThermostatTemperature, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)

        ' CurvePoint is the only addition over CopyDataVer1, and it sits at the end of the
        ' sequence.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)

        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        ' The one extra mirrored value compared with CopyDataVer1.
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint

    End Sub

    ''' <summary>
    ''' Fixed layout with WodReduce third, and CurvePoint, SpeedUnit, HeatMode and HeatCycle all
    ''' present. It equals CopyDataOld's order when every gate except ExternalDevice's is true.
    ''' </summary>
    Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.Reminder, DalnoMex.DataDirection.At_Reading, intSize)
        ' WodReduce sits between Reminder and LevelControl here, the same place CopyDataOld puts
        ' it when its gate passes.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ThermostatTemperature, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        ' The heat fields come after SpeedUnit, and nothing follows them in this layout.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)

        ' SpeedUnit is mirrored first here. Order among these assignments does not matter, since
        ' each one reads the data object only.
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint

        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle
        m_sngWodReduce = m_objInstallationData.WodReduce
    End Sub

    ''' <summary>
    ''' Layout used for memory versions 15 to 17. Reminder and ThermostatTemperature are gone,
    ''' WodReduce moves to second place, initBirds is new, and two flags are appended after the heat
    ''' fields.
    ''' </summary>
    Sub CopyDataNew(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        ' WodReduce now follows ZeroPressure directly, and initBirds follows it, so every later
        ' field shifts compared with the older layouts.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.initBirds, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        ' Same eleven direction-following fields as before. In this layout they come right after
        ' LevelControl, because ThermostatTemperature is no longer present.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        ' SwitchChangeFlag and TempReminderFlag close this layout. Later layouts insert new fields
        ' in front of them, so these two stay last.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SwitchChangeFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TempReminderFlag, DalnoMex.DataDirection.At_Reading, intSize)


        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle
        m_sngWodReduce = m_objInstallationData.WodReduce
        ' From this routine on, FirstTunnelLevel and the two flags are also mirrored into
        ' base-class fields. The older routines leave them unset.
        m_intFirstTunnelLevel = m_objInstallationData.FirstTunnelLevel
        m_initBirds = m_objInstallationData.initBirds
        m_intSwitchChangeFlag = m_objInstallationData.SwitchChangeFlag
        m_intTempReminderFlag = m_objInstallationData.TempReminderFlag


    End Sub

    ''' <summary>
    ''' Same as CopyDataNew except that FeedScaleFlag is inserted after HeatCycle, ahead of the two
    ''' closing flags.
    ''' </summary>
    Sub CopyDataTableVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.initBirds, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        ' The new field goes before SwitchChangeFlag, so the two closing flags each move one place
        ' later.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedScaleFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SwitchChangeFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TempReminderFlag, DalnoMex.DataDirection.At_Reading, intSize)


        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        ' Same zero-is-False rule as FeedCycleInCycle. For example, a stored 3 gives True.
        m_boolIsFeedScale = IIf(CInt(m_objInstallationData.FeedScaleFlag) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle

        m_sngWodReduce = m_objInstallationData.WodReduce
        m_intFirstTunnelLevel = m_objInstallationData.FirstTunnelLevel
        m_initBirds = m_objInstallationData.initBirds
        m_intSwitchChangeFlag = m_objInstallationData.SwitchChangeFlag
        m_intTempReminderFlag = m_objInstallationData.TempReminderFlag

    End Sub

    ''' <summary>
    ''' Same as CopyDataTableVer6, plus FeedArea and EnableChill after FeedScaleFlag and before the
    ''' two closing flags.
    ''' </summary>
    Sub CopyDataTableVer7(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.initBirds, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedScaleFlag, DalnoMex.DataDirection.At_Reading, intSize)
        ' FeedArea and EnableChill are inserted in this order. Swapping them would swap which
        ' value lands in which field.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedArea, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EnableChill, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SwitchChangeFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TempReminderFlag, DalnoMex.DataDirection.At_Reading, intSize)


        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_boolIsFeedScale = IIf(CInt(m_objInstallationData.FeedScaleFlag) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle

        m_sngWodReduce = m_objInstallationData.WodReduce

        m_intFirstTunnelLevel = m_objInstallationData.FirstTunnelLevel
        m_initBirds = m_objInstallationData.initBirds
        m_intSwitchChangeFlag = m_objInstallationData.SwitchChangeFlag
        m_intTempReminderFlag = m_objInstallationData.TempReminderFlag
        ' FeedArea and EnableChill go straight into Boolean fields without the IIf zero test, so
        ' they rely on the language's implicit conversion.
        m_boolFeedArea = m_objInstallationData.FeedArea
        m_boolEnableChill = m_objInstallationData.EnableChill



    End Sub

    ''' <summary>
    ''' Same as CopyDataTableVer7, plus AdvanceFeed after EnableChill.
    ''' </summary>
    Sub CopyDataTableVer8(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.initBirds, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelector, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedScaleFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedArea, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EnableChill, DalnoMex.DataDirection.At_Reading, intSize)
        ' AdvanceFeed is the last new field before the two closing flags.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.AdvanceFeed, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SwitchChangeFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TempReminderFlag, DalnoMex.DataDirection.At_Reading, intSize)


        m_enumVentMode = m_objInstallationData.VentMode
        m_enumScaleMode = m_objInstallationData.ScaleMode
        m_enumCurveSelector = m_objInstallationData.CurveSelector
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_boolIsFeedScale = IIf(CInt(m_objInstallationData.FeedScaleFlag) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle

        m_sngWodReduce = m_objInstallationData.WodReduce

        m_intFirstTunnelLevel = m_objInstallationData.FirstTunnelLevel
        m_initBirds = m_objInstallationData.initBirds
        m_intSwitchChangeFlag = m_objInstallationData.SwitchChangeFlag
        m_intTempReminderFlag = m_objInstallationData.TempReminderFlag
        m_boolFeedArea = m_objInstallationData.FeedArea
        ' Mirrors AdvanceFeed into the base-class field as spelled there.
        m_boolAdvanecFeed = m_objInstallationData.AdvanceFeed
        m_boolEnableChill = m_objInstallationData.EnableChill

    End Sub

    ''' <summary>
    ''' Default layout for memory versions above 23 and for any unlisted value. The field positions
    ''' match CopyDataTableVer8, but the two slots after FeedCycleInCycle go to different
    ''' data-object members.
    ''' </summary>
    Sub CopyDataTableVer9(ByVal data_direction As DalnoMex.DataDirection)
        Dim intSize As Integer = 1

        'Copy general Data
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZeroPressure, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WodReduce, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.initBirds, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LevelControl, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TemperatureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.WeightUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.LengthUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CapacityUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.PressureUnit, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.VentMode, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.GrowingZone, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.MinimumVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.NaturalVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TunnelVentilation, data_direction, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EmptyHouseMode, data_direction, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedCycleInCycle, DalnoMex.DataDirection.At_Reading, intSize)
        ' These two slots sit where ScaleMode and CurveSelector sat in earlier layouts, but they
        ' fill ScaleModeBro and CurveSelectorBre instead.
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ScaleModeBro, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurveSelectorBre, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ZoneInletOpMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.ExtensionFirstCardNumber, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HistoryResolution, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FirstTunnelLevel, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedByQuantity, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.CurvePoint, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SpeedUnit, DalnoMex.DataDirection.At_Reading, intSize)

        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatMode, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.HeatCycle, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedScaleFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.FeedArea, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.EnableChill, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.AdvanceFeed, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.SwitchChangeFlag, DalnoMex.DataDirection.At_Reading, intSize)
        Utilities.ElementConverterA(conv_buf, m_objInstallationData.TempReminderFlag, DalnoMex.DataDirection.At_Reading, intSize)


        ' m_enumScaleMode and m_enumCurveSelector are not assigned in this routine and keep
        ' whatever value they held before. Their replacements are set at the end.
        m_enumVentMode = m_objInstallationData.VentMode
        m_boolFeedCycleInCycle = IIf(CInt(m_objInstallationData.FeedCycleInCycle) = 0, False, True)
        m_boolIsFeedScale = IIf(CInt(m_objInstallationData.FeedScaleFlag) = 0, False, True)
        m_enumLevelControl = m_objInstallationData.LevelControl
        m_enumZoneInletOpMode = m_objInstallationData.ZoneInletOpMode
        m_enumByWeightCurvePoint = m_objInstallationData.CurvePoint
        m_enumWinSpeedUnit = m_objInstallationData.SpeedUnit
        m_enumHeatMode = m_objInstallationData.HeatMode
        m_enumHeatCycle = m_objInstallationData.HeatCycle

        m_sngWodReduce = m_objInstallationData.WodReduce
        m_intFirstTunnelLevel = m_objInstallationData.FirstTunnelLevel
        m_initBirds = m_objInstallationData.initBirds
        m_intSwitchChangeFlag = m_objInstallationData.SwitchChangeFlag
        m_intTempReminderFlag = m_objInstallationData.TempReminderFlag
        m_boolFeedArea = m_objInstallationData.FeedArea
        m_boolAdvanecFeed = m_objInstallationData.AdvanceFeed
        m_boolEnableChill = m_objInstallationData.EnableChill
        ' These two mirror the fields read in place of CurveSelector and ScaleMode.
        m_enumCurveSelectorBre = m_objInstallationData.CurveSelectorBre
        m_enumScaleModeBro = m_objInstallationData.ScaleModeBro
        ' Only this routine mirrors FeedByQuantity, although every layout reads it into the data
        ' object.
        m_enumFeedByQuantity = m_objInstallationData.FeedByQuantity

    End Sub

End Class
