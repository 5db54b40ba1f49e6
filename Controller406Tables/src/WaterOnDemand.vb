' Keeps a fixed table of 50 water-on-demand records, each holding a valve, a day, a start time and
' an end time. CopyData moves the whole array to or from conv_buf in the chosen direction. The
' grid methods load the same array into a four-column table and read it back, converting the two
' times with FromNumToTime and FromTimeToNum.
Option Strict Off
Option Explicit On

Imports SolnoLio.cPlatinumTable
Imports DalnoMex
Imports DalnoMex.TableGlobals
Imports DalnoMex.Utilities

Public Class WaterOnDemand
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Sets both the array length and the row count in SetRowsAndColsNum, so every loop below
    ''' covers exactly these rows.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 50

    Private m_structWaterOnDemand(ARRAY_SIZE - 1) As WaterOnDemand_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 165
        _ShowColumnsHeader = True
        enable_send_to = True
        ' The record size is the length of a single struct element, measured on element 0.
        m_intRecordSize = Len(m_structWaterOnDemand(0))
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every ElementConverter call shares the same index. The call order Valve, Day, FromTime,
        ' ToTime therefore sets the buffer layout for each record.
        Dim index As Integer = 1
        Dim i As Integer
        For i = 0 To ARRAY_SIZE - 1
            ElementConverter(conv_buf, m_structWaterOnDemand(i).Valve, data_direction, index, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterOnDemand(i).Day, data_direction, index, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterOnDemand(i).FromTime, data_direction, index, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterOnDemand(i).ToTime, data_direction, index, IsBigEndian)
        Next i

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.CaptionText = m_strTableCaption
        Dim indexCol As Integer
        For indexCol = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(indexCol) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next
        ' Grid columns are ordered Day, From, To, Valve, which differs from the buffer order in
        ' CopyData.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_WOD_Header1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_WOD_Header2").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_WOD_Header3").ToString
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_WOD_Header4").ToString
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{00:00}"
        dg_display.ColumnFormat(2) = "{00:00}"
        dg_display.ColumnFormat(3) = "{0:0}"

        PrepareGridForDisplay = True
    End Function


    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = ARRAY_SIZE
        m_intTableTotalColumns = 4

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To ARRAY_SIZE - 1
            dg_table.AddData(m_structWaterOnDemand(i).Day, i, 0)
            dg_table.AddData(FromNumToTime(m_structWaterOnDemand(i).FromTime), i, 1)
            dg_table.AddData(FromNumToTime(m_structWaterOnDemand(i).ToTime), i, 2)
            dg_table.AddData(m_structWaterOnDemand(i).Valve, i, 3)
        Next
        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To ARRAY_SIZE - 1
            ' With Option Strict Off, the cell value is converted to the field type implicitly.
            m_structWaterOnDemand(i).Day = dg_table(i, 0)
            m_structWaterOnDemand(i).FromTime = FromTimeToNum(dg_table(i, 1))
            m_structWaterOnDemand(i).ToTime = FromTimeToNum(dg_table(i, 2))
            ' The cell passes through CSng before CShort, so a value such as "2.5" is rounded to
            ' the even number 2.
            m_structWaterOnDemand(i).Valve = CShort(CSng(dg_table(i, 3)))
        Next


    End Sub

End Class
