' Edits on and off temperature setpoints for two heaters and two fans, kept as Single values in
' one structure and shown in a 4-row grid with a label column, an on column and an off column.
' Values pass through TempToView when the grid is filled and through TempToTransmit when it is
' written back. CopyData moves the eight fields through conv_buf in a fixed order. ValueValidation
' range-checks an edited setpoint and pushes the other setpoint on its row, so heaters switch off
' above their on point and fans below it.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities

Public Class WorkRoom
    Inherits cPlatinumProTable
    Private m_objStruct As WorkRoomControlStructure
    Private Structure WorkRoomControlStructure
        Public Heater1_On As Single
        Public Heater1_Off As Single
        Public Heater2_On As Single
        Public Heater2_Off As Single
        Public Fan1_On As Single
        Public Fan1_Off As Single
        Public Fan2_On As Single
        Public Fan2_Off As Single
    End Structure

    ''' <summary>
    ''' Column 0 holds the row label. These constants tie each grid cell to its structure field in
    ''' both conversion methods.
    ''' </summary>
    Private Const ON_COL As Byte = 1
    Private Const OFF_COL As Byte = 2

    Private Const HEATER1_ROW As Byte = 0
    Private Const HEATER2_ROW As Byte = 1
    Private Const FAN1_ROW As Byte = 2
    Private Const FAN2_ROW As Byte = 3

    Public Sub New()
        m_intTableCommandID = 143
        ' The record size is taken from the structure itself, so it follows any change to the
        ' field list.
        m_intRecordSize = Len(m_objStruct)
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Fields go through conv_buf heater by heater, then fan by fan, with on before off, in both
    ''' directions. This order sets the buffer layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Const element_length As Integer = 1
        ElementConverterA(conv_buf, m_objStruct.Heater1_On, data_direction, element_length)
        ElementConverterA(conv_buf, m_objStruct.Heater1_Off, data_direction, element_length)

        ElementConverterA(conv_buf, m_objStruct.Heater2_On, data_direction, element_length)
        ElementConverterA(conv_buf, m_objStruct.Heater2_Off, data_direction, element_length)

        ElementConverterA(conv_buf, m_objStruct.Fan1_On, data_direction, element_length)
        ElementConverterA(conv_buf, m_objStruct.Fan1_Off, data_direction, element_length)

        ElementConverterA(conv_buf, m_objStruct.Fan2_On, data_direction, element_length)
        ElementConverterA(conv_buf, m_objStruct.Fan2_Off, data_direction, element_length)
    End Sub

    ''' <summary>
    ''' Setpoints show one decimal place, and column 0 is read-only because it only carries labels.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(i, ON_COL) = "{0:0.0}"
            dg_display.CellFormat(i, OFF_COL) = "{0:0.0}"
        Next

        dg_display.ColumnAlignment(ON_COL) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(OFF_COL) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Function")

        dg_display.TheDataGrid.Columns(ON_COL).HeaderText = Language("PP_ONN")
        dg_display.TheDataGrid.Columns(OFF_COL).HeaderText = Language("PP_OFF")

        dg_display.SpecialColumnsText(ON_COL) = "xxx.xx"
        dg_display.SpecialColumnsText(OFF_COL) = "xxx.xx"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Labels come from language keys WorkRoom0 to WorkRoom3 in row order.
            dg_table(i, 0) = Language("WorkRoom" & i).ToString
        Next

        dg_table(HEATER1_ROW, ON_COL) = TempToView(m_objStruct.Heater1_On)
        dg_table(HEATER2_ROW, ON_COL) = TempToView(m_objStruct.Heater2_On)
        dg_table(FAN1_ROW, ON_COL) = TempToView(m_objStruct.Fan1_On)
        dg_table(FAN2_ROW, ON_COL) = TempToView(m_objStruct.Fan2_On)

        dg_table(HEATER1_ROW, OFF_COL) = TempToView(m_objStruct.Heater1_Off)
        dg_table(HEATER2_ROW, OFF_COL) = TempToView(m_objStruct.Heater2_Off)
        dg_table(FAN1_ROW, OFF_COL) = TempToView(m_objStruct.Fan1_Off)
        dg_table(FAN2_ROW, OFF_COL) = TempToView(m_objStruct.Fan2_Off)

        ' The copy is taken after TempToView, so help_array holds displayed values, not
        ' transmitted ones.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Each cell goes through CSng and then TempToTransmit, which reverses the TempToView step
        ' used when loading.
        m_objStruct.Heater1_On = TempToTransmit(CSng(dg_table(HEATER1_ROW, ON_COL)))
        m_objStruct.Heater2_On = TempToTransmit(CSng(dg_table(HEATER2_ROW, ON_COL)))
        m_objStruct.Fan1_On = TempToTransmit(CSng(dg_table(FAN1_ROW, ON_COL)))
        m_objStruct.Fan2_On = TempToTransmit(CSng(dg_table(FAN2_ROW, ON_COL)))

        m_objStruct.Heater1_Off = TempToTransmit(CSng(dg_table(HEATER1_ROW, OFF_COL)))
        m_objStruct.Heater2_Off = TempToTransmit(CSng(dg_table(HEATER2_ROW, OFF_COL)))
        m_objStruct.Fan1_Off = TempToTransmit(CSng(dg_table(FAN1_ROW, OFF_COL)))
        m_objStruct.Fan2_Off = TempToTransmit(CSng(dg_table(FAN2_ROW, OFF_COL)))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim Deadband As Object = 0

        Dim tmpval As Object = dg_table(row_num, col_num)

        ' Edits to the label column are ignored. Non-numeric input, or input that CheckMinus
        ' rejects, restores the previous value silently.
        If col_num <> 0 Then
            If CheckMinus(tmpval) = False Or IsNumeric(tmpval) = False Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If


            Dim chk_off As Object
            Dim chk_on As Object

            ' chk_on and chk_off start as the edited value and the unchanged value beside it. Only
            ' that second value may be moved below.
            If col_num = 1 Then
                chk_on = tmpval
                chk_off = dg_table(row_num, OFF_COL)
            Else
                chk_off = tmpval
                chk_on = dg_table(row_num, ON_COL)
            End If

            ' Limits and deadband are converted to display units, so every comparison uses the
            ' grid's units.
            MinValue = TempToView(CSng(0.2))
            MaxValue = TempToView(CSng(50))
            Deadband = Val(DiffToView(CSng(0.2)))
            Select Case row_num
                ' Heaters need off at least one deadband above on. With a deadband of 0.2, setting
                ' on to 20 while off is 20.1 raises off to 20.2. Setting off to 19 while on is
                ' 18.9 lowers on to 18.8.
                Case WorkRoom.HEATER1_ROW, WorkRoom.HEATER2_ROW
                    If col_num = ON_COL Then
                        If (chk_on + Deadband) > chk_off Then
                            chk_off = Val(chk_on) + Deadband
                        End If
                    Else
                        If (chk_off - Deadband) < chk_on Then
                            chk_on = Val(chk_off) - Deadband
                        End If
                    End If

                ' Fans are the mirror case: on must stay at least one deadband above off. Lowering
                ' on pushes off down, and raising off pushes on up.
                Case WorkRoom.FAN1_ROW, WorkRoom.FAN2_ROW
                    If col_num = ON_COL Then
                        If (chk_on - Deadband) < chk_off Then
                            chk_off = Val(chk_on) - Deadband
                        End If
                    Else
                        If (chk_off + Deadband) > chk_on Then
                            chk_on = Val(chk_off) + Deadband
                        End If
                    End If
            End Select
            ' The edited value and the adjusted partner are range-checked. On failure both cells
            ' keep their previous values, because the adjusted partner has not yet been written.
            If Not CheckMinMaxValue(tmpval, MinValue, MaxValue) OrElse Not CheckMinMaxValue(chk_on, MinValue, MaxValue) OrElse Not CheckMinMaxValue(chk_off, MinValue, MaxValue) Then
                ShowMinMaxMsg(Language("PP_Message5"), MinValue, MaxValue)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Both setpoints of the row go to help_array and the grid together, so a moved
            ' setpoint also becomes its new fallback value.
            Dim helperarray As Object(,) = CType(help_array, Object(,))
            helperarray(row_num, ON_COL) = chk_on
            helperarray(row_num, OFF_COL) = chk_off
            dg_table(row_num, ON_COL) = chk_on
            dg_table(row_num, OFF_COL) = chk_off
        End If
    End Sub
End Class
