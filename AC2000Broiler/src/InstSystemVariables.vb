' Holds the controller's system-variable table as an array of Single values and moves it between
' the controller buffer and a three-column grid of number, name and value. InitializeTable sizes
' the array from the table version, the controller type and the minor version, and
' SetRowsAndColsNum then takes the grid's row count from that array, so the buffer copy, the
' display and the edit path all follow the same length. Values come in through CopyData into Vars,
' go to the grid through ConvertDataFromStructureToDataTable, and return through UpdateStruct once
' ValueValidation has checked each edit. Several rows are shown as combo text and mapped back to
' numeric codes, and row 27 also sets PressureUnit.
Imports DalnoMex
Public Class InstSystemVariables
    Inherits SolnoLio.cAC2000Table
    ''' <summary>
    ''' Starts with 56 values (indexes 0 to 55); InitializeTable may resize it, and that resize
    ''' clears every value to zero because ReDim is used without Preserve.
    ''' </summary>
    Dim Vars(55) As Single

    Public Sub New()
        ' Identifies this table to the base class by command number 23 and a display name, and
        ' allows it to be sent.
        m_intTableCommandID = 23
        m_strTableName = "System Variables"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Narrows the row-27 pressure-unit code from Single to Byte; UpdateStruct and
    ''' UpdateDataGridVer3 keep that code in the 0 to 4 range of the row-27 combo.
    ''' </summary>
    Public ReadOnly Property PressureUnitValue As Byte
        Get
            Return Vars(27)
        End Get

    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Traced sizes: version 2 gives 55 values, version 4 gives 57, and versions 1 and 3 keep
        ' the default 56. Any other version keeps 56 unless the minor version reaches the
        ' threshold for the controller type, which gives 58. Because the ReDim clears the array,
        ' this must run before CopyData fills it.
        Select Case Table_Version
            Case 2
                ReDim Vars(54)
            Case 4
                ReDim Vars(56)
            Case 1, 3
            Case Else
                Select Case ACType
                    Case objAC2
                        ' objAC2 controllers need minor version 11 for the 58-value layout; other
                        ' types need 10, so for example a non-AC2 controller at minor 10 gets 58
                        ' values and an AC2 at minor 10 keeps 56.
                        If ControllerVersionMinor >= 11 Then
                            ReDim Vars(57)
                        End If
                    Case Else
                        If ControllerVersionMinor >= 10 Then
                            ReDim Vars(57)
                        End If
                End Select

        End Select

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Versions below 2 transfer nothing, and Vars keeps whatever it already held.
        If Table_Version >= 2 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(data_direction As DataDirection)
        ' i is the buffer position given to the converter, starting at 1; one variable serves
        ' every iteration, so any advance the converter makes carries over to the next element.
        Dim i As Integer = 1
        ' The number of elements moved follows Vars.Length, so the buffer layout depends on the
        ' size InitializeTable chose.
        For cnt = 0 To Vars.Length - 1
            Try
                ' An element whose conversion throws is skipped, and the loop goes on with the
                ' next index.
                Utilities.ElementConverter(conv_buf, Vars(cnt), data_direction, i, IsBigEndian)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For versions below 2 the function falls through and returns the default value False.
        If Table_Version >= 2 Then Return DisplayDataGridVer3(dg_display)

    End Function

    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = False
        ' Headers come from the language keys Ac2_Inst_Variable_Col0 to Col2, one per column that
        ' SetRowsAndColsNum declared.
        For cnt As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(cnt).HeaderText = Language("Ac2_Inst_Variable_Col" & cnt).ToString
        Next
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        ' The number and name columns are locked, so only column 2 (the value) can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.ColumnFormat(0) = "{0.0}"

        For cnt As Integer = 0 To 8
            dg_display.CellFormat(cnt, 2) = "{0:0.0}"
        Next
        ' Row 3 is overwritten with an integer format only after the loop above has given rows 0
        ' to 8 one decimal, so this line must stay after that loop.
        dg_display.CellFormat(3, 2) = "{0:0}" 'RS485

        dg_display.CellFormat(10, 2) = "{0:0.0}" 'Manual cooling heating
        dg_display.CellFormat(11, 2) = "{0:0.0}" 'Manual brooding heating
        dg_display.CellFormat(12, 2) = "{0:0.0}" 'DTD MIN - Heating
        dg_display.CellFormat(13, 2) = "{0:0.0}" 'DTD MAX - AC Cooling

        dg_display.CellFormat(16, 2) = "{0:0.0}" 'master setpoint static
        dg_display.CellFormat(17, 2) = "{0:0.0}" 'master setpoint min
        dg_display.CellFormat(18, 2) = "{0:0.0}" 'master setpoint max
        dg_display.CellFormat(19, 2) = "{0:0.0}" 'master setpoint rate of change

        dg_display.CellFormat(20, 2) = "{0:0.0}" 'R100 Heating ratio 
        dg_display.CellFormat(21, 2) = "{0:0.0}" 'R100 Proportional band 
        dg_display.CellFormat(24, 2) = "{0:0.0}" 'Error Limit
        dg_display.CellFormat(25, 2) = "{0:0.0}" 'diff stage up
        dg_display.CellFormat(26, 2) = "{0:0.0}" 'diff stage down

        dg_display.CellFormat(31, 2) = "{0:0.0}" 'Tunnel VFD OFS2 delay - Tunnel fan spinup      R200
        dg_display.CellFormat(44, 2) = "{0:0}" 'Defrost Length    R200 
        dg_display.CellFormat(45, 2) = "{0:0.0}" 'defrost  setpoint
        dg_display.CellFormat(46, 2) = "{0:0.0}" 'framez setpoint 
        dg_display.CellFormat(47, 2) = "{0:0}" 'defrost actual timer 

        dg_display.CellFormat(48, 2) = "{0:0.0}" 'defrost setpoint
        dg_display.CellFormat(49, 2) = "{0:0.0}" 'Framez setpoint

        dg_display.CellFormat(50, 2) = "{0:0.0}" 'Tunnel fan delay 
        dg_display.CellFormat(51, 2) = "{0:0}" 'Power up delay due to black out 
        dg_display.CellFormat(52, 2) = "{0:0.0}" 'Humidity control offset
        dg_display.CellFormat(53, 2) = "{0:0.0}" 'Manual co2 control value

        ' The exhaust fan speed row gets a format for any controller other than objAC2, and for
        ' objAC2 only from minor version 7 on.
        If (ACType <> objAC2 Or ControllerVersionMinor >= 7) Then dg_display.CellFormat(56, 2) = "{0:0.0}" 'Exaust fan speed

        ' objAC2 at minor version 2 uses integers for rows 30 to 34 and one decimal for rows 35 to
        ' 42. Every other case moves the split to rows 32 to 35 and 36 to 42, and leaves rows 30
        ' and 31 as set above.
        If ACType = objAC2 And ControllerVersionMinor = 2 Then
            For cnt As Integer = 30 To 34
                dg_display.CellFormat(cnt, 2) = "{0:0}"

            Next
            For cnt As Integer = 35 To 42
                dg_display.CellFormat(cnt, 2) = "{0:0.0}"
            Next
        Else

            For cnt As Integer = 32 To 35
                dg_display.CellFormat(cnt, 2) = "{0:0}"
            Next

            For cnt As Integer = 36 To 42
                dg_display.CellFormat(cnt, 2) = "{0:0.0}"
            Next

        End If
        For cnt As Integer = 0 To m_intTableTotalRows - 1
            ' The member access binds to the literal first, so 1.ToString() gives "1" and the
            ' late-bound addition yields a number: row 0 shows 1 and row 55 shows 56.
            dg_display.Item(cnt, 0) = cnt + 1.ToString() 'var number
            dg_display.Item(cnt, 1) = Language("Ac2_Inst_Variable" & cnt).ToString() 'var name
        Next
        ' For this controller type the row-51 label is replaced, but the row is not locked and its
        ' value is kept.
        If ControllerType = 3 And Table_Version < 4 Then
            dg_display.Item(51, 1) = Language("Ac2_COMMON_Not_Used").ToString()
        End If
        ' From version 5 on, controllers other than objAC2 have row 51 relabelled, zeroed and
        ' locked; UpdateStructVer1 still reads the row and gets the 0.
        If Table_Version >= 5 And ACType <> objAC2 Then
            'not for starter stage type 
            dg_display.Item(51, 1) = Language("Ac2_COMMON_Not_Used").ToString()
            dg_display.Item(51, 2) = 0
            dg_display.TheDataGrid.Rows(51).ReadOnly = True
        End If
        'element 23 combo
        dg_display.CellPresentation(23, 2) = New DataGridViewComboBoxCell() 'Display for NH3 sensor     R200 
        ' Row 23 offers Combo7 and Combo8; UpdateStructVer1 codes Combo7 as 1 and anything else as
        ' 0.
        For cnt As Integer = 7 To 8
            dg_display.ComboCellList(23, 2) = Language("Ac2_Inst_Var_Combo" & cnt)
        Next

        'element 27 combo
        dg_display.CellPresentation(27, 2) = New DataGridViewComboBoxCell()
        ' Row 27 offers five entries, Combo0 to Combo4, whose positions match the stored
        ' pressure-unit codes 0 to 4.
        For cnt As Integer = 0 To 4
            dg_display.ComboCellList(27, 2) = Language("Ac2_Inst_Var_Combo" & cnt)
        Next

        'element 42 combo
        dg_display.CellPresentation(42, 2) = New DataGridViewComboBoxCell()
        For cnt As Integer = 5 To 6
            dg_display.ComboCellList(42, 2) = Language("Ac2_Inst_Var_Combo" & cnt)
        Next

        ' From version 5 on, the five rows below are relabelled, zeroed and locked. Row 28 then
        ' holds 0 instead of combo text, so UpdateStructVer1 codes it as 0.
        If Table_Version >= 5 Then
            'for not sc+vent stages
            'ex-fan delay
            dg_display.Item(28, 1) = Language("Ac2_COMMON_Not_Used").ToString()
            'cooling fan delay
            dg_display.Item(35, 1) = Language("Ac2_COMMON_Not_Used").ToString()
            'heating delay
            dg_display.Item(36, 1) = Language("Ac2_COMMON_Not_Used").ToString()
            'fan speed override heat
            dg_display.Item(47, 1) = Language("Ac2_COMMON_Not_Used").ToString()
            'fan speed override cool
            dg_display.Item(48, 1) = Language("Ac2_COMMON_Not_Used").ToString()

            dg_display.Item(28, 2) = 0
            dg_display.Item(35, 2) = 0
            dg_display.Item(36, 2) = 0
            dg_display.Item(47, 2) = 0
            dg_display.Item(48, 2) = 0

            dg_display.TheDataGrid.Rows(28).ReadOnly = True
            dg_display.TheDataGrid.Rows(35).ReadOnly = True
            dg_display.TheDataGrid.Rows(36).ReadOnly = True
            dg_display.TheDataGrid.Rows(47).ReadOnly = True
            dg_display.TheDataGrid.Rows(48).ReadOnly = True

        Else
            ' Before version 5, row 28 is a Combo5 or Combo6 choice like row 42.
            dg_display.CellPresentation(28, 2) = New DataGridViewComboBoxCell()
            'element 28 combo
            For cnt As Integer = 5 To 6
                dg_display.ComboCellList(28, 2) = Language("Ac2_Inst_Var_Combo" & cnt)
            Next
        End If

        ' Row 57 exists only in the 58-value layout set by InitializeTable, so every access to it
        ' is guarded by the array length.
        If Vars.Length >= 58 Then

            dg_display.Item(57, 1) = Language("Ac2_Inst_Variable57").ToString()

            'element 57 combo brooding mode type
            dg_display.CellPresentation(57, 2) = New DataGridViewComboBoxCell()
            For cnt As Integer = 9 To 10
                dg_display.ComboCellList(57, 2) = Language("Ac2_Inst_Var_Combo" & cnt)
            Next

        End If

        ' This test checks only the minor version, so the new labels for rows 12 and 26 apply to
        ' any controller type.
        If ControllerVersionMinor >= 11 Then

            dg_display.Item(12, 1) = Language("Ac2_Inst_VariableNew12").ToString() 'heating error factor
            dg_display.Item(26, 1) = Language("Ac2_Inst_VariableNew26").ToString() 'frame limit level configuration by circuits
        End If
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Three columns hold number, name and value. The row count is read from Vars at call time,
        ' so this must run after InitializeTable has resized the array, or the grid rows and the
        ' array length disagree.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = Vars.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version >= 2 Then
            UpdateDataGridVer3(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        ' Writes every value as plain text first; the lines after this overwrite the rows that
        ' need unit conversion or combo text.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.Item(i, 2) = Vars(i).ToString()
        Next
        ' These rows are shown through DiffToView, and UpdateStructVer1 applies DiffToTransmit to
        ' the same rows, so a value that is not edited comes back unchanged.
        dg_table.Item(0, 2) = DiffToView(Vars(0))
        dg_table.Item(4, 2) = DiffToView(Vars(4))
        dg_table.Item(5, 2) = DiffToView(Vars(5))
        dg_table.Item(6, 2) = DiffToView(Vars(6))
        dg_table.Item(7, 2) = DiffToView(Vars(7))
        dg_table.Item(8, 2) = DiffToView(Vars(8))
        dg_table.Item(10, 2) = DiffToView(Vars(10))
        dg_table.Item(11, 2) = DiffToView(Vars(11))
        dg_table.Item(13, 2) = DiffToView(Vars(13))
        dg_table.Item(35, 2) = DiffToView(Vars(35))
        dg_table.Item(37, 2) = DiffToView(Vars(37))

        dg_table.Item(39, 2) = TempToView(Vars(39), False)
        ' Row 44 goes to the grid as the raw Single, with no conversion and no ToString.
        dg_table.Item(44, 2) = Vars(44)

        dg_table.Item(52, 2) = DiffToView(Vars(52))
        dg_table.Item(53, 2) = DiffToView(Vars(53))

        If (Vars.Length >= 57) Then dg_table.Item(56, 2) = DiffToView(Vars(56))

        ' The string is compared with a number through late binding, so a stored 1 selects Combo7
        ' and any other value, such as 0 or 2, selects Combo8.
        If Vars(23).ToString() = 1 Then
            dg_table.Item(23, 2) = Language("Ac2_Inst_Var_Combo7")
        Else
            dg_table.Item(23, 2) = Language("Ac2_Inst_Var_Combo8")
        End If

        ' Codes 0 to 4 map to Combo0 to Combo4; any other stored value, such as 7, shows "Err",
        ' and UpdateStructVer1 then keeps the previous code for that row.
        If Vars(27).ToString() = 0 Then
            dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo0")
        ElseIf Vars(27).ToString() = 1 Then
            dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo1")
        ElseIf Vars(27).ToString() = 2 Then
            dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo2")
        ElseIf Vars(27).ToString() = 3 Then
            dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo3")
        ElseIf Vars(27).ToString() = 4 Then
            dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo4")
        Else
            dg_table.Item(27, 2) = "Err"
        End If

        ' CByte rounds a fractional code and throws for values outside 0 to 255.
        PressureUnit = CByte(Vars(27))

        If Vars(28).ToString() = 1 Then
            dg_table.Item(28, 2) = Language("Ac2_Inst_Var_Combo5")
        Else
            dg_table.Item(28, 2) = Language("Ac2_Inst_Var_Combo6")
        End If

        If Vars(42).ToString() = 1 Then
            dg_table.Item(42, 2) = Language("Ac2_Inst_Var_Combo5")
        Else
            dg_table.Item(42, 2) = Language("Ac2_Inst_Var_Combo6")
        End If

        If (Vars.Length >= 57) Then
            dg_table.Item(56, 2) = DiffToView(Vars(56))
        End If

        If (Vars.Length >= 58) Then
            ' 0 selects Combo9 and any other value selects Combo10, the reverse of the coding in
            ' UpdateStructVer1.
            If (Vars(57).ToString() = 0) Then
                dg_table.Item(57, 2) = Language("Ac2_Inst_Var_Combo9")
            Else
                dg_table.Item(57, 2) = Language("Ac2_Inst_Var_Combo10")
            End If
        End If

        ' Runs after every column-2 cell has its final text, so whatever it records from the table
        ' matches what the user sees.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version >= 2 Then UpdateStructVer1(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer1(dg_table As datagridTable, dg_display As datagridDisplay)
        ' The direct copies skip rows 23, 27, 28 and 42, because those cells hold combo text;
        ' those rows are coded separately below.
        For cnt As Integer = 0 To 22
            Vars(cnt) = dg_table.Item(cnt, 2)
        Next
        For cnt As Integer = 24 To 26
            Vars(cnt) = dg_table.Item(cnt, 2)
        Next
        For cnt As Integer = 29 To 41
            Vars(cnt) = dg_table.Item(cnt, 2)
        Next

        If Table_Version >= 5 And ACType <> objAC2 Then 'not for starter stage type
            ' Stops before row 57, which holds combo text, and has no Try, so any non-numeric cell
            ' in rows 43 onward throws here.
            For cnt As Integer = 43 To Math.Min(m_intTableTotalRows - 1, 56)
                Vars(cnt) = dg_table.Item(cnt, 2)
            Next
        Else
            ' Conversion failures are swallowed here, so a row whose text is not numeric, such as
            ' row 57's combo text, keeps its previous value until it is coded below.
            For cnt As Integer = 43 To m_intTableTotalRows - 1
                Try
                    Vars(cnt) = dg_table.Item(cnt, 2)
                Catch ex As Exception
                End Try
            Next
        End If

        ' The comparison is against the combo text itself, so a label that has changed since
        ' display would code the row as 0.
        If dg_table.Item(23, 2) = Language("Ac2_Inst_Var_Combo7") Then 'check box
            Vars(23) = "1"
        Else
            Vars(23) = "0"
        End If
        ' Overwrites the raw copies above with transmit-unit values; these are the rows
        ' UpdateDataGridVer3 passed through DiffToView.
        Vars(0) = DiffToTransmit(dg_table.Item(0, 2))
        Vars(4) = DiffToTransmit(dg_table.Item(4, 2))
        Vars(5) = DiffToTransmit(dg_table.Item(5, 2))
        Vars(6) = DiffToTransmit(dg_table.Item(6, 2))
        Vars(7) = DiffToTransmit(dg_table.Item(7, 2))
        Vars(8) = DiffToTransmit(dg_table.Item(8, 2))
        Vars(10) = DiffToTransmit(dg_table.Item(10, 2))
        Vars(11) = DiffToTransmit(dg_table.Item(11, 2))
        Vars(13) = DiffToTransmit(dg_table.Item(13, 2))
        Vars(35) = DiffToTransmit(dg_table.Item(35, 2))
        Vars(37) = DiffToTransmit(dg_table.Item(37, 2))

        Vars(39) = TempToTransmit(dg_table.Item(39, 2))

        Vars(44) = dg_table.Item(44, 2)

        ' Row 45 is copied raw a second time; it was already read in the 43-onward loop.
        Vars(45) = dg_table.Item(45, 2)

        Vars(52) = DiffToTransmit(dg_table.Item(52, 2))
        Vars(53) = DiffToTransmit(dg_table.Item(53, 2))

        If Vars.Length >= 57 Then Vars(56) = DiffToTransmit(dg_table.Item(56, 2))



        ' If the text matches none of the five entries, row 27 keeps the code it held before,
        ' because no earlier loop writes index 27.
        If dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo0") Then
            Vars(27) = "0"
        ElseIf dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo1") Then
            Vars(27) = "1"
        ElseIf dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo2") Then
            Vars(27) = "2"
        ElseIf dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo3") Then
            Vars(27) = "3"
        ElseIf dg_table.Item(27, 2) = Language("Ac2_Inst_Var_Combo4") Then
            Vars(27) = "4"
        End If

        ' Updates the shared pressure unit right after row 27 is coded, so PressureUnit follows
        ' the edited value.
        PressureUnit = CByte(Vars(27))

        ' Only the exact Combo5 text gives 1; the numeric 0 placed in row 28 from version 5 on
        ' gives 0.
        If dg_table.Item(28, 2) = Language("Ac2_Inst_Var_Combo5") Then
            Vars(28) = "1"
        Else
            Vars(28) = "0"
        End If

        If dg_table.Item(42, 2) = Language("Ac2_Inst_Var_Combo5") Then
            Vars(42) = "1"
        Else
            Vars(42) = "0"
        End If

        If (Vars.Length >= 57) Then
            Vars(56) = DiffToTransmit(dg_table.Item(56, 2))
        End If

        If (Vars.Length >= 58) Then
            ' Combo9 gives 0 and anything else gives 1, matching the display rule in
            ' UpdateDataGridVer3.
            If dg_table.Item(57, 2) = Language("Ac2_Inst_Var_Combo9") Then
                Vars(57) = "0"
            Else
                Vars(57) = "1"
            End If
        End If
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        ' min, max and value_for_diff are untyped Objects, so they can hold numbers or the
        ' formatted strings set below.
        Dim min, max, value_for_diff
        min = 0
        max = 0
        value_for_diff = dg_table.Item(row_num, col_num)


        Select Case row_num
            ' These are the combo rows; they have no numeric range, so they skip validation and
            ' leave help_array unchanged.
            Case 23, 27, 28, 42, 57
                Exit Sub 'undefined range field (in the end of help array)
            Case Else
                Try 'this checks all the numeric values
                    ' Text that fails either test is replaced with the last accepted value from
                    ' help_array. Or evaluates both tests, and if one of them throws, the Catch
                    ' below restores the same value.
                    If Not CheckMinus(value_for_diff) Or Not IsNumeric(value_for_diff) Then
                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                Catch ex As Exception
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End Try

                Select Case row_num
                    Case 1, 2
                        min = 0.2
                        max = 10
                    ' The Fahrenheit upper bound 36 equals the Celsius bound 20 multiplied by 1.8.
                    Case 0, 11, 13, 52, 53
                        If temp_unit = TempUnits.F Then
                            min = 0.5
                            max = 36
                        Else
                            min = 0.3
                            max = 20
                        End If
                    Case 3, 29
                        min = 0
                        max = 20
                    Case 7
                        min = DiffToView(0.3)
                        max = DiffToView(20)
                    Case 4, 5, 6, 8, 10, 37, 35
                        If temp_unit = TempUnits.F Then
                            min = 0
                            max = 36
                        Else
                            min = 0
                            max = 20
                        End If
                    Case 55
                        min = 0
                        max = 20
                    Case 9, 15, 42, 47, 30, 54, 43
                        min = 0
                        max = 99
                    Case 31 To 34, 36
                        min = 0.0
                        max = 99.9
                    Case 12, 18, 20, 24, 25, 26, 27, 41, 46, 38, 40, 45, 48
                        min = 0
                        max = 99.9
                    Case 44
                        min = 0
                        max = 20
                    Case 39
                        ' Row 39 allows 0 to 50 in controller units, narrowed to 0 to 40 when
                        ' SensorTemperatureLimit is 0, and both bounds are converted to the
                        ' display unit.
                        min = ACTempToView(0, False)
                        max = ACTempToView(50, False)
                        If SensorTemperatureLimit = 0 Then
                            min = ACTempToView(0, False)
                            max = ACTempToView(40, False)
                        End If
                    Case 1
                        min = 5
                        max = 36
                    Case 14, 49, 50
                        min = 0
                        max = 24
                    Case 16, 17, 19, 21
                        min = 0
                        max = 10
                    Case 22
                        min = 0
                        max = 200
                    Case 51
                        min = 1
                        max = 7
                    Case 56
                        min = DiffToView(0)
                        max = DiffToView(20)
                End Select

                Select Case row_num
                    ' For these rows the bounds become one-decimal strings, for example 0.2 and 10
                    ' become "0.2" and "10.0", and that text is what ShowMinMaxMsg displays.
                    Case 0 To 2, 4 To 6, 8, 10 To 13, 16 To 21, 24 To 26, 31, 32, 35 To 38, 40, 41, 45 To 50, 52, 53
                        min = Format(min, "0.0")
                        max = Format(max, "0.0")
                End Select
                ' A value out of range is reported and rolled back; a value in range becomes the
                ' new fallback stored in help_array for later rejections.
                If Not (CheckMinMaxValue(value_for_diff, min, max)) Then
                    ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Else
                    help_array(row_num, col_num) = value_for_diff
                End If

        End Select

    End Sub

    Public Overrides Sub UpdateVariables(ByRef paramsList() As Byte)
        ' Passes the row-27 pressure-unit code, converted to Byte, into the slot of paramsList
        ' chosen by increase(0).
        paramsList(increase(0)) = Vars(27)
    End Sub
End Class
