' Shows a read-only table of curtain and vent openings, with a target, a current position and a
' step for each row. SetRowsAndColsNum sizes the table to 8 rows, or 9 when _MainScreen.Curtains
' has more than seven entries. ConvertDataFromStructureToDataTable adds the attic row only under
' that same test, so the two checks must stay in step. _Setup.VentMode decides whether row 7 shows
' a second vent and which Curtains entry feeds the attic row.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex


Public Class HK_CurtainPosition
    Inherits HotKeys
    Public Sub New()
        _ShowColumnsHeader = True
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_CurtainTargetHeader")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_CurtainPositionHeader")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("HK_CurtainStepHeader")

        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Both VentMode branches size the table the same way; any other VentMode value leaves the
        ' row count as it was.
        If _Setup.VentMode = 0 Then
            If _MainScreen.Curtains.Length > 7 Then
                m_intTableTotalRows = 9
            Else
                m_intTableTotalRows = 8
            End If
        ElseIf _Setup.VentMode = 1 Then
            If _MainScreen.Curtains.Length > 7 Then
                m_intTableTotalRows = 9
            Else
                m_intTableTotalRows = 8
            End If
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Rows 0-3 are the numbered curtains and row 4 is tunnel pressure. All five take target
        ' and step from Curtain(i, 0) and Curtain(i, 1) and position from Curtains(i), shown to
        ' one decimal, so 42.27 shows as 42.3.
        For i = 0 To 3
            dg_table(i, 0) = Language("PP_Curtain") & " " & i + 1
        Next i
        dg_table(4, 0) = Language("PP_PRESSURE_tunnel")
        dg_table(6, 0) = Language("FirstVent")
        For i = 0 To 4
            dg_table(i, 1) = String.Format("{0:0.0}", Curtain(i, 0))
            dg_table(i, 3) = Curtain(i, 1)
        Next i
        For i = 0 To 4
            dg_table(i, 2) = String.Format("{0:0.0}", _MainScreen.Curtains(i))
        Next i

        ' Row 5 is a blank gap, and row 6 is the first vent, whose position comes from
        ' Curtains(5).
        dg_table(5, 1) = ""
        dg_table(5, 3) = ""
        dg_table(6, 2) = String.Format("{0:0.0}", _MainScreen.Curtains(5))
        ' In VentMode 0, row 7 is a second vent and the attic reads Curtains(7); otherwise row 7
        ' is not written and the attic reads Curtains(6). For example, VentMode 0 with eight
        ' entries gives nine rows, with row 8 filled from index 7.
        If _Setup.VentMode = 0 Then
            dg_table(6, 3) = Curtain(5, 1)
            dg_table(7, 0) = Language("SecondVent")
            dg_table(7, 2) = String.Format("{0:0.0}", _MainScreen.Curtains(6))
            dg_table(7, 3) = Curtain(6, 1)
            If _MainScreen.Curtains.Length > 7 Then
                dg_table(8, 0) = Language("Sys_Param_Attic_Header")
                dg_table(8, 2) = String.Format("{0:0.0}", _MainScreen.Curtains(7))
            End If
        Else
            If _MainScreen.Curtains.Length > 7 Then
                dg_table(8, 0) = Language("Sys_Param_Attic_Header")
                dg_table(8, 2) = String.Format("{0:0.0}", _MainScreen.Curtains(6))
            End If
        End If
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

End Class
