' Holds three water calibration values as Single numbers, moves them to and from conv_buf, and
' shows them in a headerless three-row grid of label and value. The buffer order is Cool,
' Water(0), Water(1), while the grid order is Water(0), Water(1), Cool. The row-to-field mapping
' in the fill and write-back steps must therefore stay in step. Values are edited in place with
' three decimals and are limited to 0 through 99.999; an accepted edit changes no other cell.
Option Strict Off
Option Explicit On
Imports SolnoLio
Imports DalnoMex.Utilities

''' <summary>
''' VBFixedArray(1) declares bounds 0 to 1, but a structure's array is not allocated on creation, so
''' Initialize must run before Water is indexed.
''' </summary>
Structure WaterCalibration_Struct

    Dim Cool As Single
    <VBFixedArray(1)> Dim Water() As Single

    Public Sub Initialize()
        ReDim Water(1)
    End Sub

End Structure

Public Class WaterCalibration
    Inherits cTable


    Dim water_calib As WaterCalibration_Struct

    Sub New()

        m_intTableCommandID = 56
        _ShowColumnsHeader = False

        ' Allocates Water before CopyData or the grid code index into it.
        water_calib.Initialize()
        m_strTableName = "Menu_7_3P"

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        Dim index As Integer


        ' Conversion starts at position 1 of conv_buf, with Cool first and then both Water
        ' entries.
        index = 1
        ElementConverter(conv_buf, water_calib.Cool, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, water_calib.Water(0), data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, water_calib.Water(1), data_direction, index, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim res As Boolean

        Select Case Table_Version
            Case 1
                res = DisplayDataGridVer1(dg_display)
            Case Else
        End Select

        Return res

    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Format is set per cell (row, column), so each of the three value cells shows three
        ' decimals.
        dg_display.CellFormat(0, 1) = "{0:0.000}"
        dg_display.CellFormat(1, 1) = "{0:0.000}"
        dg_display.CellFormat(2, 1) = "{0:0.000}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()

        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 3
                m_intTableTotalColumns = 2
        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Row labels come from language keys suffixed 0 to 2.
            dg_table(i, 0) = Language.Item("PPE_Service_Water" & CStr(i))
        Next

        dg_table(0, 1) = water_calib.Water(0)
        dg_table(1, 1) = water_calib.Water(1)
        dg_table(2, 1) = water_calib.Cool

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)
        End Select

    End Sub


    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Each cell is converted implicitly to Single, relying on ValueValidationVer1 having left
        ' only numeric values in column 1.
        water_calib.Water(0) = dg_table(0, 1)
        water_calib.Water(1) = dg_table(1, 1)
        water_calib.Cool = dg_table(2, 1)

    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
        End Select


    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim min As Object = 0
        Dim max As Object = 0

        Dim value As Object

        value = dg_table(row_num, col_num)

        ' An empty cell is restored before the numeric checks run.
        If value.ToString = String.Empty Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(value) = False Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Accepted values run from 0 to 99.999, matching the three-decimal cell format.
        min = 0
        max = 99.999

        If CheckMinMaxValue(value, min, max) = False Then
            ShowMinMaxMsg(Language.Item("PPE_Message3"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The accepted value becomes the baseline restored on the next rejected edit.
        help_array(row_num, col_num) = value

    End Sub

End Class
