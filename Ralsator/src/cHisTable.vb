' Base class for history tables: it reads raw table bytes from the controller into conv_buf and
' keeps decoded records in _historyData for subclasses to fill and display. _Offset and
' _BytesToRead set where the read starts and how much it takes. _Offset is counted in records and
' converted to bytes with struct_size, which each subclass must set. The collect helpers derive
' both from growth_day_for_collect over a window of at most 80 records. Collect_CalculateOffset
' must run before the parameterless Collect_BytesToRead, which reads the _Offset it leaves. Other
' helpers record the collected day in tbl_Indexes and show collected database rows in a grid.
Imports DalnoMex
Public MustInherit Class cHisTable
    Inherits cPlatinumHistory
    Protected first_day As Short
    Protected Language_Alarm As New MyCol
    ''' <summary>
    ''' Kept as text; set both by Collect_CalculateOffset and by the Collect_DB_LastIndex property.
    ''' </summary>
    Protected collect_last_index As String
    ''' <summary>
    ''' The growth day that drives the collect offset and length. Values above 80 switch to the
    ''' 80-record window.
    ''' </summary>
    Protected growth_day_for_collect As Integer
    ''' <summary>
    ''' Resized by Collect_UpdateValues; the bounds given there are upper bounds, so each dimension
    ''' gets one more slot than the number passed.
    ''' </summary>
    Protected _collectTable(,) As String

    ''' <summary>
    ''' Holds boxed record structures appended by subclasses. Nothing in this class clears it.
    ''' </summary>
    Protected _historyData As New List(Of Object)

    'Debug varaibles

    Protected _firstDayToDisplay As Integer
    ''' <summary>
    ''' Chooses between binding the database table directly and copying it cell by cell in
    ''' Collect_UpdateGrid.
    ''' </summary>
    Protected _useFastHistoryForCollect As Boolean = False
    ''' <summary>
    ''' Counts ReadData calls, in debug builds only.
    ''' </summary>
    Protected _readFromController As Integer = 0
    Protected _BackupDatatable As New DataTable
    Protected Const m_constIntErrorLoadDataToFastDataTable As Integer = 14
    Protected Const m_constIntLoadCollectDataToDatabase As Integer = 15
    Sub New()
        SetDateFormat()
    End Sub
    Public Overridable ReadOnly Property StructSize() As Integer
        Get
            Return struct_size
        End Get
    End Property
#Region "Collection Property"
    ''' <summary>
    ''' Untyped property. The setter stores value.ToString, so assigning Nothing throws.
    ''' </summary>
    Public Overridable Property Collect_DB_LastIndex()
        Get
            Return collect_last_index
        End Get
        Set(ByVal value)
            collect_last_index = value.ToString
        End Set
    End Property
    Overridable Property BytesToRead As Integer
        Get
            Return _BytesToRead
        End Get
        Set(ByVal value As Integer)
            _BytesToRead = value
        End Set
    End Property
    ''' <summary>
    ''' Counted in records, not bytes: ReadData multiplies it by struct_size.
    ''' </summary>
    Overridable Property read_offset As Integer
        Get
            Return _Offset
        End Get
        Set(ByVal value As Integer)
            _Offset = value
        End Set
    End Property
   
#End Region

    'cPlatinumHistory has been changed from Mustinherit to inheritable 
    'since we dont need this class to be explicite if its secondery tables collection exist
    'but we need the changes below to happen only on special this class children
    Public Shadows ReadOnly Property UpdateEfficiencyDB As Boolean
        Get
            ' True only when at least one whole record is requested. With struct_size 30, a
            ' request of 29 bytes gives False.
            If _BytesToRead >= struct_size Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property
    Public Overridable Property UseFastHistoryForCollect As Boolean
        Get
            Return _useFastHistoryForCollect
        End Get
        Set(ByVal value As Boolean)
            _useFastHistoryForCollect = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Returns True when the controller read succeeds, or at once when a read already in process
    ''' has a buffer.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Dim ReadDataReturnStatus As Boolean = False
        ' A history read takes the whole table in its first request; the next one finds it done.
        If m_boolReadingInProcess AndAlso conv_buf IsNot Nothing Then m_boolReadingInProcess = False : Return True
#If DEBUG Then
        _readFromController = _readFromController + 1
