' Presents and edits a controller's temperature stages as a four-column grid of device, on
' temperature, off temperature and timer. SetRowsAndColsNumVer3 builds the rows from enabled
' timer_set entries, optional tunnel and natural rows and a set-temperature row, turning stored
' offsets into absolute temperatures and sorting them by on temperature.
' ConvertDataFromStructureToDataTable fills the data table from P_Set and records each row's stage
' in Stage, and PrepareGridForDisplay formats and locks cells per stage. UpdateStruct reads the
' edits back as offsets from the set temperature, so it relies on Stage having been filled first.
Imports SolnoLio
Imports DalnoMex
Imports Controller_405_Tables.modConsts
Imports Controller_408_Tables
Imports Controller_405_Tables
Imports System.Windows.Forms

Public Class TempTimerSettings
    Inherits Controller_406_Tables.TempTimerSettings

    Public Sub New()
    End Sub

#Region "PrepareGridForDisplay"

    ''' <summary>
    ''' Sets headers, alignment, one-decimal temperature format and per-row editability from each
    ''' row's stage; returns True in every case.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Device")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_ONN")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_OFF")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Timer")

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft    'Device Name Column Alignment
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter  'Temp Column Alignment
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter  'Temp Column Alignment
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter  'Timer Column Alignment

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0.0}"           'Temps Format
        dg_display.ColumnFormat(2) = "{0:0.0}"           'Temps Format
        dg_display.ColumnSpecialPresentation(1, "XXXX") = Column_Special_Presentation.Relay_Storage
        dg_display.ColumnSpecialPresentation(2, "XXXX") = Column_Special_Presentation.Relay_Storage

        Dim j As Integer
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' The set-temperature row is fully read-only, with its off and timer cells grayed
            ' while its on cell keeps its normal color.
            Select Case DirectCast(MyBase.P_Set(i).Stage, Relays)
                Case Relays.SET_TEMPERATURE
                    dg_display.TheDataGrid.Rows(i).Cells(1).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Drawing.Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Drawing.Color.LightGray
                ' These stages carry on and off temperatures but no timer, so only the timer cell
                ' is locked and grayed.
                Case Relays.VENTILATION_A To Relays.Aux4_Temp, Relays.TUNNEL, Relays.NATURAL, _
                    Relays.HEATER_1 To Relays.PH2_NIGTH, Relays.NE_4_7M3_H_AIR_INLET To Relays.NW_4_7M3_H_AIR_INLET
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Drawing.Color.LightGray
                ' Every other stage gets a drop-down timer cell whose entries run from no timer up
                ' to 5 minutes, the same PP_Timers0 to PP_Timers5 texts that
                ' ConvertDataFromStructureToDataTable writes.
                Case Else

                    'open list for timer column
                    dg_display.CellPresentation(i, 3) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(i, 3) = Language("PP_Timers0") 'no timer

                    dg_display.ComboCellList(i, 3) = Language("PP_Timers1") '1 min
                    dg_display.ComboCellList(i, 3) = Language("PP_Timers2") '2 min
                    dg_display.ComboCellList(i, 3) = Language("PP_Timers3") '3 min
                    dg_display.ComboCellList(i, 3) = Language("PP_Timers4") '4 min
                    dg_display.ComboCellList(i, 3) = Language("PP_Timers5") '5 min

            End Select
        Next i

        ' Any cell in any column whose text equals the no-timer string is blanked, so a row with
        ' Timer 0 shows an empty timer cell.
        For i As Integer = 0 To m_intTableTotalRows - 1
            For j = 0 To m_intTableTotalColumns - 1
                If dg_display(i, j).ToString() = Language("PP_Timers0") Then
                    dg_display(i, j) = ""
                End If
            Next j
        Next i

        Return True

    End Function

#End Region

#Region "SetRowsAndColsNumVer3"

    Protected Overrides Sub SetRowsAndColsNumVer3()

        m_intTableTotalColumns = 4
        Dim Stage_Sort() As modConsts.Relays
        Dim k = 1

        ' Only timer_set entries whose Stage flag is 1 become rows, and the row's Stage keeps the
        ' timer_set index so UpdateStruct writes back to the same slot. Offsets become absolute
        ' values, e.g. set temperature 20.0 with P_On offset 2.0 gives 22.0.
        For i As Integer = 0 To 135
            If timer_set(i).Stage = 1 Then
                ReDim Preserve Stage_Sort(k - 1)
                P_Set(k - 1).Stage = i
                Stage_Sort(k - 1) = P_Set(k - 1).Stage
                P_Set(k - 1).P_On = _STD.STDData.Set_Temperature + timer_set(i).P_On
                P_Set(k - 1).Off = _STD.STDData.Set_Temperature + timer_set(i).Off
                P_Set(k - 1).Timer = timer_set(i).Timer
                k += 1
            End If
        Next i

        ' Tunnel and natural rows are added only when enabled in setup, each with its own on and
        ' off offsets from STDData.
        If _Setup.Tunnel = 1 Then
            P_Set(k - 1).Stage = CShort(Val(modConsts.Relays.TUNNEL))
            P_Set(k - 1).P_On = _STD.STDData.Set_Temperature + _STD.STDData.Tunnel_On
            P_Set(k - 1).Off = _STD.STDData.Set_Temperature + _STD.STDData.Tunnel_Off
            k += 1
        End If

        If _Setup.NaturalVent = 1 Then
            P_Set(k - 1).Stage = CShort(Val(modConsts.Relays.NATURAL))
            P_Set(k - 1).P_On = _STD.STDData.Set_Temperature + _STD.STDData.Natural_On
            P_Set(k - 1).Off = _STD.STDData.Set_Temperature + _STD.STDData.Natural_Off
            k += 1
        End If

        ' The set-temperature row's On is set temperature plus 0.01, so it sorts just above any
        ' stage whose On offset is 0.
        P_Set(k - 1).Stage = CShort(Val(modConsts.Relays.SET_TEMPERATURE))
        P_Set(k - 1).P_On = _STD.STDData.Set_Temperature + 0.01

        ' The slot after the last row is cleared to stage 0 and On 0 when k + 1 is below 106; it
        ' is not counted as a row.
        If k + 1 < 106 Then
            P_Set(k).Stage = 0
            P_Set(k).P_On = 0.0F
        End If

        'lets sort
        Dim Sort = True
        ' Bubble sort, descending by P_On, repeated until a pass makes no swap. A swap also
        ' happens when the earlier P_On is 0, so zero rows sink to the bottom. For example, On
        ' values 19, 22, 20.01 end as 22, 20.01, 19.
        While Sort = True
            Sort = False
            For i As Integer = 1 To k - 1
                If (P_Set(i - 1).P_On < P_Set(i).P_On Or P_Set(i - 1).P_On = 0) And (P_Set(i).P_On <> 0) Then
                    Sett = P_Set(i - 1)
                    P_Set(i - 1) = P_Set(i)
                    P_Set(i) = Sett
                    Sort = True
                End If
            Next i
        End While

        ' The set-temperature row sits at index k - 1 without k being incremented, so k is the
        ' number of filled rows.
        m_intTableTotalRows = k

    End Sub

#End Region

#Region "DataTable"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        For intRowIndex As Integer = 0 To m_intTableTotalRows - 1
            ' Stage is filled here and later read by UpdateStruct to route each edited row.
            Stage(intRowIndex) = P_Set(intRowIndex).Stage
            dg_table.AddData(GetRelayLanguageString(Stage(intRowIndex)), intRowIndex, 0)  'Add Text
            dg_table.AddData(TempToView(P_Set(intRowIndex).P_On), intRowIndex, 1) 'Add Temp
            ' Replace strips every occurrence of " L" from the device name.
            If (dg_table(intRowIndex, 0).ToString.Contains(" L")) Then
                dg_table(intRowIndex, 0) = dg_table(intRowIndex, 0).ToString.Replace(" L", "")
            End If
            Select Case P_Set(intRowIndex).Stage
                Case Relays.SET_TEMPERATURE
                    ' m_intSetTemperature takes the displayed value produced by TempToView, not
                    ' the raw P_On.
                    m_intSetTemperature = CSng(dg_table(intRowIndex, 1))
                    dg_table.AddData("", intRowIndex, 2) 'Add Temp
                    dg_table.AddData("", intRowIndex, 3) 'Add Timer
                Case Relays.NATURAL
                    ' Tunnel and natural names get the upper-cased "Setting" text appended.
                    dg_table(intRowIndex, 0) += (" " & Language("Setting").ToString.ToUpper)
                    dg_table.AddData(TempToView(P_Set(intRowIndex).Off), intRowIndex, 2) 'Add Temp
                    dg_table.AddData("", intRowIndex, 3) 'Add Timer
                Case Relays.TUNNEL
                    dg_table(intRowIndex, 0) += (" " & Language("Setting").ToString.ToUpper)
                    dg_table.AddData(TempToView(P_Set(intRowIndex).Off), intRowIndex, 2) 'Add Temp
                    dg_table.AddData("", intRowIndex, 3) 'Add Timer
                Case Relays.VENTILATION_A To Relays.Aux4_Temp
                    dg_table.AddData(TempToView(P_Set(intRowIndex).Off), intRowIndex, 2) 'Add Temp
                    dg_table.AddData("", intRowIndex, 3) 'Add Timer
                Case Relays.HEATER_1 To Relays.PH2_NIGTH
                    dg_table.AddData(TempToView(P_Set(intRowIndex).Off), intRowIndex, 2) 'Add Temp
                    dg_table.AddData("", intRowIndex, 3) 'Add Timer
                ' Stages outside the ranges above, including the air inlet range, land here; a
                ' Timer of 3 looks up "PP_Timers3", and 0 looks up the no-timer text.
                Case Else
                    dg_table.AddData(TempToView(P_Set(intRowIndex).Off), intRowIndex, 2) 'Add Temp
                    If P_Set(intRowIndex).Timer <> 0 Then
                        dg_table.AddData(Language("PP_Timers" & CStr(CInt(P_Set(intRowIndex).Timer))), intRowIndex, 3) 'Add Timer
                    Else
                        dg_table.AddData(Language("PP_Timers0"), intRowIndex, 3) 'Add Timer
                    End If
            End Select
        Next intRowIndex

        MyBase.UpdateHelpArray(dg_table)

    End Sub

#End Region

#Region "DGToStruct"

    ''' <summary>
    ''' Converts edited grid values back into STDData and timer_set, reversing
    ''' SetRowsAndColsNumVer3.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay,
                         Optional ByRef AbortTransmit As Boolean = False)

        Dim set_temp As Single
        Dim u_STD As STD_Struct = _STD.STDData

        ' The first pass finds the set temperature; if no row has that stage, set_temp stays 0 and
        ' the offsets equal the absolute values.
        For intRowIndex As Integer = 0 To m_intTableTotalRows - 1
            If DirectCast(Stage(intRowIndex), Relays) = Relays.SET_TEMPERATURE Then
                set_temp = CSng(dg_table(intRowIndex, 1))
                Exit For
            End If
        Next intRowIndex

        For intRowIndex As Integer = 0 To m_intTableTotalRows - 1
            Try
                Select Case DirectCast(Stage(intRowIndex), Relays)
                    Case Relays.NATURAL
                        ' For example, set temperature 20.0 and natural on 23.5 send
                        ' DiffToTransmit(3.5).
                        u_STD.Natural_On = DiffToTransmit(CSng(dg_table(intRowIndex, 1)) - set_temp)
                        u_STD.Natural_Off = DiffToTransmit(CSng(dg_table(intRowIndex, 2)) - set_temp)
                    Case Relays.TUNNEL
                        u_STD.Tunnel_On = DiffToTransmit(CSng(dg_table(intRowIndex, 1)) - set_temp)
                        u_STD.Tunnel_Off = DiffToTransmit(CSng(dg_table(intRowIndex, 2)) - set_temp)
                    Case Relays.SET_TEMPERATURE
                        u_STD.Set_Temperature = TempToTransmit(CSng(dg_table(intRowIndex, 1)))
                    Case Relays.VENTILATION_A To Relays.Aux4_Temp, Relays.HEATER_1 To Relays.PH2_NIGTH, _
                        Relays.NE_4_7M3_H_AIR_INLET To Relays.NW_4_7M3_H_AIR_INLET
                        ' Writes to the timer_set slot indexed by the row's stage; its enable flag
                        ' is 1 for every slot except index 0, and these stages always get Timer 0.
                        timer_set(CShort(Stage(intRowIndex))).Stage = If(CShort(Stage(intRowIndex)) = 0, 0, 1)
                        timer_set(CShort(Stage(intRowIndex))).P_On = DiffToTransmit(CSng(dg_table(intRowIndex, 1)) - set_temp)
                        timer_set(CShort(Stage(intRowIndex))).Off = DiffToTransmit(CSng(dg_table(intRowIndex, 2)) - set_temp)
                        timer_set(CShort(Stage(intRowIndex))).Timer = 0
                    Case Else
                        timer_set(CShort(Stage(intRowIndex))).Stage = If(CShort(Stage(intRowIndex)) = 0, 0, 1)
                        timer_set(CShort(Stage(intRowIndex))).P_On = DiffToTransmit(CSng(dg_table(intRowIndex, 1)) - set_temp)
                        timer_set(CShort(Stage(intRowIndex))).Off = DiffToTransmit(CSng(dg_table(intRowIndex, 2)) - set_temp)
                        ' The timer comes from display column 3 converted to a byte.
                        timer_set(CShort(Stage(intRowIndex))).Timer = CByte(dg_display(intRowIndex, 3))
                End Select
            Catch ex As Exception
                ' The failure is logged with the controller ID and table command, then rethrown,
                ' ending the loop. u_STD is then never written back, but timer_set slots from
                ' earlier rows keep their new values.
                DalnoMex.Utilities.WriteErrorToFile("TempAndTimerSetting", "UpdateStruct", CByte(m_intControllerID), Me.TableCmd, ex.ToString, 0, False, "", False)
                Throw
            End Try
        Next intRowIndex

        ' STD changes reach _STD.STDData only here, after every row has converted without error.
        _STD.STDData = u_STD

    End Sub

#End Region

End Class
