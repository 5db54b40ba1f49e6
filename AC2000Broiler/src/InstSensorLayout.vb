' Holds the sensor layout as a byte array whose length depends on the table version: 19 bytes for
' version 1 and 20 for version 2. Part of that array is shown in a two-column grid of named rows.
' CopyData moves every byte between conv_buf and the array. ConvertDataFromStructureToDataTable
' and UpdateStruct map grid rows onto array indexes with the same per-version gaps, so bytes that
' have no row keep whatever was last read. ValueValidation checks each edit against a per-row
' range and rolls the cell back to help_array when the check fails.
Imports DalnoMex
Imports SolnoLio
Imports System.Windows.Forms

Public Class InstSensorLayout
    Inherits cAC2000Table


    ''' <summary>
    ''' Stays Nothing for table versions other than 1 and 2, since InitializeTable sizes it only for
    ''' those.
    ''' </summary>
    Private Sensors() As Byte

    Sub New()
        m_intTableCommandID = 22

        m_strTableName = "Sensors layout"

        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case Me.Table_Version
            Case 1
                ReDim Sensors(18)
            Case 2
                ReDim Sensors(19)
        End Select

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim idx As Integer = 1, i As Integer

        For i = 0 To Sensors.Length - 1
            ' Every byte is converted in array order using position idx, which starts at 1, and
            ' the table's endianness flag.
            ElementConverter(conv_buf, Sensors(i), data_direction, idx, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = False
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.ColumnFormat(1) = "{0.0}"

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Headers and row labels come from language keys built from the index, so
        ' SetRowsAndColsNum must have set the totals first. For example, row 3 reads key
        ' Ac2_Inst_Sensor3.
        For i = 0 To Me.m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_Inst_Sensor_Col" & i).ToString
        Next

        For i = 0 To Me.m_intTableTotalRows - 1
            dg_display.Item(i, 0) = Language("Ac2_Inst_Sensor" & i).ToString
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Select Case Me.Table_Version
            Case 1
                Me.m_intTableTotalRows = 14
            Case 2
                Me.m_intTableTotalRows = 15
        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub

    ''' <summary>
    ''' Rows 0 to 8 map to indexes 0 to 8, rows 9 to 11 to indexes 12 to 14, and rows 12 to 13 to
    ''' indexes 16 to 17. Indexes 9 to 11, 15 and 18 have no row. Example: row 10 shows Sensors(13).
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim indx As Integer

        For indx = 0 To 8
            dg_table.Item(indx, 1) = Sensors(indx).ToString
        Next
        For indx = 9 To 11
            dg_table.Item(indx, 1) = Sensors(indx + 3).ToString
        Next
        For indx = 12 To 13
            dg_table.Item(indx, 1) = Sensors(indx + 4).ToString
        Next
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Uses the same mapping as version 1 with one more row: row 14 shows Sensors(18), leaving
    ''' indexes 9 to 11, 15 and 19 without rows.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        Dim indx As Integer

        For indx = 0 To 8
            dg_table.Item(indx, 1) = Sensors(indx).ToString
        Next
        For indx = 9 To 11
            dg_table.Item(indx, 1) = Sensors(indx + 3).ToString
        Next
        For indx = 12 To 14
            dg_table.Item(indx, 1) = Sensors(indx + 4).ToString
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)
            Case 2
                UpdateStructVer2(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim indx As Integer

        For indx = 0 To 8
            ' The CShort result is narrowed to Byte on assignment, so a cell value outside 0 to
            ' 255 raises an overflow. The row-to-index mapping mirrors UpdateDataGridVer1.
            Sensors(indx) = CShort(dg_table.Item(indx, 1))
        Next
        For indx = 9 To 11
            Sensors(indx + 3) = CShort(dg_table.Item(indx, 1))
        Next
        For indx = 12 To 13
            Sensors(indx + 4) = CShort(dg_table.Item(indx, 1))
        Next
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim indx As Integer

        For indx = 0 To 8
            Sensors(indx) = CShort(dg_table.Item(indx, 1))
        Next
        For indx = 9 To 11
            Sensors(indx + 3) = CShort(dg_table.Item(indx, 1))
        Next
        For indx = 12 To 14
            Sensors(indx + 4) = CShort(dg_table.Item(indx, 1))
        Next
    End Sub


    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim val As Object = dg_table.Item(row_num, col_num)

        ' Column 0 holds fixed labels, so any edit there is replaced by the stored value.
        If col_num = 0 Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        End If

        Try

            ' A non-numeric value, or one that fails CheckMinus, is rolled back, but the method
            ' still goes on to the range check. An exception in these checks rolls back and stops.
            If (Not (CheckMinus(val)) Or Not IsNumeric(val)) Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

            End If
        Catch ex As Exception
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End Try

        Select Case row_num
            Case 0 To 9
                min_val = 0
                max_val = 6
            Case 10 To 12
                min_val = 0
                max_val = 3
            Case 13 '  external temp 
                ' And binds tighter than Or, so the 0 to 3 limit applies to AC2000XL at major
                ' version 7 or to any TEMPO; other controllers allow 0 to 4.
                If (Me.ControllerType = cAC2000Table.ControllerTypes.AC2000XL And Me.ControllerVersionMajor = 7 Or Me.ControllerType = cAC2000Table.ControllerTypes.TEMPO) Then
                    min_val = 0
                    max_val = 3 '  external temp 

                Else
                    min_val = 0
                    max_val = 4 '  external temp 
                End If
            Case 14
                min_val = 0
                max_val = 3 '  free sensor 1
        End Select

        ' Out-of-range values show the limits and revert to help_array. An accepted value is
        ' stored in help_array at the end and becomes the new rollback value.
        If (Not CheckMinMaxValue(val, min_val, max_val)) Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), min_val, max_val)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        help_array(row_num, col_num) = val

    End Sub

End Class
