' Maps a fixed-layout binary parameter record onto a two-column, twenty-row grid and back, for
' table version 5 only. CopyData moves fields between conv_buf and the structure in one set order.
' ConvertDataFromStructureToDataTable turns the raw values into localized texts or numbers per
' row. PrepareGridForDisplay builds the row labels and combo lists those texts come from.
' UpdateStruct reads the edited cells back into the structure and mirrors selected fields into
' base-class variables that UpdateVariables hands out. The structure must be initialized in the
' constructor before any copy, and each combo list's order must match the numeric values stored.
Imports DalnoMex
Imports SolnoLio

Partial Public Class ControlSystemParameter6
    Inherits SolnoLio.cSmartTable


    ''' <summary>
    ''' In-memory image of the record; its field order matches the order CopyDataVer5 walks, and the
    ''' Dummy fields keep their slots in that sequence although no grid row shows them.
    ''' </summary>
    Public Structure System_Par_6_Struct
        Dim Hhour As Byte
        Dim Mminutes As Byte
        Dim Temp_Curve As Byte
        Dim Relay1 As Byte
        Dim Relay2 As Byte
        Dim Relay3 As Byte
        Dim Relay4 As Byte
        Dim Relay6 As Byte
        Dim Temp3_In_Out As Byte
        Dim Dig_In_2 As Byte
        Dim Pot As Byte
        Dim Cal_Steps As Byte
        Dim Unit As Byte
        Dim BaudRate As Byte
        Dim History_Res As Byte
        Dim Dummy3 As Byte
        Dim Curt_1() As Int16
        Dim Curt_2() As Int16
        Dim Empty_House As Byte
        Dim Dummy1 As Byte
        Dim Ana_Output1 As Int16
        Dim Ana_Output2 As Int16
        Dim Allow_Natural As Byte
        Dim Dummy As Byte
        ''' <summary>
        ''' Sizes each Curt array to two elements, indexes 0 and 1; until this runs the arrays are
        ''' Nothing and the Curt_1(0) access in CopyDataVer5 would throw.
        ''' </summary>
        Sub initialize()
            ReDim Me.Curt_1(1)
            ReDim Me.Curt_2(1)
        End Sub
    End Structure
    ''' <summary>
    ''' Sole holder of the parameter values; CopyData or UpdateStruct fill it, and the properties
    ''' and UpdateDataGridVer5 read it.
    ''' </summary>
    Private m_structSystem_Par_6 As System_Par_6_Struct
    Private m_dgt As datagridTable

    ''' <summary>
    ''' Prepares the Curt arrays first, then sets the command ID, hidden column headers and send
    ''' permission the base table works with.
    ''' </summary>
    Sub New()
        m_structSystem_Par_6.initialize()
        m_intTableCommandID = 54
        Me._ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    Public ReadOnly Property mTemp_Curve As Byte
        Get
            Return m_structSystem_Par_6.Temp_Curve
        End Get
    End Property
    Public ReadOnly Property mTemp3_In_Out As Byte
        Get
            Return m_structSystem_Par_6.Temp3_In_Out
        End Get
    End Property
    Public ReadOnly Property mAllow_Natural As Byte
        Get
            Return m_structSystem_Par_6.Allow_Natural
        End Get
    End Property
    ''' <summary>
    ''' Narrows the Int16 field to a Byte with CByte.
    ''' </summary>
    Public ReadOnly Property mAnalogOutput1 As Byte
        Get
            Return CByte(m_structSystem_Par_6.Ana_Output1)
        End Get
    End Property
    Public ReadOnly Property mAnalogOutput2 As Byte
        Get
            Return CByte(m_structSystem_Par_6.Ana_Output2)
        End Get
    End Property
    Public ReadOnly Property mRelay1 As Byte
        Get
            Return m_structSystem_Par_6.Relay1
        End Get
    End Property
    Public ReadOnly Property mRelay2 As Byte
        Get
            Return m_structSystem_Par_6.Relay2
        End Get
    End Property
    Public ReadOnly Property mRelay3 As Byte
        Get
            Return m_structSystem_Par_6.Relay3
        End Get
    End Property
    Public ReadOnly Property mRelay4 As Byte
        Get
            Return m_structSystem_Par_6.Relay4
        End Get
    End Property
    Public ReadOnly Property mEmptyHouse As Byte
        Get
            Return m_structSystem_Par_6.Empty_House
        End Get
    End Property
    ''' <summary>
    ''' Only version 5 has a layout here; for any other Table_Version the buffer and structure are
    ''' left untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        ' counter is handed to every call so each field is read or written right after the
        ' previous one; reordering, adding or removing a call shifts every later field.
        Dim counter As Integer = 1
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Hhour, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Mminutes, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Temp_Curve, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Relay1, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Relay2, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Relay3, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Relay4, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Relay6, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Temp3_In_Out, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Dig_In_2, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Pot, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Cal_Steps, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Unit, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.BaudRate, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.History_Res, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Dummy3, data_direction, counter, Me.IsBigEndian)
        ' Both elements of each Curt array are transferred, though only element 0 appears in the
        ' grid.
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Curt_1(0), data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Curt_1(1), data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Curt_2(0), data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Curt_2(1), data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Empty_House, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Dummy1, data_direction, counter, Me.IsBigEndian)
        ' Ana_Output1 and Ana_Output2 are Int16 and go through the Int16 form of ElementConverter,
        ' unlike the Byte fields around them.
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Ana_Output1, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Ana_Output2, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Allow_Natural, data_direction, counter, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_6.Dummy, data_direction, counter, Me.IsBigEndian)
    End Sub
    ''' <summary>
    ''' Returns True for versions other than 5 without touching the grid.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        End If
        Return True
    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Labels rows 0 to m_intTableTotalRows - 1 (0 to 19 after SetRowsAndColsNum) from keys
        ' "SM_System_Table_Ver6_0" through "SM_System_Table_Ver6_19".
        For indx As Byte = 0 To Me.m_intTableTotalRows - 1
            dg_display(indx, 0) = Language("SM_System_Table_Ver6_" & indx).ToString()
        Next

        ' Fixing empty cells 25/3/13
        dg_display.TheDataGrid.Rows(15).Cells(1).ReadOnly = True
        ' Rows 15 (Unit) and 16 (BaudRate) are display-only; UpdateStructVer5 never reads them
        ' back, so an edit there would have no effect.
        dg_display.TheDataGrid.Rows(16).Cells(1).ReadOnly = True


        ' Rows 0 to 11, 13 and 19 become drop-down cells; row 12 (Cal_Steps) and rows 14 to 18
        ' stay plain cells holding numbers or text.
        For indx As Byte = 0 To 11
            dg_display.CellPresentation(indx, 1) = New DataGridViewComboBoxCell
        Next

        dg_display.CellPresentation(13, 1) = New DataGridViewComboBoxCell

        dg_display.CellPresentation(19, 1) = New DataGridViewComboBoxCell

        ' Repeated assignments to the same cell build its option list in order, and the position
        ' of each entry is the number UpdateStructVer5 later stores, so the order here must match
        ' the mapping in UpdateDataGridVer5.
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point0")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point1")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point2")

        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys0")
        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys1")

        dg_display.ComboCellList(2, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(2, 1) = Language("SM_NO_YES1")

        ' Relay entries do not follow key order: for Relay1, position 0 is "SM_Relay0", 1 is
        ' "SM_Relay7" and 2 is "SM_Relay1", mirroring the Select Case on Relay1.
        dg_display.ComboCellList(3, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(3, 1) = Language("SM_Relay7")
        dg_display.ComboCellList(3, 1) = Language("SM_Relay1")

        dg_display.ComboCellList(4, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay8")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay2")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay10")

        dg_display.ComboCellList(5, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay9")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay4")

        dg_display.ComboCellList(6, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(6, 1) = Language("SM_Relay12")
        dg_display.ComboCellList(6, 1) = Language("SM_Relay3")

        dg_display.ComboCellList(7, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(7, 1) = Language("SM_Relay14")


        ' Non-triac mode offers two choices; picking the second yields 1, which UpdateStructVer5
        ' turns into stored value 2 so that UpdateDataGridVer5 finds key "SM_Analog1_Out2".
        If m_boolIsTriac Then
            dg_display.ComboCellList(8, 1) = Language("SM_Analog1_Out_Triac0")
            dg_display.ComboCellList(8, 1) = Language("SM_Analog1_Out_Triac1")
            dg_display.ComboCellList(8, 1) = Language("SM_Analog1_Out_Triac2")
        Else
            dg_display.ComboCellList(8, 1) = Language("SM_Analog1_Out0")
            dg_display.ComboCellList(8, 1) = Language("SM_Analog1_Out2")
        End If

        dg_display.ComboCellList(9, 1) = Language("SM_Analog2_Out0")
        dg_display.ComboCellList(9, 1) = Language("SM_Analog2_Out1")

        dg_display.ComboCellList(10, 1) = Language("SM_Digital0")
        dg_display.ComboCellList(10, 1) = Language("SM_Digital1")

        dg_display.ComboCellList(11, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(11, 1) = Language("SM_NO_YES1")

        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res0")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res1")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res2")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res3")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res4")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res5")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res6")
        dg_display.ComboCellList(13, 1) = Language("SM_Hist_Res7")

        ' Row 14 holds the "HH:MM" time text built in UpdateDataGridVer5.
        dg_display.CellFormat(14, 1) = "{0:00:00}"

        dg_display.ComboCellList(19, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(19, 1) = Language("SM_NO_YES1")

        Return True
    End Function

    ''' <summary>
    ''' Twenty rows match the labels, combo cells and AddData rows 0 to 19 used elsewhere; the two
    ''' columns are label and value.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 20
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Fills column 1 row by row; most rows become localized text found by appending the raw value
    ''' to a key prefix, e.g. Temp_Curve 2 gives "SM_Curve_Point2".
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        dg_table.AddData(Language("SM_Curve_Point" & CStr(m_structSystem_Par_6.Temp_Curve)), 0, 1)

        dg_table.AddData(Language("SM_Temp_Sys" & CStr(m_structSystem_Par_6.Temp3_In_Out)), 1, 1)

        dg_table.AddData(Language("SM_NO_YES" & CStr(m_structSystem_Par_6.Allow_Natural)), 2, 1)
        ' A relay value outside the listed cases adds nothing, leaving that row's cell as it was.
        Select Case m_structSystem_Par_6.Relay1
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 3, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay7"), 3, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay1"), 3, 1)

        End Select

        ' Relay2 has a fourth choice: value 3 shows "SM_Relay10", the last entry of its combo
        ' list.
        Select Case m_structSystem_Par_6.Relay2
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 4, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay8"), 4, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay2"), 4, 1)
            Case 3
                dg_table.AddData(Language("SM_Relay10"), 4, 1)

        End Select

        Select Case m_structSystem_Par_6.Relay3
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 5, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay9"), 5, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay4"), 5, 1)

        End Select

        Select Case m_structSystem_Par_6.Relay4
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 6, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay12"), 6, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay3"), 6, 1)
        End Select

        Select Case m_structSystem_Par_6.Relay6
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 7, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay14"), 7, 1)
        End Select

        If m_boolIsTriac Then
            dg_table.AddData(Language("SM_Analog1_Out_Triac" & CStr(m_structSystem_Par_6.Ana_Output1)), 8, 1)
        Else
            dg_table.AddData(Language("SM_Analog1_Out" & CStr(m_structSystem_Par_6.Ana_Output1)), 8, 1)
        End If

        dg_table.AddData(Language("SM_Analog2_Out" & CStr(m_structSystem_Par_6.Ana_Output2)), 9, 1)

        dg_table.AddData(Language("SM_Digital" & CStr(m_structSystem_Par_6.Dig_In_2)), 10, 1)

        dg_table.AddData(Language("SM_NO_YES" & CStr(m_structSystem_Par_6.Pot)), 11, 1)

        ' Cal_Steps, Unit and the Curt values are shown as raw numbers rather than looked-up text.
        dg_table.AddData(m_structSystem_Par_6.Cal_Steps, 12, 1)

        dg_table.AddData(Language("SM_Hist_Res" & CStr(m_structSystem_Par_6.History_Res)), 13, 1)

        ' Each part is padded to two digits, e.g. hour 7 and minute 5 give "07:05", which
        ' UpdateStructVer5 splits back with Left and Right.
        dg_table.AddData(String.Format("{0:00}", m_structSystem_Par_6.Hhour) & ":" & _
                         String.Format("{0:00}", m_structSystem_Par_6.Mminutes), 14, 1)

        dg_table.AddData(m_structSystem_Par_6.Unit, 15, 1)

        dg_table.AddData(Language("SM_Baud_Rate" & CStr(m_structSystem_Par_6.BaudRate)), 16, 1)

        ' Only element 0 of each Curt array is shown; element 1 keeps whatever CopyData last
        ' loaded.
        dg_table.AddData(m_structSystem_Par_6.Curt_1(0), 17, 1)
        dg_table.AddData(m_structSystem_Par_6.Curt_2(0), 18, 1)
        dg_table.AddData(Language("SM_NO_YES" & CStr(m_structSystem_Par_6.Empty_House)), 19, 1)

        ' Runs only after all twenty rows are filled.
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Only version 5 is written back; for other versions the structure and shared variables stay
    ''' as they were.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub
    ''' <summary>
    ''' Cells are read by row number and converted implicitly to the field types; rows 15 and 16 are
    ''' skipped, so Unit and BaudRate keep the values last loaded.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        m_structSystem_Par_6.Temp_Curve = dg_display(0, 1)

        m_structSystem_Par_6.Temp3_In_Out = dg_display(1, 1)

        m_structSystem_Par_6.Allow_Natural = dg_display(2, 1)

        m_structSystem_Par_6.Relay1 = dg_display(3, 1)

        m_structSystem_Par_6.Relay2 = dg_display(4, 1)

        m_structSystem_Par_6.Relay3 = dg_display(5, 1)

        m_structSystem_Par_6.Relay4 = dg_display(6, 1)

        m_structSystem_Par_6.Relay6 = dg_display(7, 1)

        m_structSystem_Par_6.Ana_Output1 = CByte(dg_display(8, 1))
        ' Example: in non-triac mode the user picks "SM_Analog1_Out2", the cell yields 1, and 2 is
        ' stored; in triac mode the cell value is stored as is.
        If m_boolIsTriac = False And m_structSystem_Par_6.Ana_Output1 = 1 Then
            m_structSystem_Par_6.Ana_Output1 = 2
        End If

        m_structSystem_Par_6.Ana_Output2 = CByte(dg_display(9, 1))

        m_structSystem_Par_6.Dig_In_2 = dg_display(10, 1)

        m_structSystem_Par_6.Pot = dg_display(11, 1)

        m_structSystem_Par_6.Cal_Steps = dg_display(12, 1)

        m_structSystem_Par_6.History_Res = dg_display(13, 1)

        ' For "07:05", Left gives "07", stored as 7, and Right gives "05", stored as 5; the split
        ' relies on exactly two digits on each side of the colon.
        m_structSystem_Par_6.Hhour = Left(dg_display(14, 1), 2)
        m_structSystem_Par_6.Mminutes = Right(dg_display(14, 1), 2)

        m_structSystem_Par_6.Curt_1(0) = dg_display(17, 1)
        m_structSystem_Par_6.Curt_2(0) = dg_display(18, 1)
        m_structSystem_Par_6.Empty_House = dg_display(19, 1)

        ' Mirrors selected fields into base-class variables so UpdateVariables can publish them
        ' after an edit; values changed only by CopyData are not mirrored here.
        m_byteSmartRelay1 = m_structSystem_Par_6.Relay1
        m_byteSmartRelay2 = m_structSystem_Par_6.Relay2
        m_byteSmartRelay3 = m_structSystem_Par_6.Relay3
        m_byteSmartRelay4 = m_structSystem_Par_6.Relay4
        m_byteSmartRelay6 = m_structSystem_Par_6.Relay6
        m_byteAllowNatural = m_structSystem_Par_6.Allow_Natural
        m_int16Analogoutput1 = m_structSystem_Par_6.Ana_Output1
        m_int16Analogoutput2 = m_structSystem_Par_6.Ana_Output2
        m_byteSmartEmptyHouse = m_structSystem_Par_6.Empty_House
        m_enumSmartCurve = m_structSystem_Par_6.Temp_Curve

    End Sub


    ''' <summary>
    ''' Appends ten values in fixed order after whatever VariablesList already holds; they reflect
    ''' the last UpdateStructVer5 run, not a later CopyData.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        VariablesList.Add(m_byteSmartRelay1)
        VariablesList.Add(m_byteSmartRelay2)
        VariablesList.Add(m_byteSmartRelay3)
        VariablesList.Add(m_byteSmartRelay4)
        VariablesList.Add(m_byteSmartRelay6)
        VariablesList.Add(m_byteAllowNatural)
        VariablesList.Add(m_int16Analogoutput1)
        VariablesList.Add(m_int16Analogoutput2)
        VariablesList.Add(m_byteSmartEmptyHouse)
        VariablesList.Add(m_enumSmartCurve)
    End Sub
    ''' <summary>
    ''' Validation runs only for version 5 and passes the row, column and table through unchanged.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Returns True without reading file_path or changing dg_table.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function
    Private Sub ChangeChartValues(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub
End Class
