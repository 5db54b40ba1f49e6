' Opens tables of the house file through the main window's menus and checks grid rows, joined with
' "|" from each cell's formatted text. OpenRow keeps the order the shared helpers of
' PlatinumMenuTablesTests need: show the window, scan the house, select the first listed house,
' then open the menu item. Two tests also edit a cell, press Set and reopen the table, so the row
' is read back from the controller after the write. Each test disconnects and closes the window in
' Finally, so this runs even when an assertion fails.
Imports CyroTix

''' <summary>
''' Tables of the Platinum house of stubs/Controller/PlatinumHouse.txt that failed or showed an empty grid:
''' Feed Scale Program, Static Pressure, CO2 Treatment and House Dimensions.
''' </summary>
Public Class PlatinumJoinedTablesTests

    ''' <summary>
    ''' Scans the house file as house Number, opens MenuName > TableName and gives row Index as it shows.
    ''' </summary>
    Private Shared Function OpenRow(ByVal Main As frmMain, ByVal Number As Integer, ByVal MenuName As String, ByVal TableName As String, ByVal Index As Integer) As String
        Main.Show()
        PlatinumMenuTablesTests.ScanHouseFile(Number)
        Main.lstHouses.SelectedIndex = 0
        PlatinumMenuTablesTests.OpenMenu(Main, MenuName, TableName)
        Return Row(Main, Index)
    End Function

    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        ' Uses FormattedValue, so numbers read as the grid shows them, such as "0.150"; a cell
        ' with no value joins as an empty field.
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

    <Fact>
    Public Sub TheFeedScaleProgramShowsTheControllersDaysAndSetChangesThem()
        Dim objMain As New frmMain
        Try
            Assert.Equal("21|0.150|60|40|0|0|150", OpenRow(objMain, 120, "DEVICE", "Feed Scale Program", 1))
            ' Day 21 of row 1 is changed to 22 in the grid itself, then Set sends the table.
            objMain.dgvTable.Rows(1).Cells(0).Value = "22"
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Feed Scale Program")
            ' Only the edited first cell and the one after it are compared.
            Assert.StartsWith("22|0.150|", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheStaticPressureTestShowsTheControllersPressure()
        Dim objMain As New frmMain
        Try
            Assert.Equal("Pressure|35", OpenRow(objMain, 122, "TEST", "Static Pressure", 0))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheCO2TreatmentShowsTheControllersDaysAndSetChangesThem()
        Dim objMain As New frmMain
        Try
            Assert.Equal("14|2500|2000|60|90", OpenRow(objMain, 123, "CONTROL", "CO2 Treatment", 1))
            ' The table shows its caption and column names.
            Assert.Equal("CO2 Treatment", objMain.lblTable.Text)
            Assert.Equal("Start Value", objMain.dgvTable.Columns(1).HeaderText)
            ' Cell 3 is the fourth column, so of "14|2500|2000|60|90" only 60 becomes 30, and the
            ' read back after Set must show the other values unchanged.
            objMain.dgvTable.Rows(1).Cells(3).Value = "30"
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "CO2 Treatment")
            Assert.Equal("14|2500|2000|30|90", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheHouseDimensionsShowTheControllersValues()
        Dim objMain As New frmMain
        Try
            Assert.Equal("Total Area|1440", OpenRow(objMain, 124, "INSTALLATION", "House Dimensions", 3))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
