' Defines the management tables, each holding one to four values that move between a raw buffer, a
' data table and a display grid. Each class overrides the same hooks. SetRowsAndColsNum sizes the
' grid and PrepareGridForDisplay styles it. ConvertDataFromStructureToDataTable fills the grid
' from the fields and then calls UpdateHelpArray. ValueValidation checks an edited cell and, when
' the entry is rejected, puts back the value held in help_array. UpdateStruct copies cells back
' into the fields, and CopyData moves the fields to or from conv_buf in the direction given. Most
' methods act only for one matching Table_Version and otherwise do nothing, though
' NewMortalityUpdate has no version check at all.
Option Explicit On

Imports DalnoMex
Imports SolnoLio
#Region "ManagementFlockNumber"
''' <summary>
''' Flock or group number table: one labelled row whose value column holds m_structFlock.Flock,
''' active only when Table_Version is 1.
''' </summary>
Public Class ManagementFlockNumber
    Inherits cAC2000Table

    Public Structure FlockNumber
        Dim Flock As Byte
    End Structure

    ''' <summary>
    ''' Holds the single byte that CopyDataVer1 exchanges with conv_buf and that the grid shows in
    ''' cell (0,1).
    ''' </summary>
    Public m_structFlock As FlockNumber

    Public ReadOnly Property Flock As Byte
        Get
            Flock = m_structFlock.Flock
        End Get
    End Property


    Sub New()
        ' Command Table Branch
        m_intTableCommandID = 25
        m_strTableName = "AC_Menu_2_5"
        Me.enable_send_to = True
    End Sub


#Region "Copy Data"
    ''' <summary>
    ''' For any version other than 1 nothing is copied, so the field keeps its previous value.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' i starts at 1 and goes to ElementConverter with the flock byte; the same call serves
        ' both directions, chosen by data_direction.
        Dim i As Integer = 1

        ElementConverter(conv_buf, m_structFlock.Flock, data_direction, i, Me.IsBigEndian)
    End Sub

#End Region

#Region "Display"
    ''' <summary>
    ''' Returns False for versions other than 1, because the function result is never assigned and a
    ''' Boolean defaults to False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        ' Column 0 carries the label and is locked, leaving column 1 as the only editable column.
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString

        Return True
    End Function

#End Region

#Region "Structure"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Egg controllers get a group label and every other type a flock label, over the same
        ' byte.
        If ACType = AC2000Type.AC2000_Eggs Then
            dg_table(0, 0) = Language("Ac2_Group_Row0")
        Else
            dg_table(0, 0) = Language("Ac2_Flock_Row0")
        End If
        dg_table(0, 1) = m_structFlock.Flock
        ' Called after both cells are set; ValueValidation falls back to help_array whenever an
        ' entry is rejected.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Implicit conversion to Byte; ValueValidation keeps the cell within 0 to 99, so it fits.
        m_structFlock.Flock = dg_table(0, 1) 'Integer
    End Sub

#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim tmp As Object


        tmp = dg_table(row_num, col_num)
        ' When CheckMinus fails or the text is not numeric, the cell goes back to its help_array
        ' value without any message.
        If (CheckMinus(tmp)) = False Or IsNumeric(tmp) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Row 0 gets the range 0 to 99; any other row would keep 0 to 0. Entering 120 fails
        ' CheckMinMaxValue, shows the range message and restores the prior value, while entering
        ' 42 passes and is stored.
        Select Case row_num
            Case 0
                min_val = 0
                max_val = 99
        End Select

        If CheckMinMaxValue(tmp, min_val, max_val) = False Then
            ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Records the accepted value, so the next rejection restores this one.
        help_array(row_num, col_num) = tmp

    End Sub


End Class
#End Region

#Region "ManagementNewFlock"
''' <summary>
''' One-row yes/no table that flags a new flock or group; its methods act for Table_Version 1 and
''' above.
''' </summary>
Public Class ManagementNewFlock
    Inherits cAC2000Table

    ''' <summary>
    ''' Either 0 or 1, used as the suffix of the Ac2_No_Yes text key for display.
    ''' </summary>
    Private m_intNewFlock As Byte

    Sub New()
        ' Command Table Branch
        m_intTableCommandID = 53
        m_strTableName = "AC_Menu_2_6"
        Me.enable_send_to = True
    End Sub

