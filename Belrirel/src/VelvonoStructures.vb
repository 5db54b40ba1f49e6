' Three table classes, each derived from SolnoLio.cTable, move device settings between a byte
' buffer (conv_buf) and an editable grid, with each step gated on Table_Version. CopyData packs or
' unpacks the structure fields through Utilities.ElementConverter in a fixed sequence.
' SetRowsAndColsNum sizes the grid, ConvertDataFromStructureToDataTable fills it and snapshots
' help_array, ValueValidation checks each edited cell and restores the help_array value on
' rejection, and UpdateStruct writes the grid back into the structures. Sys_Temp_Curve also shows
' and edits the fields of a Sys_RadiantHeaters object when the relay layout contains radiant relay
' codes, and it transmits that table before its own.
Imports DalnoMex

Public Class CurtainCalibration

    Inherits SolnoLio.cTable

#Region "Variables"

    ''' <summary>
    ''' Upper bound 5 gives six elements (indices 0 to 5), matching the six grid rows set in
    ''' SetRowsAndColsNum.
    ''' </summary>
    Private curtain_calib(5) As CurtainCalibration_Struct

#End Region

#Region "New Functions"

    Public Sub New()

        m_intTableCommandID = 27

        _ShowColumnsHeader = True
        m_strTableName = "Menu_7_8P"



    End Sub

#End Region





#Region "Copy Data Functions"

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        ' Only version 4 is handled, so for any other version the buffer and the structures are
        ' left untouched.
        If Table_Version = 4 Then CopyDataVer4(data_direction)

    End Sub

    Private Sub CopyDataVer4(data_direction As DalnoMex.DataDirection)

        Dim buff_size As Integer = 1

        ' Each entry converts open and then close, so the sequence runs open0, close0, open1,
        ' close1 and so on through entry 5.
        For i As Integer = 0 To curtain_calib.Length - 1

            With curtain_calib(i)

                Utilities.ElementConverter(conv_buf, .open, data_direction, buff_size, IsBigEndian)
                Utilities.ElementConverter(conv_buf, .close, data_direction, buff_size, IsBigEndian)
            End With

        Next i

    End Sub

#End Region

#Region "Prepare Grid For Display Functions"

    ''' <summary>
    ''' Unlike the other overrides in this class, this one does not check Table_Version.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Return DisplayDataGridVer4(dg_display)

    End Function

    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Header keys are built by appending the column index, so columns 0 to 2 use "PPE_Curtain
        ' Calibration0" to "PPE_Curtain Calibration2". The "{0:0}" format shows whole numbers.
        For i As Integer = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language.Item("PPE_Curtain Calibration" & CStr(i)))
            dg_display.ColumnFormat(i) = "{0:0}"
        Next

        ' Column 0 holds the generated row numbers 1 to 6, which are labels and not data.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True
    End Function

#End Region

#Region "Set Cols and Rows Functions"

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 4 Then

            ' The three columns are row number, close and open. The grid shows close before open,
            ' while the buffer order is open before close.
            m_intTableTotalColumns = 3
            m_intTableTotalRows = 6

        End If

    End Sub

#End Region

#Region "Update Data Table Functions"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 4 Then UpdateDataGridVer4(dg_table)

    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1

            ' Row i shows i + 1, so entry 0 appears as row 1.
            dg_table(i, 0) = CStr(i + 1)
            dg_table(i, 1) = curtain_calib(i).close
            dg_table(i, 2) = curtain_calib(i).open


        Next i

        ' Snapshots the freshly loaded values so that validation can restore a cell after a
        ' rejected edit.
        UpdateHelpArray(dg_table)

    End Sub

#End Region

#Region "Update Structure Functions"

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 4 Then UpdateStructVer4(dg_table, dg_display)

    End Sub

    Private Sub UpdateStructVer4(dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridDisplay)

        For i As Integer = 0 To m_intTableTotalRows - 1



            ' CShort is applied to values that validation has already limited to the range 0 to
            ' 1023.
            curtain_calib(i).close = CShort(dg_table(i, 1))
            curtain_calib(i).open = CShort(dg_table(i, 2))


        Next i

    End Sub

#End Region

