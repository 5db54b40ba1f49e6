' Holds one single-precision fogger band value, shown as a one-row labelled grid and exchanged
' through conv_buf under command 158. ConvertDataFromStructureToDataTable loads m_floatBand into
' the grid and snapshots help_array, ValueValidation checks edits against a 1 to 10 range and
' reverts to that snapshot, and UpdateStruct copies the edited value back.
Imports System.Windows.Forms
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class Sys_STDFoggers
    Inherits cPlatinumTable
    Public m_floatBand As Single

    Public Sub New()
        m_intTableCommandID = 158
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' As in the timer table, the converter starts at position 1 of conv_buf for the only
        ' field.
        Dim Index As Int32 = 1
        Utilities.ElementConverterA(conv_buf, m_floatBand, data_direction, Index)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Shows the band with one decimal place, so 3 appears as 3.0.
        dg_display.ColumnFormat(1) = "{0:0.0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table.Value(0, 0) = Language("Sys_STDFoggers_struct.m_floatBand")
        dg_table.Value(0, 1) = m_floatBand
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Reads the display cell and relies on implicit conversion to Single.
        m_floatBand = dg_display(0, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val = 0
        Dim max_val = 0

        Dim ua = dg_table.Value(row_num, col_num)
        ' A non-numeric entry or one rejected by CheckMinus puts back the last accepted value
        ' without a message, unlike the out-of-range case below.
        If Not CheckMinus(ua) Or Not IsNumeric(ua) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        ' Only row 0 exists, so this is the only range set; for example 0.5 or 12 is reported with
        ' limits 1 and 10 and reverted.
        Select Case row_num
            Case 0 'm_floatBand
                min_val = 1
                max_val = 10
        End Select

        If Not CheckMinMaxValue(ua, min_val, max_val) Then
            ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        help_array(row_num, col_num) = ua

    End Sub

End Class
