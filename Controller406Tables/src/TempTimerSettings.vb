' Edits a controller's temperature-stage table as a four-column grid of stage, on temperature, off
' temperature and timer. SetRowsAndColsNumVer3 gathers the active TIMER_SET entries plus tunnel,
' natural and set-temperature rows from the STD data into P_Set as absolute temperatures, sorted
' by falling on value. ConvertDataFromStructureToDataTable writes P_Set into the grid and records
' each row's code in Stage, and PrepareGridForDisplay locks and styles cells by stage code. Edits
' pass through ValueValidation, which falls back to help_array values. UpdateStruct turns the grid
' back into offsets from the set temperature, written to TIMER_SET and STDData.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports System.Drawing
Imports System.Windows.Forms

Public Class TempTimerSettings
    Inherits Controller_405_Tables.TempTimerSettings

    ' Grid columns, and the stage codes (relay codes, as the 4.05 table numbers them) the rows are told apart by.
    Protected Const COLUMN_STAGE As Integer = 0
    Protected Const COLUMN_ON As Integer = 1
    Protected Const COLUMN_OFF As Integer = 2
    Protected Const COLUMN_TIMER As Integer = 3
    ''' <summary>
    ''' Pairs of these constants bound the Case ranges that tell plain relay stages, which have no
    ''' timer, from timer stages. The ranges differ slightly between methods: ValueValidation leaves
    ''' code 40 out of its relay ranges, and only PrepareGridForDisplay and UpdateStruct list the
    ''' curtain codes.
    ''' </summary>
    Private Const RELAY1 As Short = 1
    Private Const RELAY8 As Short = 8
    Private Const RELAY9 As Short = 9
    Private Const RELAY16 As Short = 16
    Private Const RELAY17_IRRIGATION_1 As Short = 17
    Private Const RELAY39 As Short = 39
    Private Const RELAY41_DRIP_1 As Short = 41
    Private Const RELAY63 As Short = 63
    Private Const CURTAIN1_OPEN As Short = 118
    Private Const CURTAIN2_CLOSE As Short = 121
    ''' <summary>
    ''' These copy Relays values into Short constants so they can sit in the same Case lists as the
    ''' numeric codes.
    ''' </summary>
    Private Const NATURAL As Short = Relays.NATURAL
    Private Const TUNNEL As Short = Relays.TUNNEL
    Private Const SET_TEMPERATURE As Short = Relays.SET_TEMPERATURE

    ''' <summary>The STD table's data, which holds the set temperature and the tunnel and natural stages.</summary>
    Protected Property STDData As Controller_405_Tables.STD_Struct
        Get
            Return _STD.STDData
        End Get
        Set(value As Controller_405_Tables.STD_Struct)
            ' UpdateStruct edits a local copy and assigns it here once, at its end. If a row
            ' throws first, the STD data is left as it was.
            _STD.STDData = value
        End Set
    End Property


    ''' <summary>
    ''' Initialize the table preferences to present in the table (depend on the controller)
    ''' </summary>
    ''' <param name="dg_display"></param>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(COLUMN_STAGE).HeaderText = Language.Item("PP_Tepm_Timer_Setting_Stage")
        dg_display.TheDataGrid.Columns(COLUMN_ON).HeaderText = Language.Item("PP_ONN")
        dg_display.TheDataGrid.Columns(COLUMN_OFF).HeaderText = Language.Item("PP_OFF")
        dg_display.TheDataGrid.Columns(COLUMN_TIMER).HeaderText = Language.Item("PP_Timer")

        dg_display.ColumnAlignment(COLUMN_STAGE) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(COLUMN_ON) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(COLUMN_OFF) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(COLUMN_TIMER) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(COLUMN_STAGE).ReadOnly = True

        dg_display.ColumnFormat(COLUMN_ON) = "{0:0.0}"
        dg_display.ColumnFormat(COLUMN_OFF) = "{0:0.0}"

        dg_display.ColumnSpecialPresentation(COLUMN_ON, "XXXX") = Column_Special_Presentation.BrushAlarm
        dg_display.ColumnSpecialPresentation(COLUMN_OFF, "XXXX") = Column_Special_Presentation.BrushAlarm


        ' The loop reads P_Set and m_intTableTotalRows, so SetRowsAndColsNumVer3 must have filled
        ' them. The set-temperature row keeps only its On cell editable and ungrayed. Ranged
        ' relay, tunnel, natural and curtain rows lose the timer, and every other stage gets a
        ' timer combo.
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            Select Case (P_Set(row_num).Stage)
                Case SET_TEMPERATURE
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_ON).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_OFF).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_TIMER).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_OFF).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_TIMER).Style.BackColor = Color.LightGray

                ' Select Case takes the first match, so a set-temperature code is handled by the
                ' case above even if it falls inside one of these ranges.
                Case RELAY1 To RELAY16, TUNNEL, NATURAL, RELAY17_IRRIGATION_1 To RELAY63, CURTAIN1_OPEN To CURTAIN2_CLOSE
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_TIMER).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num).Cells(COLUMN_TIMER).Style.BackColor = Color.LightGray

                Case Else
                    ' The combo offers the PP_Timers0 to PP_Timers5 texts.
                    ' ConvertDataFromStructureToDataTable writes one of the same texts, and
                    ' UpdateStruct reads this cell back as the timer number.
                    dg_display.CellPresentation(row_num, COLUMN_TIMER) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers0")
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers1")
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers2")
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers3")
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers4")
                    dg_display.ComboCellList(row_num, COLUMN_TIMER) = Language.Item("PP_Timers5")
            End Select
        Next


        'Pass over all datagridview cell, then remove the '-' 
        'If we left this string, The grid will show all the cell as a group cell because
        'our group indication is only the '-'
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            ' The column bound is m_intTableTotalColumns, which SetRowsAndColsNumVer3 sets to 4.
            For col_num As Integer = 0 To m_intTableTotalColumns - 1

                ' ConvertDataFromStructureToDataTable writes the PP_Timers0 text for timer stages
                ' whose timer is 0. Every cell holding that text is blanked here.
                If ((dg_display(row_num, col_num).ToString()) = Language.Item("PP_Timers0")) Then
                    dg_display(row_num, col_num) = ""
                End If

            Next
        Next


        Return True

    End Function


    ''' <summary>
    ''' Organize the temperature and timer settings to be consistent with stage arrangement
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetRowsAndColsNumVer3()

        ' The columns are stage, on, off and timer, matching the COLUMN_ constants.
        m_intTableTotalColumns = 4

        Dim Things_To_Control() As Relays

        Dim index As Integer
        Dim Table_Row As Integer

        Table_Row = 1


        ' The loop index is the stage code, so unsorted rows follow code order. Stored offsets
        ' become absolute temperatures: with a set temperature of 25.0 and an offset P_On of 1.5,
        ' the row's P_On is 26.5.
        For index = 0 To 135

            If (TIMER_SET(index).Stage = 1) Then ' is stage on?
                ReDim Preserve Things_To_Control(Table_Row - 1)

                P_Set(Table_Row - 1).Stage = index
                Things_To_Control(Table_Row - 1) = P_Set(Table_Row - 1).Stage
                P_Set(Table_Row - 1).P_On = STDData.Set_Temperature + TIMER_SET(index).P_On
                P_Set(Table_Row - 1).Off = STDData.Set_Temperature + TIMER_SET(index).Off
                P_Set(Table_Row - 1).Timer = TIMER_SET(index).Timer

                Table_Row += 1
            End If
        Next

        ' The tunnel row is added only when the setup enables it. Its Timer field is not written
        ' here.
        If (_Setup.Tunnel = 1) Then
            P_Set(Table_Row - 1).Stage = Relays.TUNNEL
            P_Set(Table_Row - 1).P_On = STDData.Set_Temperature + STDData.Tunnel_On
            P_Set(Table_Row - 1).Off = STDData.Set_Temperature + STDData.Tunnel_Off
            Table_Row += 1
        End If

        If (_Setup.NaturalVent = 1) Then
            P_Set(Table_Row - 1).Stage = Relays.NATURAL
            P_Set(Table_Row - 1).P_On = STDData.Set_Temperature + STDData.Natural_On
            P_Set(Table_Row - 1).Off = STDData.Set_Temperature + STDData.Natural_Off
            Table_Row += 1
        End If


        ' The set-temperature row is added last in every case. Table_Row is not incremented after
        ' it, so Table_Row ends up equal to the number of rows, this one included.
        P_Set(Table_Row - 1).Stage = Relays.SET_TEMPERATURE
        ' The extra 0.01 makes this row sort ahead of a stage whose on value equals the set
        ' temperature. With a set temperature of 25.0, this row has 25.01, and a stage at offset 0
        ' has 25.0 and comes after it.
        P_Set(Table_Row - 1).P_On = STDData.Set_Temperature + 0.01   ' to let set temperature always be under the back red line

        ' This zeroes the slot just past the last row, which the sort loop never reaches, while it
        ' lies below the bound of 106.
        If (Table_Row + 1 < 106) Then
            P_Set(Table_Row).Stage = 0
            P_Set(Table_Row).P_On = 0
        End If


        Dim blnContinue As Boolean


        ' This is a bubble sort into falling P_On order, and rows with a P_On of 0 sink to the
        ' end. For on values 24, 26.01 and 28, the first pass gives 26.01, 28, 24, the second
        ' gives 28, 26.01, 24, and the third makes no swap, which ends the loop.
        Do
            blnContinue = False
            For index = 1 To Table_Row - 1

                If (P_Set(index - 1).P_On < P_Set(index).P_On) Or (P_Set(index - 1).P_On = 0) Then

                    If Not P_Set(index).P_On = 0 Then

                        ' Sett is the field used as the swap buffer.
                        Sett = P_Set(index - 1)
                        P_Set(index - 1) = P_Set(index)
                        P_Set(index) = Sett

                        blnContinue = True
                    End If

                End If

            Next
        Loop While (blnContinue)


        ' The row count here drives every later per-row loop in this class.
        m_intTableTotalRows = Table_Row

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        For row_num As Integer = 0 To m_intTableTotalRows - 1

            ' Stage keeps the raw code for each row, because the stage cell's text is changed
            ' below, and UpdateStruct and other methods read Stage rather than the text.
            Stage(row_num) = P_Set(row_num).Stage
            dg_table.AddData(GetRelayLanguageString(Stage(row_num)), row_num, COLUMN_STAGE)

            dg_table.AddData(TempToView(P_Set(row_num).P_On), row_num, COLUMN_ON)

            Dim intRelay As Relays

            ' Any " L" in the localized stage name is removed from the displayed text.
            If (dg_table(row_num, COLUMN_STAGE).ToString.Contains(" L")) Then

                dg_table(row_num, COLUMN_STAGE) = dg_table(row_num, COLUMN_STAGE).ToString.Replace(" L", "")


            End If

            intRelay = P_Set(row_num).Stage

            'check if not an item in the runs otput, then just the canges string
            Select Case intRelay


                Case SET_TEMPERATURE
                    ' The set temperature is kept in display units, because ValueValidation uses
                    ' it as the upper bound for a relay stage's On value.
                    m_intSetTemperature = dg_table(row_num, COLUMN_ON)

                    dg_table.AddData("", row_num, COLUMN_OFF)

                    dg_table.AddData("", row_num, COLUMN_TIMER)


                Case NATURAL

                    ' Natural and tunnel rows get the upper-case "Setting" text appended, so they
                    ' read differently from relay rows.
                    dg_table(row_num, COLUMN_STAGE) += " " & Language.Item("Setting").ToString.ToUpper

                    dg_table.AddData(TempToView(P_Set(row_num).Off), row_num, COLUMN_OFF)

                    dg_table.AddData("", row_num, COLUMN_TIMER)


                Case TUNNEL

                    dg_table(row_num, COLUMN_STAGE) += " " & Language.Item("Setting").ToString.ToUpper

                    dg_table.AddData(TempToView(P_Set(row_num).Off), row_num, COLUMN_OFF)

                    dg_table.AddData("", row_num, COLUMN_TIMER)

                Case RELAY1 To RELAY16

                    dg_table.AddData(TempToView(P_Set(row_num).Off), row_num, COLUMN_OFF)

                    dg_table.AddData("", row_num, COLUMN_TIMER)


                Case RELAY17_IRRIGATION_1 To RELAY63

                    dg_table.AddData(TempToView(P_Set(row_num).Off), row_num, COLUMN_OFF)

                    dg_table.AddData("", row_num, COLUMN_TIMER)

                ' The curtain codes also land here, so they receive a timer text too.
                Case Else

                    dg_table.AddData(TempToView(P_Set(row_num).Off), row_num, COLUMN_OFF)

                    If P_Set(row_num).Timer <> 0 Then

                        ' A Timer of 3 selects the key PP_Timers3. A Timer of 0 selects
                        ' PP_Timers0, which PrepareGridForDisplay blanks.
                        dg_table.AddData(Language.Item("PP_Timers" & (P_Set(row_num).Timer)), row_num, COLUMN_TIMER)

                    Else
                        dg_table.AddData(Language.Item("PP_Timers" & 0), row_num, COLUMN_TIMER)

                    End If


            End Select


        Next

        ' ValueValidation restores rejected edits from help_array, so this is called only after
        ' every row has been written.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Getting The changes from the wantred table and insert them into STDData
    ''' Because STDData is a global class, the changes will be transmitted
    ''' To the controller
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks>Part from the transmit function, send the changes of the table values to the STDData class</remarks>

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim db_base_temp As Single

        Dim strStageName As Short

        ' All STD fields are edited on this local copy. TIMER_SET is written directly.
        Dim std_struct As Controller_405_Tables.STD_Struct = STDData

        strStageName = Relays.SET_TEMPERATURE

        ' The base is the edited On value of the set-temperature row, in display units. If no such
        ' row exists, it stays 0, and the offsets below become plain converted temperatures.
        For row_num As Integer = 0 To m_intTableTotalRows - 1

            If Stage(row_num) = strStageName Then

                db_base_temp = dg_table(row_num, COLUMN_ON)
                Exit For
            End If

        Next

        'Want to know in realtion to which stage the difference has to be calculated
        
        Dim index As Integer = 1

        With std_struct

            For row_num As Integer = 0 To m_intTableTotalRows - 1

                Try

                    Dim I_relayNum As Relays = Stage(row_num)


                    Select Case I_relayNum

                        Case Relays.NATURAL

                            ' Stored values are offsets from the base. With a base of 25.0 and an
                            ' On of 27.5, DiffToTransmit receives 2.5.
                            .Natural_On = DiffToTransmit(CSng(dg_table(row_num, COLUMN_ON)) - db_base_temp)
                            .Natural_Off = DiffToTransmit(CSng(dg_table(row_num, COLUMN_OFF)) - db_base_temp)

                        Case Relays.TUNNEL

                            .Tunnel_On = DiffToTransmit(CSng(dg_table(row_num, COLUMN_ON)) - db_base_temp)
                            .Tunnel_Off = DiffToTransmit(CSng(dg_table(row_num, COLUMN_OFF)) - db_base_temp)

                        Case Relays.SET_TEMPERATURE
                            ' Only the set temperature is stored as an absolute value.
                            .Set_Temperature = TempToTransmit(CSng(dg_table(row_num, COLUMN_ON)))

                        Case RELAY1 To RELAY16, RELAY17_IRRIGATION_1 To RELAY63, CURTAIN1_OPEN To CURTAIN2_CLOSE

                            ' A nonzero stage code counts as True, so any real stage is marked
                            ' active.
                            If Stage(row_num) Then
                                TIMER_SET(Stage(row_num)).Stage = 1
                            Else
                                TIMER_SET(Stage(row_num)).Stage = 0
                            End If

                            TIMER_SET(Stage(row_num)).P_On = DiffToTransmit(CSng(dg_table(row_num, COLUMN_ON)) - db_base_temp)
                            TIMER_SET(Stage(row_num)).Off = DiffToTransmit(CSng(dg_table(row_num, COLUMN_OFF)) - db_base_temp)
                            ' Relay and curtain stages have no timer, so it is always reset to 0.
                            TIMER_SET(Stage(row_num)).Timer = 0

                        Case Else
                            If Stage(row_num) Then
                                TIMER_SET(Stage(row_num)).Stage = 1
                            Else
                                TIMER_SET(Stage(row_num)).Stage = 0
                            End If

                            TIMER_SET(Stage(row_num)).P_On = DiffToTransmit(CSng(dg_table(row_num, COLUMN_ON)) - db_base_temp)
                            TIMER_SET(Stage(row_num)).Off = DiffToTransmit(CSng(dg_table(row_num, COLUMN_OFF)) - db_base_temp)
                            ' The timer number is taken from the combo cell in the display grid,
                            ' not from dg_table.
                            TIMER_SET(Stage(row_num)).Timer = dg_display(row_num, COLUMN_TIMER)

                    End Select

                Catch ex As Exception
                    ' The error is logged and rethrown, so the assignment back to STDData at the
                    ' end is skipped.
                    WriteErrorToFile("TempAndTimerSetting", "UpdateStruct", m_intControllerID, TableCmd, ex.ToString)
                    Throw
                End Try

            Next

        End With

        STDData = std_struct
    End Sub

    ''' <summary>
    ''' Check for each columns, values that been edited and correct them if necessary plus other checks
    ''' </summary>
    ''' <param name="row_num"></param>
    ''' <param name="col_num"></param>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min_val, max_val As Object

        min_val = 0
        max_val = 0

        Dim Value = dg_table(row_num, col_num)

        Select Case value.ToString
            Case ""

                ' An empty cell gets back its last accepted value.
                dg_table(row_num, col_num) = help_array(row_num, col_num)

            Case Else
                ' Combo cells carry an index, not a temperature, so no numeric checks apply to
                ' them.
                If (col_num = COLUMN_TIMER) Then Exit Sub ' no min max test because this is combobox column and the value passed is int

                ' Text that fails the minus or numeric check is reverted silently, with no
                ' message.
                If (Not CheckMinus(value)) Or (Not IsNumeric(value)) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                ' In Fahrenheit the lower bound is the fixed 32.9. Other units use 0 converted for
                ' display.
                If temp_unit = TempUnits.Fahrenheit Then
                    min_val = 32.9
                Else
                    min_val = TempToView(0)
                End If

                max_val = TempToView(50)
                ' sng_Dif is the smallest gap allowed between the On and Off values of one row.
                Dim sng_Dif As Single = DiffToView(0.3)

                Select Case P_Set(row_num).Stage

                    ' On these relay stages, Off must lie above On, and On must not exceed the set
                    ' temperature.
                    Case RELAY1 To RELAY8, RELAY9 To RELAY16, RELAY17_IRRIGATION_1 To RELAY39, RELAY41_DRIP_1 To RELAY63

                        Select Case col_num

                            Case COLUMN_OFF
                                max_val = TempToView(50)
                                ' col_num - 1 is COLUMN_ON here, so Off has a floor of On plus the
                                ' gap.
                                min_val = CSng(dg_table(row_num, col_num - 1)) + sng_Dif

                            Case COLUMN_ON
                                max_val = String.Format("{0:0.0}", m_intSetTemperature)
                                min_val = TempToView(0.5)
                        End Select

                    Case Else
                        Select Case col_num

                            Case COLUMN_OFF
                                ' On all other stages the order is reversed, and Off must lie
                                ' below On.
                                max_val = CSng(dg_table(row_num, col_num - 1)) - sng_Dif
                                min_val = TempToView(0.5)

                            Case COLUMN_ON
                                max_val = TempToView(50)
                                min_val = TempToView(0.5)
                        End Select
                End Select

                If CheckMinMaxValue(value, min_val, max_val) Then

                    Select Case P_Set(row_num).Stage

                        Case RELAY1 To RELAY8, RELAY9 To RELAY16, RELAY17_IRRIGATION_1 To RELAY39, RELAY41_DRIP_1 To RELAY63
                            Select Case col_num

                                Case COLUMN_ON
                                    ' If the gap is 0.3, an On edited to 20.0 with an Off of 20.1
                                    ' satisfies 20.0 >= 19.8, so Off becomes "20.3" and help_array
                                    ' takes that Off.
                                    If Val(dg_table(row_num, col_num)) > m_intSetTemperature Then
                                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                                        MessageBox.Show(Language.Item("PB_Message1"))
                                        Exit Sub
                                    ElseIf val(dg_table(row_num, col_num)) >= val(dg_table(row_num, COLUMN_OFF)) - sng_Dif Then
                                        dg_table(row_num, COLUMN_OFF) = String.Format("{0:0.0}", val(dg_table(row_num, col_num)) + sng_Dif)
                                        help_array(row_num, COLUMN_OFF) = Val(dg_table(row_num, COLUMN_OFF))
                                        Exit Sub
                                    End If

                                Case COLUMN_OFF
                                    If val(dg_table(row_num, col_num)) < val(dg_table(row_num, COLUMN_ON)) + sng_Dif Then
                                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                                        Exit Sub
                                    End If
                            End Select

                        Case Else

                            Select Case col_num

                                Case COLUMN_ON


                                    ' If the gap is 0.3, an On edited to 26.0 with an Off of 25.9
                                    ' satisfies 26.0 <= 26.2, so Off becomes 25.7.
                                    If val(dg_table(row_num, col_num)) <= val(dg_table(row_num, COLUMN_OFF)) + sng_Dif Then
                                        dg_table(row_num, COLUMN_OFF) = val(dg_table(row_num, col_num)) - sng_Dif
                                        help_array(row_num, COLUMN_OFF) = Val(dg_table(row_num, COLUMN_OFF))
                                        Exit Sub
                                    End If

                                Case COLUMN_OFF
                                    If val(dg_table(row_num, col_num)) > val(dg_table(row_num, COLUMN_ON)) - sng_Dif Then
                                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                                        Exit Sub
                                    End If

                            End Select


                    End Select

                    ' An edit that passes every check becomes the new value that later reverts
                    ' return to.
                    help_array(row_num, col_num) = dg_table(row_num, col_num)

                Else

                    ' The message shows the range that was computed, and the edit is reverted.
                    ShowMinMaxMsg(Language.Item("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                End If


        End Select
    End Sub


End Class
