' Two controller tables built on SolnoLio.cTable: AlarmReset sends a single alarm-reset byte, and
' Password shows and edits the master, five user and visitor passwords held in Password_struct.
' The base class drives each table through the same steps: SetRowsAndColsNum sizes the grid,
' PrepareGridForDisplay styles it, ConvertDataFromStructureToDataTable fills it, ValueValidation
' checks each edited cell, UpdateStruct pulls the grid back into the structure, and CopyData moves
' the structure to or from conv_buf. AlarmReset acts only when Table_Version is 0, and Password
' only when it is 1. In Password, help_array keeps the real numbers while the grid may show masks,
' and the current password level decides which rows exist and which slot is written back.
Imports System.Windows.Forms
Imports DalnoMex.Utilities

Public Class AlarmReset
    Inherits SolnoLio.cTable
#Region "Inner Table Variables"
    ''' <summary>
    ''' Filled from display cell (0,1) in UpdateStructVer0 and written to conv_buf(1) in CopyData.
    ''' </summary>
    Dim alarm_reset As Byte
#End Region

    Public Sub New()
        m_intTableCommandID = 3
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Reads nothing from the controller: it resizes conv_buf to indices 0..m_intTotalTableDataSize
    ''' (size + 1 bytes, since ReDim takes the upper bound), stores the addresses and always returns
    ''' True.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        'Set the new buffer size to the new data size
        ReDim conv_buf(m_intTotalTableDataSize)

        m_intControllerID = Primery     'Set the controller ID value
        curr_secondery = Secondery  'Set the Current Secondery address

        Return True
    End Function

    ' Copy data from buffer to the DB and vice versa
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Nothing is copied back from the controller; only the outgoing direction fills the
        ' buffer, and only index 1, which is where alarm_reset travels.
        If data_direction = DalnoMex.DataDirection.FromBufferToStructure Then   'Copy data From the EXTERNAL CONTROLLER -> 'Structure'
            'No data needs to be updated

        Else                                                                     'Copy data From 'Structure' -> EXTERNAL CONTROLLER
            conv_buf(1) = alarm_reset
        End If
    End Sub

    ''' <summary>The function initializes the (*Fields) structure for send to controllers</summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Only version 0 has a layout; for any other version the function ends without setting its
        ' result.
        If Table_Version = 0 Then
            Return DisplayDataGridVer0(dg_display)
        Else
        End If
    End Function

    Private Function DisplayDataGridVer0(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True   'First column is read-only

            'Quick and Dirty solution to fix a bug in the table
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell  'New cell type for row 0
            ' Each assignment passes one localized option to the combo cell at row 0, column 1, in
            ' the order 0, 1, 2.
            dg_display.ComboCellList(0, 1) = Language("PP_Reset_Alarm0")
            dg_display.ComboCellList(0, 1) = Language("PP_Reset_Alarm1")
            dg_display.ComboCellList(0, 1) = Language("PP_Reset_Alarm2")

            Return True
        Catch ex As Exception
            ' On any error the message is shown and the function ends without setting its result,
            ' so it returns False.
            MessageBox.Show(ex.Message, "AlarmReset::DisplayDataGridVer0")
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' One row: a label in column 0 and the selectable value in column 1.
        m_intTableTotalColumns = 2      'Column number should be set to 2
        m_intTableTotalRows = 1
    End Sub

    ''' <summary>The function converts the data from 'structure' to the DataGrid of the table</summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 0 Then
            UpdateDataGridVer0(dg_table)
        Else
        End If
    End Sub

    Private Sub UpdateDataGridVer0(ByRef dg_table As DalnoMex.datagridTable)
        Try
            ' The value cell always starts as PP_Reset_Alarm0, whatever alarm_reset holds.
            dg_table.AddData(Language("PP_Alarm_Reset"), 0, 0)
            dg_table.AddData(Language("PP_Reset_Alarm0"), 0, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateDataGridVer0")
        End Try
    End Sub

    ''' <summary>The function converts the data from the inner data Datagrid to the inner data structure</summary>
    ''' <param name="AbortTransmit">Signal from the table that the values are invalid and the command can't be transmitted</param>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 0 Then
            UpdateStructVer0(dg_table, dg_display)
        Else
        End If
    End Sub

    Private Sub UpdateStructVer0(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Try
            ' The cell value is converted implicitly to Byte; if it can't be converted the error
            ' is shown and alarm_reset keeps its previous value.
            alarm_reset = dg_display(0, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmReset::UpdateStructVer0")
        End Try
    End Sub

    ''' <summary>The validation activates for each cell after changing the data</summary>
    ''' <param name="row_num">Row number</param>
    ''' <param name="col_num">Column number</param>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub
End Class

    ''' <summary>
    ''' Seven Int16 values in the same order as the master grid rows and the CopyDataVer1 buffer
    ''' layout: Master, User(0..4), Visitor.
    ''' </summary>
    Friend Structure Password_struct
        Dim Master As Int16
        ''' <summary>
        ''' Upper bound 4 gives five user slots; the attribute does not allocate the array, so
        ''' Initialize must run before User is indexed.
        ''' </summary>
        <VBFixedArray(4)> Dim User() As Int16
        Dim Visitor As Int16
        Public Sub Initialize()
            ReDim User(4)
        End Sub
    End Structure

Public Class Password
        Inherits SolnoLio.cTable
#Region "Inner Table Variables"
        Dim pass As Password_struct
        ''' <summary>
        ''' Levels 1 to 5 select slot User(level - 1), level 6 is refused display, and level 0 gets
        ''' the full seven-row view.
        ''' </summary>
        Dim current_user_password_level As DalnoMex.PasswordLevel
#End Region

#Region "Constants"
        ''' <summary>
        ''' Shown for a zero (unset) password; it is also stored in help_array as a marker that
        ''' UpdateStructVer1 turns back into 0.
        ''' </summary>
        Const NO_PASSROWD As String = "- - - - - - - - - -"
        ''' <summary>
        ''' Mask shown in place of a non-zero user password.
        ''' </summary>
        Const PASSROWD As String = "****"
#End Region

#Region "Properties"
        Public ReadOnly Property MasterPassword() As Short
            Get
                Return pass.Master
            End Get
        End Property

        ''' <summary>
        ''' One-based: index 1 returns User(0) and index 5 returns User(4); 0 or 6 fall outside the
        ''' five-element array.
        ''' </summary>
        Default Public ReadOnly Property UserPassword(ByVal index As Integer) As Short
            Get
                Return pass.User(index - 1)
            End Get
        End Property

        Public ReadOnly Property VisitorPassword() As Short
            Get
                Return pass.Visitor
            End Get
        End Property

        ''' <summary>
        ''' Must be set before SetRowsAndColsNum and the grid fill, since both the row count and the
        ''' rows shown depend on it.
        ''' </summary>
        Public Property CurrentUserPassword() As DalnoMex.PasswordLevel
            Get
                Return current_user_password_level
            End Get
            Set(ByVal Value As DalnoMex.PasswordLevel)
                current_user_password_level = Value
            End Set
        End Property

#End Region

        Public Sub New()
            m_intTableCommandID = 18
            m_strTableName = "TableName_Password"
            _ShowColumnsHeader = False
            ' Allocates the five user slots before CopyData or the grid code index them.
            pass.Initialize()
        ' This later assignment wins, so column headers are shown; DisplayDataGridVer1 sets their
        ' text.
        _ShowColumnsHeader = True
        End Sub

        Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
            If Table_Version = 1 Then                   'The original table
                CopyDataVer1(data_direction)

            Else                                                                                               'The later tables
            End If
        End Sub

        Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
            ' One conv_len is shared by all seven calls, so their fixed order (Master, five users,
            ' Visitor) is the buffer layout in both directions.
            Dim conv_len As Integer = 1

            ElementConverterA(conv_buf, pass.Master, data_direction, conv_len)
            ElementConverterA(conv_buf, pass.User(0), data_direction, conv_len)
            ElementConverterA(conv_buf, pass.User(1), data_direction, conv_len)
            ElementConverterA(conv_buf, pass.User(2), data_direction, conv_len)
            ElementConverterA(conv_buf, pass.User(3), data_direction, conv_len)
            ElementConverterA(conv_buf, pass.User(4), data_direction, conv_len)
            ElementConverterA(conv_buf, pass.Visitor, data_direction, conv_len)
        End Sub

        Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
            If Table_Version = 1 Then                                               'The original table
                Return DisplayDataGridVer1(dg_display)

            Else                                                                                   'The later tables
            End If
        End Function

        Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

            ' The grid stays hidden until setup succeeds; on the level 6 path it remains hidden
            ' and False is returned.
            dg_display.TheDataGrid.Visible = False

            ' Check user level. If 7 the user is not allowed to see this table!
            If current_user_password_level = 6 Then
                MessageBox.Show(CStr(Language("PP_CONTROL_MODE7")))
                Return False
            End If

            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True   'First column is read-only
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("User").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("TableName_Password").ToString
            dg_display.TheDataGrid.Visible = True

            Return True
        End Function

        ''' <summary>Set row number and column number according to the table version and user level</summary>
        Public Overrides Sub SetRowsAndColsNum()
            If Table_Version = 1 Then                                    'The original table
                m_intTableTotalColumns = 2
                ' The master view has seven rows (Master, five users, Visitor); every other level
                ' gets one row holding its own password.
                If current_user_password_level = DalnoMex.PasswordLevel.Master Then
                    m_intTableTotalRows = 7
                Else
                    m_intTableTotalRows = 1
                End If
            Else                                                                                  'The later tables
            End If
        End Sub

        Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
            If Table_Version = 1 Then                   'The original table
                UpdateDataGridVer1(dg_table)
            Else                                                             'The later tables
            End If
        End Sub

        Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

            ' row_num is not assigned before the first branch, so that branch writes the label
            ' into row 0.
            Dim i As Integer, added As Boolean = False, row_num As Integer

            If current_user_password_level = 6 Then   ' in case the current user is 7 we exit the function without updating the data grid
                Exit Sub
            End If

            ' Levels 1 to 5: row 0 shows the label and the plain stored value of the user's own
            ' slot, e.g. level 3 shows User(2). Setting added sends the code to the final Else,
            ' which still runs UpdateHelpArray.
            If Not added And current_user_password_level <> 0 And current_user_password_level <> 6 Then
                dg_table(row_num, 0) = Language("PP_Password7")
                dg_table(0, 1) = pass.User(current_user_password_level - 1)
                added = True
            End If

            If Not added And current_user_password_level = 0 Then    'show only my password (master can see everyone's password)
                For row_num = 0 To m_intTableTotalRows - 1
                    ' Labels come from the row index; Trim removes the leading space Str puts
                    ' before a positive number, giving "PP_Password3" rather than "PP_Password 3".
                    dg_table(row_num, 0) = Language("PP_Password" + Trim(Str(row_num)))
                Next
                dg_table(0, 1) = pass.Master
                For i = 0 To 4
                    dg_table(i + 1, 1) = pass.User(i)
                Next
                dg_table(6, 1) = pass.Visitor

                ' Called while the cells still hold the real numbers, before the masking below
                ' replaces them.
                UpdateHelpArray(dg_table)

                ' If the value is 0 display " - - - - - - - - - - " else display "****"
                If pass.Master = 0 Then
                    ' A zero master password shows dashes; a non-zero one stays visible as a
                    ' number.
                    dg_table(0, 1) = NO_PASSROWD
                End If
                For i = 0 To 4
                    ' Non-zero user passwords are masked and zero ones shown as dashes, e.g.
                    ' User(2) = 0 makes row 3 show the dashes.
                    If pass.User(i) <> 0 Then
                        dg_table(i + 1, 1) = PASSROWD
                    Else
                        dg_table(i + 1, 1) = NO_PASSROWD
                    End If
                Next
                If pass.Visitor <> 0 Then
                    ' A non-zero visitor password stays visible, unlike the user rows.
                    dg_table(6, 1) = pass.Visitor
                Else
                    dg_table(6, 1) = NO_PASSROWD
                End If
                added = True
            Else
                UpdateHelpArray(dg_table)
            End If
        End Sub

        Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
            If Table_Version = 1 Then                                   'The original table
                UpdateStructVer1(dg_table, dg_display)
            Else                                                             'The later tables
            End If
        End Sub

        Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

            ' One entry per grid row: seven for the master view, one for the other levels.
            Dim i As Integer, server_arr(dg_table.GetDataTable.Rows.Count - 1) As Short

            For i = 0 To server_arr.Length - 1
                ' Values come from help_array rather than the grid, because the grid may hold
                ' masks. The dashes marker becomes 0 and anything else is converted implicitly to
                ' Short, e.g. 1234 stays 1234.
                If help_array(i, 1) <> NO_PASSROWD Then
                    server_arr(i) = help_array(i, 1)
                Else
                    server_arr(i) = 0
                End If
            Next

            ' The master writes all seven values in row order; levels 1 to 5 write only their own
            ' slot from row 0, e.g. level 4 sets User(3). Any other level leaves the structure
            ' unchanged.
            If current_user_password_level = 0 Then
                pass.Master = server_arr(0)
                For i = 1 To 5
                    pass.User(i - 1) = server_arr(i)
                Next
                pass.Visitor = server_arr(6)
            ElseIf current_user_password_level = 1 Then   'user = 1 ? 1
                pass.User(0) = server_arr(0)
            ElseIf current_user_password_level = 2 Then   'user = 2 ? 2
                pass.User(1) = server_arr(0)
            ElseIf current_user_password_level = 3 Then   'user = 3 ? 3
                pass.User(2) = server_arr(0)
            ElseIf current_user_password_level = 4 Then   'user = 4 ? 4
                pass.User(3) = server_arr(0)
            ElseIf current_user_password_level = 5 Then   'user = 5 ? 5
                pass.User(4) = server_arr(0)
            End If
        End Sub

        Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
            If Table_Version = 1 Then                   'The original table
                ValueValidationVer1(row_num, col_num, dg_table)
            Else                                                             'The later tables
            End If
        End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' The edit is checked in stages, and flag stops the later stages once a cell has been
        ' restored or cleared. For example, a master typing 25 in row 2 passes the checks, is
        ' stored in help_array(2,1) and then shown as the mask. Typing 0 stores the dashes marker
        ' instead.
        Dim minval, maxval As Object : minval = 0 : maxval = 0
        Dim keep As Object
        Dim flag As Boolean

        ' Holds the typed value before any stage overwrites the cell.
        keep = CType(dg_table(row_num, col_num), Object)
        flag = False

        ' An empty edit restores the previous value from help_array.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            flag = True
        End If

        If Not flag Then
            ' The previous value is also restored when CheckMinus fails or the entry is not
            ' numeric.
            If Not CheckMinus(keep) Or Not IsNumeric(keep) Then      'check minus number
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                flag = True
            End If
        End If

        If Not flag Then
            minval = 0
            ' Passwords must lie between 0 and 9999; outside that range a message is shown and the
            ' old value restored.
            maxval = 9999
            If Not CheckMinMaxValue(keep, minval, maxval) Then
                ShowMinMaxMsg(CStr(Language("PB_Message5")), minval, maxval)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                ' Only values that pass every check reach help_array, so UpdateStructVer1 never
                ' reads a rejected entry.
                help_array(row_num, col_num) = CType(dg_table(row_num, col_num), Object)
            End If
        End If

        If Not flag Then
            If keep = 0 Then
                help_array(row_num, col_num) = 0
                ' This second assignment replaces the 0, so help_array ends holding the dashes
                ' marker, which UpdateStructVer1 maps back to 0.
                help_array(row_num, col_num) = NO_PASSROWD
                dg_table(row_num, col_num) = NO_PASSROWD
                flag = True
            End If
        End If

        ' Masking applies only in the master view, which has the rows 1 to 5 that hold user
        ' passwords.
        If current_user_password_level = DalnoMex.PasswordLevel.Master Then

            Select Case row_num
                Case 1, 2, 3, 4, 5
                    ' A cell already showing dashes is skipped before the numeric comparison. A 0
                    ' shows dashes, any other value is kept in help_array and masked.
                    If dg_table(row_num, col_num) <> NO_PASSROWD Then
                        If dg_table(row_num, col_num) = 0 Then
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                            dg_table(row_num, col_num) = NO_PASSROWD
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                            dg_table(row_num, col_num) = PASSROWD
                        End If
                    End If
                Case 0
                    ' AndAlso keeps the numeric comparison from running on dashes. The master row
                    ' is never masked, only turned to dashes when 0.
                    If dg_table(row_num, col_num).ToString <> NO_PASSROWD AndAlso dg_table(row_num, col_num) = 0 Then
                        dg_table(row_num, col_num) = NO_PASSROWD
                    End If
            End Select
        End If
    End Sub
End Class
