' Holds a fan table with an analog output level and, from table version 2 on, a fan boost time,
' and moves these values between a byte buffer, a display grid and user edits. CopyData reads or
' writes the fields in a fixed order. ConvertDataFromStructureToDataTable fills the grid and calls
' UpdateHelpArray. ValueValidation checks each edit against its range and falls back to
' help_array. UpdateStruct copies grid values back into the fields. Table_Version sets the row
' count, the buffer layout and which rows these methods handle.
Imports System.Windows.Forms

Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class Sys_AnalogOutput
    Inherits cPlatinumProTable

    Private AnalogOutput As Single
    Private FanBoostTime As Byte

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' copies into structures table variables
        Dim Index As Integer = 1
        ' spare1 and spare2 only fill out the version 2 layout; as locals, anything read into them
        ' is dropped.
        Dim spare1 As Byte
        Dim spare2 As Short

        With Me
            ' Only version 1 carries AnalogOutput alone; every other version value uses the
            ' version 2 layout.
            Select Case Table_Version
                Case 1
                    ElementConverterA(conv_buf, AnalogOutput, data_direction, Index)
                Case Else
                    ElementConverterA(conv_buf, AnalogOutput, data_direction, Index)   ' version 02
                    ElementConverterA(conv_buf, FanBoostTime, data_direction, Index)
                    ElementConverterA(conv_buf, spare1, data_direction, Index)
                    ElementConverterA(conv_buf, spare2, data_direction, Index)
            End Select
        End With
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        ' Row 1 exists only from version 2, matching SetRowsAndColsNum.
        If Table_Version >= 2 Then dg_display.CellFormat(1, 1) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version >= 2 Then
            m_intTableTotalRows = 2
        Else
            m_intTableTotalRows = 1
        End If

        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' converts structures variables to the data grid table
        dg_table(0, 0) = Language("Sys_AnalogOutPut.Max_Fan")
        dg_table.AddData(Me.AnalogOutput, 0, 1)

        If Table_Version >= 2 Then
            dg_table(1, 0) = Language("Sys_AnalogOutPut.FanBoost")
            dg_table.AddData(Me.FanBoostTime, 1, 1)
        End If

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Row 1 is read only from version 2, so a version 1 table leaves FanBoostTime untouched.
        AnalogOutput = dg_table(0, 1)
        If Table_Version >= 2 Then FanBoostTime = dg_table(1, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0

        Dim val As Object = dg_table(row_num, col_num)

        ' Empty input restores the last accepted value from help_array without a range check.
        If val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Both rows accept 0 to 10; for example, 10.5 fails and is reverted.
        Select Case row_num
            Case 0
                min = 0
                max = 10
            Case 1
                min = 0
                max = 10
        End Select

        If Not Utilities.CheckMinMaxValue(val, min, max) Then
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' An accepted value becomes the fallback for later empty or out-of-range input.
            help_array(row_num, col_num) = val
        End If
    End Sub
End Class