#Region "Validation Functions"

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 4 Then ValueValidationVer4(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer4(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim Min As Object = 0, Max As Object = 0
        Dim value = dg_table(row_num, col_num)

        ' An emptied cell falls back to its last accepted value.
        If value.ToString = "" Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)

        ElseIf Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then

            ' Input rejected by Utilities.CheckMinus, or input that is not numeric, is replaced by
            ' the last accepted value.
            dg_table(row_num, col_num) = help_array(row_num, col_num)

        Else

            ' Both data columns share the range 0 to 1023. For example, entering 1024 shows the
            ' range message and restores the previous value.
            Max = 1023
            Min = 0

            If Utilities.CheckMinMaxValue(value, Min, Max) = False Then

                Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), Min, Max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)

            Else

                ' An accepted value becomes the new baseline for later restores of this cell.
                help_array(row_num, col_num) = value


            End If

        End If

    End Sub

#End Region

End Class


Public Class Sys_Temp_Curve

    Inherits SolnoLio.cTable

#Region "Variables"

    ''' <summary>
    ''' Assigned in InitializeTable from the related objects and read or written by every versioned
    ''' method below.
    ''' </summary>
    Friend m_objSys_TempCurve_Struct As Sys_TempCurve_Struct
    Private m_objSys_RadiantHeaters As Sys_RadiantHeaters
    Private m_objRelayLayout As RelayLayout
    ''' <summary>
    ''' Computed only in SetRowsAndColsNum. It then controls the row count, the cell formats, which
    ''' rows are filled and written back, and whether the heater table is transmitted.
    ''' </summary>
    Private radiant_exist As Boolean

#End Region

#Region "New Functions"

    Public Sub New()

        m_intTableCommandID = 102

        _ShowColumnsHeader = False
        m_strTableName = "PB_Menu_S_8_8"

    End Sub

#End Region

#Region "Public Functions"

    Public ReadOnly Property Reminder() As Single
        Get

            ' Returns the raw structure value, without the DiffToView conversion that the grid
            ' applies.
            Return m_objSys_TempCurve_Struct.Reminder

        End Get
    End Property

#End Region

#Region "Initialization Functions"
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Objects are matched by runtime type name. Names other than the three listed are ignored,
        ' and if two objects share a name, the later one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_TempCurve_Struct"
                    m_objSys_TempCurve_Struct = CType(_RelatedObjects(i), Sys_TempCurve_Struct)
                Case "Sys_RadiantHeaters"
                    m_objSys_RadiantHeaters = CType(_RelatedObjects(i), Sys_RadiantHeaters)
                Case "RelayLayout"
                    m_objRelayLayout = CType(_RelatedObjects(i), RelayLayout)
            End Select
        Next

    End Sub

#End Region

#Region "Transmit Functions"

    Public Overrides Function TransmitData(Primery As Byte, Secondery As Byte, offset As UInt16) As Boolean

        'Transmit Data of RadiantHeaters
        If radiant_exist Then

            ' When radiant rows exist, the heater structure is packed and sent first with the same
            ' Primery, Secondery and offset. If that send fails, this table is never sent.
            m_objSys_RadiantHeaters.CopyData(DalnoMex.DataDirection.RightToLeft)
            If Not m_objSys_RadiantHeaters.TransmitData(Primery, Secondery, offset) Then Return False

        End If

        Return MyBase.TransmitData(Primery, Secondery, offset)

    End Function

#End Region

#Region "Copy Data Functions"

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        If Table_Version = 1 Then CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        Dim buff_size As Integer = 1

        With m_objSys_TempCurve_Struct
            Utilities.ElementConverter(conv_buf, .Min_If_Heater, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Temp_Comp_Precent, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Offset, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Reminder, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Target_Hyst, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Heater_Hyst, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Fast_Cool_Respond, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .High_Heater_Diff, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Non_Brood_Diff, data_direction, buff_size, IsBigEndian)

        End With

    End Sub

#End Region

#Region "Prepare Grid For Display Functions"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' For versions other than 1 the function ends without a Return and yields False.
        If Table_Version = 1 Then Return DisplayDataGridVer1(dg_display)

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Row 5 (Min_If_Heater) becomes a combo cell. Its entries come from the keys
        ' PPE_Combo_Yes_No0 and PPE_Combo_Yes_No1, the same keys that UpdateDataGridVer1 selects
        ' using the stored byte.
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Combo_Yes_No0")
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Combo_Yes_No1")

        ' One-decimal formats apply to the rows converted by DiffToView. Rows 5 and 7 are
        ' excluded: row 5 is the combo and row 7 is the plain percentage.
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"

        dg_display.CellFormat(6, 1) = "{0:0.0}"
        dg_display.CellFormat(8, 1) = "{0:0.0}"

        If radiant_exist Then

            dg_display.CellFormat(10, 1) = "{0:0.0}"
            dg_display.CellFormat(11, 1) = "{0:0.0}"

            ' Row 9 acts as the heading that separates the radiant section. Its value cell is
            ' blanked in UpdateDataGridVer1.
            dg_display.SetRowAsHeader(9, 0)

        End If


        Return True
    End Function

