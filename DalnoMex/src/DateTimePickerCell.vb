' Overlays a single DateTimePicker on a DataGridView cell. Call initialize first: it stores the
' grid and table and sizes the row/column tracking arrays. CreatePicker records each requested
' cell under a running counter, tags the picker with that counter, adds it to the grid's controls
' and calls DrawPicker. DrawPicker places it using CellX/CellY, which read scroll offsets by
' parsing the ToString text of the grid's scroll-bar child controls. One picker instance is reused
' for every cell, so the arrays keep every cell ever requested while only the latest holds the
' control.
Imports System.Windows.Forms, System.Drawing

Public Class DateTimePickerCell
    Dim datagrid As DataGridView
    Dim datatable As DataTable
    Dim combocount As Integer
    Dim comboCellRow(), comboCellColumn() As Integer
    ''' <summary>
    ''' Shared by every CreatePicker call; replacing it through TheDateTimePicker changes which
    ''' control later calls move.
    ''' </summary>
    Dim combo As New DateTimePicker

    ''' <summary>
    ''' Swaps in new empty grid and table objects and leaves the tracking arrays as they are.
    ''' </summary>
    Public Sub a()
        datagrid = New DataGridView
        datatable = New DataTable
    End Sub

    Public Sub initialize(ByVal datagrid As DataGridView, ByVal datatable As DataTable)
        Me.datagrid = datagrid
        Me.datatable = datatable
        ' ReDim takes an upper bound, so these arrays hold Rows.Count + 1 and Columns.Count + 1
        ' slots. CreatePicker grows them when more calls arrive.
        ReDim comboCellRow(datatable.Rows.Count)
        ReDim comboCellColumn(datatable.Columns.Count)
    End Sub

    Public Sub CreatePicker(ByVal row As Integer, ByVal column As Integer)
        Dim width, height As Integer
        width = datagrid.Rows(row).Cells(column).Size.Width
        height = datagrid.Rows(row).Cells(column).Size.Height

        ' Tags run "c0", "c1", … but are written onto the same picker, so comboInControls can find
        ' it only by the newest tag.
        combo.Tag = "c" + combocount.ToString
        ' Arrays grow one slot at a time. For example, a 3-row table gives upper bound 3, and the
        ' fifth call (combocount 4) extends it to 4.
        If combocount > UBound(comboCellRow) Then ReDim Preserve comboCellRow(combocount)
        If combocount > UBound(comboCellColumn) Then ReDim Preserve comboCellColumn(combocount)
        comboCellRow(combocount) = row
        comboCellColumn(combocount) = column
        combocount += 1
        combo.Size = New Size(width, height)
        datagrid.Controls.Add(combo)

        DrawPicker(combo, row, column)
    End Sub

    Public Sub DrawPicker(ByRef combo As DateTimePicker, ByVal row As Integer, ByVal column As Integer)
        ' A cell whose top lies above the bottom of the header row has scrolled out of view, so
        ' the picker is hidden.
        If CellY(row, column) < datagrid.ColumnHeadersHeight Then
            combo.Hide()
            Exit Sub
        End If
        combo.Refresh()
        combo.Show()
        If CellX(row, column) > 0 Then
            combo.Size = New Size(datagrid.Columns.Item(column).Width, datagrid.Rows(row).Height)
            combo.Location = New Point(CellX(row, column) + datagrid.RowHeadersWidth, CellY(row, column))
        End If
        ' The cell's left edge has scrolled past the row headers. The width becomes the next
        ' column's X, which is the cell's visible part: width 100 scrolled by 30 gives 70. Column
        ' + 1 must exist.
        If CellX(row, column) <= 0 Then
            combo.Size = New Size(datagrid.Columns.Item(column).Width - (datagrid.Columns.Item(column).Width - CellX(row, column + 1)), CellY(row, column))
            combo.Location = New Point(datagrid.RowHeadersWidth, CellY(row, column))
        End If
        combo.Refresh()
        combo.Show()
    End Sub

    ''' <summary>
    ''' Finds the first child control whose ToString contains "HScr" and reads the integer after
    ''' "Value:". The +7 skips the six characters of "Value:" and the following character. It then
    ''' returns the sum of the widths of the columns left of column, minus that scroll value.
    ''' Example: widths 80 and 120, scroll 50, column 2 gives 150.
    ''' </summary>
    Private Function CellX(ByVal row As Integer, ByVal column As Integer) As Integer
        Dim n, temp As Integer
        Dim temp_str As String

        n = 0
        temp_str = datagrid.Controls.Item(n).ToString

        ' Re-reads item 0 on the first pass. If no control matches, Controls.Item runs past the
        ' end and throws.
        Do Until (InStr(temp_str, "HScr"))
            temp_str = datagrid.Controls.Item(n).ToString
            n += 1
        Loop

        n = InStr(temp_str, "Value:") + 7
        temp = CInt(Mid(temp_str, n))
        If column > 0 Then
            For n = 0 To column - 1
                CellX += datagrid.Columns.Item(n).Width
            Next
        End If

        CellX -= temp
    End Function

    Private Function CellY(ByVal row As Integer, ByVal column As Integer) As Integer
        Dim n, temp As Integer
        Dim temp_str As String

        n = 0
        temp_str = datagrid.Controls.Item(n).ToString
        Do Until (InStr(temp_str, "VScr"))
            temp_str = datagrid.Controls.Item(n).ToString
            n += 1
        Loop
        n = InStr(temp_str, "Value:") + 7
        temp = CInt(Mid(temp_str, n))
        ' Starts below the header row. Example: header 23, rows of 22 each, row 3, scroll 10 gives
        ' 23 + 66 − 10 = 79.
        CellY = datagrid.Columns.Item(0).HeaderCell.Size.Height

        If row > 0 Then
            For n = 0 To row - 1
                CellY += datagrid.Rows.Item(n).Height
            Next
        End If
        CellY -= temp
    End Function

    Public Function comboInControls(ByVal combotag As String) As DateTimePicker
        Dim g As Integer = 0
        Dim found As Boolean = True
        Dim s As New DateTimePicker
        While found = True
            ' Controls with no Tag are skipped. If no tag matches, the index runs past the end and
            ' throws. A match that is not a DateTimePicker fails the cast.
            If datagrid.Controls(g).Tag <> Nothing Then
                If datagrid.Controls(g).Tag.ToString = combotag Then
                    found = False
                    s = CType(datagrid.Controls(g), DateTimePicker)
                Else
                    g += 1
                End If
            Else
                g += 1
            End If
        End While
        comboInControls = s
    End Function

    ''' <summary>
    ''' number is the counter value carried in the picker's tag.
    ''' </summary>
    Public Function GetComboCellRow(ByVal number As Integer) As Integer
        GetComboCellRow = comboCellRow(number)
    End Function

    Public Function GetComboCellColumn(ByVal number As Integer) As Integer
        GetComboCellColumn = comboCellColumn(number)
    End Function

    Public ReadOnly Property Count() As String
        Get
            ' The integer counter is returned converted to String.
            Count = combocount
        End Get
    End Property

    Public Property TheDateTimePicker() As DateTimePicker
        Get
            TheDateTimePicker = combo
        End Get
        Set(ByVal value As DateTimePicker)
            combo = value
        End Set
    End Property

End Class
