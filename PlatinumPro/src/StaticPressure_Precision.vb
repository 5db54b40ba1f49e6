''' <summary>
''' Edits a fixed 14-row table of static-pressure setpoints and alarms and moves the values between
''' the grid, the static_pressure structure and the buffer conv_buf. CopyData reads or writes the
''' structure's fields through conv_buf in one fixed order. ConvertDataFromStructureToDataTable
''' shows them in the user's pressure unit through PressureToView, and UpdateStruct converts edited
''' cells back with PressureToTransmit. ValueValidation checks each edited cell against
''' unit-dependent limits and limits taken from neighbouring rows, and restores the value kept in
''' help_array when an entry is rejected. Rows 0, 6 and 11 head three groups: index 0 of the arrays,
''' index 1, and the attic value with Banb(2).
''' </summary>
Public Class StaticPressure_Precision : Inherits cPlatinumProTable

    Dim static_pressure As StaticPressure_Struct

    Public Sub New()
        m_intTableCommandID = 42
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Int16
        Dim intIndex As Integer = 1

        ' Reading into the structure first allocates its arrays. A fresh structure's array fields
        ' are Nothing, so indexing them would throw.
        If data_direction = DalnoMex.DataDirection.ToStructure Then
            static_pressure.Initialize()
        End If

        ' The call order fixes the buffer layout for both directions: attic, then the pairs of
        ' Low_Temp, High_Temp, Low_Alarm and High_Alarm, then the Banb values. That is 12 values,
        ' with intIndex starting at 1.
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.attic, data_direction, intIndex)

        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.Low_Temp(0), data_direction, intIndex)
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.Low_Temp(1), data_direction, intIndex)

        ' High_Temp(1) has no grid row, so it goes back out with the value last read.
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.High_Temp(0), data_direction, intIndex)
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.High_Temp(1), data_direction, intIndex)

        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.Low_Alarm(0), data_direction, intIndex)
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.Low_Alarm(1), data_direction, intIndex)

        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.High_Alarm(0), data_direction, intIndex)
        DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.High_Alarm(1), data_direction, intIndex)

        ' The loop follows Banb's length, which is three entries after Initialize.
        For i = 0 To static_pressure.Banb.Length - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, static_pressure.Banb(i), data_direction, intIndex)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Pascal shows whole numbers, PSI shows two decimals and the other listed units show
        ' three. A unit not listed, such as KPa_hun, leaves column 1's format unchanged.
        Select Case Me.m_objProgramSetup.PressureUnit
            Case DalnoMex.PressureUnits.Inches_H2O_hun, DalnoMex.PressureUnits.mm_H2O
                dg_display.ColumnFormat(1) = "{0:0.000}"
            Case DalnoMex.PressureUnits.Pascal_Pa
                dg_display.ColumnFormat(1) = "{0:0}"
            Case DalnoMex.PressureUnits.KPa
                dg_display.ColumnFormat(1) = "{0:0.000}"
            Case DalnoMex.PressureUnits.PSI
                dg_display.ColumnFormat(1) = "{0:0.00}"

        End Select

        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.PrecisionView

        ' Header rows hold no value: row 0's value cell is never filled, and rows 6 and 11 get
        ' empty strings.
        dg_display.SetRowAsHeader(0, 0)
        dg_display.SetRowAsHeader(6, 0)
        dg_display.SetRowAsHeader(11, 0)

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 14

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' The loop captions rows 0 to 8 as PP_P_Pressure0 to PP_P_Pressure8. The lines after it
        ' override row 8 and fill rows 9 to 13, so the second group reuses captions 3, 4 and 5;
        ' for example, row 9 reads PP_P_Pressure4 like row 4.
        For i As Integer = 0 To 8
            dg_table.AddData(Language("PP_P_Pressure" & i), i, 0)
        Next
        dg_table.Item(8, 0) = Language("PP_P_Pressure3")
        dg_table.Item(9, 0) = Language("PP_P_Pressure4")
        dg_table.Item(10, 0) = Language("PP_P_Pressure5")
        dg_table.Item(11, 0) = Language("PP_P_Pressure8")
        dg_table.Item(12, 0) = Language("PP_P_Pressure7")
        dg_table.Item(13, 0) = Language("PP_P_Pressure5")


        ' Rows 1 to 5 show index 0 of each array converted to the user's unit, and rows 7 to 10
        ' show index 1.
        dg_table.AddData(PressureToView(static_pressure.Low_Temp(0)), 1, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Temp(0)), 2, 1)
        dg_table.AddData(PressureToView(static_pressure.Low_Alarm(0)), 3, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Alarm(0)), 4, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(0)), 5, 1)

        dg_table.AddData("", 6, 1)
        dg_table.AddData(PressureToView(static_pressure.Low_Temp(1)), 7, 1)
        dg_table.AddData(PressureToView(static_pressure.Low_Alarm(1)), 8, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Alarm(1)), 9, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(1)), 10, 1)


        dg_table.AddData("", 11, 1)

        dg_table.AddData(PressureToView(static_pressure.attic), 12, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(2)), 13, 1)

        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Header rows 0, 6 and 11 are skipped. CSng throws on non-numeric text, and
        ' ValueValidation puts the last accepted value back in place of such entries.
        static_pressure.Low_Temp(0) = Me.PressureToTransmit(CSng(dg_table.Item(1, 1)))
        static_pressure.High_Temp(0) = Me.PressureToTransmit(CSng(dg_table.Item(2, 1)))
        static_pressure.Low_Alarm(0) = Me.PressureToTransmit(CSng(dg_table.Item(3, 1)))
        static_pressure.High_Alarm(0) = Me.PressureToTransmit(CSng(dg_table.Item(4, 1)))
        static_pressure.Banb(0) = Me.PressureToTransmit(CSng(dg_table.Item(5, 1)))

        ' Row 7 feeds Low_Temp(1). High_Temp(1) is not touched here.
        static_pressure.Low_Temp(1) = Me.PressureToTransmit(CSng(dg_table.Item(7, 1)))
        static_pressure.Low_Alarm(1) = Me.PressureToTransmit(CSng(dg_table.Item(8, 1)))
        static_pressure.High_Alarm(1) = Me.PressureToTransmit(CSng(dg_table.Item(9, 1)))
        static_pressure.Banb(1) = Me.PressureToTransmit(CSng(dg_table.Item(10, 1)))
        static_pressure.attic = Me.PressureToTransmit(CSng(dg_table.Item(12, 1)))
        static_pressure.Banb(2) = Me.PressureToTransmit(CSng(dg_table.Item(13, 1)))


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' min and max start at 0 and stay there for any unit with no case below, such as PSI.
        Dim min As Object = 0, max As Object = 0, current_value As Object = dg_table.Item(row_num, col_num)

        ' An emptied cell gets back the last accepted value from help_array, which UpdateHelpArray
        ' seeded when the table was filled.
        If current_value.ToString = "" Then
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num) : Exit Sub
        End If

        ' Or evaluates both tests, and failing either one reverts the cell.
        If DalnoMex.Utilities.CheckMinus(current_value) = False Or IsNumeric(current_value) = False Then
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num) : Exit Sub
        End If


        ' A zero low alarm in either group only raises a warning. The value still goes on to the
        ' range check, where rows 3 and 8 keep a floor of 0.
        If (row_num = 3 And current_value = 0) Or (row_num = 8 And current_value = 0) Then
            MessageBox.Show(Language("PP_MessagePressure0") & vbCrLf & Language("PP_MessagePressure1") & vbCrLf & Language("PP_MessagePressure2") & vbCrLf & Language("PP_MessagePressure3"), Me.m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End If

        ' Each unit sets a common range, with a higher floor for the Banb rows 5, 10 and 13. It
        ' also sets cross-row bounds: row 3 may not exceed row 2, row 4 may not fall below row 1,
        ' row 8 may not exceed row 7, and row 9 may not fall below row 7.
        Select Case Me.m_objProgramSetup.PressureUnit

            ' For example, in pascals with row 1 at 20, row 4 accepts 20 to 102, and row 5 rejects
            ' 3 because its floor is 5.
            Case DalnoMex.PressureUnits.Pascal_Pa
                max = 102
                min = 0

                Select Case row_num
                    ' These bounds are read only when this row is edited, so changing row 2 later
                    ' does not recheck row 3.
                    Case 3 : max = dg_table.Item(2, col_num)
                    Case 5, 10, 13 : min = 5
                    Case 4 : min = dg_table.Item(1, col_num)
                    Case 8 : max = dg_table.Item(7, col_num)
                    Case 9 : min = dg_table.Item(7, col_num)
                End Select

            Case DalnoMex.PressureUnits.KPa
                max = 1.021
                min = 0

                Select Case row_num
                    Case 3 : max = dg_table.Item(2, col_num)
                    Case 5, 10, 13 : min = 0.05
                    Case 4 : min = dg_table.Item(1, col_num)
                    Case 8 : max = dg_table.Item(7, col_num)
                    Case 9 : min = dg_table.Item(7, col_num)
                End Select

            Case DalnoMex.PressureUnits.KPa_hun
                max = 0.41
                min = 0

                Select Case row_num
                    Case 3 : max = dg_table.Item(2, col_num)
                    Case 5, 10, 13 : min = 0.02
                    Case 4 : min = dg_table.Item(1, col_num)
                    Case 8 : max = dg_table.Item(7, col_num)
                    Case 9 : min = dg_table.Item(7, col_num)
                End Select


            Case DalnoMex.PressureUnits.mm_H2O
                max = 1.041
                min = 0

                Select Case row_num
                    Case 3 : max = dg_table.Item(2, col_num)
                    Case 5, 10, 13 : min = 0.051
                    Case 4 : min = dg_table.Item(1, col_num)
                    Case 8 : max = dg_table.Item(7, col_num)
                    Case 9 : min = dg_table.Item(7, col_num)
                End Select

            Case DalnoMex.PressureUnits.Inches_H2O_hun
                max = 10.41
                min = 0

                Select Case row_num
                    Case 3 : max = dg_table.Item(2, col_num)
                    Case 5, 10, 13 : min = 0.51
                    Case 4 : min = dg_table.Item(1, col_num)
                    Case 8 : max = dg_table.Item(7, col_num)
                    Case 9 : min = dg_table.Item(7, col_num)
                End Select

        End Select


        ' A rejected value shows the allowed range and reverts the cell. An accepted one becomes
        ' the new help_array entry used for the next revert.
        If DalnoMex.Utilities.CheckMinMaxValue(current_value, min, max) = False Then
            DalnoMex.Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
            dg_table.Item(row_num, col_num) = Me.help_array(row_num, col_num) : Exit Sub

        Else
            Me.help_array(row_num, col_num) = current_value
            Exit Sub

        End If

    End Sub

End Class

''' <summary>
''' VBFixedArray records each array's upper bound for Visual Basic file routines but allocates
''' nothing, so Initialize must run before the arrays are indexed.
''' </summary>
Friend Structure StaticPressure_Struct

    Public attic As Single
    <VBFixedArray(1)> _
    Public Low_Temp() As Single
    <VBFixedArray(1)> _
    Public High_Temp() As Single
    <VBFixedArray(1)> _
    Public Low_Alarm() As Single
    <VBFixedArray(1)> _
    Public High_Alarm() As Single
    ''' <summary>
    ''' tunnel and Ridge, Static pressure
    ''' </summary>
    <VBFixedArray(2)> _
    Public Banb() As Single

    ''' <summary>
    ''' ReDim creates zero-filled arrays to the declared bounds, two entries per pair and three for
    ''' Banb, discarding earlier values.
    ''' </summary>
    Sub Initialize()

        ReDim Low_Temp(1)
        ReDim High_Temp(1)
        ReDim Low_Alarm(1)
        ReDim High_Alarm(1)
        ReDim Banb(2)

    End Sub

End Structure