#End Region

#Region "Set Cols and Rows Functions"

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            ' CheckRadiant reads m_objRelayLayout, so InitializeTable must have run before this
            ' call.
            radiant_exist = CheckRadiant()

            If radiant_exist Then
                'one header row and 3 rows for Sys_RadiantHeaters
                m_intTableTotalRows = 13
            Else
                ' Rows 0 to 8 hold the nine curve fields. With radiant heaters, row 9 is the
                ' heading and rows 10 to 12 hold the three heater fields, which gives 13 rows.
                m_intTableTotalRows = 9
            End If
        End If

    End Sub

#End Region

#Region "Update Data Table Functions"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)


    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1

            ' Addition binds tighter than &, so i = 0 produces the key "PPE_Set_Point1".
            dg_table(i, 0) = Language("PPE_Set_Point" & i + 1)

        Next i

        With m_objSys_TempCurve_Struct

            dg_table(0, 1) = DiffToView(.Offset)
            dg_table(1, 1) = DiffToView(.Reminder)
            dg_table(2, 1) = DiffToView(.Target_Hyst)
            dg_table(3, 1) = DiffToView(.Heater_Hyst)
            dg_table(4, 1) = DiffToView(.High_Heater_Diff)

            ' The stored byte selects the label key. For example, Min_If_Heater = 1 gives
            ' "PPE_Combo_Yes_No1".
            dg_table(5, 1) = Language("PPE_Combo_Yes_No" & .Min_If_Heater)

            dg_table(6, 1) = DiffToView(.Non_Brood_Diff)
            ' The percentage is shown raw, without DiffToView, and validation limits it to the
            ' range 0 to 30.
            dg_table(7, 1) = .Temp_Comp_Precent
            dg_table(8, 1) = DiffToView(.Fast_Cool_Respond)

        End With

        If radiant_exist Then

            dg_table(9, 1) = ""

            dg_table(10, 1) = DiffToView(m_objSys_RadiantHeaters.rad.Rad_Diff)
            dg_table(11, 1) = DiffToView(m_objSys_RadiantHeaters.rad.High_Rad_Diff)
            ' The ignition time is shown raw, and validation limits it to the range 0 to 240.
            dg_table(12, 1) = m_objSys_RadiantHeaters.rad.Ignition_Rad_Time

        End If

        UpdateHelpArray(dg_table)

    End Sub
#End Region

#Region "Update Structure Functions"

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display)

    End Sub

    Private Sub UpdateStructVer1(dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridDisplay)

        With m_objSys_TempCurve_Struct

            .Offset = DiffToTransmit(dg_table(0, 1))
            .Reminder = DiffToTransmit(dg_table(1, 1))
            .Target_Hyst = DiffToTransmit(dg_table(2, 1))
            .Heater_Hyst = DiffToTransmit(dg_table(3, 1))
            .High_Heater_Diff = DiffToTransmit(dg_table(4, 1))
            ' This is the one field read from dg_display rather than dg_table, taken from the
            ' combo cell at row 5.
            .Min_If_Heater = CByte(dg_display.Item(5, 1))
            .Non_Brood_Diff = DiffToTransmit(dg_table(6, 1))
            .Temp_Comp_Precent = CByte(dg_table(7, 1))
            .Fast_Cool_Respond = DiffToTransmit(dg_table(8, 1))

        End With

        If radiant_exist Then

            ' Writes go into the shared heater object, which TransmitData later packs and sends.
            m_objSys_RadiantHeaters.rad.Rad_Diff = DiffToTransmit(dg_table(10, 1))
            m_objSys_RadiantHeaters.rad.High_Rad_Diff = DiffToTransmit(dg_table(11, 1))
            m_objSys_RadiantHeaters.rad.Ignition_Rad_Time = CByte(dg_table(12, 1))

        End If

    End Sub

#End Region

