' Holds one alarm time window as a start and an end time in Short values and moves it between the
' controller buffer, a one-row grid and back. CopyData serializes the pair into conv_buf.
' ConvertDataFromStructureToDataTable shows both values as time text in columns 0 and 1, and
' UpdateStruct parses them back. Every version-dependent override acts only when Table_Version is
' 1.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Partial Public Class ManagmentAlarmTime
    Inherits cRFS6Table

    Public Structure AlarmTime_Struct
        Public FromTime As Short
        Public ToTime As Short
    End Structure

    Private m_structAlarmTime As AlarmTime_Struct
    Private m_dgt As datagridTable

    Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 12
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' FromTime and then ToTime share one index starting at 1. Nothing here advances it, so
        ' their placement depends on ElementConverter, and swapping the calls changes the buffer
        ' layout.
        Dim start_index As Integer = 1

        Utilities.ElementConverter(conv_buf, m_structAlarmTime.FromTime, data_direction, start_index, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structAlarmTime.ToTime, data_direction, start_index, Me.IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

        Return True
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        ' Both columns get width 100 and headers from the keys "RFS_AlarmTime_Col0" and
        ' "RFS_AlarmTime_Col1".
        For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnWidth(i) = 100
            dg_display.TheDataGrid.Columns(i).HeaderText = Me.Language("RFS_AlarmTime_Col" & i).ToString()
            dg_display.ColumnAlignment(i) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next

        Return True
    End Function

    ''' <summary>
    ''' This layout is set for every version, not only version 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then

            UpdateDataGridVer1(dg_table)

        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Row 0 holds the only window, with the start time in column 0 and the end time in column
        ' 1.
        dg_table.AddData(FromNumToTime(m_structAlarmTime.FromTime), 0, 0)
        dg_table.AddData(FromNumToTime(m_structAlarmTime.ToTime), 0, 1)
        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then

            UpdateStructVer1(dg_table, dg_display)

        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' SetRowsAndColsNum sets one row, so the loop runs once, and the body reads row 0 directly
        ' whatever the row count.
        For i = 0 To Me.m_intTableTotalRows - 1
            ' FromTimeToNum reverses FromNumToTime, so text left unchanged keeps its stored value.
            m_structAlarmTime.FromTime = FromTimeToNum(dg_table(0, 0))
            m_structAlarmTime.ToTime = FromTimeToNum(dg_table(0, 1))
        Next
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

End Class
