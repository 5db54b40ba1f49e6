Option Strict Off
Option Explicit On

Imports System.ComponentModel

Imports ZalviNo.cVelvonoGraph
Imports System.Data.OleDb


Public MustInherit Class cHisTable
    inherits Ralsator.cPlatinumHistory

    protected first_day As Short

    protected Language_Alarm As DalnoMex.MyCol = new DalnoMex.MyCol
    protected  collect_last_index As String
    protected  growth_day_for_collect As integer
    protected collect_table(,) As String

    protected m_boolLogForDebug As Boolean = false

Property LogForDebug As Boolean
   Get
       Return m_boolLogForDebug
   End Get
   Set
       m_boolLogForDebug = value
   End Set
End Property


#Region "LOG_CLASS"


    Public Sub New()
        SetDateFormat()
    End Sub


public overridable readonly Property StructSize() As Integer
   Get
       Return struct_size
   End Get

End Property


''' <summary>
''' Stored as text. Setting Nothing throws because of the ToString call.
''' </summary>
public overridable Property Collect_DB_LastIndex As Object
   Get
        Return collect_last_index
   End Get
   Set
        collect_last_index = value.ToString
   End Set
End Property

public overridable Property CurrPrimary As Byte
   Get
        ' CByte throws an overflow when the controller ID is outside 0 to 255.
        Return CByte(m_intControllerID)
   End Get
   Set
        m_intControllerID = value
    End Set
End Property

    ''' <summary>
    ''' Clamps the row count to 1..MAX_DAY and sets first_day to the number of days that dropped out
    ''' of the window. Example: growth day 95 gives 80 rows and first_day 15. A growth day of zero
    ''' or less is itself changed to 1. Errors are shown in a message box, and the function returns
    ''' 0.
    ''' </summary>
    Function SetRowsNumber() As Integer
        Try
            Dim rows As Integer
            If m_intGrowthDay > MAX_DAY Then
                rows = MAX_DAY
            ElseIf m_intGrowthDay <= 0 Then
                m_intGrowthDay = 1
                rows = m_intGrowthDay
            Else
                rows = m_intGrowthDay
            End If
            first_day = 0
            If m_intGrowthDay > MAX_DAY Then
                first_day = CType(m_intGrowthDay - MAX_DAY,  Short)
            End If
            Return rows
        Catch ex As Exception
            MessageBox.Show( ex.Message, "cHisTable::SetRowsNumber")
        End Try
        Return 0
    End Function

    Public Overrides sub ReadFromDB()
        MyBase.ReadFromDB()
    End Sub


#End Region

    Public Sub DeleteRowByDay(ByVal m_strTableName_in_db As String, ByVal day As String)
        Try
            ' Only the day value has its quotes doubled. The table name goes into the SQL text as
            ' passed.
            m_objCollectDatabase.DeleteFromDB("DELETE FROM " & m_strTableName_in_db & " WHERE " & m_strTableName_in_db & ".[_DAY]='" & day.ToString.Replace("'", "''") & "'")

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Public Overrides  sub UpdateDB()
        MyBase.UpdateDB()
    End sub

    ''' <summary>
    ''' copy data that received from comm to table - to be called as access to variables 
    ''' by array is slow bat as access to variable is fast
    ''' </summary>
    ''' <param name="length">length of data to copy</param>
    ''' <param name="data_direction">beginning to end or end to beginning</param>
    ''' <remarks></remarks>
    ''' 
    public overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
    End Sub

    ''' <summary>
    ''' calculate offset in data from beginning of collect data
    ''' </summary>
    ''' <returns>amount of bytes to shift from beginning of received data to table recieved from comm</returns>
    ''' <remarks></remarks>
    Public overridable Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        Try
            ' Past MAX_DAY the offset is the number of days beyond the window, so day 95 gives 15.
            ' Past day 160 it falls back to 0.
            If m_intGrowthDay > MAX_DAY Then ' if collection passed 80
                _Offset = CType(m_intGrowthDay - MAX_DAY, Short) ' offset = last record
                If _Offset > MAX_DAY Then _Offset = 0 ' if more than max then reset
            Else ' if collection under 80
                If last_index > 0 Then
                    _Offset = last_index - 1 ' minus the day to change to index
                End If
            End If
            ' Stored as text. last_index is kept even when the growth-day branch did not use it.
            collect_last_index = last_index
            If _Offset < 0 Then _Offset = 0 ' if value under 0 reset
            Return _Offset
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' calc how much to shift from beginning of received data to table recieved from comm 
    ''' </summary>
    ''' <param name="offset">offset in records from beginning of collect data</param>
    ''' <returns>how much to shift from beginning of received data to table recieved from comm </returns>
    ''' <remarks></remarks>
    Public overridable Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Dim btr As Integer
        Try
            If m_intGrowthDay > MAX_DAY Then
                ' Example: growth day 95 with offset 15 reads 65 records, and growth day 50 with
                ' offset 49 reads one.
                btr = (MAX_DAY - offset) * struct_size
            Else
                btr = (m_intGrowthDay - offset) * struct_size
            End If
            ' A zero count still reads one record.
            If btr = 0 Then btr = struct_size
            Return btr
        Catch ex As Exception
            Throw 
        End Try
    End Function

    ''' <summary>
    ''' write read index from communication to database for next collection
    ''' </summary>
    ''' <param name="table_number">number of table that sent it</param>
    ''' <remarks></remarks>
    Public overridable Sub Collect_SetLastIndex(ByVal table_number As Integer)
        Dim sqlCmd As String
        Try
            m_objCollectDatabase.OpenConnection("")
            ' Table numbers are compared as text.
            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'")
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                ' The stored index is the current growth day, not the last_index passed to
                ' Collect_CalculateOffset.
                sqlCmd = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & GrowthDay.ToString & "'" & "WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString() & "'"
            Else
                sqlCmd = ""
            End If
            If sqlCmd <> "" Then
                m_objCollectDatabase.UpdateDB(sqlCmd)
            Else
                ' When this table has no row yet, a new row is added holding the table number, the
                ' table name and the growth day.
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", New Object() {table_number, _
                                                                                m_strTableName, _
                                                                                GrowthDay.ToString})
            End If
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            ' The connection is closed on the failure path as well, before rethrowing.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' calcs index in controller
    ''' </summary>
    ''' <param name="index">index of item in db</param>
    ''' <returns>index of item in controller</returns>
    ''' <remarks></remarks>
    Protected Overridable Function Collect_Alarms_IndexInController(ByVal index As Integer, ByVal maxsize As Integer) ' 250
        Try
            ' These steps reduce to index mod maxsize for a non-negative index. Example: 260 with
            ' 250 gives 500 - 260 = 240, then 250 - 240 = 10. A maxsize of 0 makes CInt throw an
            ' overflow.
            Dim original_index As Integer = CInt(Fix(index / maxsize) + 1)
            original_index = original_index * maxsize
            original_index = original_index - index 
            Return maxsize - original_index 
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' update local variables
    ''' </summary>
    ''' <param name="rows">amount of rows</param>
    ''' <param name="cols">amount of columns</param>
    ''' <param name="start_number">start of numbers from beginning</param>
    ''' <remarks></remarks>
    Protected Overridable Sub Collect_UpdateValues(ByVal rows As Integer, _
                                                   ByVal cols As Integer, _
                                                   ByVal start_number As Integer)

        ' The bounds are upper indexes, so the array holds rows + 1 by cols + 1 cells. Earlier
        ' contents are dropped.
        ReDim collect_table(rows, cols)
    End Sub

    ''' <summary>
    ''' update grid with current values - per event table
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <remarks></remarks>
    Public Overridable Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            Dim row, col As Integer
            ' The grid is rebuilt from the current DataTable: one column per field, named by its
            ' index, then all rows, then the values.
            grid.Rows.Clear()
            grid.Columns.Clear()
            For col = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Add(CStr(col), CStr(col))
            Next
            For row = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next
            For row = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For col = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    ' CStr throws on a DBNull cell, which leaves the grid partly filled.
                    grid.Item(col, row).Value = DalnoMex.Utilities.RemoveRightSpaces(CStr(m_objCollectDatabase.DataTable.Rows(row).Item(col)))
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' copy control grid to filter grid
    ''' </summary>
    ''' <param name="from_grid">copy from grid</param>
    ''' <param name="to_grid">copy to grid</param>
    ''' <remarks></remarks>
    Public Overridable Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, _
                                                      ByRef to_grid As DataGridView)
        Try
            Dim line As Integer
            ' Only an empty target grid is filled, and only the first column and its header are
            ' copied. Once the target has columns, the call does nothing.
            If to_grid.Columns.Count = 0 Then
                to_grid.Columns.Add(CStr(0), from_grid.Columns(0).HeaderText)
                For line = 0 To from_grid.Rows.Count - 1 ' for each line
                    to_grid.Rows.Add()
                    to_grid.Item(0, line).Value = from_grid.Item(0, line).Value
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
