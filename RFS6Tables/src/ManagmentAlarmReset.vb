' Offers a one-row yes/no choice for resetting alarms and sends the command only when yes was
' chosen. ReadData never fetches anything, and UpdateDataGridVer0 always shows the first option.
' UpdateStruct stores the chosen value in Alarm_Reset, and TransmitData checks that field before
' calling the base transfer. Display and grid filling act only when Table_Version is 0.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Public Class ManagmentAlarmReset
    Inherits cRFS6Table

    ''' <summary>
    ''' This is the last value taken from the grid, where 1 means a reset is requested.
    ''' </summary>
    Private Alarm_Reset As Byte
    Private m_dgt As datagridTable

    Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 3
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub


    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ' ----------------------------------
        '  Override ReadData  
        '  Return the tablese without real data transfer from panel
        ' ----------------------------------
        Return True

    End Function

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 0 Then
            Return DisplayDataGridVer0(dg_display)
        Else
            Return True
        End If
    End Function

    Private Function DisplayDataGridVer0(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 130

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 is a fixed label, and only column 1 can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Column 1 becomes a drop-down filled from the two language entries below.
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
        dg_display.Item(0, 0) = Me.Language("RFS_ResetAlarm")
        dg_display.ComboCellList(0, 1) = Me.Language("RFS6_NO_YES0")
        dg_display.ComboCellList(0, 1) = Me.Language("RFS6_NO_YES1")
        Return True
    End Function
    ''' <summary>
    ''' Unlike the other overrides, this sets the 1 by 2 layout for every version.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 0 Then

            UpdateDataGridVer0(dg_table)

        End If
    End Sub
    Private Sub UpdateDataGridVer0(ByRef dg_table As datagridTable)
        ' The cell is filled with the first option every time, so the choice never carries over
        ' from Alarm_Reset and a reset must be picked again before each send.
        dg_table.Item(0, 1) = Me.Language("RFS6_NO_YES0")

        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 0 Then

            UpdateStructVer0(dg_table, dg_display)

        End If
    End Sub
    Private Sub UpdateStructVer0(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)


        ' CType converts the cell value to Byte, so a value that cannot become a number from 0 to
        ' 255 throws here.
        Me.Alarm_Reset = CType(dg_display(0, 1), Byte)

    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' ----------------------------------
        '  Override TransmitData  
        '  Send only when an alarm reset was requested.
        ' ----------------------------------
        If Me.Alarm_Reset = 1 Then
            Return MyBase.TransmitData(Primery, offset)
        End If
        ' Any other value skips the transfer but still reports success, so callers cannot tell a
        ' skipped send from a sent one.
        Return True
    End Function
End Class
