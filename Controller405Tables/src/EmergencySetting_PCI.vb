' Sets up the emergency (backup) relay grid for a PCI card layout, on top of the 403 table class.
' DisplayDataGridVer1 titles and centres the columns, then walks ten consecutive entries of the
' relay layout, starting at an index taken from the first emergency card slot. It maps each entry
' to one grid row and, by relay type, either locks and greys cells or turns column 4 into a
' two-choice combo box. Three small predicates test relay values against fixed numeric ranges.
Imports System.Drawing
Imports System.Windows.Forms

Public Class EmergencySetting_PCI
    Inherits Controller_403_Tables.EmergencySetting_PCI

#Region "DisplayDataGrid"
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Me.Language("PP_R_Layout0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Me.Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Me.Language("PP_Install_Setup_His_Res12")
        dg_display.TheDataGrid.Columns(4).HeaderText = Me.Language("PP_Backup_Caption2")


        ' m_intTableTotalColumns is set elsewhere, so this loop centres however many columns the
        ' table declares, not just the five titled above.
        For counter As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        Dim CellCount As Integer = 0
        ' Each slot spans five layout indexes; slot 1 gives indexes 1..10, and slot 2 gives 6..15.
        Dim FirstRelayCellIndex As Integer = Me.m_intArrayEmergencyCardSlotLocation(0) * 5 - 4
        Dim LastRelayCellIndex As Integer = FirstRelayCellIndex + 9
        ' The same bounds are handed to SetIndexesForRelays before the loop reads _RelaysLayout
        ' over that range.
        Me.SetIndexesForRelays(FirstRelayCellIndex, LastRelayCellIndex)
        Try
            For RelaysTypeCounter As Integer = FirstRelayCellIndex To LastRelayCellIndex
                ' Grid row CellCount shows layout entry FirstRelayCellIndex + CellCount, so the
                ' grid needs at least ten rows.
                Select Case Me._RelaysLayout(RelaysTypeCounter)
                    ' A layout value of 0 locks and greys all three setting columns 2, 3 and 4.
                    Case 0
                        dg_display.TheDataGrid.Rows(CellCount).Cells(2).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(2).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).Style.BackColor = Color.LightGray
                    ' Heating relays leave only column 2 editable.
                    Case modConsts.Relays.HEAT1 To modConsts.Relays.RADIANT16IGNITION
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).Style.BackColor = Color.LightGray
                    ' For this fan range, column 4 becomes a combo box holding the two language
                    ' entries, and columns 2 and 3 stay editable.
                    Case modConsts.Relays.TUN_FAN1 To modConsts.Relays.STIRFAN15
                        dg_display.CellPresentation(CellCount, 4) = New DataGridViewComboBoxCell
                        dg_display.ComboCellList(CellCount, 4) = Me.Language("PP_Backup3")
                        dg_display.ComboCellList(CellCount, 4) = Me.Language("PP_Backup4")
                    ' Cooling through fogger relays get the same treatment as heating: only column
                    ' 2 stays editable.
                    Case modConsts.Relays.COOL1 To modConsts.Relays.FOGGER4
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(CellCount).Cells(4).Style.BackColor = Color.LightGray
                    ' Here column 4 becomes a combo box, while columns 2 and 3 are locked and
                    ' greyed.
                    Case modConsts.Relays.CURT1_Op To modConsts.Relays.AS_RELAY_80
                        dg_display.CellPresentation(CellCount, 4) = New DataGridViewComboBoxCell
                        dg_display.ComboCellList(CellCount, 4) = Me.Language("PP_Backup1")
                        dg_display.ComboCellList(CellCount, 4) = Me.Language("PP_Backup2")
                        dg_display.TheDataGrid.Rows(CellCount).Cells(2).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).ReadOnly = True
                        dg_display.TheDataGrid.Rows(CellCount).Cells(2).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(CellCount).Cells(3).Style.BackColor = Color.LightGray
                End Select
                ' The row advances for every index, so a value that matches no case leaves its row
                ' in its default editable state.
                CellCount += 1
            Next
        Catch ex As Exception
            ' The exception is rethrown as-is, so the caller sees the original error.
            Throw
        End Try

        Return True
    End Function

    Private Function IsClimateRelay(ByVal relay As modConsts.Relays) As Boolean
        ' Covers relay values 1 through 121 inclusive.
        Return relay > 0 And relay <= 121
    End Function

    Private Function IsHeateRelay(ByVal relay As modConsts.Relays) As Boolean
        ' Covers relay values 1 through 64, which lies inside the climate range above.
        Return relay > 0 And relay <= 64
    End Function

    Private Function IsVentRelay(ByVal relay As modConsts.Relays) As Boolean
        ' Covers relay values 65 through 109; the upper bound is exclusive.
        Return relay > 64 And relay < 110
    End Function
#End Region

End Class
