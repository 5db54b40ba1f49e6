' Holds one fixed-size house temperature and humidity record and turns it into a two-column grid
' of labels and values. The constructor picks the table command ID from the memory version and
' sizes the record from the structure. CopyData then moves every field through ElementConverterA
' in structure order. SetRowsAndColsNum, the label pass and the value pass of
' ConvertDataFromStructureToDataTable must produce the same number of rows. All three depend on
' the same conditions: controller type, MemoryVersion at or above Ver_18, and the wind chill flag.
Imports SolnoLio
Imports DalnoMex

Public Class HK_TempAndHumidity
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Built through New(0) in the constructor so BroodTemp is allocated. A default structure
    ''' leaves the array Nothing, and the BroodTemp loops would then throw on Length.
    ''' </summary>
    Dim m_structHK As HK_TempAndHumidity_Struct
    ''' <summary>
    ''' Controls whether the wind chill row appears. It removes one row in SetRowsAndColsNum and
    ''' drops both the label and the value in ConvertDataFromStructureToDataTable.
    ''' </summary>
    Private m_boolShowWindChill As Boolean = True

    Public Sub New(ByVal memory_version As Memory_Version)
        MyBase.New()

        ' Ver_22 and later use command ID 300; earlier versions use 80.
        If memory_version >= Memory_Version.Ver_22 Then
            m_intTableCommandID = 300
        Else
            m_intTableCommandID = 80
        End If

        m_structHK = New HK_TempAndHumidity_Struct(0)
        ' The size is measured after BroodTemp is allocated, so it covers all four brood entries.
        struct_size = sizeof(m_structHK)
        Me.m_intRecordSize = struct_size
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One counter is shared by every call below, including the four brood entries, in the same
        ' order the structure declares its fields.
        Dim element_counter As Integer = 1

        ElementConverterA(conv_buf, m_structHK.AvgTemp, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.OutTemp, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.AtticTemp, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.TunnelTemp, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.WindChillTemp, data_direction, element_counter)
        ' BroodTemp has four entries (indices 0 to 3), and all of them are converted whatever the
        ' controller type.
        For loop1 = 0 To m_structHK.BroodTemp.Length - 1
            ElementConverterA(conv_buf, m_structHK.BroodTemp(loop1), data_direction, element_counter)
        Next
        ElementConverterA(conv_buf, m_structHK.CO2, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.InsideRH_1, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.InsideRH_2, data_direction, element_counter)
        ElementConverterA(conv_buf, m_structHK.OutsideRH, data_direction, element_counter)
        ' Ammonia is converted only for Ver_18 and later, matching its extra row in
        ' SetRowsAndColsNum.
        If MemoryVersion >= Memory_Version.Ver_18 Then
            ElementConverterA(conv_buf, m_structHK.Ammonia, data_direction, element_counter)
        End If
    End Sub

    ''' <summary>
    ''' Makes the two-column grid read-only, with blank header texts, a 27-pixel header height and
    ''' centered values.
    ''' </summary>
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
        ' Worked count: Platinum or Platinum_Connect gives 11 rows (four temperatures, wind chill,
        ' a blank spacer, full house, CO2 and three humidity rows). Other types add three brood
        ' rows for 14. Ver_18 adds ammonia (12 or 15), and hiding wind chill removes one.
        If m_enumPlatinumType = ControllerTypes.Platinum Or m_enumPlatinumType = ControllerTypes.Platinum_Connect Then
            m_intTableTotalRows = 11
        Else
            m_intTableTotalRows = 14
        End If
        If MemoryVersion >= Memory_Version.Ver_18 Then
            m_intTableTotalRows += 1
        End If
        If Not m_boolShowWindChill Then
            m_intTableTotalRows -= 1
        End If
    End Sub

    ''' <summary>
    ''' Fills column 0 with labels, then resets the counter and fills column 1 with values. Each
    ''' optional label needs a matching optional value, or every later row shifts.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim col_counter As Integer = 0

        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHAvgTemperature")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHOutTemperature")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHAtticTemperature")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHTunnelTemperature")
        If m_boolShowWindChill Then
            dg_table(increase(col_counter), 0) = Language("HK_TempAndRHWindChillTemperature")
        End If
        ' Blank spacer row between the air temperatures and the brood section; the value pass
        ' skips it with a bare increase call.
        dg_table(increase(col_counter), 0) = ""
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHFullHouseTemperature")
        If Not m_enumPlatinumType = ControllerTypes.Platinum And Not m_enumPlatinumType = ControllerTypes.Platinum_Connect Then
            dg_table(increase(col_counter), 0) = Language("HK_TempAndRH1stBroodTemperature")
            dg_table(increase(col_counter), 0) = Language("HK_TempAndRH2ndBroodTemperature")
            dg_table(increase(col_counter), 0) = Language("HK_TempAndRH3rdBroodTemperature")
        End If
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHCO2Level")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHInsideRH_1")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHInsideRH_2")
        dg_table(increase(col_counter), 0) = Language("HK_TempAndRHOutsideRH")
        If MemoryVersion >= Memory_Version.Ver_18 Then
            dg_table(increase(col_counter), 0) = Language("HK_TempAndRHAmmonia")
        End If

        col_counter = 0
        dg_table(increase(col_counter), 1) = TempToView_Int(m_structHK.AvgTemp)

        ' A raw value of 10000 is shown as "----" instead of a converted temperature. The same
        ' check applies to every temperature below.
        If m_structHK.OutTemp = 10000 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = TempToView_Int(m_structHK.OutTemp)
        End If

        If m_structHK.AtticTemp = 10000 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = TempToView_Int(m_structHK.AtticTemp)
        End If

        If m_structHK.TunnelTemp = 10000 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = TempToView_Int(m_structHK.TunnelTemp)
        End If

        If m_boolShowWindChill Then
            If m_structHK.WindChillTemp = 10000 Then
                dg_table(increase(col_counter), 1) = "----"
            Else
                dg_table(increase(col_counter), 1) = TempToView_Int(m_structHK.WindChillTemp)
            End If
        End If

        ' Skips the spacer row so the next value lines up with the full house label.
        increase(col_counter)
        ' Platinum types show only BroodTemp(0), on the full house row. Other types show all four
        ' entries, on the full house row and the three brood rows.
        If m_enumPlatinumType = ControllerTypes.Platinum Or m_enumPlatinumType = ControllerTypes.Platinum_Connect Then
            If m_structHK.BroodTemp(0) = 10000 Then
                dg_table(increase(col_counter), 1) = "----"
            Else
                ' Brood values are divided by 100 and passed to TempToView, unlike the air
                ' temperatures above, which go straight to TempToView_Int.
                dg_table(increase(col_counter), 1) = TempToView(m_structHK.BroodTemp(0) / 100, True)
            End If
        Else
            For loop1 = 0 To m_structHK.BroodTemp.Length - 1
                If m_structHK.BroodTemp(loop1) = 10000 Then
                    dg_table(increase(col_counter), 1) = "----"
                Else
                    dg_table(increase(col_counter), 1) = TempToView(m_structHK.BroodTemp(loop1) / 100, True)
                End If
            Next
        End If

        ' CO2 uses -1 for "----" and is printed as a whole number.
        If m_structHK.CO2 = -1 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = String.Format("{0:0}", m_structHK.CO2)
        End If

        ' Humidity is stored times 100 and uses -100 for "----". For example, 4530 becomes 45.3,
        ' and the format prints 45.
        If m_structHK.InsideRH_1 = -100 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = String.Format("{0:0}", m_structHK.InsideRH_1 / 100)
        End If

        If m_structHK.InsideRH_2 = -100 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = String.Format("{0:0}", m_structHK.InsideRH_2 / 100)
        End If

        If m_structHK.OutsideRH = -100 Then
            dg_table(increase(col_counter), 1) = "----"
        Else
            dg_table(increase(col_counter), 1) = String.Format("{0:0}", m_structHK.OutsideRH / 100)
        End If

        If MemoryVersion >= Memory_Version.Ver_18 Then
            If m_structHK.Ammonia = -1 Then
                dg_table(increase(col_counter), 1) = "----"
            Else
                dg_table(increase(col_counter), 1) = String.Format("{0:0}", m_structHK.Ammonia)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Field order here matches the order in which CopyData converts the fields. Every value is a
    ''' 16-bit integer that the display pass scales or checks against its own "----" value.
    ''' </summary>
    Private Structure HK_TempAndHumidity_Struct
        Dim AvgTemp As Int16
        Dim OutTemp As Int16
        Dim AtticTemp As Int16
        Dim TunnelTemp As Int16
        Dim WindChillTemp As Int16
        Dim BroodTemp() As Int16
        Dim CO2 As Int16
        Dim InsideRH_1 As Int16
        Dim InsideRH_2 As Int16
        Dim OutsideRH As Int16
        Dim Ammonia As Int16

        Public Sub New(ByVal dummy As Integer)
            ' ReDim to upper bound 3 gives four brood entries. The parameter is never read,
            ' because a Visual Basic structure constructor needs at least one parameter.
            ReDim BroodTemp(3)
        End Sub

    End Structure

End Class
