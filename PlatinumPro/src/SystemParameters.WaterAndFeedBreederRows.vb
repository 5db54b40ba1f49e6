' Adds to the partial SystemParameters class a step that writes the breeder water-and-feed
' settings into a shared grid as sections, each under an uppercase header row. The method reads
' values from m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder and writes each row's label, display
' value and key into the grid. It records header row positions in header_rows_list and the one
' decimal row in Decimal_rows. m_intMemoryVersion and m_objProgramSetup.AdvanceFeed decide which
' label texts are used and whether the auger section appears. Row and list counters are passed by
' reference, so the caller resumes placing rows where this block ends.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The grid and counters are ByRef, so the caller sees the counters after this block. Versions
    ''' 0 to 21 add 5 header rows and 13 data rows, 18 in all. Later versions add the same 18 when
    ''' AdvanceFeed is False, or 15 (4 headers, 11 data rows) when it is True.
    ''' </summary>
    Protected Sub UpdateWaterAndFeedBreederSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            ' A header row's number is recorded in header_rows_list at the slot that
            ' increase(header_row_index) returns. Other code can then find and style header rows
            ' by row number, so this insert must happen before the call on row_num moves on.
            header_rows_list.Insert(increase(header_row_index), row_num)
            ' Header rows fill only column 0, with the localized title uppercased. Columns 1 to 3
            ' stay empty, unlike data rows.
            .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderTaget").ToString().ToUpper()
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.TargetFrom")
            ' Data rows share one column layout. Column 0 holds the localized label and column 1
            ' the shown value. Column 2 holds the key string, which is the same key used for the
            ' label lookup. Column 3 gets whatever increase(row_num) returns.
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.TargetFrom)
            .item(row_num, 2) = "WaterAndFeedBreeder.TargetFrom"
            .item(row_num, 3) = increase(row_num)
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.TargetTo")
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.TargetTo)
            .item(row_num, 2) = "WaterAndFeedBreeder.TargetTo"
            .item(row_num, 3) = increase(row_num)
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.TargetOffset")
            ' The offset goes through DiffToView, while the from and to times above go through
            ' FromNumToTime.
            .item(row_num, 1) = DiffToView(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.TargetOffset)
            .item(row_num, 2) = "WaterAndFeedBreeder.TargetOffset"
            ' Only the offset row is recorded in Decimal_rows, through the same pattern as header
            ' rows. It must be inserted while row_num still names this row, before the call on the
            ' next line.
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .item(row_num, 3) = increase(row_num)


            ' The feed line section has two down/up pairs. All four values are shown as times
            ' through FromNumToTime.
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderFeedLine").ToString().ToUpper()
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.LineDown1")
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.LineDown1)
            .item(row_num, 2) = "WaterAndFeedBreeder.LineDown1"
            .item(row_num, 3) = increase(row_num)
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.LineUp1")
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.LineUp1)
            .item(row_num, 2) = "WaterAndFeedBreeder.LineUp1"
            .item(row_num, 3) = increase(row_num)
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.LineDown2")
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.LineDown2)
            .item(row_num, 2) = "WaterAndFeedBreeder.LineDown2"
            .item(row_num, 3) = increase(row_num)
            .AddRow()
            .item(row_num, 0) = Language("WaterAndFeedBreeder.LineUp2")
            .item(row_num, 1) = FromNumToTime(m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.LineUp2)
            .item(row_num, 2) = "WaterAndFeedBreeder.LineUp2"
            .item(row_num, 3) = increase(row_num)

            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderWaterCycle").ToString().ToUpper()
            ' Only the label keys and the auger section depend on memory version. Both branches
            ' show the same cycle fields, raw and without conversion.
            Select Case m_intMemoryVersion
                ' Versions 0 through 21 use the plain label keys and always include the auger
                ' section. A negative version falls through to Case Else.
                Case 0 To 21
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOn")
                    ' Cycle on and off values go into column 1 exactly as stored, with no time or
                    ' decimal conversion.
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.WaterCycleOn
                    .item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOn"
                    .item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOff")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.WaterCycleOff
                    .item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOff"
                    .item(row_num, 3) = increase(row_num)

                    .AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderFeederCycle").ToString().ToUpper()
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOn")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.FeederCycleOn
                    .item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOn"
                    .item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOff")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.FeederCycleOff
                    .item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOff"
                    .item(row_num, 3) = increase(row_num)

                    .AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderAugerCycle").ToString().ToUpper()
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOn")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.AugerCycleOn
                    .item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOn"
                    .item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOff")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.AugerCycleOff
                    .item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOff"
                    .item(row_num, 3) = increase(row_num)
                ' Versions above 21 swap in label keys ending in ".Sec". The column 2 keys stay
                ' the same as in the older branch, so code that reads column 2 matches both
                ' layouts.
                Case Else
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOn.Sec")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.WaterCycleOn
                    .item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOn"
                    .item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOff.Sec")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.WaterCycleOff
                    .item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOff"
                    .item(row_num, 3) = increase(row_num)

                    .AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderFeederCycle").ToString().ToUpper()
                    .AddRow()
                    ' The feeder cycle rows also use the ".Sec" label keys but show the same
                    ' FeederCycleOn and FeederCycleOff fields as the older branch.
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOn.Sec")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.FeederCycleOn
                    .item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOn"
                    .item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOff.Sec")
                    .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.FeederCycleOff
                    .item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOff"
                    .item(row_num, 3) = increase(row_num)
                    ' When AdvanceFeed is True, the auger header and both auger rows are left out.
                    ' For example, a version 22 setup with AdvanceFeed True ends after the feeder
                    ' cycle off row, three rows short of the other layouts.
                    If m_objProgramSetup.AdvanceFeed = False Then
                        .AddRow()
                        header_rows_list.Insert(increase(header_row_index), row_num)
                        .item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderAugerCycle").ToString().ToUpper()
                        .AddRow()
                        .item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOn.Sec")
                        ' Auger values are written raw, the same way as the water and feeder cycle
                        ' values above.
                        .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.AugerCycleOn
                        .item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOn"
                        .item(row_num, 3) = increase(row_num)
                        .AddRow()
                        .item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOff.Sec")
                        .item(row_num, 1) = m_objSys_WaterAndFeed_Bre.WaterAndFeedBreeder.AugerCycleOff
                        .item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOff"
                        .item(row_num, 3) = increase(row_num)
                    End If
            End Select
        End With
    End Sub

End Class
