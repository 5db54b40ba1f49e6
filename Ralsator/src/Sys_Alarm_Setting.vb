' Holds one alarm-mode byte for table command 114 and moves it between the PLC buffer, the grid
' and the property. Each override branches on Table_Version, and only version 2 has a body, so any
' other version copies, sizes and fills nothing. The grid has one row of two columns: a read-only
' label and a Yes/No combo. The combo's choice maps back to AlarmMode as 0 or 1.
Option Explicit On
Public Class Sys_Alarm_Setting
    Inherits SolnoLio.cPlatinumTable

#Region "The table properties"
    Public Property AlarmMode() As Byte
#End Region
#Region "Constructor"
    Public Sub New()
        m_intTableCommandID = 114
        _ShowColumnsHeader = False
    End Sub
#End Region
#Region "Table processing"
    ''' <summary>
    ''' Any version other than 2 falls into the empty Case Else and leaves AlarmMode unchanged.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 2
                CopyDataVer2(data_direction)
            Case Else
        End Select
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        ' The byte goes through a local and is written back afterward. Whichever direction the
        ' converter works in, AlarmMode ends up equal to temp.
        Dim temp As Byte = AlarmMode
        DalnoMex.Utilities.ElementConverter(conv_buf, temp, data_direction, 1)
        AlarmMode = temp
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 2
                Return DisplayDataGridVer2(dg_display)
            Case Else
                ' Nothing converts to False for a Boolean return, so unsupported versions report
                ' the grid as not prepared.
                Return Nothing
        End Select
    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'set the alignment for column one
        dg_display.ColumnAlignment(m_colVALUE) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(m_colPds).ReadOnly = True
        dg_display.CellPresentation(0, m_colVALUE) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, m_colVALUE) = Language("PP_Yes_No0")
        dg_display.ComboCellList(0, m_colVALUE) = Language("PP_Yes_No1")
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 2
                ' Version 2 uses two columns and one row; other versions keep whatever counts were
                ' set before.
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 1
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.Data(0, m_colPds) = Language("PP_Set_Points80")
        ' The stored byte picks the label key. AlarmMode 0 gives PP_Yes_No0 and 1 gives
        ' PP_Yes_No1, the same two keys loaded into the combo in DisplayDataGridVer2.
        dg_table.Data(0, m_colVALUE) = Language("PP_Yes_No" & Trim(AlarmMode))
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 2
                UpdateStructVer2(dg_table, dg_display)
        End Select

    End Sub
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' Takes the edited value from row 0 of the display's value column and converts it to Byte
        ' on assignment.
        AlarmMode = dg_display(0, m_colVALUE)
    End Sub
#End Region
End Class