#Region "Validation Functions"

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then ValueValidationVer1(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim Min As Object = 0, Max As Object = 0
        Dim value = dg_table(row_num, col_num)

        ' Row 5 is the combo row, so its free-text checks are skipped.
        If row_num = 5 Then
            Exit Sub
        End If

        ' An emptied cell falls back to its last accepted value.
        If value.ToString = "" Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End If

        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then


            dg_table(row_num, col_num) = help_array(row_num, col_num)



        Else

            ' Each limit is written in the same units as the structure value and passed through
            ' DiffToView, the conversion used when filling the grid, so it compares against the
            ' displayed number. Rows 7 and 12 use raw limits because those rows are shown
            ' unconverted.
            Select Case row_num

                Case 0
                    ' The offset may range from -5.5 to 5.5 before conversion.
                    Min = DiffToView(-5.5)
                    Max = DiffToView(5.5)


                Case 1
                    Min = DiffToView(0)
                    Max = DiffToView(55)


                Case 2, 3
                    ' Both hysteresis rows share a lower limit of 0.2 and an upper limit of 10.
                    Min = DiffToView(0.2)
                    Max = DiffToView(10)

                Case 4
                    Min = DiffToView(0)
                    Max = DiffToView(10)


                Case 6
                    ' The non-brood difference allows negative values down to -55, but the upper
                    ' limit is only 10.
                    Min = DiffToView(-55)
                    Max = DiffToView(10)

                Case 7
                    Min = 0
                    Max = 30

                Case 8
                    Min = DiffToView(0.5)
                    Max = DiffToView(10)


                Case 10
                    Min = DiffToView(-10)
                    Max = DiffToView(10)

                Case 11
                    Min = DiffToView(0)
                    Max = DiffToView(10)

                Case 12
                    Min = 0
                    Max = 240

            End Select

            ' On failure the message shows the converted limits and the previous value is
            ' restored. On success the new value becomes the restore baseline.
            If Utilities.CheckMinMaxValue(value, Min, Max) = False Then

                Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), Min, Max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)

            Else

                help_array(row_num, col_num) = value


            End If

        End If

    End Sub

    Private Function CheckRadiant() As Boolean

        ' Scans relay positions 1 to 40. Any position holding a code from 17 to 40 counts as a
        ' radiant heater; for example, a position holding 20 returns True at once.
        For i = 1 To 40
            If CByte(m_objRelayLayout(i)) >= 17 And CByte(m_objRelayLayout(i)) <= 40 Then Return True
        Next

        Return False

    End Function

#End Region

    Public Overrides Sub UpdateVariables(ByRef temp_reminder As Single)

        ' Hands back the same raw Reminder value that the Reminder property exposes.
        temp_reminder = m_objSys_TempCurve_Struct.Reminder

    End Sub

End Class


Public Class Sys_RadiantHeaters

    Inherits SolnoLio.cTable

#Region "Variables"

    ''' <summary>
    ''' Sys_Temp_Curve edits this structure directly in its rows 10 to 12 through Friend access.
    ''' </summary>
    Friend rad As Sys_RadiantHeaters_Struct

#End Region

#Region "New Functions"

    Public Sub New()

        m_intTableCommandID = 103

        ' Uses the same table name as Sys_Temp_Curve but its own command ID.
        m_strTableName = "PB_Menu_S_8_8"

    End Sub

#End Region

#Region "Copy Data Functions"

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        If Table_Version = 1 Then CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        Dim buff_size As Integer = 1

        With rad
            ' The buffer sequence is Ignition_Rad_Time, Dummy, Rad_Diff, High_Rad_Diff. Dummy has
            ' no grid row but is still copied in both directions.
            Utilities.ElementConverter(conv_buf, .Ignition_Rad_Time, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Dummy, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .Rad_Diff, data_direction, buff_size, IsBigEndian)
            Utilities.ElementConverter(conv_buf, .High_Rad_Diff, data_direction, buff_size, IsBigEndian)
        End With

    End Sub

#End Region

#Region "Prepare Grid For Display Functions"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' This table builds no grid of its own. Its values are displayed and validated through
        ' Sys_Temp_Curve.
        Return False

    End Function

#End Region

#Region "Set Cols and Rows Functions"

    ''' <summary>
    ''' This override and the grid-related overrides below it are empty, so this class only supplies
    ''' copying, through CopyData, and the base class's transmission.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub

#End Region

#Region "Update Data Table Functions"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

#End Region

#Region "Update Structure Functions"

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

#End Region

#Region "Validation Functions"

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

#End Region

End Class
