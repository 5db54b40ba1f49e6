' Keeps the temperature-curve settings in SysTempCurve and moves them between the conversion
' buffer, a two-column grid and the controller. When the relay layout holds a radiant relay, it
' also borrows a Sys_RadiantHeaters from its related objects. That object's values fill grid rows
' 8 to 11, are validated here, are written back into its rad structure and are transmitted before
' this table. In primary vent mode the grid has 8 rows, or 12 with radiant; in other modes it
' shows only rows 0 and 1, Offset and Reminder.
Option Explicit On

Imports System.Collections.Generic
Imports DalnoMex

Public Class Sys_Temp_Curve

    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' CopyDataVer2 fills this from conv_buf and UpdateStructVer2 fills it from the grid; the grid
    ''' row order differs from the buffer order.
    ''' </summary>
    Public SysTempCurve As Sys_TempCurve_Struct

    ''' <summary>
    ''' Only InitializeTable sets this. It stays Nothing unless the radiant flag is True and a
    ''' related object with that exact type name is found.
    ''' </summary>
    Protected _Sys_RadiantHeaters As Sys_RadiantHeaters
    Sub New()
        m_intTableCommandID = 101
        _ShowColumnsHeader = False
        m_strTableName = "PB_Menu_S_8_8"
        ' Starts False; CheckRadiantExist and the RadiantExist setter are the only places that
        ' change it.
        m_boolRadiantExist = False
    End Sub


    ''' <summary>
    ''' Returns Reminder as it is held in the structure, in the DiffToTransmit form rather than the
    ''' DiffToView form shown in row 1.
    ''' </summary>
    Public ReadOnly Property Reminder() As Single
        Get
            Return SysTempCurve.Reminder
        End Get
    End Property


    Private m_boolRadiantExist As Boolean
    ''' <summary>
    ''' Lets a caller turn the radiant rows on; the relay scan in InitializeTable can turn the flag
    ''' on but never off.
    ''' </summary>
    Public WriteOnly Property RadiantExist() As Boolean
        Set(ByVal value As Boolean)
            m_boolRadiantExist = value
        End Set
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The relay scan must run before the related objects are searched, because the search
        ' depends on the flag it sets.
        Me.CheckRadiantExist()

        If m_boolRadiantExist = True Then
            ' Matching is on the runtime type name, so only an object whose class is exactly
            ' Sys_RadiantHeaters is taken, and the last match wins. While the flag is True, rows 9
            ' to 11 go through this reference, so the related objects must include one.
            For i = 0 To _RelatedObjects.Count - 1
                Select Case _RelatedObjects(i).GetType().Name
                    Case "Sys_RadiantHeaters"
                        _Sys_RadiantHeaters = CType(_RelatedObjects(i), Sys_RadiantHeaters)
                End Select
            Next
        Else
            ' With no radiant relays, the heater table is dropped and the related list is emptied,
            ' so TransmitData sends only this table.
            _Sys_RadiantHeaters = Nothing
            _RelatedObjects.Clear()
        End If
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

        ' The heater settings are copied into their buffer and sent first with the same
        ' addressing. If that send fails, the method returns False and this table is never sent.
        If Not _Sys_RadiantHeaters Is Nothing Then
            _Sys_RadiantHeaters.CopyData(DataDirection.ToByteArray)
            If Not _Sys_RadiantHeaters.TransmitData(Primery, Secondery, offset) Then Return False
        End If
        Return MyBase.TransmitData(Primery, Secondery, offset)

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)

        ' Buffer order is Min_Tun_Fan_On, Min_Heater, Temp_Comp_Percent, Dummy, Offset, Reminder,
        ' then the hysteresis and remaining differentials. Min_Tun_Fan_On and Dummy have no grid
        ' row and only pass through here.
        Dim iIndex As Integer = 1
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Min_Tun_Fan_On, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Min_Heater, data_direction, iIndex)

        Utilities.ElementConverterA(conv_buf, SysTempCurve.Temp_Comp_Percent, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Dummy, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Offset, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Reminder, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Target_Hyst, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Heater_Hyst, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Fast_Cool_respond, data_direction, iIndex)
        Utilities.ElementConverterA(conv_buf, SysTempCurve.Non_Brood_diff, data_direction, iIndex)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Me.Table_Version = 2 Then

            Return DisplayDataGridVer2(dg_display)

        Else


        End If

    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the read-only row labels and column 1 the centred values. Rows 0 and 1
        ' get one decimal in every mode.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter


        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"

        dg_display.CellFormat(1, 1) = "{0:0.0}"

        If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then

            ' Row 6 becomes a combo with the PP_Min_Vent_Combo texts 0, 1 and 2, the same keys
            ' UpdateDataGridVer2 builds from Min_Heater.
            dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell()
            dg_display.ComboCellList(6, 1) = Language("PP_Min_Vent_Combo0")
            dg_display.ComboCellList(6, 1) = Language("PP_Min_Vent_Combo1")
            dg_display.ComboCellList(6, 1) = Language("PP_Min_Vent_Combo2")
            dg_display.CellFormat(2, 1) = "{0:0.0}"

            'Heater Hysteresis
            dg_display.CellFormat(3, 1) = "{0:0.0}"

            'Fast Cool Respond
            dg_display.CellFormat(5, 1) = "{0:0.0}"

            'Non Brooding Diff_id
            dg_display.CellFormat(7, 1) = "{0:0.0}"

            If m_boolRadiantExist Then

                ' Row 8 is a header line with an empty value; rows 9 and 10 are the radiant
                ' differentials.
                dg_display.CellFormat(9, 1) = "{0:0.0}"
                'High Radiant Diffrence
                dg_display.CellFormat(10, 1) = "{0:0.0}"

                dg_display.SetRowAsHeader(8, 0)

            End If

        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If Me.Table_Version = 2 Then
            Me.m_intTableTotalColumns = 2

            ' The row count limits how many labels UpdateDataGridVer2 writes: 12 in primary mode
            ' with radiant, 8 without radiant, and 2 outside primary mode.
            If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then
                If m_boolRadiantExist = True Then
                    Me.m_intTableTotalRows = 12
                Else
                    Me.m_intTableTotalRows = 8
                End If
            Else
                Me.m_intTableTotalRows = 2
            End If


        Else

        End If


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version = 2 Then

            UpdateDataGridVer2(dg_table)
        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        ' Row i takes label key PP_Set_Points(i+1), so row 0 uses PP_Set_Points1.
        ' SetRowsAndColsNum must have set the row count first.
        For i = 0 To Me.m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PP_Set_Points" & (i + 1).ToString)
        Next
        ' Differential values are passed through DiffToView for display and through DiffToTransmit
        ' when read back. The percent, the combo and the ignition time are shown unconverted.
        dg_table(0, 1) = Me.DiffToView(SysTempCurve.Offset)
        dg_table(1, 1) = Me.DiffToView(SysTempCurve.Reminder)
        If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then

            dg_table(2, 1) = Me.DiffToView(SysTempCurve.Target_Hyst)
            dg_table(3, 1) = Me.DiffToView(SysTempCurve.Heater_Hyst)
            dg_table(4, 1) = SysTempCurve.Temp_Comp_Percent
            dg_table(5, 1) = Me.DiffToView(SysTempCurve.Fast_Cool_respond)
            ' Min_Heater picks the combo text; for example, a value of 2 selects
            ' PP_Min_Vent_Combo2.
            dg_table(6, 1) = Language("PP_Min_Vent_Combo" & Trim(CStr(SysTempCurve.Min_Heater)))
            dg_table(7, 1) = Me.DiffToView(SysTempCurve.Non_Brood_diff)
            If m_boolRadiantExist = True Then
                dg_table(8, 1) = ""
                dg_table(9, 1) = Me.DiffToView(_Sys_RadiantHeaters.rad.Rad_Diff)
                dg_table(10, 1) = Me.DiffToView(_Sys_RadiantHeaters.rad.High_Rad_Diff)
                dg_table(11, 1) = _Sys_RadiantHeaters.rad.Ignition_Rad_Time
            End If
        End If

        Me.UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 2 Then

            UpdateStructVer2(dg_table, dg_display)

        Else


        End If

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Cells are converted with CSng or CByte. Text that cannot be converted, or a byte value
        ' outside 0 to 255, makes the conversion throw.
        SysTempCurve.Offset = Me.DiffToTransmit(CSng(dg_table(0, 1)))

        SysTempCurve.Reminder = Me.DiffToTransmit(CSng(dg_table(1, 1)))

        If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then

            SysTempCurve.Target_Hyst = Me.DiffToTransmit(CSng(dg_table(2, 1)))
            SysTempCurve.Heater_Hyst = Me.DiffToTransmit(CSng(dg_table(3, 1)))
            SysTempCurve.Temp_Comp_Percent = CByte(dg_table(4, 1))
            SysTempCurve.Fast_Cool_respond = Me.DiffToTransmit(CSng(dg_table(5, 1)))
            ' Min_Heater alone is read from dg_display rather than dg_table.
            SysTempCurve.Min_Heater = CByte(dg_display(6, 1))
            SysTempCurve.Non_Brood_diff = Me.DiffToTransmit(CSng(dg_table(7, 1)))
            If m_boolRadiantExist = True Then
                _Sys_RadiantHeaters.rad.Rad_Diff = Me.DiffToTransmit(CSng(dg_table(9, 1)))
                _Sys_RadiantHeaters.rad.High_Rad_Diff = Me.DiffToTransmit(CSng(dg_table(10, 1)))
                _Sys_RadiantHeaters.rad.Ignition_Rad_Time = CByte(dg_table(11, 1))
            End If
        End If


    End Sub

