' Holds controller tables that each map a fixed layout in the shared buffer conv_buf onto their
' own fields through Utilities.ElementConverter, passing a data direction so one call sequence
' serves both reading and writing. Each class sets m_intTableCommandID in its constructor or
' InitializeTable, and CopyData either converts directly or first dispatches on Table_Version. The
' conversion calls in a method share one index variable, so their order is the field order in the
' buffer. ControlCalibration also fills a 7-row, 3-column grid. MainScreen exposes its decoded
' snapshot as formatted read-only properties, and SmartControllerType hands the detected type and
' triac flag to others through UpdateVariables.
Imports DalnoMex
Imports System.Windows.Forms

''' <summary>
''' Calibration table with command ID 26. Only version 1 is handled: four sensor values and two
''' digital values are converted, then shown with localized labels.
''' </summary>
Public Class ControlCalibration
    Inherits SolnoLio.cSmartTable



    ''' <summary>
    ''' Its arrays stay Nothing until initialize runs, so the constructor calls it before any
    ''' CopyData can index Sensor or Digital.
    ''' </summary>
    Private m_structCalibration As Calibration_Struct
    ''' <summary>
    ''' Declared with upper bound 6, so it holds seven strings, the same count as the grid rows set
    ''' in SetRowsAndColsNum.
    ''' </summary>
    Public Calib_Sensor(6) As String
    Private m_dgt As DalnoMex.datagridTable

    Public Sub New()
        MyBase.New()
        ' Must come before any conversion; ReDim here is what gives Sensor four slots and Digital
        ' two.
        m_structCalibration.initialize()
        m_intTableCommandID = 26
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Any version other than 1 leaves the structure untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' Conversion starts at buffer index 1. The four sensors come first, then the two digital
        ' values, and every call shares strt_ind, so reordering these lines changes which bytes
        ' land in which field.
        Dim strt_ind As Integer = 1

        Utilities.ElementConverter(conv_buf, m_structCalibration.Sensor(0), data_direction, strt_ind, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCalibration.Sensor(1), data_direction, strt_ind, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCalibration.Sensor(2), data_direction, strt_ind, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCalibration.Sensor(3), data_direction, strt_ind, IsBigEndian)

        Utilities.ElementConverter(conv_buf, m_structCalibration.Digital(0), data_direction, strt_ind, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCalibration.Digital(1), data_direction, strt_ind, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' For any other version the grid is left as it is and True is still returned.
        If (Table_Version = 1) Then
            Return DisplayDataGridVer1(dg_display)
        End If

        Return True
    End Function

    'This function implementes the display of the table Ver 1
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Header texts come from the Language resource keys, so changing a caption means changing
        ' the resource, not this code.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("SM_Calib_Caption0").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("SM_Calib_Caption1").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("SM_Calib_Caption2").ToString

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        ' Only row 2's label differs between the two cases: SM_Calibration6 for U676_Function and
        ' SM_Calibration7 for U909_Function. Any other function value matches neither case, and
        ' every label stays unset.
        Select Case m_enumSmartTemp3Function

            Case SolnoLio.cSmartTable.TemperatureSensor3Function.U676_Function
                dg_display.Item(0, 0) = Language.Item("SM_Calibration0").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Calibration1").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Calibration6").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Calibration3").ToString
                dg_display.Item(4, 0) = Language.Item("SM_Calibration4").ToString
                dg_display.Item(5, 0) = Language.Item("SM_Calibration5").ToString
                dg_display.Item(6, 0) = Language.Item("SM_Calibration8").ToString

            Case SolnoLio.cSmartTable.TemperatureSensor3Function.U909_Function

                dg_display.Item(0, 0) = Language.Item("SM_Calibration0").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Calibration1").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Calibration7").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Calibration3").ToString
                dg_display.Item(4, 0) = Language.Item("SM_Calibration4").ToString
                dg_display.Item(5, 0) = Language.Item("SM_Calibration5").ToString
                dg_display.Item(6, 0) = Language.Item("SM_Calibration8").ToString

        End Select

        Return True
    End Function


    ''' <summary>
    ''' Three columns by seven rows, matching the row indices 0 to 6 and column indices 0 to 2 used
    ''' by the display and update methods.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3
        m_intTableTotalRows = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Column 1 rows 0 to 3 and row 6 get the m_strCalib_Sensor strings, and rows 4 and 5 get the
    ''' two digital values. Column 2 gets values only for rows 0 to 3, so rows 4 to 6 of that column
    ''' receive nothing here.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        dg_table.AddData(m_strCalib_Sensor1, 0, 1)
        dg_table.AddData(m_strCalib_Sensor2, 1, 1)
        dg_table.AddData(m_strCalib_Sensor3, 2, 1)
        dg_table.AddData(m_strCalib_Sensor4, 3, 1)
        dg_table.AddData(m_structCalibration.Digital(0), 4, 1)
        dg_table.AddData(m_structCalibration.Digital(1), 5, 1)
        dg_table.AddData(m_strCalib_Sensor5, 6, 1)

        ' The first three sensors go through TempToView for display. Sensor(3) is added as its raw
        ' Single, so it gets no temperature formatting.
        dg_table.AddData(TempToView(m_structCalibration.Sensor(0), False), 0, 2)
        dg_table.AddData(TempToView(m_structCalibration.Sensor(1), False), 1, 2)
        dg_table.AddData(TempToView(m_structCalibration.Sensor(2), False), 2, 2)
        dg_table.AddData(m_structCalibration.Sensor(3), 3, 2)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Only version 1 is routed to UpdateStructVer1, and AbortTransmit is not changed along
        ' either path.
        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table, dg_display)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable) 'inteface

    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Return True

    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)

    End Sub

#Region "Control Calibration Structures"

    ''' <summary>
    ''' Neither array exists until initialize runs. Calling it again reallocates without Preserve,
    ''' so any converted values are discarded.
    ''' </summary>
    Public Structure Calibration_Struct
        Public Sensor() As Single
        Public Digital() As Single

        Public Sub initialize()
            ' Upper bounds 3 and 1 give four and two elements, exactly the indices used in
            ' CopyDataVer1.
            ReDim Sensor(3)
            ReDim Digital(1)
        End Sub

    End Structure

#End Region

End Class

''' <summary>
''' Reads or writes the single curve value for the controller model in m_enumSmartType.
''' </summary>
Public Class SmartCurve
    Inherits SolnoLio.cSmartTable

