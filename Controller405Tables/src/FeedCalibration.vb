' Shows per-silo feed calibration as a read-only grid with one column per silo, using the
' calibration data and silo count kept by the base class. Row 0 names each silo's method and row 1
' gives its factor, a weight converted for viewing. Initialization runs the base setup first and
' then fills the vent panel's info text.
Option Explicit On
Public Class FeedCalibration

    Inherits Ralsator.FeedCalibration

    Public Sub New()
        ' Turns on the vent panel whose text SetVentPanelProperties sets.
        m_boolShowVentPanel = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        SetVentPanelProperties()

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim silo_num As Integer = 0

        ' The whole grid is read-only, so values are only shown here.
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Feed")

        ' Silo columns start at 1 because column 0 carries the row labels. Each header is the silo
        ' number, and the factor cell uses three decimals.
        For silo_num = 1 To m_intNumberOfSilos
            dg_display.ColumnAlignment(silo_num) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(silo_num).HeaderText = silo_num
            dg_display.CellFormat(1, silo_num) = "{0:0.000}"
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim num_of_silos As Integer
        ' Each silo's System value indexes this array: 0 gives the pulse label, 1 the time label
        ' and 2 the current sense label.
        Dim exception_array() As Object = {Language("PP_Pulse"), Language("PP_Time"), Language("RelayCardTypeNames_CURRENT_SENSE")}

        dg_table(0, 0) = Language("PP_Method")
        dg_table(1, 0) = Language("PP_Factor")

        For num_of_silos = 1 To m_intNumberOfSilos

            ' Silo n sits in column n but at index n - 1 in the calibration array.
            dg_table(0, num_of_silos) = exception_array(m_structFeedCalibration(num_of_silos - 1).System)
            dg_table(1, num_of_silos) = WeightToViewNoFormat(m_structFeedCalibration(num_of_silos - 1).Amount)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Fixed at two rows and five columns: the label column plus four silo columns.
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 5
    End Sub

    Protected Overrides Sub SetVentPanelProperties()
        ' Clears the cycle helper strings so only the three-line info text is shown.
        m_structVentPanelProperties.CycleHelperStrings.Clear()
        m_structVentPanelProperties.ShowInfoHelper = True
        m_structVentPanelProperties.InfoHelperString = Language("PP_FeedCalibrationLowerTextRow1") & vbCrLf & Language("PP_FeedCalibrationLowerTextRow2") & vbCrLf & Language("PP_FeedCalibrationLowerTextRow3") & vbCrLf

    End Sub

End Class
