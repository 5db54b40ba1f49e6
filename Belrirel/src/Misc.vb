' Two grid tables that carry device records between a byte buffer, a backing structure and a
' two-column grid. Password holds a master code, five user codes and a visitor code.
' CurrentUserPassword must be set before SetRowsAndColsNum and the display calls, because it
' decides how many rows appear and which codes are written back. Edited values go through
' ValueValidation into help_array, which UpdateStruct then reads back into the structure, while
' the grid itself shows masks. EmergencyStatus is a view-only status table whose rows depend on
' the relay card types a SwitchCards object reports for slots 7 and 8.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
''' <summary>
''' VBFixedArray(4) describes five elements, 0 to 4, but a structure's array field starts as Nothing
''' until Initialize is called.
''' </summary>
Structure Password_struct
    Dim Master As Short
    <VBFixedArray(4)> Dim User() As Short
    Dim Visitor As Short

    Sub Initialize()
        ReDim User(4)
    End Sub

End Structure

Public Class Password
    Inherits cTable

    ''' <summary>
    ''' Backing record that CopyDataVer1 fills from or writes to conv_buf, and that UpdateStructVer1
    ''' changes.
    ''' </summary>
    Dim pass As Password_struct
    ''' <summary>
    ''' Decides the row count, what UpdateDataGridVer1 shows and which fields UpdateStructVer1
    ''' writes.
    ''' </summary>
    Dim current_user_password_level As PasswordLevel
    ''' <summary>
    ''' Shown for a code of 0 (no password), while PASSROWD hides a non-zero user code;
    ''' ValueValidationVer1 and UpdateStructVer1 compare against NO_PASSROWD to turn it back into 0.
    ''' </summary>
    Const NO_PASSROWD As String = "- - - - - - - - - -"
    Const PASSROWD As String = "****"

    Public Sub New()
        m_intTableCommandID = 20
        _ShowColumnsHeader = False
        ' Without this, pass.User is Nothing and the first pass.User access in CopyDataVer1 fails.
        pass.Initialize()
    End Sub

    ReadOnly Property MasterPassword() As Short
        Get
            MasterPassword = pass.Master
        End Get
    End Property

    ''' <summary>
    ''' The index is 1-based, so UserPassword(1) returns pass.User(0); an index of 0 or 6 falls
    ''' outside the five elements and throws.
    ''' </summary>
    Default ReadOnly Property UserPassword(ByVal index As Integer) As Short
        Get

            UserPassword = pass.User(index - 1)
        End Get
    End Property

    ReadOnly Property VisitorPassword() As Short
        Get
            VisitorPassword = pass.Visitor
        End Get
    End Property

    Public Property CurrentUserPassword() As PasswordLevel
        Get
            CurrentUserPassword = current_user_password_level
        End Get
        Set(ByVal value As PasswordLevel)
            current_user_password_level = value
        End Set
    End Property

    ''' <summary>
    ''' Only table version 1 is handled; any other version leaves pass unchanged.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)


        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim idx1 As Integer

        ' The copies start after the first byte of conv_buf and use one running offset, so the
        ' calls must stay in the record's field order: Master, User(0) to User(4), then Visitor.
        idx1 = 1 '1 byte inside
        Utilities.ElementConverter(conv_buf, pass.Master, data_direction, idx1, IsBigEndian)


        Utilities.ElementConverter(conv_buf, pass.User(0), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, pass.User(1), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, pass.User(2), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, pass.User(3), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, pass.User(4), data_direction, idx1, IsBigEndian)

        Utilities.ElementConverter(conv_buf, pass.Visitor, data_direction, idx1, IsBigEndian)


    End Sub


    ''' <summary>
    ''' For any version other than 1 the function returns its default, False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' The grid stays hidden while its alignment and read-only settings change. Column 0 holds
        ' the labels and is locked.
        dg_display.TheDataGrid.Visible = False
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter


        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.TheDataGrid.Visible = True
        ' A False result reports that a user with no password level has nothing to see.
        If current_user_password_level = PasswordLevel.none Then
            Return False
        Else
            Return True
        End If
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        Dim idx1 As Integer

        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            ' A master sees seven rows (master, five users, visitor); every other level, including
            ' none, gets a single row for its own code.
            If current_user_password_level = PasswordLevel.master Then
                m_intTableTotalRows = 7
            Else
                m_intTableTotalRows = 1
            End If
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim idx1 As Integer
        Dim started_valid_flag As Boolean = False

        If current_user_password_level = PasswordLevel.none Then
            'never should be reached, since hidden
            Exit Sub
        End If

        ' For a user level, idx1 is still 0, so row 0 gets the label and the unmasked code
        ' pass.User(level - 1). This relies on User_1 to User_5 having numeric values 1 to 5,
        ' matching the fixed mapping in UpdateStructVer1. Because started_valid_flag becomes True,
        ' the next block falls to its Else branch and UpdateHelpArray still runs.
        If (started_valid_flag = False) And (current_user_password_level <> PasswordLevel.master) And (current_user_password_level <> PasswordLevel.none) Then
            dg_table(idx1, 0, -1) = Language.Item("PPE_Login_Password13")
            dg_table(0, 1, -1) = pass.User(current_user_password_level - 1)
            started_valid_flag = True
            'just to show only the relevant line of updating current user password
        End If

        If (started_valid_flag = False) And (current_user_password_level = PasswordLevel.master) Then

            For idx1 = 0 To (m_intTableTotalRows - 1)
                ' Str puts a leading space before a positive number, which Trim removes. For
                ' example, idx1 = 3 gives " 3", then "PPE_Login_Password3".
                dg_table(idx1, 0, -1) = Language.Item("PPE_Login_Password" & Trim(Str(idx1)))
            Next

            dg_table(0, 1, -1) = pass.Master

            For idx1 = 0 To 4
                dg_table(idx1 + 1, 1, -1) = pass.User(idx1)
            Next
            dg_table(6, 1, -1) = pass.Visitor

            ' This runs while column 1 still holds the real numbers and before the masks below
            ' replace them, so help_array keeps the values that UpdateStructVer1 reads later.
            UpdateHelpArray(dg_table)

            ' A non-zero master code stays visible as a number; only user codes are masked with
            ' asterisks.
            If pass.Master = 0 Then
                dg_table(0, 1, -1) = NO_PASSROWD
            End If
            For idx1 = 0 To 4
                If pass.User(idx1) <> 0 Then
                    dg_table(idx1 + 1, 1, -1) = PASSROWD
                Else
                    dg_table(idx1 + 1, 1, -1) = NO_PASSROWD
                End If
            Next
            ' The visitor code is shown as its number when non-zero, not masked.
            If pass.Visitor <> 0 Then
                dg_table(6, 1, -1) = pass.Visitor
            Else
                dg_table(6, 1, -1) = NO_PASSROWD
            End If

            started_valid_flag = True
        Else
            UpdateHelpArray(dg_table)
        End If

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim idx1 As Integer
        Dim new_password() As Short

        ' The array size follows the data table's rows: 7 for a master and 1 otherwise. Values
        ' come from help_array column 1, not from the masked grid. For example, a help_array(2, 1)
        ' of NO_PASSROWD becomes 0 and then pass.User(1) = 0.
        ReDim new_password(dg_table.GetDataTable.Rows.Count - 1)

        For idx1 = 0 To (new_password.Length - 1)
            If help_array(idx1, 1) <> NO_PASSROWD Then
                new_password(idx1) = help_array(idx1, 1)
            Else
                new_password(idx1) = 0
            End If
        Next

        ' A master writes all seven slots. A user writes only row 0 into its own slot. Level none
        ' writes nothing.
        If current_user_password_level = PasswordLevel.master Then
            pass.Master = new_password(0)
            For idx1 = 1 To 5
                pass.User(idx1 - 1) = new_password(idx1)
            Next
            pass.Visitor = new_password(6)
        ElseIf current_user_password_level = PasswordLevel.User_1 Then
            pass.User(0) = new_password(0)
        ElseIf current_user_password_level = PasswordLevel.User_2 Then
            pass.User(1) = new_password(0)
        ElseIf current_user_password_level = PasswordLevel.User_3 Then
            pass.User(2) = new_password(0)
        ElseIf current_user_password_level = PasswordLevel.User_4 Then
            pass.User(3) = new_password(0)
        ElseIf current_user_password_level = PasswordLevel.User_5 Then
            pass.User(4) = new_password(0)
        End If
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If


    End Sub
    ''' <summary>
    ''' The checks run in order: an empty cell, then a minus or non-numeric check, then the range
    ''' check, then zero handling, then master masking. Each of the first steps that fails restores
    ''' the previous value from help_array and marks the cell done.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value, max_value As Object
        Dim loc_value As Object
        Dim done_validation As Boolean


        min_value = 0
        max_value = 0

        ' This captures the entered value before any restore, so the later tests look at what the
        ' user typed, not the restored cell.
        loc_value = dg_table(row_num, col_num, -1)

        done_validation = False

        'is empty or null?
        If dg_table(row_num, col_num, -1).ToString = "" Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            done_validation = True 'value replaced
        End If

        If (done_validation = False) Then
            'is double
            If ((Not (Utilities.CheckMinus(loc_value))) Or (Not (IsNumeric(loc_value)))) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                done_validation = True 'value replaced
            End If
        End If

        If (done_validation = False) Then
            'in range

            min_value = 0
            ' Codes are limited to 0 to 9999. For example, 12000 shows the range message and the
            ' old help_array value goes back into the cell. An accepted value is stored in
            ' help_array, which is what UpdateStructVer1 reads.
            max_value = 9999

            If (Not (Utilities.CheckMinMaxValue(loc_value, min_value, max_value))) Then
                Utilities.ShowMinMaxMsg(Language.Item("PPE_Message3"), min_value, max_value)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
            End If

        End If

        ' An entered 0 passes the range check, and then both help_array and the cell become
        ' NO_PASSROWD, which UpdateStructVer1 turns back into 0.
        If (done_validation = False) Then
            'did not change
            If (loc_value = 0) Then
                help_array(row_num, col_num) = 0
                help_array(row_num, col_num) = NO_PASSROWD
                dg_table(row_num, col_num, -1) = NO_PASSROWD
                done_validation = True 'value 0 converted
            End If
        End If

        ' For a master, the user rows 1 to 5 keep their real value in help_array but show PASSROWD
        ' when non-zero. For example, 1234 in row 2 is kept in help_array(2, 1) and the cell shows
        ' "****". Row 0 is only blanked to NO_PASSROWD when it is 0, and row 6 is left as typed.
        If current_user_password_level = PasswordLevel.master Then
            Select Case row_num
                Case 1, 2, 3, 4, 5
                    If dg_table(row_num, col_num, -1) <> NO_PASSROWD Then
                        If dg_table(row_num, col_num, -1) = 0 Then
                            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                            dg_table(row_num, col_num, -1) = NO_PASSROWD
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                            dg_table(row_num, col_num, -1) = PASSROWD
                        End If
                    End If
                Case 0
                    If dg_table(row_num, col_num, -1) <> NO_PASSROWD Then
                        If dg_table(row_num, col_num, -1) = 0 Then
                            dg_table(row_num, col_num, -1) = NO_PASSROWD
                        End If
                    End If
            End Select

        End If

    End Sub
