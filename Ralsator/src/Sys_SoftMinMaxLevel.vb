' Shows one soft-difference value and one choice between outside, inside and attic from the shared
' system parameters as a two-by-two grid, for table version 5 or higher. CopyData loads
' Min_Max_Level into the soft field, and ConvertDataFromStructureToDataTable fills the grid from
' it. ValueValidation checks each edit against the last accepted value kept in help_array.
' UpdateStruct writes the edited cells back into soft and then into the system parameters. Below
' version 5, every public override here does nothing.
Imports DalnoMex
Imports SolnoLio

Public Class Sys_SoftMinMaxLevel
    Inherits SystemParameters

    ''' <summary>
    ''' Working copy of the min/max level settings, filled by CopyData and written back by
    ''' UpdateStructVer5. CopyData must run before the grid is built.
    ''' </summary>
    Public soft As Sys_MinMaxLevel_Struct

#Region "Copy Data"
    Public Sub New()

        MyBase.New()

        ' Fixed command identifier for this table; the header row is hidden and no table name is
        ' set.
        m_intTableCommandID = &H39

        _ShowColumnsHeader = False

        m_strTableName = ""

    End Sub
    Public Overrides Sub CopyData(data_direction As [DataDirection])

        MyBase.CopyData(data_direction)

        ' Runs after the base copy in either direction, so soft is reloaded from the shared
        ' parameters every time.
        soft = m_objSystemParameters.Min_Max_Level

    End Sub
#End Region

#Region "Prepare Grid For Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Below version 5 nothing is prepared and the function returns False, its default value.
        If Table_Version >= 5 Then

            Return DisplayDataGridVer5(dg_display)

        End If

    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        '------------- set fixed cells ----------------------------
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        '----------------------------------------------------------

        dg_display.CellFormat(0, 1) = "{0:0.0}"

        ' The value cell in row 1 becomes a drop-down. Each ComboCellList assignment below adds
        ' one item, giving outside, inside, then attic on version 6 and later.
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell

        dg_display.ComboCellList(1, 1) = Language("PP_Out").ToString.ToUpper

        dg_display.ComboCellList(1, 1) = Language("PP_Inside").ToString.ToUpper

        If Table_Version >= 6 Then

            dg_display.ComboCellList(1, 1) = Language("PP_attic").ToString.ToUpper

        End If

        Return True

    End Function
#End Region

#Region "Set Rows And Cols Num"
    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version >= 5 Then

            ' Two label cells plus two value cells.
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 2

        End If

    End Sub
#End Region

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version >= 5 Then

            UpdateDataGridVer5(dg_table)

        End If

    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        dg_table(0, 0) = Language("PP_Set_Points17")

        dg_table(1, 0) = Language("PP_Set_Points18")

        '-------------------------------------------------------

        dg_table(0, 1) = DiffToView(soft.Soft_Diff)

        ' Temp_Choice is used as an index into the text list, so it must stay within that list's
        ' bounds.
        dg_table(1, 1) = m_listStrInOutAtticText.Item(soft.Temp_Choice)

        ' Seeds help_array with the values just displayed, so validation can restore them after
        ' bad input.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      ByRef dg_display As DalnoMex.datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version >= 5 Then

            UpdateStructVer5(dg_table, dg_display)

        End If

    End Sub

    Private Sub UpdateStructVer5(dg_table As datagridTable, dg_display As datagridDisplay)

        soft.Soft_Diff = DiffToTransmit(dg_table(0, 1))

        ' The choice is read from the display grid, not from dg_table.
        soft.Temp_Choice = dg_display(1, 1)

        ' Only this assignment makes the edits visible in the shared parameters.
        m_objSystemParameters.Min_Max_Level = soft

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, _
                                         ByVal col_num As Integer, _
                                         ByRef dg_table As datagridTable)

        If Table_Version >= 5 Then

            ValueValidationVer5(row_num, col_num, dg_table)

        End If

    End Sub

    Private Sub ValueValidationVer5(ByVal row_num As Integer, _
                                    ByVal col_num As Integer, _
                                    ByRef dg_table As datagridTable)

        Dim theMinValue As Object = 0, theMaxValue As Object = 0

        Dim inputValue As Object = dg_table(row_num, col_num)

        '--------------------------------------------------------------------------------------------------------------------------

        If col_num = 1 And row_num = 1 Then Exit Sub

        '--------------------------------------------------------------------------------------------------------------------------

        If inputValue.ToString = "" Then
            ' Empty input restores the last accepted value from help_array.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        '--------------------------------------------------------------------------------------------------------------------------

        'check for bad input
        If CheckMinus(inputValue) = False Or Not IsNumeric(inputValue) Then
            ' Non-numeric input, or input rejected by CheckMinus, also restores the previous
            ' value.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        '--------------------------------------------------------------------------------------------------------------------------

        'check for alarm max min 
        If col_num = 1 And row_num = 0 Then
            ' The stored limits 0 and 50 go through DiffToView, so the range is compared in the
            ' same units the user typed.
            theMaxValue = DiffToView(50)
            theMinValue = DiffToView(0)
        End If

        ' Out-of-range input shows the limits and reverts the cell. Otherwise the input is
        ' recorded in help_array as the new accepted value.
        If CheckMinMaxValue(inputValue, theMinValue, theMaxValue) = False Then

            Call ShowMinMaxMsg(Language.Item("PP_Message5"), theMinValue, theMaxValue)

            dg_table(row_num, col_num) = help_array(row_num, col_num)

            Exit Sub

        End If

        '--------------------------------------------------------------------------------------------------------------------------

        help_array(row_num, col_num) = inputValue

    End Sub

End Class
