''' <summary>
''' Maps analog sensor inputs to sensor codes for a controller with two input cards, adding
''' card-specific lookup arrays on top of the inherited table. InitializeTable builds two 20-entry
''' arrays that translate a combo-box position into a sensor code name, plus a localized caption
''' list keyed by code name. ConvertDataFromStructureToDataTable turns the stored codes in
''' analog_sensors into captions for the grid, and UpdateStruct turns the grid's combo positions
''' back into codes through GetSensorCode. InitializeTable must run before either conversion,
''' because both rely on the arrays and the caption list it fills.
''' </summary>
Public Class AnalogSensors
    Inherits Controller_406_Tables.AnalogSensors
    Public Sub New()
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Emptied first so that initializing the table again does not add the same keys to the
        ' caption list a second time.
        m_strListSensorsNames.Clear()
        ' New String(19) gives 20 slots, 0 to 19, and the slot number is the combo-box position;
        ' slot 0 is None on both cards.
        CARD_1_SENORS = New String(19) {}
        CARD_1_SENORS(0) = modConsts.AnalogSensorsCodes.None.ToString
        CARD_1_SENORS(1) = modConsts.AnalogSensorsCodes.Temperature1.ToString
        CARD_1_SENORS(2) = modConsts.AnalogSensorsCodes.Temperature2.ToString
        CARD_1_SENORS(3) = modConsts.AnalogSensorsCodes.Temperature3.ToString
        CARD_1_SENORS(4) = modConsts.AnalogSensorsCodes.Temperature4.ToString
        CARD_1_SENORS(5) = modConsts.AnalogSensorsCodes.Temperature5.ToString
        CARD_1_SENORS(6) = modConsts.AnalogSensorsCodes.Temperature6.ToString
        CARD_1_SENORS(7) = modConsts.AnalogSensorsCodes.Temperature7.ToString
        CARD_1_SENORS(8) = modConsts.AnalogSensorsCodes.Temperature8.ToString
        CARD_1_SENORS(9) = modConsts.AnalogSensorsCodes.Temperature9.ToString
        ' Slots 10 to 19 are identical on both cards; only the temperature slots 1 to 9 differ,
        ' holding Temperature1-9 here and Temperature10-18 on card 2.
        CARD_1_SENORS(10) = modConsts.AnalogSensorsCodes.HumidityIn1.ToString
        CARD_1_SENORS(11) = modConsts.AnalogSensorsCodes.HumidityIn2.ToString
        CARD_1_SENORS(12) = modConsts.AnalogSensorsCodes.HumidityOut.ToString
        CARD_1_SENORS(13) = modConsts.AnalogSensorsCodes.EggRoomHumidity.ToString
        CARD_1_SENORS(14) = modConsts.AnalogSensorsCodes.CO2.ToString
        CARD_1_SENORS(15) = modConsts.AnalogSensorsCodes.Light.ToString
        CARD_1_SENORS(16) = modConsts.AnalogSensorsCodes.CircuitBreaker.ToString
        CARD_1_SENORS(17) = modConsts.AnalogSensorsCodes.VentPosition1.ToString
        CARD_1_SENORS(18) = modConsts.AnalogSensorsCodes.VentPosition2.ToString
        CARD_1_SENORS(19) = modConsts.AnalogSensorsCodes.Power.ToString
        CARD_2_SENORS = New String(19) {}
        CARD_2_SENORS(0) = modConsts.AnalogSensorsCodes.None.ToString
        CARD_2_SENORS(1) = modConsts.AnalogSensorsCodes.Temperature10.ToString
        CARD_2_SENORS(2) = modConsts.AnalogSensorsCodes.Temperature11.ToString
        CARD_2_SENORS(3) = modConsts.AnalogSensorsCodes.Temperature12.ToString
        CARD_2_SENORS(4) = modConsts.AnalogSensorsCodes.Temperature13.ToString
        CARD_2_SENORS(5) = modConsts.AnalogSensorsCodes.Temperature14.ToString
        CARD_2_SENORS(6) = modConsts.AnalogSensorsCodes.Temperature15.ToString
        CARD_2_SENORS(7) = modConsts.AnalogSensorsCodes.Temperature16.ToString
        CARD_2_SENORS(8) = modConsts.AnalogSensorsCodes.Temperature17.ToString
        CARD_2_SENORS(9) = modConsts.AnalogSensorsCodes.Temperature18.ToString
        CARD_2_SENORS(10) = modConsts.AnalogSensorsCodes.HumidityIn1.ToString
        CARD_2_SENORS(11) = modConsts.AnalogSensorsCodes.HumidityIn2.ToString
        CARD_2_SENORS(12) = modConsts.AnalogSensorsCodes.HumidityOut.ToString
        CARD_2_SENORS(13) = modConsts.AnalogSensorsCodes.EggRoomHumidity.ToString
        CARD_2_SENORS(14) = modConsts.AnalogSensorsCodes.CO2.ToString
        CARD_2_SENORS(15) = modConsts.AnalogSensorsCodes.Light.ToString
        CARD_2_SENORS(16) = modConsts.AnalogSensorsCodes.CircuitBreaker.ToString
        CARD_2_SENORS(17) = modConsts.AnalogSensorsCodes.VentPosition1.ToString
        CARD_2_SENORS(18) = modConsts.AnalogSensorsCodes.VentPosition2.ToString
        CARD_2_SENORS(19) = modConsts.AnalogSensorsCodes.Power.ToString
        'Add Language Text
        For i As modConsts.AnalogSensorsCodes = modConsts.AnalogSensorsCodes.None To modConsts.AnalogSensorsCodes.Power
            ' Walks the numeric range of the enum from None to Power, storing each localized
            ' caption under the enum's name, which is the key ConvertDataFromStructureToDataTable
            ' later looks up.
            m_strListSensorsNames.Add(Language("New_AnalogSensor_" & i.ToString), i.ToString)
        Next
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Grid row i shows sensor number i+1, because analog_sensors is read from index 1 and
        ' element 0 is not used by this table.
        For i As Int32 = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            Dim p As modConsts.AnalogSensorsCodes = analog_sensors(i + 1)
            ' The stored code is turned into its enum name, and that name is the key into the
            ' caption list built in InitializeTable.
            dg_table.AddData(m_strListSensorsNames(System.Enum.GetName(p.GetType, p)), i, 1)
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' Column 1 of the display holds the combo's selected position rather than text, so it
            ' is narrowed to a byte and mapped back to a code by GetSensorCode.
            analog_sensors(i + 1) = GetSensorCode(i, CByte(dg_display.Item(i, 1)))
        Next
    End Sub


    ''' <summary>
    ''' Picks the card array by zero-based row: rows 0 to 10 use card 1 and later rows use card 2.
    ''' For example, combo position 1 gives Temperature1 on row 10 and Temperature10 on row 11. A
    ''' position above 19 raises an index error.
    ''' </summary>
    Private Function GetSensorCode(rowIndex As Int32, comboindex As Integer) As modConsts.AnalogSensorsCodes
        Dim code As modConsts.AnalogSensorsCodes
        Dim strCode As String
        If rowIndex <= 10 Then
            strCode = CARD_1_SENORS(comboindex)
        Else
            strCode = CARD_2_SENORS(comboindex)
        End If
        ' Parses the name back into the enum, so the array strings must be exact enum names.
        code = [Enum].Parse(code.GetType, strCode)
        Return code
    End Function

End Class
