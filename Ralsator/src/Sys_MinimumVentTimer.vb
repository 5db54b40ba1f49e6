Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' class holds the data from table 57
''' </summary>
''' <remarks></remarks>
Public Class Sys_MinimumVentTimer
    Inherits SystemParameters

    ''' <summary>
    ''' structure holds table data
    ''' </summary>
    ''' <remarks></remarks>
    Public min_vent As Sys_MinVent_Struct
    ''' <summary>
    ''' array size
    ''' </summary>
    ''' <remarks></remarks>
    Const ARRAY_SIZE As Byte = 5
    ''' <summary>
    ''' array holding the data
    ''' </summary>
    ''' <remarks></remarks>
    Private curtains(ARRAY_SIZE - 1) As Byte

    ''' <summary>
    ''' class C'tor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Table 57 is shown without column headers and with an empty table name.
        m_intTableCommandID = 57
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    ''' <summary>
    ''' Copies class data from communication buffer into the tables structure
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Runs after the base copy so min_vent reflects the parameters just brought in.
        MyBase.CopyData(data_direction)
        min_vent = m_objSystemParameters.Min_Vent
    End Sub
    ''' <summary>
    ''' Prepares the DataGrod gui object for the data to be displayed by setting the 
    ''' row column atributes 
    ''' </summary>
    ''' <param name="dg_display">GridData object</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Versions 5, 7 and 9 share one layout. For any other version the function falls through
        ' and returns False, the Boolean default.
        If Table_Version = 5 Or Table_Version = 7 Or Table_Version = 9 Then
            Return DisplayDataGridVer5(dg_display)
        End If

    End Function
    ''' <summary>
    ''' Set display grid according to table version 5
    ''' </summary>
    ''' <param name="dg_display">DataGridDisplay object</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        'Set the display format of columns
        dg_display.ColumnAlignment(COL_VAL) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(COL_DESC).ReadOnly = True

        ' Each value cell becomes a Yes/No combo. PP_Yes_No0 stands for a cleared curtain bit and
        ' PP_Yes_No1 for a set bit, matching UpdateStructVer5.
        dg_display.ColumnPresentation(COL_VAL) = New DataGridViewComboBoxCell
        For row_index As Integer = 0 To m_intTableTotalRows - 1
            dg_display.ComboCellList(row_index, COL_VAL) = Language("PP_Yes_No0")
            dg_display.ComboCellList(row_index, COL_VAL) = Language("PP_Yes_No1")
        Next

        Return True
    End Function
    ''' <summary>
    ''' Set the number of Columns and rows in  table dynamically according to table version 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 5 Or Table_Version = 7 Or Table_Version = 9 Then
            ' One description column and one value column; the five rows are curtain bits 0 to 4,
            ' matching ARRAY_SIZE and the fixed 0 To 4 loops below.
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 5
        End If
    End Sub
    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) 
    ''' </summary>
    ''' <param name="dg_table">Returns a grid data table object</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 5 Or Table_Version = 7 Or Table_Version = 9 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) 
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' In VB, + binds tighter than &, so row 0 reads "PP_S_Set_Points15" and row 4 reads
            ' "PP_S_Set_Points19".
            dg_table(i, COL_DESC) = Language("PP_S_Set_Points" & 15 + i)
        Next 'i
        ' Each row masks one bit and divides by its weight to get 0 or 1 for the language key.
        ' With Curtain = 5, rows 0 and 2 show PP_Yes_No1 and the rest PP_Yes_No0. Bits above bit 4
        ' are not shown.
        dg_table(0, COL_VAL) = Language("PP_Yes_No" & (min_vent.Curtain And 1))
        dg_table(1, COL_VAL) = Language("PP_Yes_No" & (min_vent.Curtain And 2) / 2)
        dg_table(2, COL_VAL) = Language("PP_Yes_No" & (min_vent.Curtain And 4) / 4)
        dg_table(3, COL_VAL) = Language("PP_Yes_No" & (min_vent.Curtain And 8) / 8)
        dg_table(4, COL_VAL) = Language("PP_Yes_No" & (min_vent.Curtain And 16) / 16)
        'update value help
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Copies data from grid_data_object to tables_structure 
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <param name="dg_display">grid data object</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 5 Or Table_Version = 7 Or Table_Version = 9 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub
    ''' <summary>
    ''' Copies data from grid_data_object to tables_structure 
    ''' </summary>
    ''' <param name="dg_table">grid data object</param>
    ''' <param name="dg_display">grid data object</param>
    ''' <remarks></remarks>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer

        ' Cleared first because the loop below adds onto it; without this, earlier values would
        ' pile up.
        min_vent.Curtain = 0
        For i = 0 To 4
            ' Any cell text other than the PP_Yes_No0 string, empty included, counts as a set bit.
            If dg_table(i, COL_VAL) = Language("PP_Yes_No0") Then
                curtains(i) = 0
            Else
                curtains(i) = 1
            End If
        Next
        ' Scale each 0/1 flag to its bit weight. The weights are distinct, so summing them equals
        ' OR-ing them. For example, Yes, No, Yes, No, No gives 1 + 4 = 5, and all Yes gives 31.
        curtains(0) *= &H1
        curtains(1) *= &H2
        curtains(2) *= &H4
        curtains(3) *= &H8
        curtains(4) *= &H10

        For i = 0 To 4
            min_vent.Curtain += curtains(i)
        Next
        ' Writes the rebuilt mask back into the shared parameters object.
        m_objSystemParameters.Min_Vent = min_vent
    End Sub
    ''' <summary>
    ''' Validate the value inserterd in the row according to rules in data base
    ''' </summary>
    ''' <param name="row_num">value of changed row </param>
    ''' <param name="col_num">value of changed colume </param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
