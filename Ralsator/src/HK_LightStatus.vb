' Reads the light status table (command ID 130) into four records and shows one grid row per light
' relay with its on/off state, target level and current level. InitializeTable must run first so
' that _MainScreen is found among the related objects, since relay state is read from its Output
' array. Only Table_Version 4 is handled; other versions copy nothing and leave the grid
' unchanged. Relay cells depend on _RelaysLayout and level cells on m_arrayAnalogOutputs, so a
' light missing from either keeps the "-----" placeholder.
Imports DalnoMex
Imports SolnoLio

Public Class HK_LightStatus
    Inherits cPlatinumTable

    Private Const ARRAY_SIZE As Integer = 4
    ''' <summary>
    ''' Four records, indexed by count in CopyDataVer4 and by row in the grid.
    ''' </summary>
    Private light_status(ARRAY_SIZE - 1) As LightStatus_Struct
    Private _MainScreen As MainScreen

    Public Sub New()
        m_intTableCommandID = 130
        _ShowColumnsHeader = True
    End Sub
    ''' <summary>
    ''' Picks MainScreen out of RelatedObjects by type name; if none is passed, _MainScreen stays
    ''' Nothing and LightRelayStatus has no Output array to read.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "MainScreen"
                    _MainScreen = _RelatedObjects(i)
            End Select
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)

        Dim i As Integer
        Dim count As Integer = 0
        Dim indx As Integer = 1

        ' Each pass copies one record's I_Old, I_New and I_Now and advances count. The step is one
        ' record's Len, so the number of passes is the data size divided by the record length,
        ' rounded up: a 12-byte table with 3-byte records gives i = 1, 4, 7, 10 and four records.
        ' The data size must stay within ARRAY_SIZE records.
        For i = 1 To m_intTotalTableDataSize Step Len(light_status(1))
            Call Utilities.ElementConverterA(conv_buf, light_status(count).I_Old, data_direction, indx)
            Call Utilities.ElementConverterA(conv_buf, light_status(count).I_New, data_direction, indx)
            Call Utilities.ElementConverterA(conv_buf, light_status(count).I_Now, data_direction, indx)
            count += 1
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' To prevent changes made by user (through keyboard)
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("Relay"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("HK_LightTarget"))
        dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language.Item("HK_LightCurrent"))
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ColumnHeadersHeight = 35
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 4
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)

        Dim i As Integer
        Dim Light_Relays() As modConsts.Relays = {modConsts.Relays.LIGHT1, modConsts.Relays.LIGHT2, modConsts.Relays.LIGHT3, modConsts.Relays.LIGHT4}

        For i = 0 To m_intTableTotalRows - 1
            For j As Integer = 0 To m_intTableTotalColumns - 1
                dg_table(i, j) = "-----"
            Next
        Next

        ' Column 0 names LIGHT1 to LIGHT4 in row order.
        For i = 0 To Light_Relays.Length - 1
            dg_table(i, 0) = GetRelayLanguageString(Light_Relays(i))
        Next

        Dim IsExist As Boolean

        For i = 0 To 3
            ' SearchedValue is the shared key read by FindItemInArray, so it must be set before
            ' each Array.Find. Find returns Nothing when no element matches, which CBool turns
            ' into False; a match returns the nonzero code itself, giving True.
            Utilities.SearchedValue = 144 + i
            IsExist = CBool(Array.Find(Of Object)(_RelaysLayout, AddressOf Utilities.FindItemInArray))
            If IsExist = True Then
                ' LightRelayStatus returns 0 or 1, so the key becomes "PP_On_Off0" or
                ' "PP_On_Off1".
                dg_table(i, 1) = Language("PP_On_Off" + CStr(LightRelayStatus(CType(144 + i, modConsts.Relays))))
            End If
        Next
        For i = 0 To 3
            IsExist = LightAnalogExist(CType(i, modConsts.Analog_Outputs))
            If (IsExist = True) Then
                ' The target shows as a whole number and the current level with one decimal, so 60
                ' becomes "60%" and 42.5 becomes "42.5%".
                dg_table(i, 2) = CStr(String.Format("{0:0}", Light_Status(i).I_New)) & "%"
                dg_table(i, 3) = CStr(String.Format("{0:0.0}", Light_Status(i).I_Now)) & "%"
            End If
        Next
    End Sub
    ''' <summary>
    ''' True when any entry of m_arrayAnalogOutputs equals num + 5, so light 0 looks for 5 and light
    ''' 3 for 8. The whole array is scanned, and an empty array gives False.
    ''' </summary>
    Private Function LightAnalogExist(ByVal num As modConsts.Analog_Outputs) As Boolean

        Dim i As Integer
        Dim IsExist As Boolean = False

        For i = 0 To m_arrayAnalogOutputs.Length - 1
            If m_arrayAnalogOutputs(i) = num + 5 Then
                IsExist = True
            End If
        Next

        Return IsExist

    End Function
    ''' <summary>
    ''' Scans _RelaysLayout positions 1 to 80, skipping 0, and takes the first position holding
    ''' relay; that position indexes _MainScreen.Output. Returns 0 when the relay is absent, 1 when
    ''' its output is RESERVE_3 or PULSE_OFF, and 0 for any other state.
    ''' </summary>
    Private Function LightRelayStatus(ByVal relay As modConsts.Relays) As Integer

        Dim i As Integer = -1
        Dim j As Integer

        For j = 1 To 80
            If _RelaysLayout(j) = relay Then
                i = j
                Exit For
            End If
        Next

        If i = -1 Then
            Return 0
        Else
            If (_MainScreen.Output(i) = DalnoMex.RelayStatus.RESERVE_3 Or _MainScreen.Output(i) = DalnoMex.RelayStatus.PULSE_OFF) Then
                Return 1
            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Empty, so the display-only grid never writes back into light_status.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

End Class