#Region "Variabels"

    ''' <summary>
    ''' Fixed buffer offset used by ReadData in place of whatever offset the caller passes.
    ''' </summary>
    Private CURVE_OFFSET As UShort = 3

#End Region


#Region "Initiate"

#Region "Details"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first, then the command ID is chosen from m_enumSmartType.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' For example, type 4 selects command 54. Any value other than 2, 4 or 6 leaves the
        ' command ID as it already was.
        Select Case m_enumSmartType

            Case 2 'SMART
                m_intTableCommandID = 53

            Case 4 'SMART4
                m_intTableCommandID = 54

            Case 6 'SMART6
                m_intTableCommandID = 55

        End Select

        ' The table payload is one unit long, matching the single value converted in CopyData.
        m_intTotalTableDataSize = 1

    End Sub

#End Region

#End Region

#Region "Read / Write"

#Region "Read Write Data"

    Public Overrides Function ReadData(Primary As Byte, Secondery As Byte, offset As UInt16) As Boolean

        ' The caller's Secondery and offset are ignored; the base read always gets secondary 0 and
        ' CURVE_OFFSET.
        Return MyBase.ReadData(Primary, 0, CURVE_OFFSET)

    End Function


    ''' <summary>
    ''' Copy data function
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        ' m_enumSmartCurve sits at index 1. No endianness argument is passed, so
        ' ElementConverter's own default applies here, unlike the calls that pass IsBigEndian.
        Utilities.ElementConverter(conv_buf, m_enumSmartCurve, data_direction, 1)

    End Sub

#End Region

#End Region

End Class

''' <summary>
''' Command 4 table that decodes the controller type code into a model and a triac flag.
''' </summary>
Public Class SmartControllerType
    Inherits SolnoLio.cSmartTable