End Class

''' <summary>
''' Index 0 of Battery and temp belongs to relay card slot 7 and index 1 to slot 8, as
''' UpdateDataGridVer1 reads them. Initialize allocates two elements for each.
''' </summary>
Structure EmergencyStatus_Struct
    <VBFixedArray(1)> Dim Battery() As Byte
    Dim Cycle_On As Short
    Dim Cycle_Off As Short
    Dim P_Set As Single
    <VBFixedArray(1)> Dim temp() As Single

    Sub Initialize()
        ReDim Battery(1)
        ReDim temp(1)
    End Sub
End Structure
Public Class EmergencyStatus
    Inherits cTable
    Dim emerg As EmergencyStatus_Struct
    ''' <summary>
    ''' This is set only by InitializeTable, so a SwitchCards object must be among the related
    ''' objects before the display and update methods run.
    ''' </summary>
    Dim m_objSwitchCards As SwitchCards
    Public Sub New()
        m_intTableCommandID = 78
        emerg.Initialize()
        _ShowColumnsHeader = False

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim idx1 As Integer

        For idx1 = 0 To _RelatedObjects.Count - 1

            ' The match uses the runtime type name, and if several objects match, the last one is
            ' kept.
            Select Case _RelatedObjects(idx1).GetType().Name
                Case "SwitchCards"
                    m_objSwitchCards = _RelatedObjects(idx1)
            End Select
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim idx1 As Integer

        ' The copies start after the first byte, in record order: Battery(0), Battery(1),
        ' Cycle_On, Cycle_Off, P_Set, temp(0), temp(1).
        idx1 = 1 '1 byte inside
        Utilities.ElementConverter(conv_buf, emerg.Battery(0), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, emerg.Battery(1), data_direction, idx1, IsBigEndian)

        Utilities.ElementConverter(conv_buf, emerg.Cycle_On, data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, emerg.Cycle_Off, data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, emerg.P_Set, data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, emerg.temp(0), data_direction, idx1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, emerg.temp(1), data_direction, idx1, IsBigEndian)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' The table is shown only when slot 7 or slot 8 holds a BI_2_8_25_IN_3 card. Otherwise a
        ' message appears and False is returned. Rows 0 and 2 (a temperature and P_Set) are
        ' formatted to one decimal place.
        If (m_objSwitchCards(7) <> RelayCardType.BI_2_8_25_IN_3) And (m_objSwitchCards(8) <> RelayCardType.BI_2_8_25_IN_3) Then
            MessageBox.Show(Language.Item("PPE_Massage_Backup"), m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return False
        End If
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            ' The row layout is: 0 and 1 for the temperatures of slots 7 and 8, 2 for P_Set, 3 and
            ' 4 for the batteries of slots 7 and 8, 5 for Cycle_On and 6 for Cycle_Off.
            m_intTableTotalRows = 7
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim idx1 As Integer

        ' The card types are refreshed before they are tested, so the rows match the latest card
        ' data.
        m_objSwitchCards.CopyData(DalnoMex.DataDirection.DataFromDevice)

        If (m_objSwitchCards(7) <> RelayCardType.BI_2_8_25_IN_3) And (m_objSwitchCards(8) <> RelayCardType.BI_2_8_25_IN_3) Then
            Exit Sub
        Else
            For idx1 = 0 To m_intTableTotalRows - 1
                dg_table.AddData(Language.Item("PPE_Emergency_Status" & idx1), idx1, 0)
            Next

            ' With only slot 7 fitted, rows 0 and 3 get values and rows 1 and 4 show n/a. The
            ' mirror branch below does the opposite. A temperature of exactly 100 shows n/a.
            ' Battery codes 0, 1 and 2 map to text, and any other value leaves the cell unset.
            If (m_objSwitchCards(7) = RelayCardType.BI_2_8_25_IN_3) And (m_objSwitchCards(8) <> RelayCardType.BI_2_8_25_IN_3) Then
                If emerg.temp(0) = 100 Then
                    dg_table.AddData(Language.Item("PP_na"), 0, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(0), False), 0, 1)
                End If

                If emerg.Battery(0) = 0 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt0"), 3, 1)
                ElseIf emerg.Battery(0) = 1 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt1"), 3, 1)
                ElseIf emerg.Battery(0) = 2 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt2"), 3, 1)
                End If
                dg_table.AddData(Language.Item("PP_na"), 1, 1)
                dg_table.AddData(Language.Item("PP_na"), 4, 1)
            ElseIf (m_objSwitchCards(7) <> RelayCardType.BI_2_8_25_IN_3) And (m_objSwitchCards(8) = RelayCardType.BI_2_8_25_IN_3) Then
                If emerg.temp(1) = 100 Then
                    dg_table.AddData(Language.Item("PP_na"), 1, 1)
                Else
                    dg_table.AddData((TempToView(emerg.temp(1), False)), 1, 1)
                End If
                If emerg.Battery(1) = 0 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt0"), 4, 1)
                ElseIf emerg.Battery(1) = 1 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt1"), 4, 1)
                ElseIf emerg.Battery(1) = 2 Then
                    dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt2"), 4, 1)
                End If
                dg_table.AddData(Language.Item("PP_na"), 0, 1)
                dg_table.AddData(Language.Item("PP_na"), 3, 1)
            ElseIf (m_objSwitchCards(7) = RelayCardType.BI_2_8_25_IN_3) And (m_objSwitchCards(8) = RelayCardType.BI_2_8_25_IN_3) Then
                For idx1 = 0 To 1
                    If emerg.temp(idx1) = 100 Then
                        dg_table.AddData(Language.Item("PP_na"), idx1, 1)
                    Else
                        dg_table.AddData((TempToView(emerg.temp(idx1), False)), idx1, 1)
                    End If
                    If emerg.Battery(idx1) = 0 Then
                        dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt0"), idx1 + 3, 1)
                    ElseIf emerg.Battery(idx1) = 1 Then
                        dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt1"), idx1 + 3, 1)
                    ElseIf emerg.Battery(idx1) = 2 Then
                        dg_table.AddData(Language.Item("PPE_Emergency_Status_Batt2"), idx1 + 3, 1)
                    End If
                Next
            End If
            ' P_Set goes through the same temperature conversion as the card temperatures, while
            ' the cycle counts are shown as raw numbers.
            dg_table.AddData((TempToView(emerg.P_Set, False)), 2, 1)

            dg_table.AddData((emerg.Cycle_On), 5, 1)
            dg_table.AddData((emerg.Cycle_Off), 6, 1)


        End If

    End Sub
    ''' <summary>
    ''' This does nothing: the grid is read-only and the structure is never written back, so
    ''' ValueValidation below is empty too.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