#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version >= 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1

        ElementConverter(conv_buf, m_intNewFlock, data_direction, i, Me.IsBigEndian)

        'Once the values are copied to structure they are to be set in disp
        '   to make sure they are not re-loaded
        If data_direction = DataDirection.GridToBuffer Then
            ' After the byte is written out for GridToBuffer, it drops to 0. The next fill of the
            ' grid then shows the Ac2_No_Yes0 entry, and a later copy carries 0 unless the user
            ' picks again.
            m_intNewFlock = 0 '<-just in case
        End If
    End Sub
#End Region

#Region "Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version >= 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Byte

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Cell (0,1) becomes a combo box, whose list is filled below.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString

        ' Adds the Ac2_No_Yes0 and Ac2_No_Yes1 texts in that order, matching the values 0 and 1 of
        ' m_intNewFlock.
        For i = 0 To 1
            dg_display.ComboCellList(0, 1) = Language("Ac2_No_Yes" & CStr(i))
        Next

        Return True
    End Function

#End Region

#Region "Structure"

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version >= 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        If ACType = AC2000Type.AC2000_Eggs Then
            dg_table(0, 0) = Language("Ac2_GroupNew_Row1")
        Else
            dg_table(0, 0) = Language("Ac2_FlockNew_Row1")
        End If
        ' Shows the text for the current value; for example, 1 selects the key Ac2_No_Yes1.
        dg_table(0, 1) = Language("Ac2_No_Yes" & CStr(m_intNewFlock))
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version >= 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Takes the value from dg_display rather than dg_table, so what the combo cell holds
        ' decides the byte.
        m_intNewFlock = dg_display.Item(0, 1)
    End Sub

#End Region


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim tmp As Object

        tmp = dg_table(row_num, col_num)
        If (CheckMinus(tmp)) = False Or IsNumeric(tmp) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0
                min_val = 0
                ' The range 0 to 1 mirrors the two combo entries.
                max_val = 1
        End Select


        If CheckMinMaxValue(tmp, min_val, max_val) = False Then
            ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = tmp

    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Adds the current flag to the caller's list. Because CopyDataVer1 resets it after
        ' GridToBuffer, the order of these calls decides whether 0 or the chosen value is
        ' reported.
        VariablesList.Add(m_intNewFlock)
    End Sub
End Class
#End Region

