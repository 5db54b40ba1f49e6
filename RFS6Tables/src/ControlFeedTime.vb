' Moves two fixed-layout records between the controller buffer conv_buf and their fields.
' ReciveOnce exposes three values read under command 33. ControlFeedTime edits a schedule of feed
' time windows under command 9 and picks its layout from Table_Version. For ControlFeedTime,
' InitializeTable allocates the rows, SetRowsAndColsNum sizes the grid, CopyData packs or unpacks
' the buffer, ConvertDataFromStructureToDataTable fills the grid from the rows, and UpdateStruct
' writes edited cells back. InitializeTable has to run before the other steps, because it creates
' the row storage that they all index.
Imports System.Runtime.InteropServices
Public Class ReciveOnce
    Inherits SolnoLio.cRFS6Table

    Public Sub New()
        m_intTableCommandID = 33
    End Sub
    Private m_structReceiveOnce As ReciveOnce_Struct
    Public ReadOnly Property Type() As Byte
        Get
            ' Type is stored as a 16-bit field but exposed as a Byte, and CByte raises an
            ' OverflowException when the stored value is above 255.
            Return CByte(m_structReceiveOnce.Type)
        End Get
    End Property
    Public ReadOnly Property Lines() As Byte
        Get
            Return m_structReceiveOnce.Lines
        End Get
    End Property
    Public ReadOnly Property Unit() As Byte
        Get
            Return m_structReceiveOnce.Unit
        End Get
    End Property
    ''' <summary>
    ''' The declaration order matches the order in which CopyData converts the fields: Unit, then
    ''' the two-byte Type, then Lines.
    ''' </summary>
    Public Structure ReciveOnce_Struct
        Public Unit As Byte
        Public Type As UShort
        Public Lines As Byte

    End Structure

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The cursor i starts at 1 and is passed to each ElementConverter call in turn, so the
        ' order of these three calls fixes where each field sits in conv_buf. Reading and writing
        ' go through the same calls, so they share one layout.
        Dim i As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structReceiveOnce.Unit, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structReceiveOnce.Type, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structReceiveOnce.Lines, data_direction, i, IsBigEndian)

    End Sub


End Class


