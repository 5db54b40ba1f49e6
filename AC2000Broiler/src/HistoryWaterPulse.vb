' Holds one pulse-size value read from the controller buffer and exposes it as WaterPulse.
' HistoryWaterDaily multiplies its daily pulse counts by this value to get water amounts. The
' display, edit and validation overrides here have empty bodies, so the table supplies only this
' value.
Option Strict Off
Option Explicit On

Imports DalnoMex

Public Class HistoryWaterPulse
    Inherits cHisTable
    Public Sub New()
        m_intTableCommandID = 27
    End Sub

    Private m_structWaterPulse As Water_Pulse
    ''' <summary>
    ''' Stays zero unless CopyData has run with Table_Version 1, the only place the field is filled.
    ''' </summary>
    Public ReadOnly Property WaterPulse() As Single
        Get
            Return m_structWaterPulse.water_pulse
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim buf_index As Integer
        buf_index = 1

        ' Reads a single Single at buffer index 1; no other fields follow.
        Utilities.ElementConverter(conv_buf, m_structWaterPulse.water_pulse, data_direction, buf_index, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

            ' Returning Nothing from a Boolean function yields False.
            Return Nothing
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
    End Sub

    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Structure Water_Pulse
        Public water_pulse As Single
    End Structure
End Class
