' Reads six raw temperature sensor values under command 55. Each is shown as a converted reading
' and a calibrated reading in a read-only grid of six rows and three columns, with a chart view.
' InitializeTable must run first to find the CalibrationTemperature object whose per-sensor
' offsets feed the calibrated column. CopyData fills Temp from conv_buf,
' ConvertDataFromStructureToDataTable picks a converter by controller type, version and sensor
' limit and marks out-of-range readings disabled, and UpdateStruct writes column 1 back into Temp.
Imports DalnoMex
Imports SolnoLio
Imports RotemDate

Public Class TestTemperature
    Inherits SolnoLio.cAC2000Table
    Public Temp_Struct As test_Temp_Struct
    Private m_objCalibrationTemperature As CalibrationTemperature
    Private m_objConfiguration As Configuration


    Structure test_Temp_Struct
        Public Temp() As Short 'Array of temperatures
        Sub init()
            ' Six elements, one per sensor row.
            ReDim Temp(5)
        End Sub
    End Structure

    Public Sub New()
        m_intTableCommandID = 55
        Temp_Struct.init()
        m_boolRefreshTable = True
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches related objects by runtime type name. The calibration object must be found here
        ' because UpdateDataGridVer1 reads its offsets for every in-range sensor.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name

                Case "CalibrationTemperature"
                    m_objCalibrationTemperature = _RelatedObjects(i)

                Case "Configuration"
                    m_objConfiguration = _RelatedObjects(i)


            End Select
        Next

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection) 'Convert variables to bytes or bytes to variables
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)

        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim byte_count As Integer = 1
        For i As Integer = 0 To Temp_Struct.Temp.Length - 1
            ElementConverter(conv_buf, Temp_Struct.Temp(i), data_direction, byte_count, IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Only version 1 is handled; any other version returns False.
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)

        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_TempTest_Col" & i)

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        'Active read only / not_active
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.ColumnFormat(0) = "{0:0.0}"
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"

        For i As Integer = 0 To m_intTableTotalRows - 1
            'Row name

            dg_display.Item(i, 0) = (i + 1).ToString


        Next


        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Column 0 is the row number, column 1 the converted reading, and column 2 the reading
        ' plus its calibration offset.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 6

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable) 'Convert variables to grid elements

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' When ControllerType is 8, raw values from 25 to 1020 inclusive are converted, and
            ' anything outside shows the disabled and na texts. Row i uses Calib(i + 1), so the
            ' first sensor reads Calib(1).
            If ControllerType = 8 Then

                If Temp_Struct.Temp(i) < 25 Then
                    dg_table(i, 1) = Language("Ac2_COMMON_Disabled")
                    dg_table(i, 2) = Language("Ac2_COMMON_na")
                ElseIf Temp_Struct.Temp(i) > 1020 Then
                    dg_table(i, 1) = Language("Ac2_COMMON_Disabled")
                    dg_table(i, 2) = Language("Ac2_COMMON_na")
                Else
                    dg_table(i, 1) = TempToView(A_D_Temp_AC2000HP(Temp_Struct.Temp(i)))
                    dg_table(i, 2) = TempToView(A_D_Temp_AC2000HP(Temp_Struct.Temp(i)) + m_objCalibrationTemperature.Calib_Struct.Calib(i + 1))
                End If

            Else
                ' Other controllers disable raw values below 10 or above 1020 first. Exactly 1020
                ' passes that test: it is converted on version 7 with ControllerType 2, but caught
                ' by the >= 1020 branch on every other controller.
                If Temp_Struct.Temp(i) > 1020 Or Temp_Struct.Temp(i) < 10 Then
                    dg_table(i, 1) = Language("Ac2_COMMON_Disabled")
                    dg_table(i, 2) = Language("Ac2_COMMON_na")
                ElseIf ControllerVersionMajor = 7 And ControllerType = 2 Then

                    ' With no sensor limit, the offset is added to the raw value before
                    ' A_D_Convert. With a limit, and in the other branches, it is added to the
                    ' converted reading. The limit branch formats with "0.0" instead of
                    ' TempToView.
                    If SensorTemperatureLimit = 0 Then
                        dg_table(i, 1) = TempToView(A_D_Convert(Temp_Struct.Temp(i), A_D_multiplier))
                        dg_table(i, 2) = TempToView(A_D_Convert(Temp_Struct.Temp(i) + m_objCalibrationTemperature.Calib_Struct.Calib(i + 1), A_D_multiplier))
                    Else

                        dg_table(i, 1) = Format(A_D_Convert_Thai(Temp_Struct.Temp(i), A_D_multiplier), "0.0")
                        dg_table(i, 2) = Format(A_D_Convert_Thai(Temp_Struct.Temp(i), A_D_multiplier) + m_objCalibrationTemperature.Calib_Struct.Calib(i + 1), "0.0")


                    End If

                ElseIf Temp_Struct.Temp(i) >= 1020 Then

                    dg_table(i, 1) = Language("Ac2_COMMON_Disabled")
                    dg_table(i, 2) = Language("Ac2_COMMON_na")

                Else
                    dg_table(i, 1) = TempToView(A_D_Temp(Temp_Struct.Temp(i)))
                    dg_table(i, 2) = TempToView(A_D_Temp(Temp_Struct.Temp(i)) + m_objCalibrationTemperature.Calib_Struct.Calib(i + 1))
                End If
            End If
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False) 'Convert grid elements to variables

        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)

        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Column 1 text is parsed with CSng and narrowed into the Short array, so 23.6 is
            ' stored as 24. A cell holding the disabled text makes CSng throw.
            Temp_Struct.Temp(i) = CSng(dg_table(i, 1))
        Next


    End Sub


    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim DtChart As New DataTable
        ' The chart works on a copy of the DataTable, so later grid edits do not reach it.
        DtChart = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(DtChart, form_title, file_path, TableCaption, 38, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()


        m_objChart.ShowChart()

        Return True
    End Function

End Class
