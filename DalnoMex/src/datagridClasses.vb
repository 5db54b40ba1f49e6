' Provides two helpers built on a DataTable. datagridFormat keeps a string for each cell in a 2-D
' array sized from a table; its setters fill a whole column, a whole row or one cell.
' datagridTable holds a reference to a DataTable and routes cell reads and writes through its
' default Item property, with several alias properties forwarding there. Most of its mutators
' swallow exceptions, so bad indices or values are silently ignored. Two lookup functions hand the
' wrapper itself to Utilities.
Imports System.Windows.Forms, System.Drawing

Public Class datagridFormat
    Dim table(,) As String
    Dim rowcount, colcount As Integer

    Public Sub Initialize(ByVal datatable As DataTable)
        Dim rows, cols As Integer
        rows = datatable.Rows.Count
        cols = datatable.Columns.Count
        ' ReDim takes upper bounds, so a 4-row, 3-column table gives indices 0..4 by 0..3, one
        ' slot beyond each count.
        ReDim table(rows, cols)
        rowcount = rows
        colcount = cols
    End Sub

    ''' <summary>
    ''' As the default property, fmt(2) = "x" fills column 2. The getter reports row 0 as the
    ''' column's format.
    ''' </summary>
    Default Public Property ColumnFormat(ByVal colnum As Integer) As String
        Get
            ColumnFormat = table(0, colnum)
        End Get
        Set(ByVal value As String)
            Dim i As Integer
            Try
                ' Runs to rowcount inclusive to match the upper bound. An out-of-range colnum
                ' throws on the first write, and the error is swallowed.
                For i = 0 To rowcount
                    table(i, colnum) = value
                Next
            Catch ex As Exception

            End Try

        End Set
    End Property

    Public Property RowFormat(ByVal rownum As Integer) As String
        Get
            RowFormat = table(rownum, 0)
        End Get
        Set(ByVal value As String)
            Dim i As Integer
            Try
                ' Same pattern across columns; an out-of-range rownum leaves the table unchanged.
                For i = 0 To colcount
                    table(rownum, i) = value
                Next
            Catch ex As Exception

            End Try

        End Set
    End Property

    Public Property CellFormat(ByVal rownum As Integer, ByVal colnum As Integer) As String
        Get
            CellFormat = table(rownum, colnum)
        End Get
        Set(ByVal value As String)
            ' No Try here, so an out-of-range index throws to the caller.
            table(rownum, colnum) = value
        End Set
    End Property

    Public Sub Reset()
        ' rowcount and colcount keep their old values. Later row or column fills therefore stop at
        ' the first index beyond (0, 0), and the error is swallowed.
        ReDim table(0, 0)
    End Sub

End Class

Public Class datagridTable
    Private dt As DataTable

    Public Sub Initialize(ByRef table As DataTable)
        ' Keeps the caller's object, so every change below edits that table directly.
        dt = table
    End Sub

    Public Sub Copy(ByVal table As DataTable)
        ' Adds the other table's rows and schema into dt instead of replacing it; rows with a
        ' matching primary key are updated.
        dt.Merge(table)
    End Sub

    Public Sub Reset()
        ' DataTable.Reset drops columns as well as rows, so columns must be added again before
        ' data.
        dt.Reset()
    End Sub

    Public Sub AddRow()
        Try
            Dim row As DataRow
            row = dt.NewRow()
            dt.Rows.Add(row)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddRows(ByVal num_of_rows As Integer)
        Dim i As Integer = 0
        ' Zero or a negative count adds nothing.
        For i = 0 To num_of_rows - 1
            AddRow()
        Next
    End Sub

    Public Sub AddColumn(ByVal caption As String)
        Try
            ' The caption becomes the column name. A duplicate name throws, and the error is
            ' swallowed with no column added.
            dt.Columns.Add(caption)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddColumns(ByVal num_of_columns As Integer)
        Dim i As Integer
        Try
            For i = 0 To num_of_columns - 1
                ' Unnamed columns get default names such as Column1. A failure stops the remaining
                ' adds.
                dt.Columns.Add()
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddData(ByVal data As Object, ByVal row As Integer, ByVal column As Integer)
        Try
            ' Indices are zero-based. A value that cannot be converted to the column type is
            ' dropped silently.
            dt.Rows.Item(row)(column) = data
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RemoveRow(ByVal rowNumber As Integer)
        Try
            ' Delete removes a row added since the last AcceptChanges at once, shifting later
            ' indices; other rows stay, marked deleted.
            dt.Rows(rowNumber).Delete()
        Catch ex As Exception

        End Try
    End Sub

    Public Property GetDataTable() As DataTable
        Get
            GetDataTable = dt
        End Get
        Set(ByVal value As DataTable)
            ' The new table is replaced immediately, so the setter just adopts value by reference.
            dt = New DataTable
            dt = value
        End Set
    End Property

    ''' <summary>
    ''' Return or change the value of a certain cell at the table
    ''' </summary>
    ''' <param name="rownum">the row number</param>
    ''' <param name="colnum">the column number</param>
    ''' <returns>the value of the cell</returns>
    ''' <remarks></remarks>
    ''' <summary>Other names the table classes use for Item.</summary>
    Public Property Value(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            ' Every alias passes no InsertPos, so none of them insert rows.
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property
    Public Property Cell(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property
    Public Property Data(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property
    Public Property CellValue(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property

    ''' <summary>
    ''' The value of the row named param_name (see Utilities.GetValueFromGridByName).
    ''' </summary>
    Public Function GetValueFromGridByName(ByVal param_name As String) As Object
        ' Passes the wrapper itself, so Utilities reads through Item.
        Return Utilities.GetValueFromGridByName(Me, param_name)
    End Function

    ''' <summary>
    ''' The row named param_name (see Utilities.GetRowNumFromGridByName).
    ''' </summary>
    Public Function GetRowNumFromGridByName(ByVal param_name As String) As Object
        Return Utilities.GetRowNumFromGridByName(Me, param_name)
    End Function

    ' More names the PlatinumPro tables use for Item.
    Public Property m_struct_cell(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property
    Public Property m_data(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property
    Public Property GridCellValue(ByVal rownum As Integer, ByVal colnum As Integer) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal v As Object)
            Item(rownum, colnum) = v
        End Set
    End Property

    ''' <summary>
    ''' The getter has no Try, so a bad index throws, and empty cells come back as DBNull.
    ''' </summary>
    Default Public Property Item(ByVal rownum As Integer, ByVal colnum As Integer, Optional ByVal InsertPos As Integer = -1) As Object
        Get
            Item = dt.Rows(rownum)(colnum)
        End Get
        Set(ByVal value As Object)
            Dim row As DataRow
            Try
                ' rownum is ignored here. t(5, 1, 0) = "x" inserts a blank row at the top and
                ' writes column 1 of it.
                If InsertPos >= 0 Then  'Insert a new blank row
                    row = dt.NewRow
                    dt.Rows.InsertAt(row, InsertPos)
                    AddData(value, InsertPos, colnum)
                Else
                    ' Reading the cell first means an out-of-range rownum throws here, and the
                    ' error is swallowed before any write. Both branches then write the value the
                    ' same way.
                    If dt.Rows.Item(rownum)(colnum).GetType.ToString = "System.DBNull" Then
                        AddData(value, rownum, colnum)
                    Else
                        AddData(value, rownum, colnum)
                    End If
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

End Class
