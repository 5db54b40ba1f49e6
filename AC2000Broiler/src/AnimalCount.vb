' Presents the flock count as a two-row grid: the initial poultry count, which the user edits, and
' an updated count derived by subtracting m_intMortalitySum. ConvertDataFromStructureToDataTable
' fills both rows from m_objInitiatePoultry, and ValueValidation checks the entry and recomputes
' the derived row. UpdateStruct writes only the initial count back, and TransmitData sends the
' m_objInitiatePoultry object rather than this table.
Option Explicit On
Imports SolnoLio
Imports DalnoMex

Public Class AnimalCount
    Inherits NewHistoryMortality

    Public Sub New()
        ' These settings configure the inherited history-mortality handling: the two caption keys,
        ' a record block size of 4 bytes, and upload conversion starting at row 0, column 1.
        m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Animal Count", "Updated Count"})
        m_intNofRecordsInBlockSizeInBytes = 4
        m_intCurrentPCIndex = 0
        m_intStartColumnIndexForConvertDataForUpload = 1
        m_intStartRowIndexForConvertDataForUpload = 0
        m_boolConvertDataForUpload = True
    End Sub

    ''' <summary>
    ''' prepare the dataGrid display 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        'set column 0 to left alignment
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        'set column 0 and cell (1, 1) to be read only
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Item(1, 1).ReadOnly = True

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    ''' <summary>
    ''' update data grid 
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Ac2_Animal_Count_Row0")
        dg_table(0, 1) = m_objInitiatePoultry.InitPoultry
        dg_table(1, 0) = Language("Ac2_Port_Row1")
        ' The derived row is recalculated from current values on every refresh, and UpdateStruct
        ' never reads it back.
        dg_table(1, 1) = m_objInitiatePoultry.InitPoultry - m_intMortalitySum
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
    End Sub

    ''' <summary>
    ''' validate user input
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim objVal As Object
        Dim objMin As Object = 0
        Dim objMax As Object = 0
        Dim intVal1 As Integer
        objVal = dg_table(row_num, col_num)
        ' A value that fails CheckMinus or IsNumeric reverts to help_array without any range
        ' message.
        If (Not Utilities.CheckMinus(objVal)) Or (Not IsNumeric(objVal)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0
                    objMin = 0 ' 0 is ok
                    objMax = 99999
            End Select
            If Not Utilities.CheckMinMaxValue(objVal, objMin, objMax) Then
                Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), objMin, objMax)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                ' A rejected entry restores both the edited cell and the derived row beneath it
                ' from help_array, which keeps the pair consistent.
                dg_table(row_num + 1, col_num) = help_array(row_num + 1, col_num)
            Else
                'The table of the counter uses to show animal Count   
                'And accumulations 
                intVal1 = objVal - m_intMortalitySum
                ' Here the updated count subtracts m_intMortalitySum. For example, 10000 -
                ' 120 gives 9880.
                dg_table(row_num + 1, col_num) = intVal1
                help_array(row_num + 1, col_num) = intVal1
                ' help_array now holds the accepted count and its derived value, and these become
                ' the baseline for the next rejected edit.
                help_array(row_num, col_num) = objVal
            End If
        End If
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Dim bolSucceeded As Boolean
        ' The struct is copied to the buffer immediately before sending; the offset argument is
        ' not used, and 0 is passed instead.
        m_objInitiatePoultry.CopyData(DataDirection.StructToBuffer)
        bolSucceeded = m_objInitiatePoultry.TransmitData(Primery, 0)
        Return bolSucceeded
    End Function
End Class
