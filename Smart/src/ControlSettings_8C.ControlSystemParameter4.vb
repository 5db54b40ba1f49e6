' Two cSmartTable subclasses are defined here, and in the shown code only table version 5 is
' handled. ControlSystemParameter4 keeps one System_Par_4_Struct record and moves it between three
' forms. CopyData moves it to or from the conv_buf byte buffer.
' ConvertDataFromStructureToDataTable turns it into a localized two-column grid. UpdateStruct
' reads the edited grid back into the record. The relay, analog output, empty-house and curve
' values read back are also copied into shared fields, which UpdateVariables publishes.
' ControlSettings_8C declares a settings structure and the same version-5 dispatch for validation.
Imports SolnoLio
Imports DalnoMex
Imports SolnoLio.cSmartTable.DG_Enumerators
Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable

    ''' <summary>
    ''' Groups the fan, heating, cooling, curtain, ventilation and timer settings of one record,
    ''' with several instances of the same element type for numbered units.
    ''' </summary>
    Public Structure Settings_8_Struct
        Dim Var_Fan1 As SM_VAR_FAN
        Dim Var_Fan2 As SM_VAR_FAN
        Dim VAR_HEAT1 As SM_VAR_HEAT
        Dim Mv_Fan1 As SM_MV_FAN
        Dim Mv_Fan2 As SM_MV_FAN
        Dim On_Off_Fan1 As SM_ON_OFF_FAN
        Dim On_Off_Fan2 As SM_ON_OFF_FAN
        Dim On_Off_Fan3 As SM_ON_OFF_FAN
        Dim On_Off_Fan4 As SM_ON_OFF_FAN
        Dim On_Off_Fan5 As SM_ON_OFF_FAN
        Dim COOLING As SM_COOLING
        Dim Room_Heat As SM_ROOM_HEAT
        Dim Floor_Heat As SM_FLOOR_HEAT
        Dim Curtain_Set1 As SM_SET_Curtain
        Dim Curtain_Set2 As SM_SET_Curtain
        Dim Natural As SM_NATURAL_CON
        Dim Inlet As SM_INLET
        Dim User_Timer1 As SM_TIMER
        Dim User_Timer2 As SM_TIMER
        Dim User_Timer3 As SM_TIMER
    End Structure

    ''' <summary>
    ''' Only Table_Version 5 is validated; for any other version, an edited cell passes with no
    ''' check.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 5
                ValueValidationVer5(row_num, col_num, dg_table)

        End Select
    End Sub

    ''' <summary>
    ''' Returns True without reading the table, file path or title.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Return True
    End Function

    Private Overloads Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class


Partial Public Class ControlSystemParameter4
    Inherits SolnoLio.cSmartTable

    ''' <summary>
    ''' The single record that every Ver5 routine reads or writes; the buffer, the grid and the
    ''' published variables are all derived from it.
    ''' </summary>
    Private m_structSystem_Par_4 As System_Par_4_Struct
    Private m_dgt As datagridTable

    ''' <summary>
    ''' Fourteen Byte fields followed by two Int16 fields. Dig_In_2 and Dummy are never shown in the
    ''' grid but still pass through CopyDataVer5, so they keep whatever the buffer supplied.
    ''' </summary>
    Public Structure System_Par_4_Struct
        Dim Hhour As Byte
        Dim Mminutes As Byte
        Dim Temp_Curve As Byte
        Dim Relay1 As Byte
        Dim Relay2 As Byte
        Dim Relay3 As Byte
        Dim Relay4 As Byte
        Dim Temp3_In_Out As Byte
        Dim Dig_In_2 As Byte
        Dim Unit As Byte
        Dim BaudRate As Byte
        Dim History_Res As Byte
        Dim Empty_House As Byte
        Dim Dummy As Byte
        Dim Ana_Output1 As Int16
        Dim Ana_Output2 As Int16
    End Structure


    Public ReadOnly Property mTemp_Curve() As Byte
        Get
            mTemp_Curve = m_structSystem_Par_4.Temp_Curve
        End Get
    End Property
    Public ReadOnly Property mTemp3_In_Out() As Byte
        Get
            mTemp3_In_Out = m_structSystem_Par_4.Temp3_In_Out
        End Get
    End Property
    ''' <summary>
    ''' The Int16 field is returned as Byte, so it must hold 0 to 255 or the narrowing conversion
    ''' raises an OverflowException.
    ''' </summary>
    Public ReadOnly Property mAnalogOutput1() As Byte
        Get
            mAnalogOutput1 = CInt(m_structSystem_Par_4.Ana_Output1)
        End Get
    End Property

    ''' <summary>
    ''' Same narrowing as mAnalogOutput1: values outside 0 to 255 raise an OverflowException.
    ''' </summary>
    Public ReadOnly Property mAnalogOutput2() As Byte
        Get
            mAnalogOutput2 = CInt(m_structSystem_Par_4.Ana_Output2)
        End Get
    End Property

    Public ReadOnly Property mRelay1() As Byte
        Get
            mRelay1 = m_structSystem_Par_4.Relay1

        End Get

    End Property
    Public ReadOnly Property mRelay2() As Byte
        Get
            mRelay2 = m_structSystem_Par_4.Relay2

        End Get

    End Property
    Public ReadOnly Property mRelay3() As Byte
        Get
            mRelay3 = m_structSystem_Par_4.Relay3

        End Get

    End Property
    Public ReadOnly Property mRelay4() As Byte
        Get
            mRelay4 = m_structSystem_Par_4.Relay4

        End Get

    End Property
    Public ReadOnly Property mEmptyHouse() As Byte
        Get
            mEmptyHouse = m_structSystem_Par_4.Empty_House

        End Get

    End Property

    ''' <summary>
    ''' &amp;H35S is a Short hexadecimal literal. The table hides its column headers and is marked
    ''' as sendable.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = &H35S
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Dispatches on Table_Version; any version other than 5 leaves both the record and the buffer
    ''' untouched.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 5
                CopyDataVer5(data_direction)

        End Select
    End Sub

    ''' <summary>
    ''' One routine serves both directions, chosen by data_direction. The same counter, starting at
    ''' 1, is handed through every call, so the sequence of calls sets which part of conv_buf each
    ''' field uses. It must stay in step with the field order of System_Par_4_Struct, including the
    ''' unused Dummy byte before the two Int16 values.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Dim counter As Integer = 1
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Hhour, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Mminutes, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Temp_Curve, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Relay1, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Relay2, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Relay3, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Relay4, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Temp3_In_Out, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Dig_In_2, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Unit, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.BaudRate, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.History_Res, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Empty_House, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Dummy, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Ana_Output1, data_direction, counter, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_4.Ana_Output2, data_direction, counter, IsBigEndian)


    End Sub


    ''' <summary>
    ''' Versions other than 5 report success without formatting the grid.
    ''' </summary>
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Table_Version
            Case 5
                Return DisplayDataGridVer5(dg_display)
            Case Else
        End Select
        Return True
    End Function


    ''' <summary>
    ''' Labels come from Language keys suffixed with the row index; with the 13 rows from
    ''' SetRowsAndColsNum, they run from SM_System_Table_Ver4_0 to SM_System_Table_Ver4_12.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim i As Byte
        For i = 0 To m_intTableTotalRows - 1
            dg_display(i, 0) = (Language("SM_System_Table_Ver4_" & i)).ToString
        Next

        ' Unit (row 10) and baud rate (row 11) are display-only; UpdateStructVer5 does not read
        ' them back, so the record keeps the received values.
        dg_display.TheDataGrid.Rows(10).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(11).Cells(1).ReadOnly = True

        ' Rows 0 to 8 and row 12 become drop-down cells; rows 9 to 11 stay as text cells.
        For i = 0 To 8
            dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
        Next

        dg_display.CellPresentation(12, 1) = New DataGridViewComboBoxCell
        ' The entries for each row are listed in the same order as the byte codes that
        ' UpdateDataGridVer5 maps to labels. For example, row 2 lists SM_Relay0, SM_Relay7 and
        ' SM_Relay1 for Relay1 codes 0, 1 and 2. Changing one list without the other would show
        ' wrong labels.
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point0")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point1")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point2")
        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys0")
        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys1")
        dg_display.ComboCellList(2, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(2, 1) = Language("SM_Relay7")
        dg_display.ComboCellList(2, 1) = Language("SM_Relay1")
        dg_display.ComboCellList(3, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(3, 1) = Language("SM_Relay8")
        dg_display.ComboCellList(3, 1) = Language("SM_Relay2")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay9")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay15")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay14")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay16")
        ' The analog output 1 choices depend on m_boolIsTriac, which must agree with the branch
        ' UpdateDataGridVer5 takes for row 6.
        If m_boolIsTriac Then
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out_Triac0")
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out_Triac1")
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out_Triac2")
        Else
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out0")
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out1")
            dg_display.ComboCellList(6, 1) = Language("SM_Analog1_Out2")
        End If
        dg_display.ComboCellList(7, 1) = Language("SM_Analog2_Out0")
        dg_display.ComboCellList(7, 1) = Language("SM_Analog2_Out1")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res0")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res1")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res2")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res3")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res4")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res5")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res6")
        dg_display.ComboCellList(8, 1) = Language("SM_Hist_Res7")
        ' Formats the time cell in row 9 as two digit pairs; UpdateDataGridVer5 already writes it
        ' as text in the form HH:MM.
        dg_display.CellFormat(9, 1) = "{0:00:00}"
        dg_display.ComboCellList(12, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(12, 1) = Language("SM_NO_YES1")


        Return True
    End Function

    ''' <summary>
    ''' Fixes the grid at 2 columns (label and value) and 13 rows. DisplayDataGridVer5 and the Ver5
    ''' update routines address rows 0 to 12 directly.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 13


    End Sub

    ''' <summary>
    ''' Only version 5 fills the grid; other versions leave it unchanged.
    ''' </summary>
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 5
                UpdateDataGridVer5(dg_table)
        End Select
    End Sub


    ''' <summary>
    ''' Most labels are found by appending the stored code to a Language key, so a Temp_Curve of 2
    ''' looks up SM_Curve_Point2.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        dg_table.AddData(Language("SM_Curve_Point" & m_structSystem_Par_4.Temp_Curve), 0, 1)
        dg_table.AddData(Language("SM_Temp_Sys" & m_structSystem_Par_4.Temp3_In_Out), 1, 1)

        ' The relays go through Select Case because their codes do not match key suffixes; for
        ' example, Relay3 code 2 maps to SM_Relay15. A code outside 0 to 2 adds nothing, leaving
        ' that cell as it was.
        Select Case m_structSystem_Par_4.Relay1
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 2, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay7"), 2, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay1"), 2, 1)
        End Select
        Select Case m_structSystem_Par_4.Relay2
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 3, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay8"), 3, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay2"), 3, 1)
        End Select
        Select Case m_structSystem_Par_4.Relay3
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 4, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay9"), 4, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay15"), 4, 1)
        End Select
        Select Case m_structSystem_Par_4.Relay4
            Case 0
                dg_table.AddData(Language("SM_Relay0"), 5, 1)
            Case 1
                dg_table.AddData(Language("SM_Relay14"), 5, 1)
            Case 2
                dg_table.AddData(Language("SM_Relay16"), 5, 1)
        End Select

        If m_boolIsTriac Then
            dg_table.AddData(Language("SM_Analog1_Out_Triac" & m_structSystem_Par_4.Ana_Output1), 6, 1)
        Else
            dg_table.AddData(Language("SM_Analog1_Out" & m_structSystem_Par_4.Ana_Output1), 6, 1)
        End If

        dg_table.AddData(Language("SM_Analog2_Out" & m_structSystem_Par_4.Ana_Output2), 7, 1)
        dg_table.AddData(Language("SM_Hist_Res" & m_structSystem_Par_4.History_Res), 8, 1)
        ' Each part is padded to two digits, so Hhour 7 and Mminutes 5 give "07:05";
        ' UpdateStructVer5 depends on this fixed layout.
        dg_table.AddData(String.Format("{0:00}", m_structSystem_Par_4.Hhour) & ":" & String.Format("{0:00}", m_structSystem_Par_4.Mminutes), 9, 1)
        ' Unit is written as its raw number, not as a localized label.
        dg_table.AddData(m_structSystem_Par_4.Unit, 10, 1)
        dg_table.AddData(Language("SM_Baud_Rate" & m_structSystem_Par_4.BaudRate), 11, 1)
        dg_table.AddData(Language("SM_NO_YES" & m_structSystem_Par_4.Empty_House), 12, 1)

        ' Called only after all 13 value cells have been written.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' AbortTransmit is accepted but not set; only version 5 copies grid values into the record.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 5
                UpdateStructVer5(dg_table, dg_display)
        End Select

    End Sub


    ''' <summary>
    ''' CByte on each cell fails with an exception if the cell holds something not convertible to a
    ''' number from 0 to 255. Unit, BaudRate, Dig_In_2 and Dummy are not read from the grid.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        m_structSystem_Par_4.Temp_Curve = CByte(dg_display(0, 1))
        m_structSystem_Par_4.Temp3_In_Out = CByte(dg_display(1, 1))
        m_structSystem_Par_4.Relay1 = CByte(dg_display(2, 1))
        m_structSystem_Par_4.Relay2 = CByte(dg_display(3, 1))
        m_structSystem_Par_4.Relay3 = CByte(dg_display(4, 1))
        m_structSystem_Par_4.Relay4 = CByte(dg_display(5, 1))
        m_structSystem_Par_4.Ana_Output1 = CByte(dg_display(6, 1))
        m_structSystem_Par_4.Ana_Output2 = CByte(dg_display(7, 1))
        m_structSystem_Par_4.History_Res = CByte(dg_display(8, 1))
        ' Takes the first and last two characters of the HH:MM text; for example, "07:45" gives
        ' Hhour 7 and Mminutes 45. Text in any other shape yields wrong values or a conversion
        ' error.
        m_structSystem_Par_4.Hhour = (CByte(Strings.Left((dg_display(9, 1)), 2)))
        m_structSystem_Par_4.Mminutes = (CByte(Strings.Right((dg_display(9, 1)), 2)))
        m_structSystem_Par_4.Empty_House = CByte(dg_display(12, 1))
        ' Mirrors the new values into the shared fields that UpdateVariables publishes; in this
        ' code, only this routine assigns them.
        m_byteSmartRelay1 = m_structSystem_Par_4.Relay1
        m_byteSmartRelay2 = m_structSystem_Par_4.Relay2
        m_byteSmartRelay3 = m_structSystem_Par_4.Relay3
        m_byteSmartRelay4 = m_structSystem_Par_4.Relay4
        m_int16Analogoutput1 = m_structSystem_Par_4.Ana_Output1
        m_int16Analogoutput2 = m_structSystem_Par_4.Ana_Output2
        m_byteSmartEmptyHouse = m_structSystem_Par_4.Empty_House
        m_enumSmartCurve = m_structSystem_Par_4.Temp_Curve
    End Sub


    ''' <summary>
    ''' Appends eight values in a fixed order: relays 1 to 4, analog outputs 1 and 2, empty house,
    ''' and curve. They reflect the most recent UpdateStructVer5 call.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_byteSmartRelay1)
        VariablesList.Add(m_byteSmartRelay2)
        VariablesList.Add(m_byteSmartRelay3)
        VariablesList.Add(m_byteSmartRelay4)
        VariablesList.Add(m_int16Analogoutput1)
        VariablesList.Add(m_int16Analogoutput2)
        VariablesList.Add(m_byteSmartEmptyHouse)
        VariablesList.Add(m_enumSmartCurve)
    End Sub

    ''' <summary>
    ''' Like ControlSettings_8C, only Table_Version 5 is validated; other versions accept any edit.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 5
                ValueValidationVer5(row_num, col_num, dg_table)

        End Select
    End Sub

    ''' <summary>
    ''' Returns True without reading the table, file path or title.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Return True
    End Function

    Private Overloads Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class