Public Class ControlFeedTime
    Inherits SolnoLio.cRFS6Table

    ''' <summary>
    ''' One schedule row holds a from/to time pair stored as numbers and up to four hopper values.
    ''' The times are turned into display text by FromNumToTime and back by FromTimeToNum. Hopper is
    ''' Nothing until Init runs, so every row must go through Init before use.
    ''' </summary>
    Public Structure FeedTime_Struct
        Public FromTime As Short
        Public ToTime As Short
        Public Hopper() As Short
        Public Sub Init()
            ' ReDim takes the upper bound, so Hopper gets four slots, indices 0 to 3, all starting
            ' at zero.
            ReDim Hopper(3)
        End Sub

    End Structure
    Private Class Struct_By_Rows
        Public m_structFeedTime() As FeedTime_Struct
        Public Sub New(ByVal NOF_FEED_ROW As Integer)
            ReDim m_structFeedTime(NOF_FEED_ROW - 1)
            For i As Integer = 0 To NOF_FEED_ROW - 1
                ' Init is called on the array element itself, which is a storage location, so the
                ' new Hopper array stays in the row. Calling it on a copy of the structure would
                ' leave the element's Hopper unset.
                m_structFeedTime(i).Init()
            Next
        End Sub
    End Class
    Private m_dgt As DalnoMex.datagridTable
    Private m_objfeed As Struct_By_Rows
    ''' <summary>
    ''' Row counts per layout: version 1 has 5 rows and version 2 has 10.
    ''' </summary>
    Const FEED_ROWS As Integer = 5
    Const NEW_FEED_ROWS As Integer = 10

    Public Sub New()
        m_intTableCommandID = 9
        enable_send_to = True
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Any version other than 1, including unknown ones, gets the 10-row array, so the
        ' version-2 loops over NEW_FEED_ROWS stay inside it.
        Dim ROW As Byte = 0
        If Table_Version = 1 Then
            ROW = FEED_ROWS
        Else
            ROW = NEW_FEED_ROWS
        End If
        m_objfeed = New Struct_By_Rows(ROW)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Versions other than 1 and 2 leave both conv_buf and the rows untouched.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The version 1 layout is FromTime, ToTime and Hopper(0) for each of 5 rows, so 15 Shorts
        ' in this order.
        Dim i As Integer = 1
        For r As Integer = 0 To FEED_ROWS - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).FromTime, data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).ToTime, data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).Hopper(0), data_direction, i, IsBigEndian)
        Next

    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 1
        ' Version 2 always transfers all four hopper values per row, whatever m_ByteRFS6LineQty or
        ' the single-line type says. The buffer layout is therefore fixed at 10 rows of six
        ' Shorts, while the grid may show only some of them.
        For r As Integer = 0 To NEW_FEED_ROWS - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).FromTime, data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).ToTime, data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).Hopper(0), data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).Hopper(1), data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).Hopper(2), data_direction, i, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, m_objfeed.m_structFeedTime(r).Hopper(3), data_direction, i, IsBigEndian)
        Next

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim res As Boolean

        ' Version-2 single-line controllers reuse the version-1 headers because their grid has the
        ' same four columns, and other version-2 controllers get the "_New" header keys. Unknown
        ' versions leave the headers unset and still report success.
        If Table_Version = 1 Then
            res = DisplayDataGridVer1(dg_display)
        ElseIf Table_Version = 2 Then
            If m_enumRFS6Type = RFS6_TYPES.RFS6_SINGLE_LINE Then
                res = DisplayDataGridVer1(dg_display)
            Else
                res = DisplayDataGridVer2(dg_display)
            End If
        Else
            res = True
        End If

        Return res
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Column 0 holds the 1-based row number and has no header text. Column i takes the
        ' language entry with suffix i-1, so column 1 shows "RFS_FeedTime_Col0".
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        For i As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("RFS_FeedTime_Col" & (i - 1)).ToString
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True

    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        For i As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("RFS_FeedTime_Col_New" & (i - 1)).ToString
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Column 0 is the row number, columns 1 and 2 are the from and to times, and the rest are
        ' hopper values. For example, a controller with m_ByteRFS6LineQty = 3 gets 3 + 3 = 6
        ' columns, with hoppers in columns 3 to 5. Any other version leaves both counts as they
        ' were.
        If Table_Version = 1 Then
            m_intTableTotalColumns = 4
            m_intTableTotalRows = FEED_ROWS
        ElseIf Table_Version = 2 Then
            If m_enumRFS6Type = RFS6_TYPES.RFS6_SINGLE_LINE Then
                m_intTableTotalColumns = 4
            Else
                m_intTableTotalColumns = 3 + m_ByteRFS6LineQty
            End If
            m_intTableTotalRows = NEW_FEED_ROWS
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        ElseIf Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        ' The loop runs to m_intTableTotalRows, so SetRowsAndColsNum must have run for the same
        ' version for the count to match the size of the row array.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).FromTime), i, 1)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).ToTime), i, 2)
            dg_table.AddData(m_objfeed.m_structFeedTime(i).Hopper(0), i, 3)
        Next
        UpdateHelpArray(dg_table)

    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        If m_enumRFS6Type = RFS6_TYPES.RFS6_SINGLE_LINE Then
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table.AddData(i + 1, i, 0)
                dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).FromTime), i, 1)
                dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).ToTime), i, 2)
                dg_table.AddData(m_objfeed.m_structFeedTime(i).Hopper(0), i, 3)
            Next
        Else


            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table.AddData(i + 1, i, 0)
                dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).FromTime), i, 1)
                dg_table.AddData(DalnoMex.Utilities.FromNumToTime(m_objfeed.m_structFeedTime(i).ToTime), i, 2)
                ' Hopper r goes to column 3 + r, and Hopper has four slots, so this mapping needs
                ' m_ByteRFS6LineQty to be at most 4. With 2 lines, Hopper(0) and Hopper(1) fill
                ' columns 3 and 4, while Hopper(2) and Hopper(3) are kept but not shown.
                For r As Integer = 0 To m_ByteRFS6LineQty - 1
                    dg_table.AddData(m_objfeed.m_structFeedTime(i).Hopper(r), i, 3 + r)
                Next
            Next
        End If
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable,
                                      ByRef dg_display As DalnoMex.datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' This reverses UpdateDataGridVer1: the time cells are parsed back through
            ' FromTimeToNum, and the hopper cell is assigned directly through implicit conversion
            ' to Short.
            m_objfeed.m_structFeedTime(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1, -1))
            m_objfeed.m_structFeedTime(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2, -1))
            m_objfeed.m_structFeedTime(i).Hopper(0) = dg_table(i, 3, -1)
        Next

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        If m_enumRFS6Type = RFS6_TYPES.RFS6_SINGLE_LINE Then
            For i As Integer = 0 To m_intTableTotalRows - 1
                m_objfeed.m_structFeedTime(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1, -1))
                m_objfeed.m_structFeedTime(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2, -1))
                m_objfeed.m_structFeedTime(i).Hopper(0) = dg_table(i, 3, -1)
            Next

        Else
            For i As Integer = 0 To m_intTableTotalRows - 1
                m_objfeed.m_structFeedTime(i).FromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1, -1))
                m_objfeed.m_structFeedTime(i).ToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2, -1))
                ' Only the first m_ByteRFS6LineQty hoppers are overwritten, and the rest keep
                ' their previous values, which CopyDataVer2 still sends unchanged.
                For r As Integer = 0 To m_ByteRFS6LineQty - 1
                    m_objfeed.m_structFeedTime(i).Hopper(r) = dg_table(i, 3 + r, -1)
                Next
            Next
        End If

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer,
                                     ByVal col_num As Integer,
                                     ByRef dg_table As DalnoMex.datagridTable)
        ' Every version from 1 up uses the inherited version-1 validation, and versions 0 or below
        ' are not validated.
        If Table_Version >= 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub


End Class
