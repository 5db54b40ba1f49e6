' Builds a read-only two-column list of labels and values for the hot-key curve status: five
' temperatures, a CO2 level when the main-screen table version is 7, target static pressure,
' minimum and maximum level, and cycle on/off times, with blank separator rows. InitializeTable
' picks the sources out of the related-object list by type name. ReadData sends the hot-key flag
' and then reads the other sources in order. SetRowsAndColsNum and the conversion both test
' Table_Version = 7 to add the CO2 row, so the row count and the rows written must be kept in
' step.
Imports SolnoLio
Imports DalnoMex
Imports System.ComponentModel


Public Class HK_CurveStatus
    Inherits cTable

    Private m_objHotKeyflag As HotKeyFlag
    Private m_objHotKeys As HotKeys
    Private m_objInstallSetup As Setup
    Private m_objMainScreen As MainScreen
    Private m_objZeroPressure As ZeroPressure

    Public Sub New()
        MyBase.New()

        ' Column headers are hidden, which is why PrepareGridForDisplay sets no header text.
        _ShowColumnsHeader = False

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For lngCtr As Integer = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects.Item(lngCtr).GetType.Name

                Case "HotKeyFlag"
                    m_objHotKeyflag = _RelatedObjects.Item(lngCtr)

                Case "HotKeys"
                    m_objHotKeys = _RelatedObjects.Item(lngCtr)

                Case "Setup"
                    m_objInstallSetup = _RelatedObjects.Item(lngCtr)

                Case "MainScreen"
                    m_objMainScreen = _RelatedObjects.Item(lngCtr)

                Case "ZeroPressure"
                    m_objZeroPressure = _RelatedObjects.Item(lngCtr)
            End Select

        Next

    End Sub
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        m_intControllerID = Primery
        curr_secondery = Secondery

        m_objHotKeyflag.flag = 1
        ' The result of this read is not checked; only a failed transmit returns False before the
        ' other sources are read.
        m_objHotKeyflag.ReadData(Primery, Secondery, offset)
        m_objHotKeyflag.CopyData(DataDirection.FromStructureToGrid)
        If m_objHotKeyflag.TransmitData(Primery, Secondery, 0) = False Then Return False

        ' Sources are read in this order, and the first False stops the chain; the result is
        ' whatever the main-screen read returns.
        If m_objHotKeys.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objInstallSetup.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objZeroPressure.ReadData(Primery, Secondery, offset) = False Then Return False
        Return m_objMainScreen.ReadData(Primery, Secondery, offset)

    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        m_objHotKeys.CopyData(data_direction)
        m_objInstallSetup.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
        m_objZeroPressure.CopyData(data_direction)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' The 13 rows are 5 temperatures, a blank row, pressure, a blank row, min level, max
        ' level, a blank row, cycle on and cycle off; version 7 adds the CO2 row, making 14.
        Me.m_intTableTotalRows = 13
        If Me.m_objMainScreen.Table_Version = 7 Then Me.m_intTableTotalRows += 1
        Me.m_intTableTotalColumns = 2

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        ' currRow starts at 0; each pair writes its label at currRow, and the value is written
        ' through increase(currRow), which is the only call that changes currRow.
        Dim currRow As Integer
        ' The table's pressure unit is passed to the main screen before any values are read from
        ' it.
        m_objMainScreen.PressureUnit = Me._PressureUnit
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_TargetTemperature")
        dg_table.Item(increase(currRow), 1, -1) = Me.TempToView_Int(m_objMainScreen.k.Set_Temp)
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_HeatTemperature")
        dg_table.Item(increase(currRow), 1, -1) = Me.TempToView_Int(m_objHotKeys.hot_keys.Heat_Temp_pre)
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_TunnelTemperature")
        dg_table.Item(increase(currRow), 1, -1) = Me.TempToView_Int(m_objHotKeys.hot_keys.Tunnel_Temp_pre)
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_LowAlarmTemperature")
        dg_table.Item(increase(currRow), 1, -1) = Me.TempToView_Int(m_objHotKeys.hot_keys.Low_Alarm)
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_HighAlarmTemperature")
        dg_table.Item(increase(currRow), 1, -1) = Me.TempToView_Int(m_objHotKeys.hot_keys.Hi_Alarm)
        ' The CO2 row is written only for version 7, matching the extra row added in
        ' SetRowsAndColsNum; its value is shown unconverted.
        If Me.m_objMainScreen.Table_Version = 7 Then
            dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_CO2Level")
            dg_table.Item(increase(currRow), 1, -1) = m_objMainScreen.k.CO2
        End If
        dg_table.Item(currRow, 0, -1) = ""
        dg_table.Item(increase(currRow), 1, -1) = ""

        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_TargetStaticPressure")
        ' Target pressure is converted together with the zero-pressure reading, with 2 passed as
        ' the third argument.
        dg_table.Item(increase(currRow), 1, -1) = Me.Pressure_Convert(m_objMainScreen.k.target_Pressure, m_objZeroPressure.Zero_Pressure, 2)
        dg_table.Item(currRow, 0, -1) = ""
        dg_table.Item(increase(currRow), 1, -1) = ""

        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_MinLevel")
        ' Levels and cycle times are shown as stored, with no conversion.
        dg_table.Item(increase(currRow), 1, -1) = m_objHotKeys.hot_keys.Min_Level_pre
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_MaxLevel")
        dg_table.Item(increase(currRow), 1, -1) = m_objHotKeys.hot_keys.Max_Level_pre

        dg_table.Item(currRow, 0, -1) = ""
        dg_table.Item(increase(currRow), 1, -1) = ""
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_CurrentCycleOn")
        dg_table.Item(increase(currRow), 1, -1) = m_objHotKeys.hot_keys.Cycle_On
        dg_table.Item(currRow, 0, -1) = Language.Item("HotKeyCurveStatus_CurrentCycleOff")
        dg_table.Item(increase(currRow), 1, -1) = m_objHotKeys.hot_keys.Cycle_Off

        Exit Sub

    End Sub
    ''' <summary>
    ''' Empty, so nothing is written back from the grid, which is set read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

End Class
