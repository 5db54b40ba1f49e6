' Fills the natural-ventilation and per-curtain sections of the settings grid, then hands the grid
' and display to a chain of per-section update routines. The two Add methods share row-counter
' state with the rest of the class. Each appended row gets a label in column 0, a display value in
' column 1, a key string in column 2 and the running row counter in column 3.
' Temperature-difference rows are also recorded in Decimal_rows, and section headers in
' header_rows_list. UpdateStruct chooses some updaters by table version, controller type and minor
' version, then runs the rest in a fixed order and logs any exception instead of rethrowing it.
Option Strict Off
Imports Velvono.Smart.DeviceManager
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class Settings
    Inherits cSmartTable


    ''' <summary>
    ''' Adds eleven rows for one curtain, but only when m_enumAllowNatural is 1; for any other value
    ''' the grid and counters are left untouched. Each row writes at m_intRowIndex right after
    ''' AddRow, so on entry the counter must equal the index of the row AddRow creates. The key
    ''' suffix is one-based: CurtainNumber 0 gives "CurtainSetting.OpenDiff#1".
    ''' </summary>
    Private Sub AddCurtainsNaturalSetting(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains)
        If m_enumAllowNatural = 1 Then
            dg_table.AddRow()
            ' Diff rows are shown through DiffToView, and their index is stored in Decimal_rows
            ' before column 3 is written. That order matters because column 3 passes m_intRowIndex
            ' through increase, and the next row is then addressed through that same counter.
            dg_table(m_intRowIndex, 0) = Language("SM_Open") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.CurtainSetting(CurtainNumber).OpenDiff)
            dg_table(m_intRowIndex, 2) = "CurtainSetting.OpenDiff#" & CInt(CurtainNumber + 1)
            ' The insert position comes from m_intDecimalRowIndex passed through increase, so diff
            ' rows from every section go into Decimal_rows in the order they are added.
            Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Close") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.CurtainSetting(CurtainNumber).CloseDiff)
            dg_table(m_intRowIndex, 2) = "CurtainSetting.CloseDiff#" & CInt(CurtainNumber + 1)
            Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' From Delay onward the curtain values are written as stored, without DiffToView, and
            ' none of these rows enter Decimal_rows.
            dg_table(m_intRowIndex, 0) = Language("SM_Delay") & Utilities.CHR_SPACE & m_strSec
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).delay
            dg_table(m_intRowIndex, 2) = "CurtainSetting.delay#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & Utilities.CHR_SPACE & Language("SM_Open")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).MinOpen
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinOpen#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & Utilities.CHR_SPACE & Language("SM_Open")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).MaxOpen
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MaxOpen#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Step")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Step_Size
            dg_table(m_intRowIndex, 2) = "CurtainSetting.Step_Size#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' Wind direction is split into a From row and a To row, each with its own key, so both
            ' ends of the range appear as separate editable cells.
            dg_table(m_intRowIndex, 0) = Language("SM_WindDirection") & Utilities.CHR_SPACE & Language("SM_From")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).WindDirFrom
            dg_table(m_intRowIndex, 2) = "CurtainSetting.WindDirFrom#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_WindDirection") & Utilities.CHR_SPACE & Language("SM_To")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).WindDirTo
            dg_table(m_intRowIndex, 2) = "CurtainSetting.WindDirTo#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Close") & Utilities.CHR_SPACE & Language("SM_WindSpeed")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).CloseWindSpeed
            dg_table(m_intRowIndex, 2) = "CurtainSetting.CloseWindSpeed#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' The two minimum-open wind-speed rows differ only in the In/Out label word and in the
            ' structure field named in the key.
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & Utilities.CHR_SPACE & Language("SM_Open") & Utilities.CHR_SPACE & Language("SM_In") & Utilities.CHR_SPACE & Language("SM_Direction")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).MinOpenWindSpeedIn
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinOpenWindSpeedIn#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & Utilities.CHR_SPACE & Language("SM_Open") & Utilities.CHR_SPACE & Language("SM_Out") & Utilities.CHR_SPACE & Language("SM_Direction")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).MinOpenWindSpeedOut
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinOpenWindSpeedOut#" & CInt(CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Adds a header plus eleven rows, only when a CURTAIN_OPEN device group exists and
    ''' m_enumAllowNatural is 1; if either check fails, nothing is added.
    ''' </summary>
    Private Sub AddNaturalSetting(ByRef dg_table As datagridTable)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.CURTAIN_OPEN) Then
            If m_enumAllowNatural = 1 Then

                dg_table.AddRow()
                ' The header index goes into header_rows_list, and only column 0 is filled, with
                ' upper-cased text. The counter passes through increase inside the row argument
                ' itself, because this row has no column 3 to carry it.
                header_rows_list.Insert(CInt(increase(m_intHeaderRowIndex)), m_intRowIndex)
                dg_table(increase(m_intRowIndex), 0) = CStr(Language("SM_Natural")).ToUpper

                dg_table.AddRow()
                ' These keys have no "#n" suffix because NaturalSeeting is a single structure,
                ' unlike the per-curtain CurtainSetting array.
                dg_table(m_intRowIndex, 0) = Language("SM_From") & Utilities.CHR_SPACE & Language("SM_Day")
                dg_table(m_intRowIndex, 1) = m_structSettings.NaturalSeeting.FromDay
                dg_table(m_intRowIndex, 2) = "Natural.FromDay"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_To") & Utilities.CHR_SPACE & Language("SM_Day")
                dg_table(m_intRowIndex, 1) = m_structSettings.NaturalSeeting.ToDay
                dg_table(m_intRowIndex, 2) = "Natural.ToDay"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_From") & Utilities.CHR_SPACE & Language("SM_Time")
                ' FromTime and ToTime are held as numbers and turned into display text with
                ' FromNumToTime.
                dg_table(m_intRowIndex, 1) = FromNumToTime(m_structSettings.NaturalSeeting.FromTime)
                dg_table(m_intRowIndex, 2) = "Natural.FromTime"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_To") & Utilities.CHR_SPACE & Language("SM_Time")
                dg_table(m_intRowIndex, 1) = FromNumToTime(m_structSettings.NaturalSeeting.ToTime)
                dg_table(m_intRowIndex, 2) = "Natural.ToTime"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                ' The five rows from here through TemperatureBand are shown via DiffToView and
                ' entered in Decimal_rows. The two wind-speed rows after them are not.
                dg_table(m_intRowIndex, 0) = Language("SM_Lo") & Utilities.CHR_SPACE & Language("SM_Temperature") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
                dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.NaturalSeeting.LoTemperatureDiff)
                dg_table(m_intRowIndex, 2) = "Natural.LoTemperatureDiff"
                Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_High") & Utilities.CHR_SPACE & Language("SM_Temperature") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
                dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.NaturalSeeting.HiTemperatureDiff)
                dg_table(m_intRowIndex, 2) = "Natural.HiTemperatureDiff"
                Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_Lo") & Utilities.CHR_SPACE & Language("SM_Out") & Utilities.CHR_SPACE & Language("SM_Temperature") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
                dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.NaturalSeeting.LoOutTemperatureDiff)
                dg_table(m_intRowIndex, 2) = "Natural.LoOutTemperatureDiff"
                Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_High") & Utilities.CHR_SPACE & Language("SM_Out") & Utilities.CHR_SPACE & Language("SM_Temperature") & Utilities.CHR_SPACE & Language("SM_Diff") & Utilities.CHR_SPACE & m_strDegree
                dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.NaturalSeeting.HiOutTemperatureDiff)
                dg_table(m_intRowIndex, 2) = "Natural.HiOutTemperatureDiff"
                Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & Utilities.CHR_SPACE & Language("SM_Band") & Utilities.CHR_SPACE & m_strDegree
                dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.NaturalSeeting.TemperatureBand)
                dg_table(m_intRowIndex, 2) = "Natural.TemperatureBand"
                Decimal_rows.Insert(CInt(increase(m_intDecimalRowIndex)), m_intRowIndex)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                ' Both wind-speed values are written exactly as stored, with no conversion.
                dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & Utilities.CHR_SPACE & Language("SM_WindSpeed") & Utilities.CHR_SPACE & Language("SM_Enter")
                dg_table(m_intRowIndex, 1) = m_structSettings.NaturalSeeting.MaxWindSpeedEnter
                dg_table(m_intRowIndex, 2) = "Natural.MaxWindSpeedEnter"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_Exit") & Utilities.CHR_SPACE & Language("SM_WindSpeed")
                dg_table(m_intRowIndex, 1) = m_structSettings.NaturalSeeting.ExitWindSpeed
                dg_table(m_intRowIndex, 2) = "Natural.ExitWindSpeed"
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            End If
        End If
    End Sub

    ''' <summary>
    ''' AbortTransmit is passed by reference into every step, so any step can change it, and the
    ''' caller sees its value after the last step that ran.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Table version 1 always uses the plain TRIAC and variable-fan updaters, whatever the
            ' smart type. Later versions choose the BySpeed updaters only for Smart2, Smart2plus
            ' and SmartVariFan.
            Select Case Table_Version
                Case 1
                    UpdateTRIACStruct(dg_table, dg_display, AbortTransmit)
                    UpdateVarFanStruct(dg_table, dg_display, AbortTransmit)
                Case Else
                    Select Case m_enumSmartType
                        Case DalnoMex.SmartType.Smart2, _
                            DalnoMex.SmartType.Smart2plus, _
                            DalnoMex.SmartType.SmartVariFan
                            UpdateTRIACStructBySpeed(dg_table, dg_display, AbortTransmit)
                            UpdateVarFanStructBySpeed(dg_table, dg_display, AbortTransmit)
                            ' For example, with Table_Version 2, Smart2, ControllerVersionMinor 6
                            ' and m_boolIsTriac False, the TRIAC, VarFan and VarFan2 BySpeed
                            ' updaters all run. With minor version 5, or on a TRIAC controller,
                            ' the VarFan2 call is skipped.
                            If ControllerVersionMinor >= 6 And Not m_boolIsTriac Then
                                UpdateVarFan2StructBySpeed(dg_table, dg_display, AbortTransmit)
                            End If
                        Case Else
                            UpdateTRIACStruct(dg_table, dg_display, AbortTransmit)
                            UpdateVarFanStruct(dg_table, dg_display, AbortTransmit)
                    End Select
            End Select

            ' These eight updaters run for every version and type, in this fixed order, after the
            ' fan updaters chosen above.
            UpdateInletStruct(dg_table, dg_display, AbortTransmit)
            UpdateVarHeatStruct(dg_table, dg_display, AbortTransmit)
            UpdateFloorHeatStruct(dg_table, dg_display, AbortTransmit)
            UpdateRoomHeatStruct(dg_table, dg_display, AbortTransmit)
            UpdateMVFanStruct(dg_table, dg_display, AbortTransmit)
            UpdateTimerStruct(dg_table, dg_display, AbortTransmit)
            UpdateCoolingStruct(dg_table, dg_display, AbortTransmit)
            UpdateOnOffFavStruct(dg_table, dg_display, AbortTransmit)
            ' Versions 1 and 2 use UpdateCurtainStruct. Every other Table_Version value, including
            ' 0 and anything above 3, falls through to UpdateCurtainStructVer3.
            Select Case Table_Version
                Case 1, 2
                    UpdateCurtainStruct(dg_table, dg_display, AbortTransmit)
                Case Else
                    UpdateCurtainStructVer3(dg_table, dg_display, AbortTransmit)
            End Select

            ' Natural and light updates always come last, so an exception in any earlier step
            ' means they do not run.
            UpdateNaturalStruct(dg_table, dg_display, AbortTransmit)
            UpdateLightStruct(dg_table, dg_display, AbortTransmit)

        Catch ex As Exception
            ' An exception in any step ends the remaining steps. It is written out with the
            ' controller and table command IDs and is not rethrown, so the caller returns
            ' normally, and any sections updated before the failure keep their changes.
            WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try
    End Sub

End Class
