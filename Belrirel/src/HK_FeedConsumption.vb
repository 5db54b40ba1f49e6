Imports ZalviNo
''' <summary>
''' Hourly feed use for two lines, today and the previous day. It decodes the same layout and
''' command 129 as HK_WaterConsumption but shows only last(1).
''' </summary>
Public Class HK_FeedConsumption
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' The PID consist of Today's 24 hour consumption and last's day same 24 hours for both water lines
    ''' </summary>
    ''' <remarks>Index 1 : Feed line 1-2 </remarks>
    Private last() As Last24 = New Last24(1) {}

    ''' <summary>
    ''' Default class constructor
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 129
        Me._ShowColumnsHeader = True
        ' The arrays are Nothing until Initialize runs, so CopyData would fail without these
        ' calls.
        Me.last(0).Initialize()
        Me.last(1).Initialize()
        Me.m_intRecordSize = 184
    End Sub

    ''' <summary>
    ''' Copies the data from structure=>buffer OR buffer=>structure
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then Me.CopyDataVer1(data_direction)
    End Sub
    ''' <summary>
    ''' Copies the data from structure=>buffer OR buffer=>structure
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        ' Fields start at position 1. The loop order below is the record layout: Today first line,
        ' Today second line, Last_Day first line, Last_Day second line, 24 values each, for
        ' last(0) and then last(1).
        index = 1


        For b As Integer = 0 To 1
            For i As Integer = 0 To 23
                'Copy the data from structure=>buffer OR buffer=>structure for every size
                DalnoMex.Utilities.ElementConverter(conv_buf, Me.last(b).Today(0, i), data_direction, index, IsBigEndian)
            Next
            For i As Integer = 0 To 23
                'Copy the data from structure=>buffer OR buffer=>structure for every size
                DalnoMex.Utilities.ElementConverter(conv_buf, Me.last(b).Today(1, i), data_direction, index, IsBigEndian)
            Next
            For i As Integer = 0 To 23
                'Copy the data from structure=>buffer OR buffer=>structure for every size
                DalnoMex.Utilities.ElementConverter(conv_buf, Me.last(b).Last_Day(0, i), data_direction, index, IsBigEndian)
            Next
            For i As Integer = 0 To 23
                'Copy the data from structure=>buffer OR buffer=>structure for every size
                DalnoMex.Utilities.ElementConverter(conv_buf, Me.last(b).Last_Day(1, i), data_direction, index, IsBigEndian)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Configure the grid
    ''' </summary>
    ''' <returns>true/false</returns>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True

        ' This loop uses the column count, so the table size must be set first.
        For i As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Me.Language("PPE_HK_Feed_Consumption" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ColumnHeadersHeight = 35
        Return True

    End Function
    ''' <summary>
    ''' Set the table size
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 10
        Me.m_intTableTotalRows = 24
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then Me.UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For irow As Integer = 0 To Me.m_intTableTotalRows - 1
            ' The label shows the end of the hour, so slot 0 reads "01:00".
            dg_table(irow, 0) = System.String.Format("{0:00}", (irow + 1)) & ":00"
            ' Columns 1 to 3 give both lines together (previous day, today, percent change).
            ' Columns 4 to 6 give the first line and columns 7 to 9 the second.
            dg_table(irow, 1) = System.String.Format("{0:0}", Me.last(1).Last_Day(0, irow) + Me.last(1).Last_Day(1, irow))
            dg_table(irow, 2) = System.String.Format("{0:0}", Me.last(1).Today(0, irow) + Me.last(1).Today(1, irow))

            ' This percent comes from the rounded text. For example, 80.3 and 99.7 show as 80 and
            ' 100, giving 25. A zero previous day gives "---".
            If Not (Val(dg_table(irow, 1))) = 0 Then dg_table(irow, 3) = System.String.Format("{0:0}", (Val(dg_table(irow, 2)) / Val(dg_table(irow, 1)) - 1) * 100) Else dg_table(irow, 3) = "---"

            dg_table(irow, 4) = System.String.Format("{0:0}", Me.last(1).Last_Day(0, irow))
            dg_table(irow, 5) = System.String.Format("{0:0}", Me.last(1).Today(0, irow))

            ' The per-line percent uses unrounded values, so it can differ from a figure worked
            ' out from the shown columns.
            If Not Me.last(1).Last_Day(0, irow) = 0 Then dg_table(irow, 6) = System.String.Format("{0:0}", (Me.last(1).Today(0, irow) / Me.last(1).Last_Day(0, irow) - 1) * 100) Else dg_table(irow, 6) = "---"

            dg_table(irow, 7) = System.String.Format("{0:0}", Me.last(1).Last_Day(1, irow))
            dg_table(irow, 8) = System.String.Format("{0:0}", Me.last(1).Today(1, irow))

            If Not Me.last(1).Last_Day(1, irow) = 0 Then dg_table(irow, 9) = System.String.Format("{0:0}", (Me.last(1).Today(1, irow) / Me.last(1).Last_Day(1, irow) - 1) * 100) Else dg_table(irow, 9) = "---"

        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
