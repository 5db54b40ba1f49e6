' A cTable whose overrides do nothing, for use where a table object is needed but no copying,
' validation or display should happen.
Imports DalnoMex

Public Class cEmptyTable
    Inherits cTable
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub
    ''' <summary>
    ''' Has no Return, so it yields False, the Boolean default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    End Function
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
End Class
