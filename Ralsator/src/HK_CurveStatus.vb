' Shows a read-only two-column list of the current climate curve targets and limits.
' InitializeTable takes the ZeroPressure object from the related objects, and both fill paths pass
' its Zero_Pressure into Pressure_Convert, so InitializeTable must run first. When _Setup.VentMode
' is 0, UpdateDataGridP lists heat and tunnel temperatures and the minimum and maximum levels. Any
' other mode uses UpdateDataGridS, which lists minimum ventilation or curtain open and close
' values, plus curtain limits in percent.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class HK_CurveStatus
    Inherits HotKeys
    ''' <summary>
    ''' Found by runtime type name in InitializeTable, so the last matching object wins.
    ''' </summary>
    Private _ZeroPressure As ZeroPressure

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "ZeroPressure"
                    _ZeroPressure = _RelatedObjects(i)
            End Select
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Current")
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' VentMode 1 without NaturalVent 1 gets 8 rows; every other combination gets 10.
        If _Setup.VentMode = 1 Then
            If _Setup.NaturalVent = 1 Then
                m_intTableTotalRows = 10
            Else
                m_intTableTotalRows = 8
            End If
        Else
            m_intTableTotalRows = 10
        End If

        ' Column 0 holds labels and column 1 holds current values.
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If _Setup.VentMode = 0 Then
            UpdateDataGridP(dg_table)
        Else
            UpdateDataGridS(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridP(ByRef dg_table As datagridTable)
        ' Rows 5 and 7 are blank gaps separating the temperatures, the pressure and the levels.
        dg_table(0, 0) = Language("HK_CurveTargetTemperature")
        dg_table(1, 0) = Language("HK_CurveHeatTemperature")
        dg_table(2, 0) = Language("HK_CurveTunnelTemperature")
        dg_table(3, 0) = Language("HK_CurveLowAlarmTemperature")
        dg_table(4, 0) = Language("HK_CurveHiAlarmTemperature")
        dg_table(6, 0) = Language("HK_CurveTargetPressure")
        dg_table(8, 0) = Language("MinLevel")
        dg_table(9, 0) = Language("MaxLevel")
        ' Set_Temperature is shown as returned, while the other temperatures pass through
        ' TempToView_Int.
        dg_table(0, 1) = _MainScreen.Set_Temperature()
        dg_table(1, 1) = TempToView_Int(PreHeatTemp())
        dg_table(2, 1) = TempToView_Int(PreTunnelTemp())
        dg_table(3, 1) = TempToView_Int(LowAlarm())
        dg_table(4, 1) = TempToView_Int(HighAlarm())
        dg_table(5, 1) = ""
        ' This path reads TargetPressure, while UpdateDataGridS calls Target_Pressure(); both are
        ' converted against the same zero, with 2 passed as the last argument.
        dg_table(6, 1) = Pressure_Convert(_MainScreen.TargetPressure, _ZeroPressure.Zero_Pressure, 2)
        dg_table(7, 1) = ""
        dg_table(8, 1) = PreMinLevel()
        dg_table(9, 1) = PreMaxLevel()
    End Sub

    Private Sub UpdateDataGridS(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("HK_CurveSetTemperature")
        dg_table(1, 0) = Language("HK_CurveLowAlarmTemperature")
        dg_table(2, 0) = Language("HK_CurveHiAlarmTemperature")
        dg_table(4, 0) = Language("HK_CurveTargetPressure")
        dg_table(6, 0) = Language("HK_CurveMinVentOn")
        dg_table(7, 0) = Language("HK_CurveMinVentOff")
        ' When MinimumVentilation is NO, rows 6 and 7 are relabelled as curtain open and close;
        ' MinVent(0) and MinVent(1) fill them either way.
        If _Setup.MinimumVentilation = YES_NO.NO Then
            dg_table(6, 0) = Language("HK_CurveCurtainOpen")
            dg_table(7, 0) = Language("HK_CurveCurtainClose")
        End If
        dg_table(8, 0) = Language("HK_CurveCurtainMin")
        dg_table(9, 0) = Language("HK_CurveCurtainMax")
        dg_table(0, 1) = _MainScreen.Set_Temperature()
        dg_table(1, 1) = TempToView_Int(LowAlarm())
        dg_table(2, 1) = TempToView_Int(HighAlarm())
        dg_table(3, 1) = ""
        dg_table(4, 1) = Pressure_Convert(_MainScreen.Target_Pressure(), _ZeroPressure.Zero_Pressure, 2)
        dg_table(5, 1) = ""
        dg_table(6, 1) = MinVent(0)
        dg_table(7, 1) = MinVent(1)
        ' Curtain limits get a percent sign appended, so a MinVent(2) of 30 shows as 30%.
        dg_table(8, 1) = MinVent(2) & "%"
        dg_table(9, 1) = MinVent(3) & "%"
    End Sub

    ''' <summary>
    ''' Does nothing, since the grid is set read-only in PrepareGridForDisplay.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