#Region "ManagementAlarm"
''' <summary>
''' Alarm reset table built on cTable; every override acts only when Table_Version is 0 and
''' exchanges one byte.
''' </summary>
Public Class ManagementAlarm
    Inherits cTable
    Public Structure AlarmReset
        Dim Alarm As Byte
    End Structure

    ''' <summary>
    ''' Holds 0, 1 or 2, as picked by UpdateStructVer1 from the combo text.
    ''' </summary>
    Public m_structAlarmReset As AlarmReset

    Sub New()
        ' Command Table Branch
        m_intTableCommandID = 3
        m_strTableName = "AC_Menu_2_7"
        Me.enable_send_to = True
    End Sub


#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Version 0 is the only one handled here, unlike the version 1 checks of the neighbouring
        ' tables.
        If Table_Version = 0 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1


        ElementConverter(conv_buf, m_structAlarmReset.Alarm, data_direction, i, Me.IsBigEndian)
    End Sub
#End Region

#Region "Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 0 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString

        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

        ' Three options, keyed Ac2_AlarmNew_Row0 to Row2, whose order matches the values 0 to 2
        ' assigned in UpdateStructVer1.
        For i = 0 To 2
            dg_display.ComboCellList(0, 1) = Language("Ac2_AlarmNew_Row" & CStr(i))
        Next

        Return True
    End Function

#End Region

#Region "Structure"

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 0 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' The label uses the Row3 key, and the value cell always starts on the Row0 option,
        ' whatever m_structAlarmReset.Alarm currently holds.
        dg_table(0, 0) = Language("Ac2_AlarmNew_Row3")
        dg_table(0, 1) = Language("Ac2_AlarmNew_Row0")
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 0 Then
            UpdateStructVer1(dg_table, dg_display)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Maps the chosen text back to a number: the Row0 text gives 0, the Row1 text gives 1, and
        ' any other text, the Row2 option included, gives 2.
        If dg_table(0, 1) = Language("Ac2_AlarmNew_Row0") Then
            m_structAlarmReset.Alarm = 0
        ElseIf dg_table(0, 1) = Language("Ac2_AlarmNew_Row1") Then
            m_structAlarmReset.Alarm = 1
        Else
            m_structAlarmReset.Alarm = 2
        End If
    End Sub

#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 0 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


End Class
#End Region

#Region "Alarm Test"
Partial Public Class ManagementAlarmTest
    Inherits cTable

    ''' <summary>
    ''' Test time held as a number; FromNumToTime and FromTimeToNum turn it into and back from the
    ''' time shown in row 0.
    ''' </summary>
    Private m_intTime As Short
    ''' <summary>
    ''' Test duration, shown in row 1 and limited by validation to 0 to 99.
    ''' </summary>
    Private m_intDuration As Short

    Sub New()
        m_intTableCommandID = 31
        m_strTableName = "Alarm Test"
        Me.enable_send_to = True
    End Sub


    ''' <summary>
    ''' Only version 1 copies; other versions leave both fields untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1

        ' Time is converted before duration, both with the shared index i, which starts at 1.
        ElementConverter(conv_buf, m_intTime, data_direction, i, Me.IsBigEndian)
        ElementConverter(conv_buf, m_intDuration, data_direction, i, Me.IsBigEndian)
    End Sub

#Region "Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString

        ' The row labels are set here through dg_display, while UpdateDataGridVer1 fills only the
        ' value column.
        dg_display.Item(0, 0) = Language("Ac2_AlarmTest_Col0")
        dg_display.Item(1, 0) = Language("Ac2_AlarmTest_Col1")

        ' Row 0 gets a two-part pattern for the time and row 1 a two-digit pattern for the
        ' duration.
        dg_display.CellFormat(0, 1) = "{00:00}"
        dg_display.CellFormat(1, 1) = "{00}"
        Return True
    End Function

#End Region

#Region "Structure"

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' The time is stored as a number and converted to display form here; FromTimeToNum in
        ' UpdateStructVer1 reverses it.
        dg_table(0, 1) = Utilities.FromNumToTime(m_intTime)
        dg_table(1, 1) = m_intDuration
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        m_intTime = Utilities.FromTimeToNum(dg_table(0, 1))
        ' Implicit conversion of the cell to Short; validation keeps it within 0 to 99.
        m_intDuration = dg_table(1, 1)
    End Sub

