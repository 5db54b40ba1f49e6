' Holds ten feeder time windows, each a start and an end time kept as Short values, and moves them
' between the controller buffer, the grid and back. CopyData serializes the array into conv_buf.
' ConvertDataFromStructureToDataTable turns each pair into time text for display. UpdateStruct
' parses the edited text back into the array. Every version-dependent override acts only when
' Table_Version is 1, and SetRowsAndColsNum must set the row count before the grid methods loop
' over rows.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Partial Public Class ControlFeederTime
    Inherits cRFS6Table


    ''' <summary>
    ''' This sets both the size of m_structFeederTime and the version 1 row count. The grid loops
    ''' index the array by row, so the two must stay equal.
    ''' </summary>
    Private Const FEEDER_ROWS As Integer = 10

    Public Structure FeederTime_Struct
        Public FromTime As Short
        Public ToTime As Short
    End Structure

    Private m_dgt As datagridTable

    Private m_structFeederTime(FEEDER_ROWS - 1) As FeederTime_Struct
    Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 32
        enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' For any other version the buffer and the array are left untouched.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' One index is shared by all twenty conversions, starting at 1, in the order row 0 From,
        ' row 0 To, row 1 From, and so on. Nothing here advances it, so field placement depends on
        ' ElementConverter, and reordering these calls changes the buffer layout.
        Dim start_index As Integer = 1

        For i = 0 To FEEDER_ROWS - 1
            Utilities.ElementConverter(conv_buf, m_structFeederTime(i).FromTime, data_direction, start_index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structFeederTime(i).ToTime, data_direction, start_index, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

        Return True
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 holds row numbers and has no header.
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        For i = 1 To Me.m_intTableTotalColumns - 1
            ' Arithmetic binds before &, so column 1 reads key "RFS_FeedTime_Col0" and column 2
            ' reads "RFS_FeedTime_Col1".
            dg_display.TheDataGrid.Columns(i).HeaderText = Me.Language("RFS_FeedTime_Col" & i - 1).ToString()
            dg_display.ColumnAlignment(i) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            Me.m_intTableTotalColumns = 3
            Me.m_intTableTotalRows = FEEDER_ROWS
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i = 0 To Me.m_intTableTotalRows - 1 Step 1
            ' Column 0 shows a 1-based row number, so row index 0 displays 1.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(m_structFeederTime(i).FromTime), i, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structFeederTime(i).ToTime), i, 2)
        Next
        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        For i = 0 To Me.m_intTableTotalRows - 1
            ' FromTimeToNum reverses the FromNumToTime used for display, so a time that is shown
            ' and saved unchanged keeps its stored value.
            m_structFeederTime(i).FromTime = Utilities.FromTimeToNum(dg_table(i, 1))
            m_structFeederTime(i).ToTime = Utilities.FromTimeToNum(dg_table(i, 2))
        Next
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

End Class