#Region "Validate Function"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        Else

        End If

    End Sub

    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim lower_limit As Object = 0
        Dim upper_limit As Object = 0
        Dim obj_current_grid_value As Object = dg_table(row_num, col_num)


        ' Row 6, the combo, gets no check. Every other row restores its last accepted value from
        ' help_array when the cell is empty, fails CheckMinus, or is not numeric.
        Select Case row_num
            Case Is = 6

            Case Else
                If obj_current_grid_value.ToString() = "" Then
                    'Restore last values 
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                If Not CheckMinus(obj_current_grid_value) Or Not IsNumeric(obj_current_grid_value) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If


                ' Limits for differential rows are passed through DiffToView, so they are compared
                ' in the units the grid shows. Row 4 (0 to 30) and row 11 (0 to 240) use raw
                ' limits.
                Select Case row_num
                    Case Is = 0
                        lower_limit = Me.DiffToView(-5.5)
                        upper_limit = Me.DiffToView(5.5)
                    Case Is = 1
                        lower_limit = Me.DiffToView(0)
                        upper_limit = Me.DiffToView(55)
                    Case Is = 2, 3
                        lower_limit = Me.DiffToView(0.2)
                        upper_limit = Me.DiffToView(10)
                    Case Is = 4
                        lower_limit = 0
                        upper_limit = 30
                    Case Is = 5
                        lower_limit = Me.DiffToView(0.5)
                        upper_limit = Me.DiffToView(10)
                    Case Is = 7
                        'Non_Brood_Diff
                        lower_limit = Me.DiffToView(-55.5)
                        upper_limit = Me.DiffToView(10)

                    Case Is = 9
                        'Rad_Diff
                        lower_limit = Me.DiffToView(-10)
                        upper_limit = Me.DiffToView(10)
                    Case Is = 10
                        'High_Rad_Diff
                        lower_limit = Me.DiffToView(0)
                        upper_limit = Me.DiffToView(10)
                    Case Is = 11
                        'Ignition_Rad_Time
                        lower_limit = 0
                        upper_limit = 240
                End Select
                ' An out-of-range value shows PP_Message5 with both limits and restores the old
                ' value; for example, 35 in row 4 exceeds 30. An accepted value goes into
                ' help_array and becomes the value restored next time.
                If Not CheckMinMaxValue(obj_current_grid_value, lower_limit, upper_limit) Then

                    ShowMinMaxMsg(CType(Language("PP_Message5"), String), lower_limit, upper_limit)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                Else
                    help_array(row_num, col_num) = obj_current_grid_value
                End If
        End Select


    End Sub

#End Region
#Region "Find If Radiant Exists"
    Private Sub CheckRadiantExist()
        ' Scans relay slots 1 to 80 and stops at the first code from RADIANT1LOW to
        ' RADIANT8IGNITION, inclusive. It only ever sets the flag, never clears it.
        For i = 1 To 80
            If ((_RelaysLayout(i) >= modConsts.Relays.RADIANT1LOW) And (_RelaysLayout(i) <= modConsts.Relays.RADIANT8IGNITION)) Then m_boolRadiantExist = True : Exit For
        Next
    End Sub
#End Region

    Public Overrides Sub UpdateVariables(ByRef temp_reminder As Single)

        temp_reminder = SysTempCurve.Reminder

    End Sub

End Class
