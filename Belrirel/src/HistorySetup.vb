' Holds a table of on/off history flags, one byte per entry, and moves them between device bytes,
' an editable two-column grid and a database table. CopyData packs or unpacks the entries
' according to the table version. UpdateDataGridVer5 and UpdateStructVer5 both map grid row j to
' entry j+2. TransmitData sends the linked HistoryPointer, set to 0, before this table. The Result
' field ties UpdateStruct to TransmitData: when a HistoryView table exists, the answer given to
' the prompt during UpdateStruct decides whether anything is sent. UpdateDB, ReadFromDB and
' EditReadDB store and restore the Active bytes in entry order.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Imports System.Windows.Forms

Public Class HistorySetup
    Inherits cHisTable
    ''' <summary>
    ''' Holds 60 entries (0 to 59) by default; InitializeTable replaces it with 63 entries for table
    ''' version 8.
    ''' </summary>
    Private history_setup(59) As HistorySetup_Struct
    ''' <summary>
    ''' Holds the answer from the confirmation prompt in UpdateStructVer5. It stays
    ''' DialogResult.None until that prompt is shown, and TransmitData treats None the same as No.
    ''' </summary>
    Public Result As DialogResult
    ''' <summary>
    ''' Taken from the related objects passed to InitializeTable, and sent ahead of this table in
    ''' TransmitData.
    ''' </summary>
    Private m_objHistoryPointer As HistoryPointer

    ''' <summary>
    ''' Returns the Active byte of one entry; an index outside the current array size throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Byte
        Get
            Return history_setup(index).Active
        End Get
    End Property

    Public ReadOnly Property NumOfActive() As Integer
        Get
            Dim num_of_active As Integer = 0
            ' Only entries equal to exactly 1 are counted here. A byte such as 2 is counted by
            ' neither this property nor NumOfNonActive. Both properties also cover entries 0 and
            ' 1, which the grid never shows.
            For i As Integer = 0 To history_setup.Length - 1
                If (history_setup(i).Active = 1) Then
                    num_of_active += 1
                End If
            Next
            Return num_of_active
        End Get
    End Property

    Public ReadOnly Property NumOfNonActive() As Integer
        Get
            Dim num_of_inactive As Integer = 0
            For i As Integer = 0 To history_setup.Length - 1
                If (history_setup(i).Active = 0) Then
                    num_of_inactive += 1
                End If
            Next
            Return num_of_inactive
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 55
        MyBase._ShowColumnsHeader = True
        MyBase.enable_send_to = True                          ' Can Send the Table to PC
        MyBase.m_strTableName = "Menu_5_13P" ' History Setup

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The HistoryPointer is picked by runtime type name. If more than one is passed, the last
        ' one wins; if none is passed, the field stays Nothing.
        For i As Integer = 0 To Me._RelatedObjects.Count - 1
            Select Case Me._RelatedObjects(i).GetType.Name
                Case "HistoryPointer"
                    m_objHistoryPointer = CType(_RelatedObjects(i), HistoryPointer)
            End Select
        Next

        ' Checked after MyBase.InitializeTable has run. ReDim without Preserve yields 63 zeroed
        ' entries and drops any earlier values.
        If (Me.Table_Version = 8) Then
            ReDim history_setup(62)
        End If

    End Sub

    ''' <summary>
    ''' Table versions other than 5 and 8 copy nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If (Me.Table_Version = 5) Then
            CopyDataVer5(data_direction)
        ElseIf (Me.Table_Version = 8) Then
            CopyDataVer8(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        Dim index As Integer
        ' One running position, starting at 1, is handed to every ElementConverter call: Active,
        ' then Dummy, for each entry in index order.
        Dim arr_index As Integer = 1
        Try

            ' Covers all 60 entries of the default array.
            For index = 0 To 59 'We 2 preset elements

                ElementConverter(conv_buf, history_setup(index).Active, data_direction, arr_index, Me.IsBigEndian)
                ElementConverter(conv_buf, history_setup(index).Dummy, data_direction, arr_index, Me.IsBigEndian)

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistorySetup::CopyDataVer1")
        End Try

    End Sub
    Private Sub CopyDataVer8(ByVal data_direction As DalnoMex.DataDirection)

        Dim index As Integer
        Dim arr_index As Integer = 1
        Try

            ' Covers entries 0 to 62, which needs the 63-entry array that InitializeTable makes
            ' for version 8.
            For index = 0 To 62 'We 2 preset elements

                ElementConverter(conv_buf, history_setup(index).Active, data_direction, arr_index, Me.IsBigEndian)
                ElementConverter(conv_buf, history_setup(index).Dummy, data_direction, arr_index, Me.IsBigEndian)

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistorySetup::CopyDataVer1")
        End Try

    End Sub
    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Every version of 5 or more uses the same layout; below 5 the function falls through and
        ' returns False.
        If (Me.Table_Version >= 5) Then
            Return DisplayDataGridVer5(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("P_DataToCollect"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("P_Select"))
        dg_display.TheDataGrid.Columns(0).Width = 250
        dg_display.TheDataGrid.Columns(1).Width = 90

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Only the Select column (column 1) stays editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Setting rows with check boxes
        dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If (Me.Table_Version >= 5) Then
            SetRowsAndColsNumVer5()
        End If
    End Sub
    Private Sub SetRowsAndColsNumVer5()
        Try
            ' 58 rows show entries 2 to 59; version 8 adds 3 rows, giving 61 rows for entries 2 to
            ' 62.
            m_intTableTotalRows = 58
            If (Me.Table_Version = 8) Then
                m_intTableTotalRows += 3
            End If
            m_intTableTotalColumns = 2
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistorySetup::SetRowsAndColsNumVer1")
        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Me.Table_Version >= 5) Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Row i shows entry i+2 and uses text key suffix i+2, so row 0 shows entry 2 with a
            ' key ending in _2. Entries 0 and 1 are never shown.
            dg_table(i, 0) = Language("PPE_His_Setup2_81_" & (i + 2))
            dg_table(i, 1) = history_setup(i + 2).Active
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Me.Table_Version >= 5) Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim answer As Byte
        Dim temp_Question As String = "This will delete your history data." & vbCrLf & "Are you sure?"
        Dim temp_caption As String = m_strTableCaption
        Dim temp_buttons As MessageBoxButtons = MessageBoxButtons.YesNo
        Dim i As Integer, j As Integer

        Try
            ' The prompt appears only when the database has a HistoryView table. Result keeps the
            ' answer for TransmitData, and the flags below are updated whatever the answer.
            If (m_objCollectDatabase.FindTable("HistoryView")) Then
                Result = MessageBox.Show(temp_Question, temp_caption, temp_buttons)
            End If
            j = 0
            ' i runs over entries 2 to total+1 while j walks the grid rows from 0, mirroring
            ' UpdateDataGridVer5. With 58 rows, row 57 lands in entry 59.
            For i = 2 To m_intTableTotalRows + 1
                ' A cell whose text is anything other than True, including False, is stored as 0.
                If (dg_table(j, 1).ToString() = "True") Then
                    answer = 1
                Else
                    answer = 0
                End If
                history_setup(i).Active = answer
                j += 1
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Accepts every edit without checking it.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)


    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

        ' Without a HistoryView table, sending is unconditional. With one, only a Yes answer
        ' sends; any other answer returns True having sent nothing.
        If (m_objCollectDatabase.FindTable("HistoryView")) Then
            If (Result = DialogResult.Yes) Then
                ' The pointer is set to 0, packed and sent at offset 0 before this table goes out
                ' at the caller's offset. The return value is that of the table send.
                m_objHistoryPointer.Item = 0
                m_objHistoryPointer.CopyData(DataDirection.WindowsToDevice)
                m_objHistoryPointer.TransmitData(Primery, Secondery, 0)
                Return MyBase.TransmitData(Primery, Secondery, offset)
            Else
                Return True
            End If
        Else
            m_objHistoryPointer.Item = 0
            m_objHistoryPointer.CopyData(DataDirection.WindowsToDevice)
            m_objHistoryPointer.TransmitData(Primery, Secondery, 0)
            Return MyBase.TransmitData(Primery, Secondery, offset)
        End If
    End Function
    ''' <summary>
    ''' Writes one row per entry, from 0 to the last, in index order, which EditReadDB relies on. The connection
    ''' is closed before an error is rethrown.
    ''' </summary>
    Public Overrides Sub UpdateDB()
        Dim i As Integer
        Try
            m_objCollectDatabase.OpenConnection("")

            ' The table has one column, _Active; the loop below adds one row per entry.
            m_objCollectDatabase.CreateTable("tbl_HISTORY_SETUP", {"_Active"})

            For i = 0 To history_setup.Length - 1

                m_objCollectDatabase.InsertIntoDB("tbl_HISTORY_SETUP", history_setup(i).Active)

            Next

            m_objCollectDatabase.CloseConnection()
        Catch ez As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub


    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' EditReadDB reads back this result, so this method must run first.
            m_objCollectDatabase.Read("SELECT * FROM tbl_HISTORY_SETUP")
            m_objCollectDatabase.CloseConnection()
        Catch ez As Exception
            ' The connection is closed on failure too, before the error is rethrown.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ReadFromDB must have filled DataTable first; row j is taken as entry j, so fewer rows than
    ''' entries throws.
    ''' </summary>
    Public Overrides Sub EditReadDB()
        Dim j As Integer
        Try
            For j = 0 To history_setup.Length - 1

                ' Row j goes to entry j, and rows beyond the array size are ignored. The value is
                ' converted implicitly to Byte.
                history_setup(j).Active = m_objCollectDatabase.DataTable.Rows.Item(j).Item("_Active")

            Next
        Catch ez As Exception
            Throw
        End Try
    End Sub

   
End Class
