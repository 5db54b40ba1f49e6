' Fills a datagridTable with the standard-type cool pad, curtain and attic setting rows of the
' system parameters screen. Each method appends rows with AddRow and writes four columns per row:
' the localized label, the displayed value, a key string and the row index. Row position and list
' positions are shared through ByRef counters. header_rows_list, Decimal_rows and combo_rows
' record which rows are headers, decimal values or combo cells, so successive calls must receive
' the same counters to keep numbering continuous. UpdateCurtainSetInGridNewSTD can pass those
' counters on to UpdateZoneInletSetInGrid.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Update Grid"

    ''' <summary>
    ''' Appends one upper-cased cool pad header row and three value rows taken from
    ''' m_objSys_CoolPad, leaving row_num pointing past the last row written; combo_row_index is
    ''' passed through the signature but not read here.
    ''' </summary>
    Protected Sub UpdateCoolPadSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            ' The header's row number is stored at the next header_rows_list slot before row_num
            ' moves, so the list holds the header's own row index.
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Cool_Pad_Header").ToString.ToUpper
            ' Header rows get an empty value cell, and this call also advances row_num to the row
            ' added next.
            .Item(increase(row_num), 1, -1) = ""

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
            ' The "{0:0}" format shows the hysteresis with no decimals, so a stored 2.6 is
            ' displayed as "3".
            .Item(row_num, 1, -1) = String.Format("{0:0}", m_objSys_CoolPad.CoolHumHyst)
            ' Column 2 carries the same key string used for the label lookup, which ties each grid
            ' row back to its setting.
            .Item(row_num, 2, -1) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
            Dim varValue As Object = m_objSys_CoolPad.CoolFlushTime
            ' The flush time is stored as a number and displayed as time text through
            ' FromNumToTime.
            .Item(row_num, 1, -1) = FromNumToTime(varValue)
            .Item(row_num, 2, -1) = "Sys_CoolPad_Struct.Cool_Flush_Time"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
            .Item(row_num, 1, -1) = m_objSys_CoolPad.CoolFlushDuration
            .Item(row_num, 2, -1) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
            .Item(row_num, 3, -1) = increase(row_num)
        End With

    End Sub

    ''' <summary>
    ''' Builds the curtain and attic section for standard controllers. Curtain rows appear only for
    ''' memory versions 0 to 10, while the attic rows are always added. Values come from
    ''' m_objSys_VentAndCurtainLevels and m_objSys_VentAndCurtainLevelsNew.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainAtticSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            ' Any memory version outside 0 to 10 matches no case, so no curtain header or curtain
            ' rows are added and the attic header follows directly.
            Select Case m_intMemoryVersion
                Case 0 To 10
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .Item(row_num, 0, -1) = Language("Sys_Param_Curtains_Header")
                    .Item(increase(row_num), 1, -1) = ""

                    dg_table.AddRow()
                    .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Inlet2_Calib"), String)
                    .Item(row_num, 1, -1) = m_objSys_VentAndCurtainLevels.Inlet2Calib
                    .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
                    .Item(row_num, 3, -1) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Power_Up_Calib"), String)
                    ' The yes/no text is found by appending the stored value to the key prefix, so
                    ' PowerUpCalib = 1 looks up "PP_Yes_No1".
                    .Item(row_num, 1, -1) = Language("PP_Yes_No" & m_objSys_VentAndCurtainLevels.PowerUpCalib)
                    .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
                    ' Combo rows write row_num into column 3 without advancing it, because the
                    ' advance happens inside the define_grid_cell_combo call below.
                    .Item(row_num, 3, -1) = row_num
                    ' Registers the current row as a combo cell over list "PP_Yes_No" with highest
                    ' index 1, which gives two choices.
                    define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)
            End Select
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = CType(Language("Sys_Param_Attic_Header"), String).ToUpper
            .Item(increase(row_num), 1, -1) = ""

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD"), String)
            ' Temperatures go through TempToView for display, and the row is then added to
            ' Decimal_rows at the next Decimal_row_index slot.
            .Item(row_num, 1, -1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMinTemp, False)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMinTemp_STD"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD"), String)
            .Item(row_num, 1, -1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp, False)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMaxTemp_STD"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Attic_From_Time_STD"), String)
            .Item(row_num, 1, -1) = FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticFromTime)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_From_Time_STD"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Attic_To_Time_STD"), String)
            .Item(row_num, 1, -1) = FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticToTime)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_To_Time_STD"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"), String)
            ' AtticStopFanNew is used as an index into m_listFans, so the displayed text is the
            ' fan entry at that position.
            .Item(row_num, 1, -1) = m_listFans.Item(m_objSys_VentAndCurtainLevelsNew.AtticStopFanNew)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
            .Item(row_num, 3, -1) = row_num
            ' The combo's upper bound is m_listFans.Count - 1, which matches the last valid index
            ' used on the line above; for example, five fans give indices 0 to 4.
            define_grid_cell_combo(increase(row_num), m_listFans.Count - 1, "Attic_Stop_Fan_New", combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"), String)
            .Item(row_num, 1, -1) = m_listFans.Item(m_objSys_VentAndCurtainLevelsNew.AtticStopFanNew)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), m_listFans.Count - 1, "Attic_Stop_Fan_New", combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = CType(Language("Sys_Param_Attic_Header"), String).ToUpper
            .Item(increase(row_num), 1, -1) = ""

            dg_table.AddRow()
            .Item(row_num, 0, -1) = CType(Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD"), String)
            .Item(row_num, 1, -1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMinTemp, False)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMinTemp_STD"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

        End With

    End Sub

    ''' <summary>
    ''' Builds the newer standard curtain section from m_objSysSTD_Curtain and the attic section
    ''' from m_objSys_VentAndCurtainLevelsTableVer5. It ends by appending zone inlet rows only for
    ''' RCS and RCSPlus controllers.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridNewSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Curtains_Header")
            .Item(increase(row_num), 1, -1) = ""

            dg_table.AddRow()
            ' The label key and the key written to column 2 are the same string, here
            ' "m_structCurtain.MinPosition".
            .Item(row_num, 0, -1) = Language("m_structCurtain.MinPosition")
            .Item(row_num, 1, -1) = m_objSysSTD_Curtain.MinPosition
            .Item(row_num, 2, -1) = "m_structCurtain.MinPosition"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("m_structCurtain.StepsDelay")
            .Item(row_num, 1, -1) = m_objSysSTD_Curtain.StepsDelay
            .Item(row_num, 2, -1) = "m_structCurtain.StepsDelay"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("m_structCurtain.StepSizePercent")
            .Item(row_num, 1, -1) = m_objSysSTD_Curtain.StepSizePercent
            .Item(row_num, 2, -1) = "m_structCurtain.StepSizePercent"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = CType(Language("Sys_Param_Attic_Header"), String).ToUpper
            .Item(increase(row_num), 1, -1) = ""

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
            ' Attic values in this method are read from the Ver5 table object, not from the
            ' objects used by UpdateCurtainAtticSetInGridForSTD.
            .Item(row_num, 1, -1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer5.AtticMinTemp, False)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
            .Item(row_num, 1, -1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer5.AtticMaxTemp, False)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
            .Item(row_num, 1, -1) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer5.AtticFromTime)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
            .Item(row_num, 1, -1) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer5.AtticToTime)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            .Item(row_num, 3, -1) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")
            ' The stop fan setting is shown as the entry of m_listTunnelFan at the stored index.
            .Item(row_num, 1, -1) = m_listTunnelFan.Item(m_objSys_VentAndCurtainLevelsTableVer5.AtticStopFanNew)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
            .Item(row_num, 3, -1) = row_num
            ' The combo size is computed from the two fan groups: for example, 4 exhaust fans plus
            ' 6 tunnel fans plus 1 gives 11. The sum is cast to Short before being passed.
            define_grid_cell_combo(increase(row_num), _
                                    CType(m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output), Short) + 1, _
                                    "PressureTunnel", combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CurtainsSetup_Struct.Temp_Choice")
            ' TempChoice indexes m_strListTempChoice, and the combo below uses highest index 1,
            ' which allows two options.
            .Item(row_num, 1, -1) = m_strListTempChoice.Item(m_objSys_VentAndCurtainLevelsTableVer5.TempChoice)
            .Item(row_num, 2, -1) = "Sys_CurtainsSetup_Struct.Temp_Choice"
            .Item(row_num, 3, -1) = row_num

            define_grid_cell_combo(increase(row_num), 1, "TempChoice", combo_rows, Nothing, Nothing)

            ' Only RCS and RCSPlus controllers get zone inlet rows. The same ByRef counters are
            ' passed on so that those rows continue numbering after the temp choice row.
            If Me.m_enumPlatinumType = ControllerType.RCS Or Me.m_enumPlatinumType = ControllerType.RCSPlus Then
                UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If

        End With
    End Sub

#End Region

End Class
