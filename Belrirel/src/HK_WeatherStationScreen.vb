''' <summary>
''' Moves one weather-station record between the conversion buffer and a structure, then shows it in
''' a read-only table of two columns and ten rows. Copying, sizing and grid filling each act only
''' when Table_Version is 1, so any other version leaves the structure and grid untouched. When
''' House_No is 0, every value cell shows the PP_na text. Otherwise each field is scaled from its
''' stored units: hundredths for temperature, thousandths for pressure, tenths for humidity, wind
''' speed and rain.
''' </summary>
Public Class HK_WeatherStationScreen
    Inherits SolnoLio.cTable

    'Holds the structure
    Private weather_screen As HK_WeatherStationScreen_Struct

    ''' <summary>
    ''' Default class constructor
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 7
        Me._ShowColumnsHeader = False
    End Sub
    ''' <summary>
    ''' Copies the data from structure=>buffer OR buffer=>structure
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then Me.CopyDataVer1(data_direction)
    End Sub
    ''' <summary>
    ''' Copies the data from structure=>buffer OR buffer=>structure
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer

        ' Each ElementConverter call continues from the position the previous one left in index,
        ' starting at 1. The call order below therefore fixes the byte layout, and reordering or
        ' inserting a field shifts every later field.
        index = 1

        'Copy the data from structure=>buffer OR buffer=>structure for every size
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.House_No, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Rain, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Rain_Flow, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Daily_Rain, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Pressure, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Radiation, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Wind_Dir, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Wind_Speed, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.Humidity, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, weather_screen.temp, data_direction, index, IsBigEndian)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' For other versions the row and column counts are not set here.
        If Me.Table_Version = 1 Then
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 10
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then Me.UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table(i, 0) = Me.Language("PPE_HK_WeatherStationScreen" & i)
            ' House_No 0 is treated as no station: PP_na fills every value cell and the block
            ' below is skipped.
            If Me.weather_screen.House_No = 0 Then
                dg_table(i, 1) = Me.Language("PP_na")
            End If
        Next
        If Not Me.weather_screen.House_No = 0 Then
            dg_table(0, 1) = Me.weather_screen.House_No
            ' Temperature is stored in hundredths, so 2350 becomes 23.5 before TempToView formats
            ' it.
            dg_table(1, 1) = Me.TempToView(CType(Me.weather_screen.temp / 100, Single), False)

            dg_table(2, 1) = System.String.Format("{0:0.0}", Me.weather_screen.Humidity / 10)

            ' Row 4 holds speed and row 3 holds direction, the reverse of the write order. A
            ' stored speed of 125 is passed as 12.5.
            dg_table(4, 1) = System.String.Format("{0:0.0}", Me.WindSpeedView(CType(Me.weather_screen.Wind_Speed / 10, Single)))
            dg_table(3, 1) = Me.weather_screen.Wind_Dir
            dg_table(5, 1) = Me.weather_screen.Radiation
            ' Pressure is stored in thousandths: 1013 shows as "1.013".
            dg_table(6, 1) = System.String.Format("{0:0.000}", Me.weather_screen.Pressure / 1000)
            dg_table(7, 1) = System.String.Format("{0:0.0}", Me.weather_screen.Rain_Flow / 10)
            dg_table(8, 1) = System.String.Format("{0:0.0}", Me.weather_screen.Daily_Rain / 10)
            ' The raw value is appended to the key, so Rain = 0 looks up PPE_Combo_Yes_No0.
            dg_table(9, 1) = Me.Language("PPE_Combo_Yes_No" & Me.weather_screen.Rain)
        End If

    End Sub
    ''' <summary>
    ''' Empty: the grid is read-only, so no edits are written back into the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
