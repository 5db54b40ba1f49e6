' Shows a read-only two-column grid of temperature, humidity and pressure readings gathered from
' five related tables that the caller supplies. InitializeTable picks those tables out of the
' related-object list by their runtime type names. ReadData then fetches them from the controller
' in a fixed order, and CopyData decodes their buffers. ConvertDataFromStructureToDataTable fills
' one label column and one value column from the decoded structures. A reading equal to its
' sentinel value is shown as dashes.
Imports System.Windows.Forms
Imports SolnoLio.cTable
Public Class HK_TempAndHumidity
    Inherits cTable

    ''' <summary>
    ''' Each of these five fields is Nothing until InitializeTable finds a matching object; ReadData
    ''' uses all five and CopyData uses four, so every one must be supplied.
    ''' </summary>
    Dim m_objHotKeyFlag As HotKeyFlag
    Dim m_objHotKeys As HotKeys
    Dim m_objMainScreen As MainScreen
    Dim m_objInstallSetup As Setup
    Dim m_objZeroPress As ZeroPressure

    Public Sub New()
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching is by the exact runtime type name, so a subclass with a different name is
        ' ignored; if two objects share a type name, the later one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Dim obj_Type As String = _RelatedObjects.Item(i).GetType.Name
            If obj_Type = "HotKeyFlag" Then
                m_objHotKeyFlag = _RelatedObjects.Item(i)
            ElseIf obj_Type = "HotKeys" Then
                m_objHotKeys = _RelatedObjects.Item(i)
            ElseIf obj_Type = "MainScreen" Then
                m_objMainScreen = _RelatedObjects.Item(i)
            ElseIf obj_Type = "Setup" Then
                m_objInstallSetup = _RelatedObjects.Item(i)
            ElseIf obj_Type = "ZeroPressure" Then
                m_objZeroPress = _RelatedObjects.Item(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stops at the first failing step and returns False, so the tables after that step are not
    ''' read. The flag table is set to 1, read, decoded and transmitted back before the other four
    ''' tables are read.
    ''' </summary>
    Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean

        m_intControllerID = Primery
        curr_secondery = Secondery

        m_objHotKeyFlag.flag = 1
        If m_objHotKeyFlag.ReadData(Primery, Secondery, offset) = False Then Return False
        m_objHotKeyFlag.CopyData(DalnoMex.DataDirection.FromByteArrayToStructure)
        If m_objHotKeyFlag.TransmitData(Primery, Secondery) = False Then
            Return False
        End If

        If Not m_objHotKeys.ReadData(Primery, Secondery, offset) Then
            Return False
        End If

        If Not m_objInstallSetup.ReadData(Primery, Secondery, offset) Then
            Return False
        End If

        If Not m_objZeroPress.ReadData(Primery, Secondery, offset) Then
            Return False
        End If

        ' The result of the MainScreen read becomes the overall result.
        Return m_objMainScreen.ReadData(Primery, Secondery, offset)
    End Function

    ''' <summary>
    ''' HotKeyFlag is left out here because ReadData already decodes it on its own.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        m_objHotKeys.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
        m_objInstallSetup.CopyData(data_direction)
        m_objZeroPress.CopyData(data_direction)
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' The grid is read-only, which is why UpdateStruct and ValueValidation below have no work
        ' to do.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The label loop in ConvertDataFromStructureToDataTable runs over m_intTableTotalRows, so
        ' changing 15 changes which language keys are looked up.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 15
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        ' Column 0 labels come from keys numbered by row, e.g. row 3 reads "PPE_HK_Temp_And_Hum3".
        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PPE_HK_Temp_And_Hum" & i)
        Next

        dg_table(0, 1) = TempToView(m_objMainScreen.TempToView_Int(m_objMainScreen.k.Avg_Temp))
        ' An OutTemp of 10000 is a sentinel that is shown as dashes instead of being converted.
        If m_objMainScreen.k.OutTemp = 10000 Then
            dg_table(1, 1) = "----"
        Else
            dg_table(1, 1) = TempToView(m_objMainScreen.TempToView_Int(m_objMainScreen.k.OutTemp))
        End If

        If m_objMainScreen.k.Tunnel_Temp = 10000 Then
            dg_table(3, 1) = "----"
        Else
            dg_table(3, 1) = TempToView(m_objMainScreen.TempToView_Int(m_objMainScreen.k.Tunnel_Temp))
        End If

        If m_objMainScreen.k.Wind_Child_temp = 10000 Then
            dg_table(4, 1) = "----"
        Else
            dg_table(4, 1) = TempToView(m_objMainScreen.TempToView_Int(m_objMainScreen.k.Wind_Child_temp))
        End If

        ' Rows 6 to 9 start as dashes, and only the first GrowingZones of them are overwritten.
        ' For example, with GrowingZones = 2, rows 6 and 7 show Brood_Temp(0) and (1), while rows
        ' 8 and 9 keep "----".
        For i = 6 To 9
            dg_table(i, 1) = "----"
        Next


        For i = 0 To m_objInstallSetup.GrowingZones - 1
            dg_table(i + 6, 1) = TempToView_Int(m_objHotKeys.hot_keys.Brood_Temp(i))
        Next

        ' circuit_breaker uses -10000 as its sentinel, unlike the 10000 used for the MainScreen
        ' temperatures.
        If m_objHotKeys.hot_keys.circuit_breaker = -10000 Then
            dg_table(10, 1) = "----"
        Else
            dg_table(10, 1) = TempToView_Int(m_objHotKeys.hot_keys.circuit_breaker)
        End If

        ' Humidity is stored in tenths, with -10 as the sentinel. A value of 652 gives 65.2, which
        ' is formatted with no decimals as "65".
        If m_objMainScreen.k.Hum_Sensors(0) = -10 Then
            dg_table(12, 1) = "----"
        Else
            dg_table(12, 1) = String.Format("{0:0}", m_objMainScreen.k.Hum_Sensors(0) / 10)
        End If

        If m_objMainScreen.k.Hum_Sensors(1) = -10 Then
            dg_table(13, 1) = "----"
        Else
            dg_table(13, 1) = String.Format("{0:0}", m_objMainScreen.k.Hum_Sensors(1) / 10)
        End If


        If _PressureUnit = DalnoMex.PressureUnits.Meter_wtr Then
            dg_table(14, 1) = "- - -"
        Else
            ' MainScreen's unit is set to this table's unit before Pressure_Convert, so the
            ' reading is converted to the unit chosen here. The ZeroPressure offset is passed
            ' along with it.
            m_objMainScreen.PressureUnit = _PressureUnit
            dg_table(14, 1) = m_objMainScreen.Pressure_Convert(m_objMainScreen.k.Pressure, m_objZeroPress.Zero_Pressure, 2)
        End If

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
