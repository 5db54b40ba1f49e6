' Exposes one alarm setting as a single-row, two-column grid whose value cell is a yes/no combo,
' and moves the same data between conv_buf and the SysAlarmSetting structure. Each public override
' acts only when Table_Version is 1 and hands off to a Ver1 helper. Data flows from CopyData into
' the structure, then from ConvertDataFromStructureToDataTable into the grid, and from
' UpdateStruct back out of the edited display into the structure.
Imports DalnoMex

Public Class Sys_Alarm_Setting
    Inherits SolnoLio.cTable
    Public SysAlarmSetting As Sys_Alarm_Setting_Struct

    Sub New()
        MyBase.New()
        m_intTableCommandID = 114
        Me._ShowColumnsHeader = False
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

#Region "Table_Version = 1"
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset = 1
        ' offset starts at 1, so the first element lands after index 0 of conv_buf. One sequence
        ' of calls serves both directions, so Advanced must stay before Dummy or the two would
        ' trade places in the buffer.
        ElementConverter(conv_buf, SysAlarmSetting.Advanced, data_direction, offset, Me.IsBigEndian)
        ' Dummy is carried through the buffer but never shown on the grid.
        ElementConverter(conv_buf, SysAlarmSetting.Dummy, data_direction, offset, Me.IsBigEndian)
    End Sub 'CopyDataVer1

#End Region

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            ' For any other version the function ends without a Return, so Visual Basic yields the
            ' default False.
            Return Me.DisplayDataGridVer1(dg_display)
        End If
    End Function

#Region "Table_Version = 1"
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' The two option keys end in 0 and 1, the same key UpdateDataGridVer1 builds from
        ' Advanced, so a stored 0 matches the first label.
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
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

#Region "Table_Version = 1"
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.Item(0, 0) = Language("PPE_Set_Point87")
        ' The label key is built from the stored number; for example, Advanced = 1 gives
        ' "PPE_Combo_Yes_No1".
        dg_table.Item(0, 1) = Language("PPE_Combo_Yes_No" & Trim(SysAlarmSetting.Advanced))
        UpdateHelpArray(dg_table)

    End Sub 'UpdateDataGridVer1

#End Region

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            ' AbortTransmit is not passed on, so this table never sets it.
            Me.UpdateStructVer1(dg_table, dg_display)

        End If
    End Sub

#Region "Table_Version = 1"

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Me.SysAlarmSetting.Advanced = dg_display(0, 1)

    End Sub 'UpdateStructVer1

#End Region

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' No value is checked for version 1, so any combo choice is accepted.
        If Table_Version = 1 Then
        End If
    End Sub


End Class