#Region "Properties"

    Public Sub New()

        m_intTableCommandID = 4

    End Sub
#End Region

#Region "Details"


    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        Dim strt_ind As Integer = 1
        Dim temp_type As Byte

        ' The one type byte is at buffer index 1.
        Utilities.ElementConverter(conv_buf, temp_type, data_direction, strt_ind, Me.IsBigEndian)

        ' Each model has an even code and the next odd code, and the odd code also means a triac.
        ' For example, 5 gives ControllerType_Smart4 with m_boolIsTriac True. Codes outside 2 to 7
        ' change neither field, and m_boolIsTriac is only ever set to True here, never back to
        ' False.
        Select Case temp_type

            Case 2, 3 'smart
                m_enumSmartType = DalnoMex.ControllerSubType.ControllerType_Smart
                If temp_type = 3 Then
                    m_boolIsTriac = True
                End If

            Case 4, 5 'smart+
                m_enumSmartType = DalnoMex.ControllerSubType.ControllerType_Smart4
                If temp_type = 5 Then
                    m_boolIsTriac = True
                End If

            Case 6, 7 'Smart-6
                m_enumSmartType = DalnoMex.ControllerSubType.ControllerType_Smart6
                If temp_type = 7 Then
                    m_boolIsTriac = True
                End If

        End Select
    End Sub


    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))

        ' Consumers read this list by position: the model first, then the triac flag.
        VariablesList.Add(m_enumSmartType)
        VariablesList.Add(m_boolIsTriac)

    End Sub


#End Region

End Class

