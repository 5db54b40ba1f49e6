' Shows and edits per-relay temperature ON/OFF points and timer choices as a four-column grid. It
' converts between a fixed array of raw records, which hold offsets from the set temperature, and
' display rows, which hold absolute temperatures. SetRowsAndColsNum builds and sorts the display
' rows from the raw records plus the STD table's tunnel, natural and set-temperature values.
' ConvertDataFromStructureToDataTable fills the grid from those rows, ValueValidation checks each
' edit, and UpdateStruct turns edited rows back into offsets. CopyData moves raw records to and
' from the byte buffer, TransmitData sends this table followed by the STD table, and
' InitializeTable must run first so the STD and Setup objects are found.
Imports DalnoMex
Imports SolnoLio
Imports Ralsator
Public Class TempTimerSettings
    Inherits cPlatinumTable

    ''' <summary>
    ''' Raw record for each relay index. Stage is an enable flag (1 gives the relay a display row),
    ''' P_On and Off are offsets added to the set temperature, and Timer selects a timer option.
    ''' CopyData reads and writes the fields in this order.
    ''' </summary>
    Public Structure TempTimerSettings_Struct
        Dim Stage As Short
        Dim Timer As Short
        Dim P_On As Single
        Dim Off As Single
    End Structure
    ''' <summary>
    ''' Indexed by relay number, 0 to 138. SetRowsAndColsNumVer3 scans indices 0 to 135, and
    ''' UpdateStruct writes back at the index stored for each row.
    ''' </summary>
    Protected timer_set(138) As TempTimerSettings_Struct
    ''' <summary>
    ''' Display row: Stage holds the relay index, and P_On and Off hold absolute temperatures,
    ''' meaning set temperature plus offset.
    ''' </summary>
    Protected Structure TempTimerSettingsForDisplay_Struct
        Dim Stage As modConsts.Relays
        Dim Timer As Short
        Dim P_On As Single
        Dim Off As Single
    End Structure

    ''' <summary>
    ''' Sorted display rows with the highest ON first; 138 entries, the same count that RowsNumber
    ''' reports.
    ''' </summary>
    Protected P_Set(137) As TempTimerSettingsForDisplay_Struct
    ''' <summary>
    ''' Swap buffer for the bubble sort in SetRowsAndColsNumVer3.
    ''' </summary>
    Protected Sett As TempTimerSettingsForDisplay_Struct
    ''' <summary>
    ''' Relay index of each grid row, copied in ConvertDataFromStructureToDataTable so UpdateStruct
    ''' knows which record or STD field each edited row belongs to.
    ''' </summary>
    Protected Stage(139) As modConsts.Relays
    Private set_temp As Single

    Public Sub New()
        m_intTableCommandID = 27
        _ShowColumnsHeader = True
        enable_send_to = True
        ' Record size is taken from one raw record, so it follows the structure's fields.
        m_intRecordSize = Len(timer_set(0))
    End Sub

    ''' <summary>
    ''' Builds one row per enabled raw record, then tunnel and natural rows when Setup enables them,
    ''' then the set temperature row, and sorts them with the highest ON on top. Example: set
    ''' temperature 25, relay 3 with offsets +2/+1 and relay 5 with -1/0 give rows 27, 25.01 and 24,
    ''' in that order.
    ''' </summary>
    Protected Overridable Shadows Sub SetRowsAndColsNumVer3()
        Dim temporary() As modConsts.Relays
        m_intTableTotalColumns = 4
        Dim new_size As Boolean
        Dim i As Integer
        Dim j As Integer
        ' j is one-based: the next free row is j - 1, and j - 1 rows are filled at each point.
        j = 1
        For i = 0 To 135
            If timer_set(i).Stage = 1 Then
                ReDim Preserve temporary(j - 1)
                ' The relay index, not the flag, is stored so the row can be written back to the
                ' same record.
                P_Set(j - 1).Stage = i
                temporary(j - 1) = P_Set(j - 1).Stage
                P_Set(j - 1).P_On = _STD.STDData.Set_Temperature + timer_set(i).P_On
                P_Set(j - 1).Off = _STD.STDData.Set_Temperature + timer_set(i).Off
                P_Set(j - 1).Timer = timer_set(i).Timer
                j += 1
            End If
        Next
        ' Tunnel and natural offsets come from the STD data, not from raw records.
        If (_Setup.Tunnel = 1) Then
            P_Set(j - 1).Stage = Val(modConsts.Relays.TUNNEL)
            P_Set(j - 1).P_On = _STD.STDData.Set_Temperature + _STD.STDData.Tunnel_On
            P_Set(j - 1).Off = _STD.STDData.Set_Temperature + _STD.STDData.Tunnel_Off
            j += 1
        End If

        If (_Setup.NaturalVent = 1) Then
            P_Set(j - 1).Stage = Val(modConsts.Relays.NATURAL)
            P_Set(j - 1).P_On = _STD.STDData.Set_Temperature + _STD.STDData.Natural_On
            P_Set(j - 1).Off = _STD.STDData.Set_Temperature + _STD.STDData.Natural_Off
            j += 1
        End If

        P_Set(j - 1).Stage = Val(modConsts.Relays.SET_TEMPERATURE)
        ' Being 0.01 above the set temperature puts this row ahead of any relay whose ON equals
        ' the set temperature once sorted.
        P_Set(j - 1).P_On = (_STD.STDData.Set_Temperature + 0.01)

        ' A NONE row with zero ON follows the last row. The sort below only reaches index j - 1,
        ' so this row stays outside the counted rows.
        If j + 1 < 106 Then
            P_Set(j).Stage = modConsts.Relays.NONE
            P_Set(j).P_On = 0
        End If
        ' Bubble sort, descending by ON. A row with ON of 0 counts as lowest and sinks to the
        ' bottom. Rows with equal nonzero ON are never swapped, so they keep their build order.
        ' The loop repeats until one pass makes no swap.
        Do
            new_size = False
            For i = 1 To j - 1
                If ((P_Set(i - 1).P_On < P_Set(i).P_On) Or (P_Set(i - 1).P_On = 0)) Then
                    If P_Set(i).P_On <> 0 Then
                        Sett = P_Set(i - 1)
                        P_Set(i - 1) = P_Set(i)
                        P_Set(i) = Sett
                        new_size = True
                    End If
                End If
            Next
        Loop Until new_size = False
        ' The count includes the set temperature row.
        m_intTableTotalRows = j
    End Sub
    ''' <summary>
    ''' Fills column 0 with the relay name, 1 with ON, 2 with OFF and 3 with timer text. The set
    ''' temperature row's displayed ON is kept in m_intSetTemperature, which ValueValidation uses as
    ''' the ceiling for heating-group ON values.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For row = 0 To m_intTableTotalRows - 1
            Stage(row) = P_Set(row).Stage
            dg_table.AddData(GetRelayLanguageString(Stage(row)), row, 0)
            dg_table.AddData(TempToView(P_Set(row).P_On), row, 1)
            If dg_table(row, 0, -1).ToString.Contains(" L") Then dg_table(row, 0, -1) = dg_table(row, 0, -1).ToString.Replace(" L", "") '' Get rid of lock remark 
            ' Select Case takes the first match, so the named relays are tested before the numeric
            ' ranges.
            Select Case P_Set(row).Stage
                Case modConsts.Relays.SET_TEMPERATURE
                    m_intSetTemperature = dg_table(row, 1, -1)
                    dg_table.AddData("", row, 2)
                    dg_table.AddData("", row, 3)

                Case modConsts.Relays.NATURAL
                    dg_table(row, 0, -1) += " " + Language("Setting").ToString.ToUpper
                    dg_table.AddData(TempToView(P_Set(row).Off), row, 2)
                    dg_table.AddData("", row, 3)

                Case modConsts.Relays.TUNNEL
                    dg_table(row, 0, -1) += " " + Language("Setting").ToString.ToUpper
                    dg_table.AddData(TempToView(P_Set(row).Off), row, 2)
                    dg_table.AddData("", row, 3)

                ' Relays 1 to 63 have no timer, so column 3 stays blank.
                Case 1 To 16
                    dg_table.AddData(TempToView(P_Set(row).Off), row, 2)
                    dg_table.AddData("", row, 3)

                Case 17 To 63
                    dg_table.AddData(TempToView(P_Set(row).Off), row, 2)
                    dg_table.AddData("", row, 3)

                ' Other relays show a timer name built from the Timer number: Timer 2 looks up
                ' PP_Timers2, and 0 uses PP_Timers0, which PrepareGridForDisplay later shows as
                ' blank.
                Case Else
                    dg_table.AddData(TempToView(P_Set(row).Off), row, 2)
                    If P_Set(row).Timer <> 0 Then dg_table.AddData(Language("PP_Timers" & CStr(P_Set(row).Timer)), row, 3)
                    If P_Set(row).Timer = 0 Then dg_table.AddData(Language("PP_Timers0"), row, 3)

            End Select
        Next row
        ' ValueValidation restores rejected edits from help_array.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Writes edited rows back. Every value except the set temperature is stored as an offset from
    ''' the displayed set temperature through DiffToTransmit, while the set temperature itself goes
    ''' through TempToTransmit. Example: a displayed set temperature of 25 and a relay ON of 27
    ''' store DiffToTransmit(2). Records with no grid row keep their previous values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim Diff As Single
        Dim STD_Ver2_1 As STD_Struct = _STD.STDData
        Dim SetTemperature As Short = modConsts.Relays.SET_TEMPERATURE
        Dim row As Int32
        ' Diff is the displayed set temperature. If no set temperature row exists it stays 0, and
        ' values are written as DiffToTransmit of the plain reading.
        For row = 0 To m_intTableTotalRows - 1
            If Stage(row) = SetTemperature Then
                Diff = dg_table(row, 1, -1)
                Exit For
            End If
        Next row
        Dim i As Int32
        For i = 0 To m_intTableTotalRows - 1
            Try
                Select Case Stage(i)
                    Case modConsts.Relays.NATURAL
                        STD_Ver2_1.Natural_On = DiffToTransmit(dg_table(i, 1, -1) - Diff)
                        STD_Ver2_1.Natural_Off = DiffToTransmit(dg_table(i, 2, -1) - Diff)
                    Case modConsts.Relays.TUNNEL
                        STD_Ver2_1.Tunnel_On = DiffToTransmit(dg_table(i, 1, -1) - Diff)
                        STD_Ver2_1.Tunnel_Off = DiffToTransmit(dg_table(i, 2, -1) - Diff)
                    Case modConsts.Relays.SET_TEMPERATURE
                        STD_Ver2_1.Set_Temperature = TempToTransmit(dg_table(i, 1, -1))
                    ' The flag becomes 1 for any nonzero relay index and 0 for index 0. These
                    ' relays have no timer, so Timer is cleared.
                    Case 1 To 16, 17 To 63, 118 To 121
                        If Stage(i) Then
                            timer_set(Stage(i)).Stage = 1
                        Else
                            timer_set(Stage(i)).Stage = 0
                        End If
                        timer_set(Stage(i)).P_On = DiffToTransmit(dg_table(i, 1, -1) - Diff)
                        timer_set(Stage(i)).Off = DiffToTransmit(dg_table(i, 2, -1) - Diff)
                        timer_set(Stage(i)).Timer = 0
                    ' Timer comes from display column 3 through CByte.
                    Case Else
                        If Stage(i) Then
                            timer_set(Stage(i)).Stage = 1
                        Else
                            timer_set(Stage(i)).Stage = 0
                        End If
                        timer_set(Stage(i)).P_On = DiffToTransmit(dg_table(i, 1, -1) - Diff)
                        timer_set(Stage(i)).Off = DiffToTransmit(dg_table(i, 2, -1) - Diff)
                        timer_set(Stage(i)).Timer = CByte(dg_display(i, 3))
                End Select
            Catch ex As Exception
                ' Logs with the controller ID and table command, then rethrows so the caller sees
                ' the failure.
                Utilities.WriteErrorToFile("TempAndTimerSetting", "UpdateStruct", CByte(m_intControllerID), TableCmd, ex.ToString)
                Throw
            End Try
        Next
        ' Edits reach _STD.STDData only through this assignment after the loop.
        _STD.STDData = STD_Ver2_1

    End Sub
    ''' <summary>
    ''' Checks one edited cell and either accepts it into help_array or restores the previous value.
    ''' Empty or non-numeric input is reverted, and the timer column is not checked. Relays 1 to 39
    ''' and 41 to 63 need OFF at least Diff above ON and ON no higher than the set temperature. All
    ''' other rows need OFF at least Diff below ON.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim Diff As Single
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        If dg_table(row_num, col_num, -1).ToString = "" Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        If col_num = 3 Then Exit Sub
        If Not Utilities.CheckMinus(dg_table(row_num, col_num, -1)) Or IsNumeric(dg_table(row_num, col_num, -1)) = False Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Default bounds are 32.9 in Fahrenheit or TempToView(0) otherwise, up to TempToView(50).
        ' They are narrowed per column below.
        If temp_unit = DalnoMex.TempUnits.F Then
            min_value = 32.9
        Else
            min_value = TempToView(0)
        End If

        max_value = TempToView(50)
        ' Minimum gap kept between ON and OFF.
        Diff = DiffToView(0.3)
        Select Case P_Set(row_num).Stage
            Case 1 To 8, 9 To 16, 17 To 39, 41 To 63
                ' col_num - 1 is 0 for the ON column and 1 for the OFF column.
                Select Case col_num - 1
                    Case 1
                        max_value = TempToView(50)
                        min_value = CSng(dg_table(row_num, col_num - 1, -1)) + Diff
                    Case 0
                        max_value = String.Format("{0:0.0}", m_intSetTemperature)
                        min_value = TempToView(0.5)
                End Select
            Case Else
                Select Case col_num - 1
                    Case 1
                        max_value = CSng(dg_table(row_num, col_num - 1, -1)) - Diff
                        min_value = TempToView(0.5)
                    Case 0
                        max_value = TempToView(50)
                        min_value = TempToView(0.5)
                End Select
        End Select
        '' Check if not over min value O || Not under max value 50 
        If Utilities.CheckMinMaxValue(dg_table(row_num, col_num, -1), min_value, max_value) = True Then
            Select Case P_Set(row_num).Stage
                Case 1 To 8, 9 To 16, 17 To 39, 41 To 63
                    Select Case col_num - 1
                        Case 0
                            If Val(dg_table(row_num, col_num, -1)) > m_intSetTemperature Then
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                MessageBox.Show(Language("PB_Message1"))
                                Exit Sub
                            End If
                            ' An ON too close to OFF is not rejected; OFF is pushed up instead.
                            ' Example with Diff 0.3: ON 20, OFF 20.5, new ON 20.4 is at least
                            ' 20.2, so OFF becomes 20.7, and help_array keeps that OFF.
                            If Val(dg_table(row_num, col_num, -1)) >= Val(dg_table(row_num, 2, -1)) - Diff Then
                                dg_table(row_num, 2, -1) = Val(dg_table(row_num, col_num, -1)) + Diff
                                help_array(row_num, 2) = Val(dg_table(row_num, 2, -1))
                                Exit Sub
                            End If
                        Case 1
                            If Val(dg_table(row_num, col_num, -1)) < Val(dg_table(row_num, 1, -1)) + Diff Then dg_table(row_num, col_num, -1) = help_array(row_num, col_num) : Exit Sub
                    End Select
                Case Else
                    Select Case col_num - 1
                        Case 0
                            ' Mirror case: OFF is pushed down to ON minus Diff.
                            If Val(dg_table(row_num, col_num, -1)) <= Val(dg_table(row_num, 2, -1)) + Diff Then
                                dg_table(row_num, 2, -1) = Val(dg_table(row_num, col_num, -1)) - Diff
                                help_array(row_num, 2) = Val(dg_table(row_num, 2, -1))
                                Exit Sub
                            End If
                        Case 1
                            If Val(dg_table(row_num, col_num, -1)) > Val(dg_table(row_num, 1, -1)) - Diff Then dg_table(row_num, col_num, -1) = help_array(row_num, col_num) : Exit Sub
                    End Select
            End Select
            ' An accepted value becomes the restore point for later edits of this cell.
            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
        Else

            ' Out of range: the message shows the bounds, and the cell reverts.
            DalnoMex.Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Sets headers, alignment and one-decimal formats, then decides per row which cells are
    ''' editable. The set temperature row is fully read-only. Relays 1 to 63 and 118 to 121, plus
    ''' tunnel and natural, get a read-only grey timer. Every other relay gets a timer combo box
    ''' with six choices.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Tepm_Timer_Setting_Stage")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_ONN")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_OFF")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Timer")

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"

        dg_display.ColumnSpecialPresentation(1, "XXXX") = Column_Special_Presentation.Merged
        dg_display.ColumnSpecialPresentation(2, "XXXX") = Column_Special_Presentation.Merged
        For row = 0 To m_intTableTotalRows - 1
            Select Case P_Set(row).Stage

                Case modConsts.Relays.SET_TEMPERATURE
                    dg_display.TheDataGrid.Rows(row).Cells(1).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row).Cells(2).Style.BackColor = System.Drawing.Color.LightGray
                    dg_display.TheDataGrid.Rows(row).Cells(3).Style.BackColor = System.Drawing.Color.LightGray

                Case 1 To 16, modConsts.Relays.TUNNEL, modConsts.Relays.NATURAL, 17 To 63, 118 To 121
                    dg_display.TheDataGrid.Rows(row).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row).Cells(3).Style.BackColor = System.Drawing.Color.LightGray

                Case Else
                    dg_display.CellPresentation(row, 3) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers0")
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers1")
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers2")
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers3")
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers4")
                    dg_display.ComboCellList(row, 3) = Language("PP_Timers5")
            End Select

        Next
        ' Any cell showing the PP_Timers0 text is displayed blank.
        For row = 0 To m_intTableTotalRows - 1
            For col = 0 To m_intTableTotalColumns - 1
                If dg_display(row, col).ToString = Language("PP_Timers0") Then
                    dg_display(row, col) = ""
                End If
            Next
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Below table version 3 the rows are not rebuilt, and the row count keeps its previous
        ' value.
        If Table_Version >= 3 Then
            SetRowsAndColsNumVer3()
        End If
    End Sub
    Protected _STD As STD
    Protected _Setup As Ralsator.Setup

    ''' <summary>
    ''' Fixed at 138, the size of P_Set.
    ''' </summary>
    Public ReadOnly Property RowsNumber() As Integer
        Get
            Return 138
        End Get
    End Property

    ''' <summary>
    ''' After base initialization, picks the Setup and STD objects out of the related objects by
    ''' runtime type name and ignores other types. SetRowsAndColsNumVer3 reads both, so both must be
    ''' supplied.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For cnt = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(cnt).GetType.Name
                Case "Setup"
                    _Setup = _RelatedObjects(cnt)
                Case "STD"
                    _STD = _RelatedObjects(cnt)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sends this table, then copies the STD grid into its structure and sends STD at offset 0.
    ''' When STD is present, its result is returned in place of this table's.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As System.UInt16) As Boolean
        Dim res As Boolean = MyBase.TransmitData(Primery, Secondery, offset)
        If Not _STD Is Nothing Then
            _STD.CopyData(DataDirection.DataTableToStruct)
            res = DirectCast(_STD, cTable).TransmitData(Primery, Secondery, 0)

        End If
        Return res
    End Function

    ''' <summary>
    ''' Walks the byte buffer in steps of one record and converts Stage, Timer, P_On and Off for
    ''' each record, passing data_direction through. Example: with 12-byte records (2+2+4+4), 1656
    ''' bytes give 138 records, timer_set(0) to timer_set(137).
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim InitialPosition As Integer = 0
        ' InitialByte starts at 1 and is handed to every conversion call, including across
        ' records.
        Dim InitialByte As Integer = 1
        For bytes = 1 To m_intTotalTableDataSize Step Len(timer_set(0))
            Utilities.ElementConverterA(conv_buf, timer_set(InitialPosition).Stage, data_direction, InitialByte)
            Utilities.ElementConverterA(conv_buf, timer_set(InitialPosition).Timer, data_direction, InitialByte)
            Utilities.ElementConverterA(conv_buf, timer_set(InitialPosition).P_On, data_direction, InitialByte)
            Utilities.ElementConverterA(conv_buf, timer_set(InitialPosition).Off, data_direction, InitialByte)
            InitialPosition += 1
        Next

    End Sub

End Class
