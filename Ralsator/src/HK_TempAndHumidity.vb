' Shows a read-only two-column list of temperatures and relative humidity, with blank rows 2, 5
' and 10 separating the groups. Most values are copied straight from _MainScreen, while the
' brooding temperatures come from BroodTemp through TempToView_Int.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class HK_TempAndHumidity
    Inherits HotKeys
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Column 0 holds the labels and column 1 the values for all 13 rows.
        m_intTableTotalRows = 13
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("HK_TempAndRHAvgTemperature")
        dg_table(1, 0) = Language("HK_TempAndRHOutTemperature")
        dg_table(2, 0) = ""
        dg_table(3, 0) = Language("HK_TempAndRHTunnelTemperature")
        dg_table(4, 0) = Language("HK_TempAndRHWindChillTemperature")
        dg_table(5, 0) = ""
        dg_table(6, 0) = Language("HK_TempAndRHFullHouseTemperature")
        dg_table(7, 0) = Language("HK_TempAndRH1stBroodTemperature")
        dg_table(8, 0) = Language("HK_TempAndRH2ndBroodTemperature")
        dg_table(9, 0) = Language("HK_TempAndRH3rdBroodTemperature")
        dg_table(10, 0) = ""
        dg_table(10, 1) = ""
        dg_table(11, 0) = Language("HK_TempAndRHInsideRH")
        dg_table(12, 0) = Language("HK_TempAndRHOutsideRH")

        dg_table(0, 1) = _MainScreen.AvrageTemperature()
        dg_table(1, 1) = _MainScreen.OutsideTemperature()
        dg_table(3, 1) = _MainScreen.TunnelTemperature
        dg_table(4, 1) = _MainScreen.WindChildTemperature
        ' Rows 6-9 start as dashes, and only the first _Setup.GrowingZones rows are overwritten.
        ' With 2 zones, rows 6 and 7 show temperatures and rows 8 and 9 keep the dashes; with 0
        ' zones, all four rows stay as dashes.
        For i = 6 To 9
            dg_table(i, 1) = "----"
        Next i
        For i = 0 To _Setup.GrowingZones - 1
            dg_table(6 + i, 1) = TempToView_Int(BroodTemp(i))
        Next i

        ' Humidity sensor 0 fills the inside RH row and sensor 1 the outside RH row.
        dg_table(11, 1) = _MainScreen.HumiditySensorsValue(0)
        dg_table(12, 1) = _MainScreen.HumiditySensorsValue(1)
    End Sub
End Class
