' Holds a relay layout table: for each of 80 relays, a function code and, in PRP vent mode, three
' mode bits, kept in one of two structure arrays chosen by Table_Version. For versions 7 and 71,
' data moves from the base class's conversion buffer into P_Relay_Layout through CopyData and is
' shifted by convert_relays on read. ConvertDataFromStructureToDataTable then turns it into grid
' rows, ValueValidation checks each edited cell against help_array, and UpdateStruct writes it
' back. Version 8 has its own array and grid fill, but CopyData, UpdateStruct and ValueValidation
' do nothing for it, and PrepareGridForDisplay only shows a notice. A one-cell lower grid shows
' the card type of the selected row's relay, read from the SwitchCards object that InitializeTable
' picks out of the related objects.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class RelayLayout
    Inherits cPlatinumTable

    ''' <summary>
    ''' Indexes 0 to 81 give 82 slots. Relay reads slots 1 to 80, CopyDataVer7 fills from slot 0
    ''' upward, and RelayExist and RelayPlace also scan slot 81.
    ''' </summary>
    Private P_Relay_Layout(81) As RelayLayout_Struct
    Private P_Relay_Layout_Ver8(81) As RelayLayout_Struct_Ver8
    Dim show_table As Boolean = True
    ''' <summary>
    ''' Stays Nothing unless InitializeTable finds a related object whose type name is SwitchCards;
    ''' UpdateRelayStatus, DisplayDataGridVer7 and the card checks in ValueValidationVer7 all read
    ''' it.
    ''' </summary>
    Private _SwitchCards As SwitchCards

#Region "Property"
    ''' <summary>
    ''' Only 1 to 80 are accepted. Index 0 and slot 81 both exist in the arrays but give a message
    ''' box and Relays.NONE here, so callers must pass 1-based relay numbers.
    ''' </summary>
    Default Public ReadOnly Property Relay(index As Integer) As Relays
        Get
            If Table_Version = 8 Then
                If index > 0 And index < 81 Then
                    Return P_Relay_Layout_Ver8(index).Func
                Else
                    MessageBox.Show("No relay number " & index)
                    Return Relays.NONE
                End If
            Else
                If index > 0 And index < 81 Then
                    Return P_Relay_Layout(index).Func
                Else
                    MessageBox.Show("No relay number " & index)
                    Return Relays.NONE
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Scans slots 1 to 81 and stops at the first slot whose function equals number; slot 0 is
    ''' never looked at.
    ''' </summary>
    Public ReadOnly Property RelayExist(number As Integer) As Boolean
        Get
            If Table_Version = 8 Then
                For relay_num = 1 To 81
                    If P_Relay_Layout_Ver8(relay_num).Func = number Then
                        Return True
                    End If
                Next
            Else
                For relay_num = 1 To 81
                    If P_Relay_Layout(relay_num).Func = number Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the first slot holding the function, or 0 when none does. If slots 3 and 7 both hold
    ''' function 12, the result is 3.
    ''' </summary>
    Public ReadOnly Property RelayPlace(number As Integer) As Integer
        Get
            If Table_Version = 8 Then
                For relay_num = 1 To 81
                    If P_Relay_Layout_Ver8(relay_num).Func = number Then
                        Return relay_num
                    End If
                Next
            Else
                For relay_num = 1 To 81
                    If P_Relay_Layout(relay_num).Func = number Then
                        Return relay_num
                    End If
                Next
            End If
            Return 0
        End Get
    End Property
#End Region

    Public Sub New()
        m_intTableCommandID = 50
        _ShowColumnsHeader = True
        ' The record size is the length of one version 7 structure; CopyDataVer7 also steps
        ' through the buffer by this length.
        m_intRecordSize = Len(P_Relay_Layout(1))
        m_boolShowDownGrid = True
        ' A single-row, single-column table that UpdateRelayStatus and DisplayDataGridVer7
        ' overwrite with a card type. Its only row and column are created here because both write
        ' straight to Rows(0)(0).
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()
    End Sub

    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            ' Describes the lower grid as one centered cell bound to the shared DataTable, so
            ' updates to that table show up in the grid.
            Dim _downGridProperties As New GridProperties
            _downGridProperties.TotalColumns = 1
            _downGridProperties.TotalRows = 1
            _downGridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            _downGridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)

            _downGridProperties.Data = m_objDtForDownGrid
            Return _downGridProperties
        End Get
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' If more than one related object is named SwitchCards, the last one in the list is the
        ' one kept.
        For index As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(index).GetType().Name
                Case "SwitchCards"
                    Me._SwitchCards = _RelatedObjects(index)
            End Select
        Next
    End Sub

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))

        ' Selecting a different row and editing text both run UpdateRelayStatus, so the lower cell
        ' follows the current row either way.
        Dim RelayTypeEvent As TableGridEventsHandlerDefinition = New TableGridEventsHandlerDefinition

        RelayTypeEvent.GridEvent = DataGridViewEvents.DownGridSelectionChanged
        RelayTypeEvent.EventHandler = AddressOf UpdateRelayStatus
        RelayTypeEvent.PerformActionInUpperLevel = False
        RelayTypeEvent.ActionToPerform = ActionToPerformInUpperLevel.Nothing

        TableGridEventListObject.Add(RelayTypeEvent)

        RelayTypeEvent = New TableGridEventsHandlerDefinition

        RelayTypeEvent.GridEvent = DataGridViewEvents.DownGridTextChanged
        RelayTypeEvent.EventHandler = AddressOf UpdateRelayStatus
        RelayTypeEvent.PerformActionInUpperLevel = False
        RelayTypeEvent.ActionToPerform = ActionToPerformInUpperLevel.Nothing

        TableGridEventListObject.Add(RelayTypeEvent)

    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Me.Table_Version = 7 Or Me.Table_Version = 71 Then
            CopyDataVer7(data_direction)
            ' different relays number in different tables 10/14/99 9:48AM
            ' Only what was read is converted; the structure already holds converted codes when it
            ' is copied out.
            If data_direction = DataDirection.DATA_TO_PC Then convert_relays()
        ElseIf Me.Table_Version = 8 Then
        End If

    End Sub
    ''' <summary>
    ''' Buffer positions are 1-based and advance one record at a time, while slots are filled from
    ''' 0. The record starting at position 1 goes into slot 0, the next into slot 1, and so on, with
    ''' Func at the record's first byte and Mode at the byte after it.
    ''' </summary>
    Private Sub CopyDataVer7(data_direction As DataDirection)
        Dim buf_index As Integer = 0
        Dim record_size As Integer = Len(P_Relay_Layout(1))
        For Starting_index = 1 To m_intTotalTableDataSize Step record_size
            ElementConverter(conv_buf, P_Relay_Layout(buf_index).Func, data_direction, Starting_index) ' Func
            ElementConverter(conv_buf, P_Relay_Layout(buf_index).Mode, data_direction, Starting_index + 1) 'Mode
            buf_index = buf_index + 1
        Next
    End Sub

    Private Sub CopyDataVer8(data_direction As DataDirection)
        Dim buf_index As Integer = 1
        Dim buf_index_ As Integer = 0
        ' Any failure during the copy is caught and only a generic message box is shown, so the
        ' structure may be left partly filled.
        Try
            For Starting_index = 1 To m_intTotalTableDataSize Step Len(P_Relay_Layout_Ver8(1))
                ElementConverterA(conv_buf, P_Relay_Layout_Ver8(buf_index_).Func, data_direction, buf_index) ' Func
                ElementConverterA(conv_buf, P_Relay_Layout_Ver8(buf_index_).Mode, data_direction, buf_index) 'Mode
                buf_index_ = buf_index_ + 1
            Next
        Catch ex As Exception
            MsgBox("error")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a 0-based grid row to a card and a relay on that card, five relays per card. Row 0
    ''' gives card 1 relay 1, row 4 gives card 1 relay 5, row 5 gives card 2 relay 1, and row 79
    ''' gives card 16 relay 5.
    ''' </summary>
    Private Sub UpdateRelayStatus(DownGridData As GridProperties)
        Dim DownGridRowIndex As Integer = DownGridData.EditedCellRow
        Dim valueForDowngrid As New GridProperties
        Dim cNumber As Integer
        Dim rNumber As Integer

        Try
            rNumber = (DownGridRowIndex + 1) Mod 5
            ' A remainder of 0 means the last relay on a card, so it becomes 5 rather than 0.
            If rNumber = 0 Then rNumber = 5

            cNumber = (DownGridRowIndex + 1) \ 5
            ' Integer division rounds down, so the card number is raised by one unless the row
            ' number is an exact multiple of five.
            If (DownGridRowIndex + 1) Mod 5 <> 0 Then cNumber = cNumber + 1

            ' The lower grid is refreshed only when the card type actually changes, which saves a
            ' redraw on every keystroke inside the same card.
            If (m_objDtForDownGrid.Rows(0)(0) <> _SwitchCards.RelayType(cNumber, rNumber)) Then
                m_objDtForDownGrid.Rows(0)(0) = _SwitchCards.RelayType(cNumber, rNumber)
                valueForDowngrid.Data = m_objDtForDownGrid
                m_objUpdateLowerGridMethod.Invoke(valueForDowngrid)
            End If
        Catch ex As Exception
            ' A missing SwitchCards object or a failed lookup ends up here and is shown under the
            ' table caption, not thrown on to the caller.
            MessageBox.Show(ex.Message, m_strTableCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Versions other than 7, 71 and 8 fall through without a Return, so the function yields False
    ''' for them.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 8 Then
            MessageBox.Show("This Table currently not supported", "CyroTix - Relay Layout", MessageBoxButtons.OK)
            Return True
        ElseIf Me.Table_Version = 7 Or Me.Table_Version = 71 Then
            Return DisplayDataGridVer7(dg_display)
        Else

        End If
    End Function
    Private Function DisplayDataGridVer7(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 is the relay number and column 1 the function. Both headers come from language
        ' keys, and the checkbox columns use keys that end in their own column index.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        If m_enumVentMode = DalnoMex.VentMode.PRP Then
            ' Only PRP mode has columns 2 to 4. SetRowsAndColsNum sets the total to 5 there and to
            ' 2 otherwise, so this loop is empty outside PRP.
            For counter = 2 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(counter).HeaderText = Language("PP_R_Layout" & counter)
                dg_display.ColumnPresentation(counter) = New DataGridViewCheckBoxCell
                dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter
            Next
        End If
        ' Seeds the lower cell with card 1 relay 1 so it holds a value before any row has been
        ' selected.
        m_objDtForDownGrid.Rows(0)(0) = _SwitchCards.RelayType(1, 1) ' for cases (LSDmix=1) and without SC.
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' The row count is fixed at 80, one row per relay, whatever the version. Versions not
        ' listed below keep their earlier column count.
        m_intTableTotalRows = 80
        If Me.Table_Version = 7 Or Me.Table_Version = 71 Or Me.Table_Version = 8 Then
            If m_enumVentMode = DalnoMex.VentMode.PRP Then
                m_intTableTotalColumns = 5
            Else
                m_intTableTotalColumns = 2
            End If
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 7 Or Me.Table_Version = 71 Then
            UpdateDataGridVer7(dg_table)
        ElseIf Me.Table_Version = 8 Then
            UpdateDataGridVer8(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Column 0 gets numbers 1 to 80, column 1 the language text for each function, and in PRP mode
    ''' columns 2 to 4 get bits 0, 1 and 2 of Mode. A Mode of 5 (binary 101) shows as 1, 0, 1.
    ''' </summary>
    Private Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        ' fill the data grid:
        ' number
        ' comments
        ' 8 bits

        For counter = 0 To m_intTableTotalRows - 1
            ' relay number
            dg_table.AddData(counter + 1, counter, 0)
            ' Goes through the Relay property, which picks the array by Table_Version. For version
            ' 7 and 71 that is P_Relay_Layout, the same array the mode bits below come from.
            dg_table.AddData(GetRelayLanguageString(Me.Relay(counter + 1)), counter, 1)
            If m_enumVentMode = DalnoMex.VentMode.PRP Then
                dg_table.AddData(CByte(P_Relay_Layout(counter + 1).Mode And &H1), counter, 2)
                dg_table.AddData(CByte((P_Relay_Layout(counter + 1).Mode And &H2) / 2), counter, 3)
                dg_table.AddData(CByte((P_Relay_Layout(counter + 1).Mode And &H4) / 4), counter, 4)
            End If
        Next
        ' Takes a snapshot of the grid into help_array; ValueValidationVer7 puts these values back
        ' when an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer8(ByRef dg_table As datagridTable)
        ' fill the data grid:
        ' number
        ' comments
        ' 8 bits

        For counter = 0 To m_intTableTotalRows - 1
            ' relay number
            dg_table.AddData(counter + 1, counter, 0)
            ' For version 8 the Relay property reads P_Relay_Layout_Ver8, matching the mode bits
            ' taken below.
            dg_table.AddData(GetRelayLanguageString(Me.Relay(counter + 1)), counter, 1)
            If m_enumVentMode = DalnoMex.VentMode.PRP Then
                dg_table.AddData(CByte(P_Relay_Layout_Ver8(counter + 1).Mode And &H1), counter, 2)
                dg_table.AddData(CByte((P_Relay_Layout_Ver8(counter + 1).Mode And &H2) / 2), counter, 3)
                dg_table.AddData(CByte((P_Relay_Layout_Ver8(counter + 1).Mode And &H4) / 4), counter, 4)
            End If
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 7 Or Me.Table_Version = 71 Then
            UpdateStructVer7(dg_table, dg_display)
        Else

        End If
    End Sub
    ''' <summary>
    ''' The exact reverse of UpdateDataGridVer7: function codes come from the display's column 1,
    ''' and Mode is rebuilt from the three checkbox columns. Outside PRP mode, Mode keeps whatever
    ''' it held before.
    ''' </summary>
    Private Sub UpdateStructVer7(dg_table As datagridTable, dg_display As datagridDisplay)
        Dim counter As Integer
        Dim temp_bin(2) As Byte
        ' Slot 0 is not shown in the grid and is set to 10 on every write-back.
        P_Relay_Layout(0).Func = 10

        For counter = 0 To m_intTableTotalRows - 1
            ' relay number
            P_Relay_Layout(counter + 1).Func = dg_display(counter, 1)
            If m_enumVentMode = DalnoMex.VentMode.PRP Then
                If dg_table(counter, 2, -1) = "True" Then
                    temp_bin(0) = 1
                Else
                    temp_bin(0) = 0
                End If
                If dg_table(counter, 3, -1) = "True" Then
                    temp_bin(1) = 1
                Else
                    temp_bin(1) = 0
                End If

                If dg_table(counter, 4, -1) = "True" Then
                    temp_bin(2) = 1
                Else
                    temp_bin(2) = 0
                End If
                ' Checked columns 2 and 4 with column 3 clear give 1 + 0 + 4 = 5. Only a cell text
                ' of exactly True counts as set.
                P_Relay_Layout(counter + 1).Mode = CByte(temp_bin(0) + temp_bin(1) * 2 + temp_bin(2) * 4)
            End If
        Next

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 7 Or Me.Table_Version = 71 Then
            ValueValidationVer7(row_num, col_num, dg_table)
        Else

        End If
    End Sub
    ''' <summary>
    ''' Only edits to column 1, the function, are checked. A rejected value is replaced by the row's
    ''' help_array entry, and an accepted one is stored into help_array as the new fallback.
    ''' </summary>
    Private Sub ValueValidationVer7(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Select Case col_num
            Case 1

                Select Case row_num
                    ' Rows 30 to 34 are relays 31 to 35, which the five-per-card mapping places on
                    ' card 7, so the check depends on that card's type.
                    Case 30 To 34

                        If _SwitchCards(7) = RelayCardType.RelayCard Then

                            Dim value

                            value = dg_table(row_num, col_num, -1)
                            ' On a relay card these rows may not take the alarm to AS_RELAY_80
                            ' range or any of the listed close and radiant-high functions.
                            Dim isRestricted = (value >= Relays.ALARM AndAlso value <= Relays.AS_RELAY_80) OrElse _
                                value = Relays.CURT1_Cl OrElse _
                                value = Relays.CURT2_Cl OrElse _
                                value = Relays.CURT3_CL OrElse _
                                value = Relays.CURT4_CL OrElse _
                                value = Relays.TUNNEL_CL OrElse _
                                value = Relays.INLET_CL OrElse _
                                value = Relays.INLET_CL_2 OrElse _
                                value = Relays.RADIANT1HIGH OrElse _
                                value = Relays.RADIANT2HIGH OrElse _
                                value = Relays.RADIANT3HIGH OrElse _
                                value = Relays.RADIANT4HIGH OrElse _
                                value = Relays.RADIANT5HIGH OrElse _
                                value = Relays.RADIANT6HIGH OrElse _
                                value = Relays.RADIANT7HIGH OrElse _
                                value = Relays.RADIANT8HIGH

                            If isRestricted Then
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                ' Leaves the row selection with the old text restored and
                                ' help_array unchanged.
                                Exit Select
                            End If

                            ' Codes of 0 or of 173 and above skip the duplicate check, so several
                            ' rows may hold 0. Any other code may appear in only one of the 80
                            ' rows.
                            If Val(dg_table(row_num, col_num, -1)) <> 0 And Val(dg_table(row_num, col_num, -1)) < 173 Then

                                For index = 1 To 80
                                    ' A match on any other row rejects the edit and leaves at
                                    ' once, so help_array keeps the previous value.
                                    If Val(dg_table(row_num, col_num, -1)) = Val(dg_table(index - 1, col_num, -1)) And index - 1 <> row_num Then
                                        dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                        Exit Sub
                                    End If
                                Next
                            End If

                            help_array(row_num, col_num) = GetRelayLanguageString(dg_table(row_num, col_num, -1))

                        Else

                            If Val(dg_table(row_num, col_num, -1)) <> 0 And Val(dg_table(row_num, col_num, -1)) < 173 Then

                                For index = 1 To 80
                                    If Val(dg_table(row_num, col_num, -1)) = Val(dg_table(index - 1, col_num, -1)) And index - 1 <> row_num Then
                                        dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                        Exit Sub
                                    End If
                                Next
                            End If

                            help_array(row_num, col_num) = GetRelayLanguageString(dg_table(row_num, col_num, -1))
                        End If

                    ' Rows 35 to 39 are relays 36 to 40, on card 8, and get the same restriction
                    ' as card 7 when it is a relay card.
                    Case 35 To 39

                        If _SwitchCards(8) = RelayCardType.RelayCard Then
                            Dim value
                            value = dg_table(row_num, col_num, -1)
                            Dim isRestricted = (value >= Relays.ALARM AndAlso value <= Relays.AS_RELAY_80) OrElse _
                                value = Relays.CURT1_Cl OrElse _
                                value = Relays.CURT2_Cl OrElse _
                                value = Relays.CURT3_CL OrElse _
                                value = Relays.CURT4_CL OrElse _
                                value = Relays.TUNNEL_CL OrElse _
                                value = Relays.INLET_CL OrElse _
                                value = Relays.INLET_CL_2 OrElse _
                                value = Relays.RADIANT1HIGH OrElse _
                                value = Relays.RADIANT2HIGH OrElse _
                                value = Relays.RADIANT3HIGH OrElse _
                                value = Relays.RADIANT4HIGH OrElse _
                                value = Relays.RADIANT5HIGH OrElse _
                                value = Relays.RADIANT6HIGH OrElse _
                                value = Relays.RADIANT7HIGH OrElse _
                                value = Relays.RADIANT8HIGH

                            If isRestricted Then
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                Exit Select
                            End If

                            If Val(dg_table(row_num, col_num, -1)) <> 0 And Val(dg_table(row_num, col_num, -1)) < 173 Then

                                For index = 1 To 80
                                    If Val(dg_table(row_num, col_num, -1)) = Val(dg_table(index - 1, col_num, -1)) And index - 1 <> row_num Then
                                        dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                        Exit Sub
                                    End If
                                Next
                            End If

                            help_array(row_num, col_num) = GetRelayLanguageString(dg_table(row_num, col_num, -1))


                        Else

                            If Val(dg_table(row_num, col_num, -1)) <> 0 And Val(dg_table(row_num, col_num, -1)) < 173 Then

                                For index = 1 To 80
                                    If Val(dg_table(row_num, col_num, -1)) = Val(dg_table(index - 1, col_num, -1)) And index - 1 <> row_num Then
                                        dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                        Exit Sub
                                    End If
                                Next
                            End If

                            help_array(row_num, col_num) = GetRelayLanguageString(dg_table(row_num, col_num, -1))

                        End If

                    ' Rows outside the two card ranges only get the duplicate check.
                    Case Else


                        If Val(dg_table(row_num, col_num, -1)) <> 0 And Val(dg_table(row_num, col_num, -1)) < 173 Then

                            For index = 1 To 80
                                If Val(dg_table(row_num, col_num, -1)) = Val(dg_table(index - 1, col_num, -1)) And index - 1 <> row_num Then
                                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num).ToString
                                    Exit Sub
                                End If
                            Next
                        End If

                        help_array(row_num, col_num) = GetRelayLanguageString(dg_table(row_num, col_num, -1))

                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Runs over all 82 slots and tests each original value once through ElseIf, so no slot is
    ''' shifted twice. Codes 0 to 8 stay as they are, 9 becomes 17, 32 becomes 40, and 33 becomes
    ''' 65.
    ''' </summary>
    Private Sub convert_relays()
        ' make dummy_x relay the same as x 10/14/99 9:46AM
        For index As Integer = 0 To P_Relay_Layout.Length - 1
            If P_Relay_Layout(index).Func >= 9 And P_Relay_Layout(index).Func <= 32 Then
                P_Relay_Layout(index).Func = P_Relay_Layout(index).Func + 8
            ElseIf P_Relay_Layout(index).Func >= 33 Then
                P_Relay_Layout(index).Func = P_Relay_Layout(index).Func + 32
            End If
        Next
    End Sub

    ''' <summary>
    ''' Flattens slots 0 to 80 of the version 7 array into Func and Mode pairs, 162 strings in all,
    ''' so the Func of slot k sits at 2k and its Mode at 2k + 1. Slot 81 is left out, and the
    ''' version 8 array is not used.
    ''' </summary>
    Public Function ToArray() As String()
        Dim temp_array(161) As String
        Dim temp_array_index As Integer
        temp_array_index = 0

        For relay_to_check = 0 To 80
            temp_array(temp_array_index) = P_Relay_Layout(relay_to_check).Func
            temp_array_index = temp_array_index + 1
            temp_array(temp_array_index) = P_Relay_Layout(relay_to_check).Mode
            temp_array_index = temp_array_index + 1
        Next

        Return temp_array
    End Function

    ''' <summary>
    ''' Fills relay_array from index 1 to 80 with function codes, so it needs at least 81 elements;
    ''' index 0 is not touched.
    ''' </summary>
    Public Sub UpdateRelayArray(ByRef relay_array() As Object)
        For relay_to_check = 1 To 80
            relay_array(relay_to_check) = Me.Relay(relay_to_check)
        Next
    End Sub

End Class
