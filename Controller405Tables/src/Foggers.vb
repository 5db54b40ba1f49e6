' Holds the fogger time-and-humidity schedule exchanged with the controller under command ID 159.
' The table keeps 21 records of six Short fields. CopyData moves all 21 records between the
' records and conv_buf, field by field. The grid, however, shows only records 1..20 as rows 0..19,
' converting the two time fields on the way in and out. ValueValidation checks single edited cells
' against help_array, which ConvertDataFromStructureToDataTable refreshes after filling the grid.
Imports System.Windows.Forms

Public Class Foggers
    Inherits SolnoLio.cTable

#Region "Structures"

    Structure Foggers_Struct
        Dim Day As Short
        Dim FromTime As Short
        Dim ToTime As Short
        Dim ToHum As Short
        Dim OnSec As Short
        Dim OffSec As Short
    End Structure

#End Region


#Region "Variables"
    ''' <summary>
    ''' Array length is 21, one more than the 20 grid rows; index 0 is serialized but never shown or
    ''' edited.
    ''' </summary>
    Dim ARRAY_SIZE As Short = 21

    Dim m_objFoggers(ARRAY_SIZE - 1) As Foggers_Struct

#End Region

#Region "Functions"

#Region "Public"

#Region "Initializations"

    Public Sub New()

        '28 byte package command ID
        Me.m_intTableCommandID = 159
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True

        '----------------------

        Me.m_intRecordSize = Len(m_objFoggers(0))
    End Sub

#End Region

#Region "Read / Write"

    ''' <summary>
    ''' convert record's bytes to fields.
    ''' </summary>
    ''' <param name="data_direction">byte array -> fields OR fields -> byte array.</param>

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' element_size is 1 for every field, so each Short field is converted with that element
        ' size.
        Dim i = 0
        Dim element_size = 1

        ' The field order inside this loop fixes the record byte layout; reordering it shifts
        ' every later field in the buffer.
        For i = 0 To ARRAY_SIZE - 1
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).Day, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).FromTime, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).ToTime, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).ToHum, data_direction, element_size)

            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).OnSec, data_direction, element_size)
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_objFoggers(i).OffSec, data_direction, element_size)
        Next

    End Sub


#End Region

#Region "Display"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Me.Language("PP_Day")
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("PP_StartTime")
        dg_display.TheDataGrid.Columns(2).HeaderText = Me.Language("PP_EndTime")
        dg_display.TheDataGrid.Columns(3).HeaderText = Me.Language("PP_ToHumidity")
        dg_display.TheDataGrid.Columns(4).HeaderText = Me.Language("PP_OnSec")
        dg_display.TheDataGrid.Columns(5).HeaderText = Me.Language("PP_OffSec")

        For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(0) = "{0:0}"
        ' The time columns hold values produced by FromNumToTime and are formatted with this time
        ' pattern.
        dg_display.ColumnFormat(1) = "{0:00:00}"
        dg_display.ColumnFormat(2) = "{0:00:00}"
        dg_display.ColumnFormat(3) = "{0:0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' These 20 rows match records 1..20 of the 21-entry array.
        Me.m_intTableTotalRows = 20
        m_intTableTotalColumns = 6
    End Sub

#End Region

#Region "Send/Receive"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer = 0


        ' Row i shows record i+1, so row 0 is m_objFoggers(1) and row 19 is m_objFoggers(20).
        For i = 0 To Me.m_intTableTotalRows - 1

            'day
            dg_table.AddData(m_objFoggers(i + 1).Day, i, 0)

            'From Time
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objFoggers(i + 1).FromTime), i, 1)

            'To Time
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objFoggers(i + 1).ToTime), i, 2)

            'To humid
            dg_table.AddData(m_objFoggers(i + 1).ToHum, i, 3)

            'on Sec
            dg_table.AddData(m_objFoggers(i + 1).OnSec, i, 4)

            dg_table.AddData(m_objFoggers(i + 1).OffSec, i, 5)


        Next

        ' Snapshots the freshly loaded values so ValueValidation can restore a cell after a
        ' rejected edit.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        ' This mirrors the display mapping: row i-1 goes back into record i, and record 0 keeps
        ' whatever CopyData last read.
        For i = 1 To Me.m_intTableTotalRows

            ' Cells are assigned to Short fields by implicit conversion, which relies on
            ' ValueValidation having kept each non-time cell a whole number in 0..32767.
            m_objFoggers(i).Day = dg_table(i - 1, 0)
            m_objFoggers(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i - 1, 1))
            m_objFoggers(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i - 1, 2))
            m_objFoggers(i).ToHum = dg_table(i - 1, 3)
            m_objFoggers(i).OnSec = dg_table(i - 1, 4)
            m_objFoggers(i).OffSec = dg_table(i - 1, 5)


        Next

    End Sub

    ''' <summary>
    ''' Columns 1 and 2 take a time of day, the others a whole number; anything else goes back to
    ''' the shown value.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim objValue As Object = dg_table(row_num, col_num)
        Dim bOk As Boolean
        If col_num = 1 Or col_num = 2 Then
            bOk = IsDate(objValue)
        Else
            ' AndAlso ensures the range check only sees numeric values; the range is
            ' 0..Short.MaxValue, so the value fits the Short fields.
            bOk = IsNumeric(objValue) AndAlso DalnoMex.Utilities.CheckMinMaxValue(objValue, 0, Short.MaxValue)
        End If
        If bOk Then
            ' Accepted values become the new restore point for this cell.
            help_array(row_num, col_num) = objValue
        Else
            ' A rejected value silently reverts to the last accepted value.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub


#End Region

#End Region

#End Region

End Class
