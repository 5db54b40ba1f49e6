' Holds the controller's installation setup, twelve one-byte values sent and received under
' command 49, and edits them in a two-column grid. CopyData moves the bytes between conv_buf and
' install_setup. ConvertDataFromStructureToDataTable turns each stored code into text by appending
' it to a Language key. PrepareGridForDisplay turns most value cells into combo boxes, and
' UpdateStruct reads the chosen codes back. InitializeTable must run before the grid is prepared,
' because it finds the PressureCard table that decides whether Psi is offered.
Imports System.Resources
Imports DalnoMex
Imports SolnoLio
Imports ZalviNo

Public Class Setup
    Inherits cTable

    ''' <summary>
    ''' Field order matches the byte order CopyDataVer5 converts.
    ''' </summary>
    Public Structure Setup_Struct
        Dim Vent_Mode As Byte       'ventilation mode (0=tunnel, 1=static pressure,2=step calculations)
        Dim Language As Byte        'language 0= EN, 1=Ge, 2=Pl, 3=FR, 4=SP, 5=TU, 6=HU 7=IT
        Dim Temp_Unit As Byte       'temperature unit (0=F,1=C)
        Dim Pressure_Unit As Byte   'pressure unit (0=Pa,1=MmH2O,2=InWG,3=mbar 4=Bar, 5=Psi)
        Dim Growing_Zone As Byte    'Growing zone (1..4)
        Dim Power As Byte           'Power loss (0=Yes 1=No)
        Dim C_Natural As Byte       'Computer is controllingtunnel vent Capacities based on Natural ventionlation
        Dim C_Tunnel As Byte        'Computer is controlling tunnel vent Capacities based on tunnel ventilation
        Dim History_Setup As Byte   'not used
        Dim Length_Unit As Byte     'Length unit (0=English,1=Metric) V36
        Dim Capacity_unit As Byte   'Capacity unit(0=English,1=Metric)
        Dim Weight_Unit As Byte     'Weight unit (0=English,1=Metric)
    End Structure

    ''' <summary>
    ''' Vent_Mode and Language are only ever set from received data; the grid never writes them, so
    ''' they go back out as they were read.
    ''' </summary>
    Dim install_setup As Setup_Struct

    ''' <summary>
    ''' Set in InitializeTable from the related objects; stays Nothing if none of them is a
    ''' PressureCard.
    ''' </summary>
    Dim m_objPressureCard As PressureCard


    Public Sub New()

        ' Uses the same command ID as CommSetting.
        m_intTableCommandID = 49
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub

    Public ReadOnly Property VentMode As VentMode
        Get
            Return install_setup.Vent_Mode
        End Get

    End Property

    Public ReadOnly Property TempUnitSetup As TempUnits
        Get
            ' Only 0 means Fahrenheit and any other byte reads as Celsius; the weight, capacity
            ' and length properties below follow the same 0-or-else rule.
            If install_setup.Temp_Unit = 0 Then
                Return TempUnits.Fahrenheit
            Else
                Return TempUnits.Celsius
            End If
        End Get
    End Property

    Public ReadOnly Property PressUnitSetup As PressureUnits
        Get
            Select Case install_setup.Pressure_Unit
                Case 0
                    Return PressureUnits.Pascal
                Case 1
                    Return PressureUnits.mmH2O
                Case 2
                    Return PressureUnits.inch_WG
                Case 3
                    Return PressureUnits.MilliBar
                Case 4
                    Return PressureUnits.Bar
                Case 5
                    Return PressureUnits.Psi
            End Select
        End Get
    End Property

    Public ReadOnly Property WeightUnitSetup As WeightUnits
        Get
            If install_setup.Weight_Unit = 0 Then
                Return WeightUnits.Lb
            Else
                Return WeightUnits.Kg
            End If
        End Get
    End Property


    Public ReadOnly Property CapacityUnitSetup As CapcityUnits
        Get
            If install_setup.Capacity_unit = 0 Then
                Return CapcityUnits.CFM
            Else
                Return CapcityUnits.m_h3
            End If
        End Get
    End Property

    Public ReadOnly Property LengthUnitSetup As LengthUnits
        Get
            If install_setup.Length_Unit = 0 Then
                Return LengthUnits.foot
            Else
                Return LengthUnits.meter
            End If
        End Get

    End Property


    Public ReadOnly Property GrowingZones As Byte
        Get
            Return install_setup.Growing_Zone
        End Get

    End Property

    Public ReadOnly Property Tunnel As Byte
        Get
            Return install_setup.C_Tunnel
        End Get

    End Property

    Public ReadOnly Property NaturalVent As Byte
        Get
            Return install_setup.C_Natural
        End Get

    End Property

    Public ReadOnly Property MinimumVent As Byte
        Get
            ' Returns the power-loss byte (0=Yes, 1=No per the struct comment).
            Return install_setup.Power
        End Get

    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches on the exact runtime type name, so only an object whose type is named
        ' PressureCard is taken; if several match, the last one wins.
        For Index As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(Index).GetType.Name
                Case "PressureCard"

                    m_objPressureCard = _RelatedObjects(Index)


            End Select
        Next


    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only version 5 is converted; any other version leaves install_setup as it was.
        Select Case MyBase.Table_Version
            Case 5
                CopyDataVer5(data_direction)
        End Select

    End Sub


    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)

        '     protected :
        '   byte	V_mode; // 1  (0=tunnel, 1=static pressure,2=step calculations)
        '	        Language; // 1  0= EN, 1=Ge, 2=Pl, 3=FR, 4=SP, 5=TU, 6=HU 7=IT
        '	        Temp_unit ;// 1 (0=F,1=C)
        '	        Pressure;  // 1 (0=Pa,1=MmH2O,2=InWG,3=mbar 4=Bar, 5=Psi)
        '	        Growing_zone ; // 1
        '	        power;//(0=Yes 1=No)
        '	        C_natural; // 1
        '	        C_tunnel;   // 1
        '	        History_setup ; //unused, must calculate by the recording interval   //
        '          Length_Unit ;
        '          Capacity_unit ; // 0=English,1=Metric
        '          Weight_Unit     // 0=English,1=Metric

        Dim index As Integer = 1

        ' Twelve bytes from buffer position 1 in the commented order; History_Setup is carried
        ' even though unused, so Length_Unit and the fields after it keep their positions.
        ElementConverterA(conv_buf, install_setup.Vent_Mode, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Language, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Temp_Unit, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Pressure_Unit, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Growing_Zone, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Power, data_direction, index)
        ElementConverterA(conv_buf, install_setup.C_Natural, data_direction, index)
        ElementConverterA(conv_buf, install_setup.C_Tunnel, data_direction, index)
        ElementConverterA(conv_buf, install_setup.History_Setup, data_direction, index)

        ElementConverterA(conv_buf, install_setup.Length_Unit, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Capacity_unit, data_direction, index)
        ElementConverterA(conv_buf, install_setup.Weight_Unit, data_direction, index)


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Only version 5 builds a grid; for any other version the function ends without a Return
        ' and yields False.
        Select Case MyBase.Table_Version
            Case 5
                Return DisplayDataGridVer5(dg_display)
        End Select


    End Function


    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        'Disable SetPoint Column

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        'Set Cells
        'Combo box cells
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        ' Rows 1..5 and 7..10 become drop-downs. Row 6 (growing zone) stays a text cell checked by
        ' ValueValidation, and row 0 (vent mode) is locked and greyed below.
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(9, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(10, 1) = New DataGridViewComboBoxCell


        'Disable Cell
        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray


        ' Keys end in the code they stand for, for example PP_Temp_Unit0 then PP_Temp_Unit1.
        ' UpdateStructVer5 stores dg_display.Item straight back as that byte.
        For i = 0 To 1
            'Temp_Unit
            dg_display.ComboCellList(1, 1) = Language("PP_Temp_Unit" & i)

            'Capacity Unit
            dg_display.ComboCellList(3, 1) = Language("PP_Capacity_Unit" & i)

            'Langth Unit
            dg_display.ComboCellList(4, 1) = Language("PP_Length_Unit" & i)
            'Weight Unit
            dg_display.ComboCellList(5, 1) = Language("PP_Weight_Unit" & i)

            'Power Loss
            dg_display.ComboCellList(7, 1) = Language("PP_Yes_No" & i)

            'Cooling Natural
            dg_display.ComboCellList(8, 1) = Language("PP_Yes_No" & i)

            'Cooling Tunnel
            dg_display.ComboCellList(9, 1) = Language("PP_Yes_No" & i)


        Next

        'Pressure Unit
        For i = 0 To 4
            ' Codes 0..4 are always offered and code 5 comes last; m_objPressureCard must already
            ' be set by InitializeTable.
            dg_display.ComboCellList(2, 1) = Language("PP_Pressure_Unit" & i)
        Next
        'Psi is offered only when a pressure card is present
        If m_objPressureCard.PressureCardExist = 1 Then
            dg_display.ComboCellList(2, 1) = Language("PP_Pressure_Unit5")
        End If

        'Histroy Resolution Unit
        For i = 0 To 12
            ' Thirteen history-resolution choices, codes 0..12.
            dg_display.ComboCellList(10, 1) = Language("PP_Install_Setup_His_Res" & i)

        Next

      
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case MyBase.Table_Version
            Case 5
                ' Eleven rows: every field except Language gets one.
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 11
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case MyBase.Table_Version
            Case 5
                UpdateDataGridVer5(dg_table)
        End Select
    End Sub


    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        '   protected :
        '   byte	V_mode; // 0=tunnel, 1= static pressure,2=step calculations
        '   temperature unit t_unit; // 0= Fahrenheit,1= Celsius
        '   pressure unit p_unit; // 0= Pascal,1= mmH2O,2= InWG,3=Mbar,  4= bar, 5=psi
        '   byte	Growing_zone; // int in 0..4
        ' 	Power;//(powerLoss_8255_1 =0=YES, 1= NO)
        '	C_natural; // yes/no 1..0
        '   byte	C_tunnel;   // yes/no 1..0
        '   history_resolution history_setup; //using unit seconds to store in struct 

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Row labels run from PP_Instl_Setup1 to PP_Instl_Setup11, one-based. The value keys
            ' below end in the raw code: Pressure_Unit 3 looks up PP_Pressure_Unit3.
            dg_table.AddData(Language("PP_Instl_Setup" & (i + 1)), i, 0)
        Next
        dg_table.AddData(Language("PP_Vent_Mode" & install_setup.Vent_Mode), 0, 1)
        dg_table.AddData(Language("PP_Temp_Unit" & install_setup.Temp_Unit), 1, 1)
        dg_table.AddData(Language("PP_Pressure_Unit" & install_setup.Pressure_Unit), 2, 1)
        dg_table.AddData(Language("PP_Capacity_Unit" & install_setup.Capacity_unit), 3, 1)
        dg_table.AddData(Language("PP_Length_Unit" & install_setup.Length_Unit), 4, 1)
        dg_table.AddData(Language("PP_Weight_Unit" & install_setup.Weight_Unit), 5, 1)
        ' Growing zone is shown as its number, not as a looked-up string.
        dg_table.AddData(install_setup.Growing_Zone, 6, 1)
        dg_table.AddData(Language("PP_Yes_No" & install_setup.Power), 7, 1)
        dg_table.AddData(Language("PP_Yes_No" & install_setup.C_Natural), 8, 1)
        dg_table.AddData(Language("PP_Yes_No" & install_setup.C_Tunnel), 9, 1)

        dg_table.AddData(Language("PP_Install_Setup_His_Res" & install_setup.History_Setup), 10, 1)
        ' ValueValidation later restores rejected growing-zone entries from help_array(6, 1).
        MyBase.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Only version 5 writes back; AbortTransmit is never changed here.
        Select Case MyBase.Table_Version
            Case 5
                UpdateStructVer5(dg_table, dg_display)
        End Select

    End Sub


    ''' <summary>
    ''' Combo rows are read from dg_display.Item and the text row 6 from dg_table.Data. CByte throws
    ''' on non-numeric text or values outside 0..255.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        'temperature unit (0=F,1=C)
        install_setup.Temp_Unit = CByte(dg_display.Item(1, 1))

        'pressure unit (0=Pa,1=MmH2O,2=InWG,3=mbar 4=Bar, 5=Psi)
        install_setup.Pressure_Unit = CByte(dg_display.Item(2, 1))

        'Capacity unit (0=English,1=Metric)
        install_setup.Capacity_unit = CByte(dg_display.Item(3, 1))

        'Length unit (0=English,1=Metric)
        install_setup.Length_Unit = CByte(dg_display.Item(4, 1))

        'Weight unit (0=English,1=Metric)
        install_setup.Weight_Unit = CByte(dg_display.Item(5, 1))

        'Growing zone (1..4)
        install_setup.Growing_Zone = CByte(dg_table.Data(6, 1))

        'Power loss (0=Yes 1=No)
        install_setup.Power = CByte(dg_display.Item(7, 1))

        'Computer is controllingtunnel vent Capacities based on Natural ventionlation
        install_setup.C_Natural = CByte(dg_display.Item(8, 1))

        'Computer is controlling tunnel vent Capacities based on tunnel ventilation
        install_setup.C_Tunnel = CByte(dg_display.Item(9, 1))

        'History resolution
        install_setup.History_Setup = CByte(dg_display.Item(10, 1))


    End Sub


    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)


        Dim MinLegel As Object = 0
        Dim MaxLegel As Object = 0
        Dim NewValue As Object = dg_table.Data(row_num, col_num)


        ' Only row 6, growing zone, is checked.
        Select Case row_num

            Case (6) 'Growing zone

                ' A value that CheckMinus rejects or that is not numeric goes back to the last
                ' accepted value, with no message.
                If Not (CheckMinus(NewValue)) Or (Not IsNumeric(NewValue)) Then
                    dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                MinLegel = 1
                MaxLegel = 4


                ' Range 1..4: typing 5 shows PP_Message5 with both limits and restores the earlier
                ' value, for example 2.
                If Not CheckMinMaxValue(NewValue, MinLegel, MaxLegel) Then
                    ShowMinMaxMsg(Language("PP_Message5"), MinLegel, MaxLegel)
                    dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                ' The accepted value becomes the one that later rejections restore.
                help_array(row_num, col_num) = NewValue
        End Select

    End Sub

    Public Function ToArray() As String()
        ' Four codes in the order vent mode, growing zone, natural, tunnel. Each byte is turned
        ' into its decimal text, so 2 becomes "2".
        ToArray = {install_setup.Vent_Mode, _
                   install_setup.Growing_Zone, _
                   install_setup.C_Natural, _
                   install_setup.C_Tunnel}
        Return ToArray

    End Function
End Class
