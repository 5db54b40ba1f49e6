' Builds a one-byte alarm reset command, command 3, that is only sent to a controller and never
' read back. The user picks a value in a combo cell on a one-row, two-column grid. UpdateStruct
' copies that cell into alarm_reset, and CopyData then writes the byte into conv_buf at index 1.
' ReadData only records the target addresses and sizes the buffer. Every grid step acts only for
' Ver0, the version set in the constructor.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports DalnoMex

Public Class AlarmReset
    Inherits cTable

    ''' <summary>
    ''' Holds the value taken from the grid's combo cell, which is sent as the table's single data
    ''' byte.
    ''' </summary>
    Private alarm_reset As Byte

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 3
        m_enumTableVersion = TableVersion.Ver0
        m_intTotalTableDataSize = 1
        _ShowColumnsHeader = False
        enable_send_to = True


    End Sub

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Nothing is read here: sizing conv_buf gives indices 0 and 1, and the function reports
        ' success without any transfer.
        ReDim conv_buf(m_intTotalTableDataSize)
        ' In this case we don't actually receive data. We only send data
        m_intControllerID = Primery
        curr_secondery = Secondery
        ReadData = True

    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)


        If (data_direction = DataDirection.StructureToBuffer) Then

            m_intTotalTableDataSize = 1
            ' Only the structure-to-buffer direction is handled, so alarm_reset is never filled
            ' from the buffer. The byte goes at index 1 and index 0 keeps its default, the same
            ' start offset NetAlarm uses.
            ReDim conv_buf(1)
            conv_buf(1) = alarm_reset

        End If

    End Sub
#Region "PrepareGridForDisplay"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If (m_enumTableVersion = TableVersion.Ver0) Then
            PrepareGridForDisplay = DisplayDataGridVer0(dg_display)
        Else

        End If
    End Function
#End Region
#Region "DisplayDataGridVer0"
    Private Function DisplayDataGridVer0(ByRef dg_display As datagridDisplay) As Boolean
        Try

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' The value cell becomes a combo box fed COMMON_no_yes0, COMMON_Siren_Only and
            ' COMMON_no_yes1, in that order.
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(0, 1) = Language("COMMON_no_yes0")
            dg_display.ComboCellList(0, 1) = Language("COMMON_Siren_Only")
            dg_display.ComboCellList(0, 1) = Language("COMMON_no_yes1")
            DisplayDataGridVer0 = True

        Catch ex As Exception

            ' On failure the message is shown and the function returns False.
            MessageBox.Show(ex.Message, "AlarmReset::DisplayDataGridVer0")
        End Try
    End Function
#End Region
#Region "SetRowsAndColsNum"
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub
#End Region
#Region "ConvertDataFromStructureToDataTable"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' UpdateDataGridVer0 if table version is Ver0
        If (m_enumTableVersion = TableVersion.Ver0) Then
            UpdateDataGridVer0(dg_table)
        Else

        End If

    End Sub
#End Region
#Region "UpdateDataGridVer0"
    Private Sub UpdateDataGridVer0(ByRef dg_table As datagridTable)

        Try

            dg_table.AddData(Language("COMMON_Alarm_Reset"), 0, 0)
            ' The value cell always starts at the COMMON_no_yes0 text, whatever alarm_reset
            ' currently holds.
            dg_table.AddData(Language("COMMON_no_yes0"), 0, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateDataGridVer0")
        End Try


    End Sub
#End Region
#Region "UpdateStruct"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        If (m_enumTableVersion = TableVersion.Ver0) Then
            UpdateStructVer0(dg_table, dg_display)
        Else
        End If


    End Sub
#End Region
#Region "UpdateStructVer0"
    Private Sub UpdateStructVer0(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Try

            ' Option Strict Off converts the cell content to Byte implicitly. If the value cannot
            ' convert, it throws, the message box is shown, and alarm_reset keeps its previous
            ' value.
            alarm_reset = dg_display.Item(0, 1)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateStructVer0")

        End Try
    End Sub
#End Region
#Region "ValueValidation"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
#End Region

End Class
