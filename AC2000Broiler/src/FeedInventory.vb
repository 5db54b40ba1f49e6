' Keeps an accumulated feed inventory as one Single, k, which is exchanged with the table buffer
' and shown in a two-row grid with a supply row above the inventory row. Every override acts only
' when Table_Version is 1 and otherwise does nothing. The supply row always starts at 0. Entering
' a supply in ValueValidation adds it onto the inventory row, and UpdateStruct stores just that
' inventory total back into k.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Imports System.Runtime.InteropServices

Public Class ManagementFeedInventory
    Inherits cTable

#Region "Constants & Variables"

    Public Structure FeedInventory
        ''' <summary>
        ''' Accumulate in kilos
        ''' </summary>
        Public k As Single
    End Structure

    Public m_structFeed As FeedInventory

#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 54
        ' Sets the caption keys, and sets upload conversion to start at row 0, column 1, for the
        ' base class's handling of this table.
        MyBase.m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Feed Supply", "Feed Inventory"})
        m_boolConvertDataForUpload = True
        MyBase.m_intStartColumnIndexForConvertDataForUpload = 1
        MyBase.m_intStartRowIndexForConvertDataForUpload = 0
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim intNumOfElements As Integer

        Try
            intNumOfElements = 1
            ' Float.
            Utilities.ElementConverter(conv_buf, Me.m_structFeed.k, data_direction, intNumOfElements, IsBigEndian)

        Catch ex As Exception

            Utilities.WriteErrorToFile(Me.GetType.Name, "CopyData", data_direction, 0, ex.Message, 0, True)
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Column 0 holds labels and cell (1, 1) holds the computed total, so only the supply cell
        ' is editable.
        dg_display.TheDataGrid.Item(1, 1).ReadOnly = True

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Only the inventory cell is formatted with no decimals; the supply cell keeps the default
        ' formatting.
        dg_display.CellFormat(1, 1) = "{0:0}" ' GeneralNumericDisplayFormat

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub


    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        dg_table(0, 0) = Language("Ac2_Feed_Row10")
        ' Supply is shown as 0 on every refresh, so each entry is a fresh amount to add rather
        ' than a stored value.
        dg_table(0, 1) = 0
        dg_table(1, 0) = Language("Ac2_Feed_Row11")
        dg_table(1, 1) = Me.m_structFeed.k
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Only the inventory cell reaches the struct; the supply row exists just to feed the sum
        ' in validation.
        Me.m_structFeed.k = dg_table(1, 1)
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub


    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim objVal As Object
        Dim objMin As Object = 0
        Dim objMax As Object = 0

        objVal = dg_table(row_num, col_num)

        If (Not CheckMinus(objVal)) Or (Not IsNumeric(objVal)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0, 1
                objMin = 0
                objMax = 99999
        End Select

        If Not CheckMinMaxValue(objVal, objMin, objMax) Then

            ShowMinMaxMsg(Language("Ac2_Msg0"), objMin, objMax)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            ' A rejected entry also restores the row below from help_array, undoing any change
            ' there.
            dg_table(row_num + 1, col_num) = help_array(row_num + 1, col_num)
        Else
            ' The accepted entry is added to the row below, and the sum replaces that row after
            ' formatting with "0", which rounds away fractions. For example, a supply of 500 over
            ' an inventory of 1200 gives 1700.
            dg_table(row_num + 1, col_num) = Format(Val(dg_table(row_num, col_num, -1) + Val(dg_table(row_num + 1, col_num, -1))), "0")
            help_array(row_num, col_num) = objVal
            help_array(row_num + 1, col_num) = dg_table(row_num + 1, col_num)
        End If

    End Sub

#End Region

End Class
