' Holds a single growth-day number for one controller table, exchanging it with the table buffer
' as one 16-bit signed element and showing it as a two-column grid row. Edits flow from the grid
' through ValueValidation, which checks the range for the table version and keeps help_array as
' the last accepted value, and then UpdateStruct stores the cell back into m_intGrowthDay.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Imports System.Runtime.InteropServices

Partial Public Class ACGrowthDay
    Inherits cTable

#Region "Methods"

    Public Sub New()
        MyBase.New()
        ' Fixes the command ID the base class uses for this table, and enable_send_to allows the
        ' table to be transmitted.
        m_intTableCommandID = 16
        enable_send_to = True
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intNumOfElements As Integer

        Try
            intNumOfElements = 1
            ' 16 bit signed.
            Utilities.ElementConverter(conv_buf, m_intGrowthDay, data_direction, intNumOfElements, IsBigEndian)
        Catch ex As Exception
            ' A conversion failure is written to the error file and swallowed, so the caller gets
            ' no exception.
            Utilities.WriteErrorToFile(Me.GetType.Name, "CopyData", data_direction, 0, ex.Message, 0, True)
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString

        dg_display.CellFormat(0, 1) = "{0:0}" ' GeneralNumericDisplayFormat

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Ac2m_intGrowthDay_Row0")
        dg_table(0, 1) = m_intGrowthDay

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' CShort fails on non-numeric text or on values beyond the Short range, so this relies on
        ' the cell having already passed ValueValidation.
        m_intGrowthDay = CShort(dg_table(0, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim objVal As Object
        Dim objMin As Object = 0
        Dim objMax As Object = 0

        objVal = dg_table(row_num, col_num)
        If (Not CheckMinus(objVal)) Or (Not IsNumeric(objVal)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0
                objMin = 0
                ' The upper limit depends on Table_Version: version 1 allows 0 to 500, version 2
                ' uses MAX_DAY_NEW, and any other version uses MAX_DAY_VER11. For example,
                ' entering 600 under version 1 fails the check below, shows the message and
                ' restores the help_array value.
                Select Case Table_Version
                    Case 1
                        objMax = 500
                    Case 2
                        objMax = MAX_DAY_NEW
                    Case Else
                        objMax = MAX_DAY_VER11
                End Select
        End Select

        If Not CheckMinMaxValue(objVal, objMin, objMax) Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), objMin, objMax)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = objVal
        End If
    End Sub

#End Region

End Class
