' Converts a two-field light record, sunrise and sunset, between conv_buf and a two-row grid when
' Table_Version is 1. On load it fills labels and values and snapshots them into help_array. Each
' edit is checked against 0 to 99, and UpdateStruct copies the two cells back. Both values are
' shown and stored as whole numbers with no unit conversion.
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cTable

Public Class Sys_Light
    Inherits cTable

    Private light As Sys_Light_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 111
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'Memory copy or string to array
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Sunrise comes before sunset in conv_buf because both calls share idx, which starts at 1.
        Dim idx As Int32 = 1
        Dim tmp As Object

        tmp = light.Sunrise
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        light.Sunrise = tmp

        tmp = light.Sunset
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        light.Sunset = tmp

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' The loop bound comes from SetRowsAndColsNum, so that method must run before this one.
        For i As Int32 = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 2
        Else

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' Labels go in through AddData rather than Data. Because + is evaluated before &, the
            ' keys are PPE_Set_Point72 and PPE_Set_Point73.
            dg_table.AddData(Language("PPE_Set_Point" & i + 72), i, 0)
        Next

        dg_table.Data(0, 1) = light.Sunrise
        dg_table.Data(1, 1) = light.Sunset

        ' This snapshot is the fallback ValueValidationVer1 restores when an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        Else

        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Row 0 maps to Sunrise and row 1 to Sunset, the same order used when loading.
        light.Sunrise = dg_table.Data(0, 1)
        light.Sunset = dg_table.Data(1, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        Else

        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim val As Object
        Dim rt As Boolean


        val = dg_table.Data(row_num, col_num)

        'Look for change
        If val.ToString = "" Then
            ' An emptied cell counts as no change and gets its last accepted value back.
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        'Minus?
        If CheckMinus(val) = False Or IsNumeric(val) = False Then
            ' Input that fails CheckMinus or is not numeric is reverted with no message, unlike
            ' input that is out of range.
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0, 1
                ' For any row other than 0 or 1, both limits stay 0.
                max_value = 99
                min_value = 0
        End Select

        rt = CheckMinMaxValue(val, min_value, max_value)

        If rt = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), min_value, max_value)
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' An accepted value replaces the fallback for the next rejected edit.
            help_array(row_num, col_num) = val
        End If
    End Sub
End Class