#End If
        m_intControllerID = Primery
        curr_secondery = Secondery

        ' Zero means the whole table. The value stays in the field for later calls.
        If _BytesToRead = 0 Then
            _BytesToRead = m_intTotalTableDataSize
        End If
        ' The buffer gets _BytesToRead + 1 elements, since ReDim takes an upper bound.
        ReDim conv_buf(_BytesToRead)
        ' The byte offset is _Offset records plus the caller's offset. With _Offset 5, struct_size
        ' 30 and offset 0, reading starts at byte 150.
        ReadDataReturnStatus = ReadData(conv_buf, Primery, m_intTableCommandID, _BytesToRead, (_Offset * struct_size) + offset, Table_Version)
        If ReadDataReturnStatus Then
            ' A copy of the buffer goes to XML only after a successful read and only when the
            ' utility switch is on.
            If Utilities.SaveControllerBuffer Then
                Utilities.SaveBufferToXml(conv_buf, m_intTableCommandID, m_intTotalTableDataSize, DataDirection.Read.ToString, Language.Item(TableName))
            End If
        End If
        Return ReadDataReturnStatus
    End Function

    ''' <summary>
    ''' Returns Nothing unless a subclass overrides it, since the function has no Return.
    ''' </summary>
    Overridable Function GetTableStructure() As String()
        'virtual function
    End Function

    Public Overrides Sub ReadFromDB()
        MyBase.ReadFromDB()
    End Sub

    Sub DeleteRowByDay(ByVal m_strTableName_in_db As String, ByVal day As String)
        Try
            ' The table name goes into the statement unchanged. Single quotes in the day are
            ' doubled so the day stays one SQL string literal. Failures reach the caller.
            m_objCollectDatabase.DeleteFromDB("DELETE FROM " & m_strTableName_in_db & " WHERE " & m_strTableName_in_db & ".[_DAY]='" & day.ToString.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub UpdateDB()
    End Sub
    Public Overridable Sub Efficiency_UpdateDB()
    End Sub

    Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub

    ''' <summary>
    ''' Sets the start record for a collect read and returns it. With growth 50 and last 50 the
    ''' offset is 50, then drops to 49, so one record is read. With growth 50 and last 49 it is 49,
    ''' then 48 by the adjacent-day rule, giving two records. With growth 100 the offset is 20
    ''' whatever the last index. Above 160 the offset exceeds 80 and is reset to 0.
    ''' </summary>
    Overridable Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        Try
            If growth_day_for_collect > 80 Then
                _Offset = growth_day_for_collect - 80
                If _Offset > 80 Then
                    _Offset = 0
                End If
            Else
                _Offset = last_index
            End If
            collect_last_index = last_index

            ' An offset equal to the growth day would leave nothing to read, so it steps back one
            ' record.
            If _Offset = growth_day_for_collect AndAlso _Offset > 0 Then
                _Offset -= 1
            End If

            'workaround for day descrease bug
            If growth_day_for_collect - last_index = 1 Then
                _Offset -= 1
                If _Offset < 0 Then
                    _Offset = 0
                End If
            End If

            Return _Offset

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads _Offset, so Collect_CalculateOffset must run first. The result is in bytes: with
    ''' growth 100 and offset 20 it is 60 records. A zero result is raised to one record.
    ''' </summary>
    Overridable Function Collect_BytesToRead() As Integer
        Try

            If growth_day_for_collect > 80 Then
                _BytesToRead = (80 - _Offset) * struct_size
            Else
                _BytesToRead = (growth_day_for_collect - _Offset) * struct_size
            End If

            If _BytesToRead = 0 Then
                _BytesToRead = struct_size
            End If
            Return _BytesToRead
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same formula with a given offset; it returns the byte count without changing _BytesToRead.
    ''' </summary>
    Overridable Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Dim collect_bytes_to_read As Integer
        Try
            If growth_day_for_collect > 80 Then
                collect_bytes_to_read = (80 - offset) * struct_size
            Else
                collect_bytes_to_read = (growth_day_for_collect - offset) * struct_size
            End If

            If collect_bytes_to_read = 0 Then
                collect_bytes_to_read = struct_size
            End If
            Return collect_bytes_to_read
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Updates the tbl_Indexes row for this table number with the current growth day, or inserts
    ''' one when none exists. The connection is closed on both paths, and also before an error is
    ''' rethrown.
    ''' </summary>
    Overridable Sub Collect_SetLastIndex(ByVal table_number As Integer)
        Try
            Dim m_strSQL_COMAND_STRING As String
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'")
            If m_objCollectDatabase.DataTable.Rows.Count > 0 Then
                m_strSQL_COMAND_STRING = "UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='" & Me.GrowthDay.ToString & "'WHERE tbl_Indexes.[_TableNumber]='" & table_number.ToString & "'"
            Else
                m_strSQL_COMAND_STRING = ""
            End If
            If m_strSQL_COMAND_STRING <> "" Then
                m_objCollectDatabase.UpdateDB(m_strSQL_COMAND_STRING)
            Else
                m_objCollectDatabase.InsertIntoDB("tbl_Indexes", table_number, m_strTableName, Me.GrowthDay.ToString)
            End If

            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gives the same result as index Mod maxsize. With index 250 and maxsize 100, loops is 3,
    ''' param_X is 50 and the result is 50. A negative index keeps its sign: -30 gives -30. With
    ''' maxsize 0 the quotient is infinite or NaN, and storing it in loops throws OverflowException.
    ''' The function has no declared type, so the result comes back as Object.
    ''' </summary>
    Protected Overridable Function Collect_Alarms_IndexInController(ByVal index As Integer, ByVal maxsize As Integer)
        Dim loops As Integer
        Dim param_X As Integer
        Try
            loops = Fix(index / maxsize) + 1
            param_X = loops * maxsize
            param_X = param_X - index
            Collect_Alarms_IndexInController = maxsize - param_X
        Catch ex As Exception
            Throw
        End Try
    End Function
    Protected Overridable Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        ' Without Preserve the earlier contents are discarded.
        ReDim _collectTable(rows, cols)
    End Sub
    'overload not good if already overloaded
    Overridable Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            If UseFastHistoryForCollect Then
                ' The DataSource is cleared first because rows cannot be cleared from a bound
                ' grid.
                grid.DataSource = Nothing
                grid.Rows.Clear()
                grid.Columns.Clear()
                ' These removals and the _Day rename change the shared database DataTable itself,
                ' not a copy, before it is bound.
                If m_objCollectDatabase.DataTable.Columns.Contains("House") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("House")
                End If
                If m_objCollectDatabase.DataTable.Columns.Contains("Flock") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Flock")
                End If
                If m_objCollectDatabase.DataTable.Columns.Contains("Farm_Name") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Farm_Name")
                End If
                If m_objCollectDatabase.DataTable.Columns.Contains("Farm_ID") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Farm_ID")
                End If
                If m_objCollectDatabase.DataTable.Columns.Contains("Communication_Mode") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Communication_Mode")
                End If
                If m_objCollectDatabase.DataTable.Columns.Contains("ControllerType") Then
                    m_objCollectDatabase.DataTable.Columns.Remove("ControllerType")
                End If

                If (m_objCollectDatabase.DataTable.Columns.Contains("_Day")) Then
                    m_objCollectDatabase.DataTable.Columns("_Day").ColumnName = "Day"
                End If
                If (m_objCollectDatabase.DataTable.Columns.Contains("Scale")) Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Scale")
                End If
                If (m_objCollectDatabase.DataTable.Columns.Contains("Temperature_Unit")) Then
                    m_objCollectDatabase.DataTable.Columns.Remove("Temperature_Unit")
                End If
                grid.DataSource = m_objCollectDatabase.DataTable
            Else
                grid.DataSource = Nothing
                grid.Rows.Clear()
                grid.Columns.Clear()

                ' Unbound mode: columns are named by their index, and each cell gets the database
                ' value with trailing spaces removed.
                For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    grid.Columns.Add(i, i)
                Next i
                For i As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                    grid.Rows.Add()
                Next i

                For i As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                    For j As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                        grid.Item(j, i).Value = Utilities.RemoveRightSpaces(m_objCollectDatabase.DataTable.Rows(i).Item(j))
                    Next j
                Next i
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    'overload not good if already overloaded
    Overridable Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        Try
            ' Only an empty target gets the first column's header and values. Once it has columns,
            ' later calls change nothing, so the day column is never added twice.
            If to_grid.Columns.Count = 0 Then
                to_grid.Columns.Add(0, from_grid.Columns(0).HeaderText)
                For i As Integer = 0 To from_grid.Rows.Count - 1
                    to_grid.Rows.Add()
                    to_grid.Item(0, i).Value = from_grid.Item(0, i).Value
                Next i
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Overridable Sub Efficiency_CheckForTableUpdate()

    End Sub

    ''' <summary>
    ''' Default of 1 for tables without their own efficiency read length.
    ''' </summary>
    Public Overridable Function Efficiency_BytesToRead() As Integer
        Return 1
    End Function

    Protected Sub Efficiency_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)

    End Sub

    ''' <summary>
    ''' No-op here; only overriding tables fill the gap.
    ''' </summary>
    Public Overridable Sub fillDataGapBetweenDBAndController(ByRef list_to_fill As List(Of Object))

    End Sub

    End Class
