' Shows a two-row grid, female then male, with each sex's initial bird count and a total computed
' as the initial count minus a summed figure; only the initial column can be edited.
' InitializeTable picks the InitiatePoultry and MaleMortalityHistory objects out of the related
' objects. The female total subtracts this table's own SumData, and the male total subtracts the
' related object's SumData. Edited cells are checked, kept in help_array for rollback, and written
' back into the shared InitiatePoultry object, whose CopyData carries them. InitializeTable must
' run before the grid is filled, or m_objInitiatePoultry is still Nothing.
Imports System.Windows.Forms

Public Class PoultryCount
    Inherits NewHistoryMortality

    Dim m_objInitiatePoultry As InitiatePoultry

    ''' <summary>
    ''' Any value assigned is replaced by 0, so this table's index always stays 0.
    ''' </summary>
    Public Overrides Property PCTableIndex() As Long
        Get
            Return MyBase.PCTableIndex
        End Get
        Set(ByVal value As Long)
            MyBase.PCTableIndex = 0
        End Set
    End Property

    Public Sub New()

        m_intNofRecordsInBlockSizeInBytes = 4
        m_intCurrentPCIndex = 0
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Objects are matched by their runtime class name, so a subclass or renamed type is not
        ' picked up; if a name appears twice, the later object wins.
        For counter As Int32 = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(counter).GetType().Name
                Case "InitiatePoultry"
                    m_objInitiatePoultry = _RelatedObjects(counter)
                Case "MaleMortalityHistory"
                    m_ObjRelaytedData = _RelatedObjects(counter)
            End Select
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Every column is locked first and then only column 1 (Initial) is reopened, so Bird and
        ' Total stay display-only.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).ReadOnly = True 'disable
        Next
        dg_display.TheDataGrid.Columns(1).ReadOnly = False

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Bird").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Initial").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Total").ToString

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Three columns (Bird, Initial, Total) and two rows, with row 0 for female and row 1 for
        ' male, matching the indices used when filling, saving and validating.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 2

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        dg_table.CellValue(0, 0) = Language.Item("Female")
        dg_table.CellValue(0, 1) = m_objInitiatePoultry.InitFemalePoultry
        ' Female total, e.g. initial 1000 with SumData 37 gives 963.
        dg_table.CellValue(0, 2) = m_objInitiatePoultry.InitFemalePoultry - SumData

        dg_table.CellValue(1, 0) = Language.Item("male")
        dg_table.CellValue(1, 1) = m_objInitiatePoultry.InitMalePoultry
        ' The male total uses the related object's SumData instead of this table's own.
        dg_table.CellValue(1, 2) = m_objInitiatePoultry.InitMalePoultry - m_ObjRelaytedData.SumData
        ' Refreshes the help array from the filled table; ValueValidationVer1 restores rejected
        ' cells from help_array.
        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Only table version 1 is handled; for any other version the initial counts are left
        ' unchanged and AbortTransmit is never set.
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Only column 1 is stored back, because the totals are always recomputed from it.
        m_objInitiatePoultry.InitFemalePoultry = dg_table.CellValue(0, 1)
        m_objInitiatePoultry.InitMalePoultry = dg_table.CellValue(1, 1)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Same version gate as UpdateStruct: other versions skip validation entirely.
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub
    Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        'local vars are for min max and Cell Values
        Dim minval As Object = 0
        Dim maxval As Object = 0
        Dim CellVal As Object = 0

        ' The check below uses Or, not OrElse, so both CheckMinus and IsNumeric are always
        ' evaluated.
        CellVal = dg_table.CellValue(row_num, col_num)

        'check bigger than zero + is numeric
        If Not (DalnoMex.Utilities.CheckMinus(CellVal)) Or Not (IsNumeric(CellVal)) Then
            'does not pass test....change val back to original and exit
            dg_table.CellValue(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Both rows allow 0 to 99999; they differ only in which SumData the new total subtracts.
        Select Case row_num
            Case 0
                minval = 0
                maxval = 99999

                If Not DalnoMex.Utilities.CheckMinMaxValue(CellVal, minval, maxval) Then
                    'does not pass test ...change val back to original and exit
                    DalnoMex.Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), minval, maxval)
                    dg_table.CellValue(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    ' An accepted value becomes the new rollback value, and the total is
                    ' recomputed at once, e.g. typing 500 with SumData 20 shows 480.
                    help_array(row_num, col_num) = CellVal
                    dg_table.CellValue(row_num, 2) = Val(CellVal) - SumData

                End If

            Case 1
                minval = 0
                maxval = 99999

                If Not DalnoMex.Utilities.CheckMinMaxValue(CellVal, minval, maxval) Then
                    'does not pass test ...change val back to original and exit
                    DalnoMex.Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), minval, maxval)
                    dg_table.CellValue(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    help_array(row_num, col_num) = CellVal
                    ' The male row subtracts the related mortality object's SumData, as when the
                    ' grid is filled.
                    dg_table.CellValue(row_num, 2) = Val(CellVal) - m_ObjRelaytedData.SumData
                End If

        End Select

    End Sub
End Class
