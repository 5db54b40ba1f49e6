' Base for tables that store one record per growth day, capped at 501 days. It works out the rows
' to show and the first day number, and the offset and byte count for reading from the controller.
' It also records the last collected day in tbl_Indexes and deletes database rows by day.
' Subclasses call Collect_UpdateValues first to size collect_table and then fill it, and they can
' use the default grid builders.
Imports SolnoLio
Imports DalnoMex

Public MustInherit Class cHisTable
    Inherits cAC2000Table


#Region "Class members"
    ''' <summary>
    ''' Day number shown in row 0; SetRowsNumber recalculates it.
    ''' </summary>
    Protected m_intFirst_day As Short = 1

    Protected Language_Alarm As New DalnoMex.MyCol

    ''' <summary>
    ''' Last collected day, stored as text. It is set by Collect_CalculateOffset or
    ''' Collect_DB_LastIndex and turned back into a number by subclass UpdateDB methods.
    ''' </summary>
    Protected collect_last_index As String
    Protected growth_day_for_collect As Integer
    Protected collect_table(,) As String
#End Region

    Public Sub New()
        SetDateFormat()
        ' Graphs are off by default; subclasses that chart set m_boolUseGraph after this
        ' constructor runs.
        m_boolUseGraph = False
    End Sub


#Region "Public Methods"
    Public Overridable ReadOnly Property StructSize() As Integer
        Get
            Return struct_size
        End Get
    End Property
#Region "Collect"
    Public Overridable Property Collect_DB_LastIndex() As Object
        Get
            Return collect_last_index
        End Get
        Set(ByVal Value As Object)
            ' Any value is stored as its string form, for example 100 becomes "100".
            collect_last_index = Value.ToString()
        End Set
    End Property
    Public Overridable Property CurrPrimary() As Byte
        Get
            Return m_intControllerID
        End Get
        Set(ByVal Value As Byte)
            m_intControllerID = Value
        End Set
    End Property
    Public Function SetRowsNumber() As Integer
        Try
            Dim total_rows As Integer
            If m_intGrowthDay > 501 Then
                total_rows = 501
            Else
                ' A growth day of zero or less is raised to 1 and written back, so at least one
                ' row is shown.
                If m_intGrowthDay <= 0 Then m_intGrowthDay = 1
                total_rows = m_intGrowthDay
            End If


            m_intFirst_day = 1
            ' Past 501 days only the latest days are shown; a growth day of 600 gives a first day
            ' of 100.
            If m_intGrowthDay > 501 Then
                m_intFirst_day = m_intGrowthDay - 500
            End If
            Return total_rows

        Catch ex As Exception
            ' On an exception the message is shown and the function returns 0.
            MessageBox.Show(ex.Message, "cHisTable::SetRowsNumber")
        End Try

    End Function
#End Region
#Region "DB"
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
    End Sub
    Public Overrides Sub ReadFromDB()
        MyBase.ReadFromDB()
    End Sub
    Public Sub DeleteRowByDay(ByVal table_name_in_db As String, ByVal day As String)
        Try
            ' Single quotes are doubled so the day stays inside the SQL string literal; _DAY is
            ' compared as text.
            m_objCollectDatabase.DeleteFromDB("DELETE FROM " & table_name_in_db & " WHERE " & table_name_in_db & ".[_DAY]='" & day.ToString.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub UpdateDB()
        MyBase.UpdateDB()
    End Sub
#End Region

    Public Overridable Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        Try
            ' Past 501 days the read skips the oldest days: a growth day of 600 gives an offset of
            ' 99, and an offset above 501 resets to 0.
            If m_intGrowthDay > 501 Then
                m_intOffset = m_intGrowthDay - 501
                If m_intOffset > 501 Then m_intOffset = 0
            Else
                ' Starts one day before the last collected day, so that day is read again; a last
                ' index of 100 gives an offset of 99. A last index of 0 leaves the earlier offset.
                If last_index > 0 Then m_intOffset = last_index - 1
            End If
            collect_last_index = CStr(last_index)
            If m_intOffset < 0 Then m_intOffset = 0
            Return m_intOffset
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Overridable Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Try
            If m_intGrowthDay > 501 Then
                ' Reads the days left after the offset: growth day 150 and offset 99 give 51 days,
                ' which is 102 bytes. A negative result makes CUShort throw an OverflowException.
                _BytesToRead = CUShort((501 - offset) * struct_size)
            Else
                _BytesToRead = CUShort((m_intGrowthDay - offset) * struct_size)
            End If
            ' A zero count is raised to one record, so every read asks for at least one element.
            If _BytesToRead = 0 Then _BytesToRead = CUShort(struct_size)
            Return _BytesToRead
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Overridable Sub Collect_SetLastIndex(ByVal table_number As Integer)

        Dim sql As String
        Try
            m_objCollectDatabase.OpenConnection()
            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'")
            ' An existing row for this table number is updated with the growth day; otherwise a
            ' new row is inserted with the number, the table name and the growth day.
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                sql = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & m_intGrowthDay.ToString & "'WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'"
            Else
                sql = ""
            End If

            If sql <> "" Then
                m_objCollectDatabase.UpdateDB(sql)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", New Object() {table_number, m_strTableName, Me.GrowthDay.ToString()})
            End If
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Protected Overridable Function Collect_Alarms_IndexInController(ByVal index As Integer, ByVal maxsize As Integer) As Object
        Try
            Dim i_temp As Integer
            ' The steps reduce to index minus whole multiples of maxsize: for index 23 and maxsize
            ' 10, (2 + 1) * 10 - 23 = 7, and 10 - 7 = 3.
            i_temp = Fix(index / maxsize) + 1

            i_temp = i_temp * maxsize
            i_temp = i_temp - index
            i_temp = maxsize - i_temp
            Return i_temp
        Catch ex As Exception
            Throw
        End Try
    End Function
    Protected Overridable Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        ' ReDim uses upper bounds, giving rows + 1 by cols + 1 empty cells and dropping earlier
        ' contents.
        ReDim collect_table(rows, cols)

    End Sub


    Public Overridable Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            grid.Rows.Clear()
            grid.Columns.Clear()
            For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Add(i, i)
            Next
            For i As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next
            For j As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    ' Every cell is copied as text through Utilities.RemoveRightSpaces; headers
                    ' stay as the column index.
                    grid.Item(i, j).Value = Utilities.RemoveRightSpaces(CStr(m_objCollectDatabase.DataTable.Rows.Item(j)(i)))

                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overridable Overloads Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        Dim i As Integer


        Try
            ' Only the first table copied into an empty to_grid adds the day column and sets the
            ' row count; later tables append next to it.
            If to_grid.Columns.Count = 0 Then
                to_grid.Columns.Add(0, from_grid.Columns(0).HeaderText)

                For i = 0 To from_grid.Rows.Count - 1
                    to_grid.Rows.Add()
                    to_grid.Item(0, i).Value = from_grid.Item(0, i).Value
                Next

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region

End Class
