' Carries a single init_curve byte in conv_buf and shows it as a one-row grid with a yes/no combo,
' for Table_Version 1 only. The grid cell is always filled with the first yes/no label.
' UpdateStruct writes the chosen display value back into init_curve, where the next CopyData picks
' it up.
Imports DalnoMex

Public Class Sys_BirdCurve
    Inherits SolnoLio.cTable

    Dim init_curve As Byte

    Sub New()
        MyBase.New()
        m_intTableCommandID = 119
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1
        If Table_Version = 1 Then
            ' Only one byte is converted, placed after index 0 of conv_buf because offset starts
            ' at 1.
            ElementConverter(conv_buf, Me.init_curve, data_direction, offset, IsBigEndian)
        End If

    End Sub 'CopyData

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            ' For any other version no Return runs, so the function yields the default False.
            Return Me.DisplayDataGridVer1(dg_display)
        End If
    End Function

#Region "Table_Version = 1"
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, 1) = Language("PPE_Combo_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language("PPE_Combo_Yes_No1")

        Return True
    End Function 'DisplayDataGridVer1


#End Region
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 1
        End If
    End Sub 'SetRowsAndColsNum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            dg_table.Item(0, 0) = Language("PPE_Set_Curve")
            ' The shown value is fixed to the Yes_No0 label rather than read from init_curve, so
            ' each redisplay starts from that choice.
            dg_table.Item(0, 1) = Language("PPE_Combo_Yes_No0")
        End If
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            ' The display value is converted implicitly to Byte when it is stored.
            init_curve = dg_display(0, 1)
        End If
    End Sub
    ''' <summary>
    ''' Nothing is checked here, so any combo choice is accepted.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class
