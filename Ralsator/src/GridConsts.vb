''' <summary>
''' Grid column indices and table versions the Ralsator tables name without a prefix
''' (ReciveOnse imports them as GridConsts and TableConsts). Column 0 holds the description and
''' column 1 the value.
''' </summary>
Public Module GridConsts
    Public Const COL_0 As Integer = 0
    Public Const COL_1 As Integer = 1
    Public Const COL_DESC As Integer = 0
    Public Const COL_VAL As Integer = 1
    Public Const m_colPds As Integer = 0
    Public Const m_colVALUE As Integer = 1

    ''' <summary>Columns of the system parameters display grid.</summary>
    Public Enum eDataGridDisplayIndices
        Description
        Current_Value
    End Enum

    ''' <summary>Columns of the history view items grid.</summary>
    Public Enum HISTORY_COLUMNS
        HISTORY_COL
        SELECT_COL
    End Enum

    ''' <summary>Columns of the bird inventory grid: the label, then male, female and total.</summary>
    Public Enum Cells
        idx0
        idx1
        idx2
        idx3
    End Enum
End Module

Public Module TableConsts
    Public Enum Table_Versions
        Ver9 = 9
        Ver10 = 10
    End Enum
End Module
