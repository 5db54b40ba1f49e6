' Builds the standard-mode rows of the system-parameters grid for alarm, fogger and variable-speed
' settings, and sends UpdateStruct to the update routine that fits the controller's memory
' version, type and vent mode. Each grid builder adds an upper-cased header row, recorded in
' header_rows_list, then one row per setting. All builders share row_num and the index counters
' passed ByRef, so a later builder continues where an earlier one stopped. Cells follow one
' layout: column 0 holds the translated label, 1 the value, 2 the setting key and 3 the row
' number.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports DalnoMex
Imports SolnoLio
Imports ControllerConfiguration

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Alarm section: the Advanced row shows AlarmMode as a PP_Yes_No text and is then registered
    ''' as a combo cell in column 1 using the same PP_Yes_No list, so the shown text must match one
    ''' of that list's entries.
    ''' </summary>
    Protected Overridable Sub UpdateAlarmSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .m_data(row_num, 0) = CStr(Language("Sys_Param_Alarm_Header")).ToUpper
            .m_data(increase(row_num), 1) = ""

            dg_table.AddRow()
            .m_data(row_num, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
            .m_data(row_num, 1) = Language("PP_Yes_No" + CStr(m_objSys_Alarm_Setting.AlarmMode))
            .m_data(row_num, 2) = "Sys_Alarm_Setting_Struct.Advanced"
            .m_data(row_num, 3) = row_num
            Call define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)
        End With

    End Sub
    ''' <summary>
    ''' Fogger section: a single row holds the humidity hysteresis, taken directly from m_floatBand
    ''' with no combo or decimal registration, so the cell shows the value exactly as stored.
    ''' </summary>
    Protected Sub UpdateFoggersSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .m_data(row_num, 0) = CStr(Language("Sys_Param_Foggers_Header")).ToUpper
            .m_data(increase(row_num), 1) = ""

            dg_table.AddRow()
            .m_data(row_num, 0) = Language("Sys_Foggers_Struct.Foog_Hum_Hyst")
            .m_data(row_num, 1) = m_objSys_STDFoggers.m_floatBand
            .m_data(row_num, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"
            .m_data(row_num, 3) = increase(row_num)
        End With

    End Sub
    Protected Overridable Sub UpdateVSpeedSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)


        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .m_data(row_num, 0) = CStr(Language("Sys_Param_V_Speed_Header")).ToUpper
            .m_data(increase(row_num), 1) = ""


            dg_table.AddRow()
            .m_data(row_num, 0) = Language("Sys_SpeedFan_struct.MV_Off")
            ' MV_Off passes through DiffToView and its row is added to Decimal_rows, while MV_Day
            ' below is written as stored without either step.
            .m_data(row_num, 1) = DiffToView(m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off)
            .m_data(row_num, 2) = "Sys_SpeedFan_struct.MV_Off"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .m_data(row_num, 3) = increase(row_num)


            dg_table.AddRow()
            .m_data(row_num, 0) = Language("Sys_SpeedFan_struct.MV_Day")
            .m_data(row_num, 1) = m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day
            .m_data(row_num, 2) = "Sys_SpeedFan_struct.MV_Day"
            .m_data(row_num, 3) = increase(row_num)
        End With

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Memory versions 0 to 7 look only at vent mode: 0 picks the precision update and any
        ' other value picks the standard one, whatever the controller type.
        Select Case Me.m_intMemoryVersion
            Case 0 To 7
                If Me.m_enumVentMode = 0 Then
                    UpdateStructPrecision(dg_table, dg_display)
                Else
                    UpdateStructStandard(dg_table, dg_display)
                End If
            Case Else

                ' For any other memory version the controller type is checked first, so Pig_450
                ' and Pig_900 always use the pig update. For example, a Breeder_Master_PRC in
                ' Precision mode goes to UpdateStructPrecisionBreeder, and any other type in a
                ' non-Precision mode gets the standard update.
                Select Case Me.m_enumPlatinumType
                    Case ControllerType.Pig_450, ControllerType.Pig_900
                        UpdateStructPigs(dg_table, dg_display)
                    Case Else
                        If Me.m_enumVentMode = DalnoMex.VentMode.Precision Then
                            If Me.m_enumPlatinumType = ControllerType.Breeder_Slave_PRC Or Me.m_enumPlatinumType = ControllerType.Breeder_Master_PRC Then
                                UpdateStructPrecisionBreeder(dg_table, dg_display)
                            Else
                                UpdateStructPrecision(dg_table, dg_display)
                            End If
                        Else
                            UpdateStructStandard(dg_table, dg_display)
                        End If
                End Select
        End Select

    End Sub

End Class
