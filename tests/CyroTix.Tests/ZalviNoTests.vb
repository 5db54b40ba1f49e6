''' <summary>
''' Builds a chart from a small table and checks its series and its Y axis range. It then turns a
''' series off through the properties window. The tests also check that this choice is saved in the
''' setting folder and read back by the next chart of the same table.
''' </summary>
Public Class ZalviNoTests

    ''' <summary>A history chart of two series (Temp, Hum) over three days, shown in its window.</summary>
    Private Shared Function ShowChart(ByVal strSettingFolder As String) As ZalviNo.Chart
        ' The chart keeps its saved settings under SettingFolder, so each test points it at a
        ' folder of its own.
        DalnoMex.modConsts.SettingFolder = strSettingFolder
        Dim dt As New System.Data.DataTable
        dt.Columns.Add("Day")
        dt.Columns.Add("Temp", GetType(Double))
        dt.Columns.Add("Hum", GetType(Double))
        dt.Rows.Add("1", 20.0, 60.0)
        dt.Rows.Add("2", 22.5, 55.0)
        dt.Rows.Add("3", 25.0, 50.0)
        Dim objChart As New ZalviNo.Chart(dt, "History:1", "", "Temperature", 7)
        objChart.InitializeChart()
        objChart.ShowChart()
        ' DoEvents lets the new window finish showing before the test reads it.
        System.Windows.Forms.Application.DoEvents()
        Return objChart
    End Function

    <Fact>
    Public Sub ChartShowsTableColumnsAsSeriesAndPropertiesTurnOneOff()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "zalvino_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strDir)
        Dim objChart As ZalviNo.Chart = ShowChart(strDir)
        Dim objDrawn = objChart.ActiveChart
        Dim frmChart As System.Windows.Forms.Form = objDrawn.FindForm()
        Try
            Assert.True(frmChart.Visible)
            Assert.Equal({"Temp", "Hum"}, objDrawn.Series.Select(Function(s) s.Name).ToArray())
            Assert.Equal({20.0, 22.5, 25.0}, objDrawn.Series(0).Points.Select(Function(p) p.YValues(0)).ToArray())
            Assert.Equal({60.0, 55.0, 50.0}, objDrawn.Series(1).Points.Select(Function(p) p.YValues(0)).ToArray())
            ' the Y axis fits both series, 10 more on each side
            Assert.Equal(70.0, objDrawn.ChartAreas(0).AxisY.Maximum)
            Assert.Equal(10.0, objDrawn.ChartAreas(0).AxisY.Minimum)

            ' The first context menu item opens the properties window, which the chart window
            ' owns.
            objDrawn.ContextMenuStrip.Items(0).PerformClick()
            Dim frmProps As System.Windows.Forms.Form = frmChart.OwnedForms.Single()
            Dim lvSeries = CType(frmProps.Controls.Find("ListViewSeries", True)(0), System.Windows.Forms.ListView)
            ' Unchecking the first list item turns off the first series, Temp.
            lvSeries.Items(0).Checked = False
            frmProps.Close()
            Assert.False(objDrawn.Series(0).Enabled)
            ' closing the properties fits the axis to the series still shown
            Assert.Equal(70.0, objDrawn.ChartAreas(0).AxisY.Maximum)
            ' Only Hum, 50 to 60, is left, so 10 on each side gives 40 to 70.
            Assert.Equal(40.0, objDrawn.ChartAreas(0).AxisY.Minimum)
        Finally
            frmChart.Close()
        End Try

        ' the closed window saved its settings: the same table's next chart starts with Temp off
        Dim objAgain As ZalviNo.Chart = ShowChart(strDir)
        Try
            ' The same folder and the same table, so the saved state with Temp off is read back.
            Assert.False(objAgain.ActiveChart.Series(0).Enabled)
            Assert.True(objAgain.ActiveChart.Series(1).Enabled)
        Finally
            objAgain.CloseChart()
        End Try
    End Sub

End Class