''' <summary>
''' Converts one curve-type byte at a fixed buffer position.
''' </summary>
Public Class SmartCurveType
    Inherits SolnoLio.cSmartTable

#Region "Variabels"

    Dim m_intCurve As Byte ' Curve Type

#End Region

#Region "Properties"

    Public Sub New()

        ' The ID is chosen from m_enumSmartType as it stands at construction: 2, 4 or 6 map to 53,
        ' 54 or 55. Any other value leaves the ID unchanged.
        Select Case m_enumSmartType
            Case 2 'smart
                m_intTableCommandID = 53
            Case 4 'smart+
                m_intTableCommandID = 54
            Case 6 'Smart-6
                m_intTableCommandID = 55

        End Select

    End Sub
#End Region

#Region "Initiate"

#Region "Details"

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        ' The byte is at index 3, the same position SmartCurve uses as CURVE_OFFSET.
        Dim strt_ind As Integer = 3
        Utilities.ElementConverter(conv_buf, m_intCurve, data_direction, strt_ind, Me.IsBigEndian)
    End Sub

#End Region

#End Region

End Class

''' <summary>
''' Command 11 status snapshot. CopyData fills it from a version 3 layout, and the properties turn
''' the raw numbers into display strings.
''' </summary>
Public Class MainScreen
    Inherits SolnoLio.cTable

#Region "Constants"

#End Region

#Region "Structures"


#End Region

#Region "Variables"
    Private m_structMainScreen As MainScreen_Struct
#End Region

#Region "Properties"
    Public Sub New()
        ' Allocates the struct's arrays; every indexed property and the conversion loops depend on
        ' it.
        m_structMainScreen.Initialize()
        m_intTableCommandID = 11
    End Sub

    Public ReadOnly Property Net_Alarm() As SolnoLio.NetAlarm_Struct
        Get
            Return m_structMainScreen.Net_Alarm
        End Get
    End Property

    Public ReadOnly Property Avg_Temp() As String
        Get
            ' INVALID_VAL or HIGH_TEMP shows as "- - -", and anything else is formatted by
            ' TempToView_Int. Out_Temp, Target_Temp and Temp1 to Temp3 follow the same rule.
            If m_structMainScreen.Avg_Temp = INVALID_VAL Or m_structMainScreen.Avg_Temp = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.Avg_Temp))
            End If
        End Get
    End Property
    Public ReadOnly Property Out_Temp() As String
        Get
            If m_structMainScreen.Out_Temp = INVALID_VAL Or m_structMainScreen.Out_Temp = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.Out_Temp))
            End If
        End Get
    End Property

    Public ReadOnly Property Target_Temp() As String
        Get
            If m_structMainScreen.Target_Temp = INVALID_VAL Or m_structMainScreen.Target_Temp = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.Target_Temp))
            End If
        End Get
    End Property


    Public ReadOnly Property Temp1() As String
        Get
            If m_structMainScreen.temp(0) = INVALID_VAL Or m_structMainScreen.temp(0) = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.temp(0)))
            End If
        End Get
    End Property
    Public ReadOnly Property Temp2() As String
        Get
            If m_structMainScreen.temp(1) = INVALID_VAL Or m_structMainScreen.temp(1) = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.temp(1)))
            End If
        End Get
    End Property
    Public ReadOnly Property Temp3() As String
        Get
            If m_structMainScreen.temp(2) = INVALID_VAL Or m_structMainScreen.temp(2) = HIGH_TEMP Then
                Return ("- - -")
            Else
                Return TempToView_Int((m_structMainScreen.temp(2)))
            End If
        End Get
    End Property

    Public ReadOnly Property Humidity() As String
        Get
            ' -10 is the no-reading value. Otherwise the raw value is in tenths, so 655 becomes
            ' 65.5, which is then implicitly converted to the String return type.
            If m_structMainScreen.Humidity = -10 Then
                Return ("- - -")
            Else
                Return (m_structMainScreen.Humidity / 10)
            End If
        End Get
    End Property

    Public ReadOnly Property Vent_Mode() As String
        Get
            Dim retVal As String = Language("VentMode_Minimum_Vent")

            ' Flag 2 or 3 means natural and 4 or 5 means tunnel. Every other value, including 0, 1
            ' and 6 and above, keeps the minimum-vent text.
            Select Case m_structMainScreen.Flag
                Case 2, 3
                    retVal = Language("VentMode_Natrual")

                Case 4, 5
                    retVal = Language("VentMode_Tunnel")

            End Select

            Return retVal
        End Get
    End Property

    Public ReadOnly Property HumidityTreatment() As String
        Get
            Dim retVal As String = Language("SM_NO_YES0")

            ' Only 1, 3 and 5 mean yes. Flag 5 therefore reads as tunnel with humidity treatment,
            ' while 7 reads as minimum vent with none.
            Select Case m_structMainScreen.Flag
                Case 1, 3, 5
                    retVal = Language("SM_NO_YES1")
            End Select

            Return retVal
        End Get
    End Property

    Public ReadOnly Property Growth_Day() As Short
        Get
            Return m_structMainScreen.Growth_Day
        End Get
    End Property

    Public ReadOnly Property Cycle() As String
        Get
            ' A zero status yields an empty string.
            If m_structMainScreen.Cycle_Status = 0 Then
                Return ""
            Else
                ' Subtraction binds tighter than &, so Cycle_Status 2 builds the key SM_OFF_ON1,
                ' followed by a space and Cycle_Left.
                Return (Language("SM_OFF_ON" & m_structMainScreen.Cycle_Status - 1) & " " & m_structMainScreen.Cycle_Left)
            End If

        End Get
    End Property
    Public ReadOnly Property Cycle_Status() As String
        Get
            If m_structMainScreen.Cycle_Status = 0 Then
                Return (Language("SM_Cycle_Status0"))
            Else
                ' A non-zero status shows the on total after the SM_OFF_ON1 text and the off total
                ' after the SM_OFF_ON0 text, separated by a slash.
                Return Language("SM_OFF_ON1") & " " & m_structMainScreen.Cycle_Total_On & "/" & Language("SM_OFF_ON0") & " " & m_structMainScreen.Cycle_Total_Off
            End If
        End Get
    End Property

    Public ReadOnly Property Feed() As UInt32
        Get
            Return m_structMainScreen.Feed
        End Get
    End Property
    Public ReadOnly Property Water() As UInt32
        Get
            Return m_structMainScreen.Water
        End Get
    End Property

    Public ReadOnly Property Relays0() As String
        Get
            ' The raw status is appended to the key, so 0 reads SM_OFF_ON0 and 1 reads SM_OFF_ON1.
            ' Relays1 to Relays7 do the same for their own indices.
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(0)))
        End Get
    End Property
    Public ReadOnly Property Relays1() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(1)))
        End Get
    End Property
    Public ReadOnly Property Relays2() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(2)))
        End Get
    End Property
    Public ReadOnly Property Relays3() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(3)))
        End Get
    End Property
    Public ReadOnly Property Relays4() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(4)))
        End Get
    End Property
    Public ReadOnly Property Relays5() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(5)))
        End Get
    End Property
    Public ReadOnly Property Relays6() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(6)))
        End Get
    End Property
    Public ReadOnly Property Relays7() As String
        Get
            Return (Language("SM_OFF_ON" & m_structMainScreen.Relay_Status(7)))
        End Get
    End Property
    Public ReadOnly Property Analog_Output1() As String
        Get
            ' The Short is converted implicitly to String, unscaled; the other analog and curtain
            ' properties work the same way.
            Return m_structMainScreen.Analog_Output(0)
        End Get
    End Property
    Public ReadOnly Property Analog_Output2() As String
        Get
            Return m_structMainScreen.Analog_Output(1)
        End Get
    End Property
    Public ReadOnly Property Analog_Output3() As String
        Get
            Return m_structMainScreen.Analog_Output(2)
        End Get
    End Property
    Public ReadOnly Property Analog_Output4() As String
        Get
            Return m_structMainScreen.Analog_Output(3)
        End Get
    End Property
    Public ReadOnly Property Curtain_Pos1() As String
        Get
            Return m_structMainScreen.Curtain_Pos(0)
        End Get
    End Property
    Public ReadOnly Property Curtain_Pos2() As String
        Get
            Return m_structMainScreen.Curtain_Pos(1)
        End Get
    End Property
    Public ReadOnly Property Wind_Dir() As String
        Get
            ' Hundredths: a raw 1850 gives 18.5 as a Double, then converted to the String return
            ' type. Wind_Speed is scaled the same way.
            Return m_structMainScreen.Wind_Dir / 100
        End Get
    End Property

    Public ReadOnly Property Wind_Speed() As String
        Get
            Return m_structMainScreen.Wind_Speed / 100
        End Get
    End Property

    Public ReadOnly Property Time() As String
        Get
            ' TTime is passed unchanged to Utilities.FromNumToTime for formatting.
            Return Utilities.FromNumToTime(m_structMainScreen.TTime)
        End Get
    End Property

#End Region


#Region "CopyData"

    ''' <summary>
    ''' Copy data function
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Only the version 3 layout is converted; for any other version the previous snapshot
        ' stays in place.
        If (Me.Table_Version = 3) Then
            CopyDataVer3(data_direction)
        End If

    End Sub


    ''' <summary>
    ''' Copy date funtion ver3
    ''' </summary>
    ''' <param name="data_direction"></param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        ' Layout starts at index 1: alarm info and five alarms, time, flag, eight relays, four
        ' cycle values, growth day, humidity, average temperature, three temperatures, outside and
        ' target temperatures, four analog outputs, two curtain positions, wind direction and
        ' speed, water, then feed.
        Dim strt_ind As Integer = 1

        Utilities.ElementConverter(conv_buf, m_structMainScreen.Net_Alarm.Alarm_Info, data_direction, strt_ind, Me.IsBigEndian)
        ' Five alarm entries, indices 0 to 4, so Net_Alarm.Alarm must hold at least five elements
        ' after Net_Alarm.Initialize.
        For i = 0 To 4
            Utilities.ElementConverter(conv_buf, m_structMainScreen.Net_Alarm.Alarm(i), data_direction, strt_ind, Me.IsBigEndian)
        Next


        Utilities.ElementConverter(conv_buf, m_structMainScreen.TTime, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Flag, data_direction, strt_ind, Me.IsBigEndian)

        ' The bounds of these loops match the array sizes set in MainScreen_Struct.Initialize: 8
        ' relays, 3 temperatures, 4 analog outputs, 2 curtains.
        For i = 0 To 7
            Utilities.ElementConverter(conv_buf, m_structMainScreen.Relay_Status(i), data_direction, strt_ind, Me.IsBigEndian)
        Next

        Utilities.ElementConverter(conv_buf, m_structMainScreen.Cycle_Status, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Cycle_Total_On, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Cycle_Total_Off, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Cycle_Left, data_direction, strt_ind, Me.IsBigEndian)

        Utilities.ElementConverter(conv_buf, m_structMainScreen.Growth_Day, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Humidity, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Avg_Temp, data_direction, strt_ind, Me.IsBigEndian)
        For i = 0 To 2
            Utilities.ElementConverter(conv_buf, m_structMainScreen.temp(i), data_direction, strt_ind, Me.IsBigEndian)
        Next
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Out_Temp, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Target_Temp, data_direction, strt_ind, Me.IsBigEndian)
        For i = 0 To 3
            Utilities.ElementConverter(conv_buf, m_structMainScreen.Analog_Output(i), data_direction, strt_ind, Me.IsBigEndian)
        Next
        For i = 0 To 1
            Utilities.ElementConverter(conv_buf, m_structMainScreen.Curtain_Pos(i), data_direction, strt_ind, Me.IsBigEndian)
        Next
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Wind_Dir, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Wind_Speed, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Water, data_direction, strt_ind, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structMainScreen.Feed, data_direction, strt_ind, Me.IsBigEndian)

    End Sub

#End Region

#Region "Display Functions"

    ''' <summary>
    ''' No grid is built for this table; its values are reached through the properties above.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Return True
    End Function

#End Region

#Region "Interface"

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable) 'inteface


    End Sub

#End Region

#Region "Smart Structure"

    ''' <summary>
    ''' Arrays are Nothing until Initialize runs. Wind_Dir and Wind_Speed are Integer and Water and
    ''' Feed are UInteger, while the rest are Short.
    ''' </summary>
    Public Structure MainScreen_Struct
        Public Net_Alarm As SolnoLio.NetAlarm_Struct
        Public TTime As Short
        Public Flag As Short 'Vent Mode 1
        Public Relay_Status() As Short
        Public Cycle_Status As Short ':2
        Public Cycle_Total_On As Short ':2
        Public Cycle_Total_Off As Short ':2
        Public Cycle_Left As Short ':2
        Public Growth_Day As Short ':2
        Public Humidity As Short ':2(Indoor Humidity)
        Public Avg_Temp As Short ':2 (Avg temp of 3 sensor)
        Public temp() As Short ':2
        Public Out_Temp As Short   ':2
        Public Target_Temp As Short ':2
        Public Analog_Output() As Short ':4
        Public Curtain_Pos() As Short ':2
        Public Wind_Dir As Integer ':2
        Public Wind_Speed As Integer
        Public Water As UInteger
        Public Feed As UInteger

        Public Sub Initialize()
            Net_Alarm.Initialize()
            ' Upper bounds 7, 2, 3 and 1 give 8, 3, 4 and 2 elements, the counts CopyDataVer3
            ' loops over.
            ReDim Relay_Status(7)
            ReDim temp(2)
            ReDim Analog_Output(3)
            ReDim Curtain_Pos(1)
        End Sub

    End Structure


#End Region

End Class

''' <summary>
''' Command 14 table that holds the controller's current history table index.
''' </summary>
Public Class HistoryIndex
    Inherits SolnoLio.HistoryTableIndex


#Region "Properties"

    Public Sub New()
        m_intTableCommandID = 14 'History_Index
    End Sub

#End Region

#Region "Initiate"

#Region "Details"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        ' The base setup runs first, and the data size of 8 is then set over it.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalTableDataSize = 8

    End Sub
#End Region

#End Region

#Region "CopyData"

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' m_intCurrentControllerTableIndex is read from or written to buffer index 5, with no
        ' endianness argument, so ElementConverter's default applies.
        Utilities.ElementConverter(conv_buf, m_intCurrentControllerTableIndex, data_direction, 5)

    End Sub

#End Region

End Class
