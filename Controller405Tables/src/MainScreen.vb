' Extends the 403 main-screen table with one extra attic temperature reading, and fixes the order
' in which the screen's fields move between conv_buf and the structure. InitializeTable runs the
' base setup and then puts in the extended structure, so it has to run before CopyData or
' AtticTemperature touch m_structMainScreen. CopyData runs the fields in a fixed sequence through
' Utilities.ElementConverterA, handing the same index variable to every call. The AtticTemperature
' property turns the stored raw value into display text.
Imports DalnoMex
Imports SolnoLio
Public Class MainScreen
    Inherits Controller_403_Tables.MainScreen
#Region "Structures"
    ''' <summary>
    ''' Same layout as the base structure plus one Int16 for the attic reading, so CopyDataVer10 can
    ''' carry the extra field.
    ''' </summary>
    Protected Class MainScreenFor405_Struct
        Inherits MainScreen_Struct
        '*****************************************************
        Public AtticTemperature As Int16
        '*****************************************************
        Public Sub New(ByVal NumberOfSilos As Integer)
            ' The silo count goes unchanged to the base structure, which builds the shared arrays.
            MyBase.New(NumberOfSilos)
        End Sub
    End Class
#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base setup runs first, and then m_structMainScreen is replaced with the 405
        ' structure, so whatever structure the base made is dropped. The value passed is one less
        ' than m_intNumberOfSilos, so 4 becomes 3.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        '***************************************************************************
        m_structMainScreen = New MainScreenFor405_Struct(m_intNumberOfSilos - 1)
        '***************************************************************************
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Every copy, in both directions, uses the Ver10 field order.
        CopyDataVer10(data_direction)

    End Sub

    ''' <summary>
    ''' The order of the calls below is the field order this table follows, and the same order
    ''' serves both directions.
    ''' </summary>
    Private Sub CopyDataVer10(ByVal data_direction As DataDirection)
        Dim counter As Integer
        ' Starts at 1 and is passed to every converter call below, so each field's position
        ' follows on from the calls before it.
        Dim index As Integer = 1

        '+++++++++++++++++++++++++++++++++++++++++++++++
        Dim LocalArrayAlarm As New NetAlarm_Struct
        ' The alarm block is built in a local structure: first the alarm info, then five alarm
        ' entries (0 to 4). Only after that is it handed to the main structure.
        LocalArrayAlarm.Initialize()
        Utilities.ElementConverterA(conv_buf, LocalArrayAlarm.Alarm_Info, data_direction, index)
        For counter = 0 To 4

            Utilities.ElementConverterA(conv_buf, LocalArrayAlarm.Alarm(counter), data_direction, index)

        Next

        ' Stores the converted alarm block in the main structure through its setter.
        m_structMainScreen.SetAlaramInfo(LocalArrayAlarm)
        '+++++++++++++++++++++++++++++++++++++++++++++++

        '***************************************************************************
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Status, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Broodin_zone, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Vent_Mode, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Vent_Stage_Pre, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Cycle, data_direction, index)

        ' The light count is fixed at four, while curtains, temperature sensors and feed inventory
        ' take their counts from their array lengths.
        For counter = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Light(counter), data_direction, index)
        Next

        For counter = 0 To m_structMainScreen.Curtains.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Curtains(counter), data_direction, index)
        Next

        '*******************************************************
        For counter = 0 To 80
            ' Always 81 outputs (0 to 80), whatever length the array was given.
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Outputs(counter), data_direction, index)
        Next
        '*******************************************************

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Flock, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Day, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Cycle_Time, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_Sensor, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Number_Of_Weights, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_Offset, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Set_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Avg_Temp, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.House_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Tunnel_Temp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.OutTemp, data_direction, index)

        For counter = 0 To m_structMainScreen.Temp_sensors.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_sensors(counter), data_direction, index)
        Next

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Emrg_Temp(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Emrg_Temp(1), data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Hum_Sensors(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Hum_Sensors(1), data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Wind_Child_temp, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.CO2, data_direction, index)
        ' The one 405-only field sits between CO2 and Pressure. Moving it would shift every field
        ' after it.
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.AtticTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Pressure, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.target_Pressure, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Feed_Suplly, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Water_Suplly, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Weight, data_direction, index)

        '*******************************************************
        'Feed invenork !!!!
        For counter = 0 To m_structMainScreen.Feed_Inv.Length - 1
            ' Feed inventory is the last block in the sequence.
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Feed_Inv(counter), data_direction, index)
        Next
        '*******************************************************
        '***************************************************************************

    End Sub

    Public ReadOnly Property AtticTemperature() As String
        Get
            ' The raw value &H2710 (10000) shows as "- - -" and is not converted.
            If (m_structMainScreen.AtticTemperature = &H2710) Then
                Return "- - -"
            Else
                ' The raw value is hundredths of a degree. For example, 2350 / 100 gives 23.5,
                ' which goes to TempToView with False.
                Return TempToView(m_structMainScreen.AtticTemperature / 100, False)
            End If
        End Get
    End Property

End Class