#End Region


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub


    ''' <summary>
    ''' Times go through Check_Time; numbers must lie in their range. A rejected entry returns to the
    ''' last accepted value in help_array.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim min As Object = 0
        Dim max As Object = 0
        If row_num = 0 Then
            ' Row 0 skips the numeric checks. Check_Time gets the new entry and the last accepted
            ' value, and its result is written back and then recorded as accepted.
            dg_table.Value(row_num, col_num) = Utilities.Check_Time(new_val, help_array(row_num, col_num))
            help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Exit Sub
        End If
        ' Any row other than 0 must pass CheckMinus and be numeric before the range test.
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Row 1: the test duration.
        max = 99
        ' Example: 150 exceeds 99, so the message shows 0 and 99 and the cell reverts; 30 passes
        ' and becomes the new fallback.
        If Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = new_val
        End If
    End Sub
End Class
#End Region


#Region "New Mortality update"
''' <summary>
''' Mortality and culled entry table with four rows: rows 0 and 2 take amounts to add, and rows 1
''' and 3 show running totals.
''' </summary>
Public Class NewMortalityUpdate
    Inherits cTable
    ''' <summary>
    ''' Exposed through the Short properties AddMortality and AddedCulled, which convert to and from
    ''' these UShort fields.
    ''' </summary>
    Protected m_intDailyMortality As UShort
    Protected m_intDailyCulled As UShort

    Sub New()
        m_intTableCommandID = 68
    End Sub

    Public Property AddMortality() As Short
        Get
            Return m_intDailyMortality
        End Get
        Set(ByVal value As Short)
            m_intDailyMortality = value
        End Set
    End Property

    Public Property AddedCulled() As Short
        Get
            Return m_intDailyCulled
        End Get
        Set(ByVal value As Short)
            m_intDailyCulled = value
        End Set
    End Property


#Region "Copy Data"
    ''' <summary>
    ''' Copies mortality and then culled with no version check; i starts at 1 and is shared by both
    ''' calls.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim i As Integer = 1

        ElementConverter(conv_buf, m_intDailyMortality, data_direction, i, Me.IsBigEndian)
        ElementConverter(conv_buf, m_intDailyCulled, data_direction, i, Me.IsBigEndian)

    End Sub
#End Region

#Region "Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Rows 1 and 3 hold the totals that ValueValidation recomputes, so they are locked against
        ' editing.
        dg_display.TheDataGrid.Rows(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(3).ReadOnly = True

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString

        Return True
    End Function

#End Region

#Region "Structure"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4

    End Sub

    ''' <summary>
    ''' Entry rows 0 and 2 start at 0 and total rows 1 and 3 show the stored counts, so help_array
    ''' begins with 0 for each entry and the current total beside it.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Ac2_Mort_Row0")
        dg_table(0, 1) = 0
        dg_table(1, 0) = Language("Ac2_Mort_Row1")
        dg_table(1, 1) = m_intDailyMortality
        dg_table(2, 0) = Language("Ac2_Mort_Row2")
        dg_table(2, 1) = 0
        dg_table(3, 0) = Language("Ac2_Mort_Row3")
        dg_table(3, 1) = m_intDailyCulled
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Takes the amounts typed in rows 0 and 2, not the totals in rows 1 and 3; Val turns each
        ' cell into a number.
        m_intDailyMortality = Val(dg_table(0, 1))
        m_intDailyCulled = Val(dg_table(2, 1))
    End Sub

#End Region


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim tmp As Object
        Dim nextLine As Short = 0

        tmp = dg_table(row_num, col_num)
        ' A failed CheckMinus or a non-numeric entry reverts silently, before any total is
        ' touched.
        If (CheckMinus(tmp)) = False Or IsNumeric(tmp) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        ' Reads the total in the row below before branching; for rows 0 and 2 this is the running
        ' total to adjust.
        nextLine = Val(dg_table(row_num + 1, 1))

        ' Entry rows 0 and 2 allow 0 to 9999; any other row keeps the range 0 to 0, so only 0
        ' passes there.
        Select Case row_num
            Case 0, 2
                min_val = 0
                max_val = 9999


                If DalnoMex.Utilities.CheckMinMaxValue(tmp, min_val, max_val) = False Then
                    DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' Swaps the previous entry's share of the total for the new one. With total 10,
                ' previous entry 3 and new entry 5, the total becomes 10 - 3 + 5 = 12, and
                ' entering 5 again leaves it at 12.
                nextLine = nextLine - Val(help_array(row_num, col_num))
                help_array(row_num, col_num) = tmp
                nextLine = nextLine + tmp
                ' Writes the new total into the locked row below, so each entry row and its total
                ' stay in step.
                dg_table(row_num + 1, col_num) = nextLine
            Case Else
                If DalnoMex.Utilities.CheckMinMaxValue(tmp, min_val, max_val) = False Then
                    DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                help_array(row_num, col_num) = tmp
        End Select
    End Sub

End Class
#End Region
