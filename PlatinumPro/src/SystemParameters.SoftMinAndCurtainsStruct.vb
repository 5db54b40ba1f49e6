' Copies values the user edited in grid tables into the class's parameter structures, converting
' each cell to the byte, short, transmitted-temperature or time-number form the structure field
' holds. Most values are found by row name in the grid table. Choice values are instead read from
' column 1 of the display grid, at the row number the table reports for that name. The curtains
' routine uses the memory version to pick which structure object to fill. The platinum type then
' decides which optional fields are written and whether the zone inlet structure is also updated.
Option Strict Off
Option Explicit On

Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    '***************************************************************
    'Purpose:   Update structure with soft min set point
    'Inputs:    Datagrid
    'Outputs:   none
    '***************************************************************
    Protected Sub UpdateSoftMinSetPoint(ByRef dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' The grid value is converted to Single and passed through DiffToTransmit, so the grid
        ' holds the displayed difference and the structure holds the transmitted form. A
        ' non-numeric cell makes CSng throw before anything is stored.
        m_objSys_SoftMinMaxLevel.m_StructMinMaxLevel.Soft_Diff = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Soft_Diff")))
        ' Temp_Choice comes from column 1 of the display grid, at the row number found in the
        ' table grid. Both grids must therefore keep the same row order. CByte throws if the value
        ' falls outside 0 to 255.
        m_objSys_SoftMinMaxLevel.m_StructMinMaxLevel.Temp_Choice = CByte(dg_display.Item(CInt(Utilities.GetRowNumFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Temp_Choice")), 1))
    End Sub

    '***************************************************************
    'Purpose:   Update structure with curtains setup table
    'Inputs:    Datagrid
    'Outputs:   none
    '***************************************************************
    Protected Overridable Sub UpdateCurtainsStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' The memory version picks the target object. Versions 1 to 16 write
        ' m_objSys_VentAndCurtainLevels, 17 writes the New object and 18 to 23 write TableVer5.
        ' Every other value, including 0, negatives and anything above 23, writes TableVer7.
        ' Objects that are not selected keep whatever they held before.
        Select Case m_intMemoryVersion
            Case 1 To 10
                ' Only versions 1 to 10 write CurtainStep, Inlet2Calib and PowerUpCalib from this
                ' grid.
                m_objSys_VentAndCurtainLevels.CurtainStep = CByte(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TunnelCurtain_Step")) 'SysParVer1_Curts_TS
                ' The stop-fan value is skipped for ePTC87 and ePTC90 in this range. Those two
                ' types go through UpdateZoneInletStruct at the end of the method.
                If m_enumPlatinumType <> PlatinumTypes.ePTC87 And (m_enumPlatinumType <> PlatinumTypes.ePTC90) Then _
                    m_objSys_VentAndCurtainLevels.TRCurtStopFan = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"))
                m_objSys_VentAndCurtainLevels.Inlet2Day = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")) 'SysParVer1_Zone_2Day
                ' In this range the inlet 2 level is converted with CByte, while versions 11 to 23
                ' use CShort. A value of 300 therefore throws here but is accepted in the later
                ' ranges.
                m_objSys_VentAndCurtainLevels.Inlet2Level = CByte(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level")) 'SysParVer1_Zones_Leve1_2
                m_objSys_VentAndCurtainLevels.Inlet2Calib = CByte(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Calib")) 'SysParVer1_Zone_Calib_2
                ' Read from column 1 of the display grid in the same way as Temp_Choice in
                ' UpdateSoftMinSetPoint.
                m_objSys_VentAndCurtainLevels.PowerUpCalib = CByte(dg_display.Item(CInt(Utilities.GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib")), 1)) 'SysParVer1_Curts_PowCal
                m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))) 'SysParVer1_Atti_Min_Temp
                m_objSys_VentAndCurtainLevels.AtticToLevel = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")) 'SysParVer1_Atti_Level
                ' The cell is taken as text and turned into a number by FromTimeToNum, so the row
                ' must hold a time string in the form that helper accepts.
                m_objSys_VentAndCurtainLevels.AtticFromTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))) 'SysParVer1_Atti_Start
                m_objSys_VentAndCurtainLevels.AtticToTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))) 'SysParVer1_Atti_Stop
                ' In versions 1 to 10 the MaxTempForAttic row is stored in a field of the same
                ' name. Versions 11 and later store the same row in AtticMaxTemp.
                m_objSys_VentAndCurtainLevels.MaxTempForAttic = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))) 'SysParver1_Atti_Max_Temp

            Case 11 To 16
                ' Unlike versions 1 to 10, this range writes the stop-fan value for every platinum
                ' type, ePTC87 and ePTC90 included.
                m_objSys_VentAndCurtainLevels.TRCurtStopFan = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"))
                m_objSys_VentAndCurtainLevels.Inlet2Day = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")) 'SysParVer1_Zone_2Day
                m_objSys_VentAndCurtainLevels.Inlet2Level = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level")) 'SysParVer1_Zones_Leve1_2

                m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))) 'SysParVer1_Atti_Min_Temp
                m_objSys_VentAndCurtainLevels.AtticToLevel = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")) 'SysParVer1_Atti_Level
                m_objSys_VentAndCurtainLevels.AtticFromTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))) 'SysParVer1_Atti_Start
                m_objSys_VentAndCurtainLevels.AtticToTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))) 'SysParVer1_Atti_Stop
                m_objSys_VentAndCurtainLevels.AtticMaxTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))) 'SysParver1_Atti_Max_Temp

            ' Version 17 fills only the inlet 2 and attic fields. There are no curtain step,
            ' calibration or stop-fan values.
            Case 17
                m_objSys_VentAndCurtainLevelsNew.Inlet2Day = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")) 'SysParVer1_Zone_2Day
                m_objSys_VentAndCurtainLevelsNew.Inlet2Level = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level")) 'SysParVer1_Zones_Leve1_2

                m_objSys_VentAndCurtainLevelsNew.AtticMinTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))) 'SysParVer1_Atti_Min_Temp
                m_objSys_VentAndCurtainLevelsNew.AtticToLevel = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")) 'SysParVer1_Atti_Level
                m_objSys_VentAndCurtainLevelsNew.AtticFromTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))) 'SysParVer1_Atti_Start
                m_objSys_VentAndCurtainLevelsNew.AtticToTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))) 'SysParVer1_Atti_Stop
                m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))) 'SysParver1_Atti_Max_Temp

            ' The same seven grid rows as version 17, written into the TableVer5 object. Each
            ' assignment stands alone, so the order of the lines does not matter.
            Case 18 To 23
                m_objSys_VentAndCurtainLevelsTableVer5.AtticMinTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))) 'SysParVer1_Atti_Min_Temp
                m_objSys_VentAndCurtainLevelsTableVer5.AtticToLevel = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")) 'SysParVer1_Atti_Level
                m_objSys_VentAndCurtainLevelsTableVer5.AtticFromTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))) 'SysParVer1_Atti_Start
                m_objSys_VentAndCurtainLevelsTableVer5.AtticToTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))) 'SysParVer1_Atti_Stop
                m_objSys_VentAndCurtainLevelsTableVer5.AtticMaxTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))) 'SysParver1_Atti_Max_Temp
                m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Day = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")) 'SysParVer1_Zone_2Day
                m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Level = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level")) 'SysParVer1_Zones_Leve1_2

            Case Else
                ' The attic fields match the earlier versions. Inlet data in this object is stored
                ' as indexed entries rather than single values.
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))) 'SysParVer1_Atti_Min_Temp
                m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel = CShort(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")) 'SysParVer1_Atti_Level
                m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))) 'SysParVer1_Atti_Start
                m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))) 'SysParVer1_Atti_Stop
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))) 'SysParver1_Atti_Max_Temp

                ' The listed types fill three day and level pairs, at indices 0 to 2, from the
                ' second, third and fourth curtain rows. All other types fill only index 0,
                ' leaving indices 1 and 2 unchanged. These rows are looked up by SysParVer7_ names
                ' rather than by structure path.
                Select Case m_enumPlatinumType
                    Case PlatinumTypes.ePTC929, PlatinumTypes.ePTC91A, PlatinumTypes.ePTC91G, PlatinumTypes.ePTC92, PlatinumTypes.ePTC92A, PlatinumTypes.ePTC92D, PlatinumTypes.ePTC92S, PlatinumTypes.ePTC92Se
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0) = CShort(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecDay"))
                        ' Levels in this object are converted with CByte, so a grid value above
                        ' 255 throws.
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(0) = CByte(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecLevel"))
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(1) = CShort(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ThirdDay"))
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(1) = CByte(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ThirdLevel"))
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(2) = CShort(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ForthDay"))
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(2) = CByte(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_ForthLevel"))
                    Case Else
                        ' Only the second-stage pair is read for these types, so the third and
                        ' fourth grid rows need not exist.
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0) = CShort(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecDay"))
                        m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Level(0) = CByte(Utilities.GetValueFromGridByName(dg_table, "SysParVer7_Curts_SecLevel"))
                End Select
        End Select

        ' This runs after the version-specific branch, whatever the memory version, so ePTC87 and
        ' ePTC90 always get their zone inlet structure updated from the same two grids.
        If m_enumPlatinumType = PlatinumTypes.ePTC87 Or m_enumPlatinumType = PlatinumTypes.ePTC90 Then
            UpdateZoneInletStruct(dg_table, dg_display)
        End If
    End Sub

    '***************************************************************
    'Purpose:   Update structure with Curtain calibration table
    'Inputs:    Datagrid
    'Outputs:   none
    '***************************************************************
    Protected Sub UpdateCurtainCalibrationStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' The calibration structure is filled the same way for every memory version and platinum
        ' type. Both times pass through FromTimeToNum.
        m_objSysCurtainCalibration.From_Time = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_structCurtainCalibration.FromTime")))
        m_objSysCurtainCalibration.To_Time = Utilities.FromTimeToNum(CStr(Utilities.GetValueFromGridByName(dg_table, "Sys_structCurtainCalibration.ToTime")))
        m_objSysCurtainCalibration.Curtain_Step = CByte(Utilities.GetValueFromGridByName(dg_table, "Sys_structCurtainCalibration.CurtainStep"))
        ' Read from column 1 of the display grid at the table's row number, as with the other
        ' choice values.
        m_objSysCurtainCalibration.Power_Up_Calib = CByte(dg_display.Item(CInt(Utilities.GetRowNumFromGridByName(dg_table, "Sys_structCurtainCalibration.PowerUpCalib")), 1))
        m_objSysCurtainCalibration.Prox2_Edge = CByte(Utilities.GetValueFromGridByName(dg_table, "Sys_structCurtainCalibration.Prox2Edge"))
        ' The temperature is converted to Single and passed through TempToTransmit before being
        ' stored, as the attic temperatures are.
        m_objSysCurtainCalibration.Close_Below_Out_Temp = TempToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "Sys_structCurtainCalibration.CloseBelowOutTemp")))
    End Sub
End Class
