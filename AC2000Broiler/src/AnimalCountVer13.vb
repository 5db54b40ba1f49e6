' Shows the initial poultry count in a two-row grid, together with an updated count equal to that
' count minus the inherited m_intMortalitySum. Data leaves m_objInitiatePoultry through
' ConvertDataFromStructureToDataTable, and edits pass ValueValidation, which also rewrites the
' derived row. UpdateStruct returns only the row-0 count to m_objInitiatePoultry, which
' TransmitData then copies to its buffer and sends.
Option Explicit On
Imports SolnoLio
Imports DalnoMex

Public Class AnimalCountVer13
    Inherits NewVerHistoryMortality

    Public Sub New()
        ' Configures the inherited base: caption keys for the two columns, 4 bytes per record
        ' block, and upload conversion beginning at column 1 of row 0.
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
        ' This value is computed fresh from InitPoultry on every refresh; UpdateStruct ignores
        ' this cell, so it has no stored value of its own.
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
        ' Non-numeric input, or input that CheckMinus rejects, goes back to the help_array value
        ' with no message.
        If (Not Utilities.CheckMinus(objVal)) Or (Not IsNumeric(objVal)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0
                    objMin = 0 ' 0 is ok
                    ' Only row 0 gets a range of 0 to 99999; the derived row is read-only in the
                    ' grid.
                    objMax = 99999

            End Select
            If Not Utilities.CheckMinMaxValue(objVal, objMin, objMax) Then
                Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), objMin, objMax)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                ' On a range failure both rows revert together, so the derived count never
                ' disagrees with the count above it.
                dg_table(row_num + 1, col_num) = help_array(row_num + 1, col_num)
            Else
                'The table of the counter uses to show animal Count   
                'And accumulations 
                intVal1 = objVal - m_intMortalitySum
                ' The derived row is InitPoultry less m_intMortalitySum. For example, 8000
                ' - 55 gives 7945.
                dg_table(row_num + 1, col_num) = intVal1
                help_array(row_num + 1, col_num) = intVal1
                help_array(row_num, col_num) = objVal
            End If
        End If
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Dim bolSucceeded As Boolean
        m_objInitiatePoultry.CopyData(DataDirection.StructToBuffer)
        ' Sending goes through m_objInitiatePoultry with offset 0, ignoring this method's offset,
        ' and its result is returned unchanged.
        bolSucceeded = m_objInitiatePoultry.TransmitData(Primery, 0)
        Return bolSucceeded
    End Function
End Class
