' Shows the analog sensor assignment table with a combo on each row and maps combo positions to
' sensor codes that depend on which card a row belongs to. InitializeTable builds two 19-entry
' name arrays, one per card, plus the list of localized sensor names.
' ConvertDataFromStructureToDataTable reads codes from analog_sensors into the grid, and
' UpdateStruct writes the chosen codes back through GetSensorCode. analog_sensors is used from
' index 1, so row 0 maps to slot 1.
Imports DalnoMex.Utilities
Imports DalnoMex.modConsts
Imports Ralsator
Imports DalnoMex
Imports SolnoLio

Public Class AnalogSensors
    Inherits Ralsator.AnalogSensors

    Public Sub New()

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        '-------------------------------------
        ' Call Base class
        '--------------------------------------
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strListSensorsNames.Clear()

        ' Indices 0 to 18 are combo positions; the two cards share one layout except that
        ' positions 1 to 9 name Temperature1 to Temperature9 on card 1 and Temperature10 to
        ' Temperature18 on card 2.
        ReDim CARD_1_SENORS(18)

        CARD_1_SENORS(0) = AnalogSensorsCodes.None.ToString()
        CARD_1_SENORS(1) = AnalogSensorsCodes.Temperature1.ToString()
        CARD_1_SENORS(2) = AnalogSensorsCodes.Temperature2.ToString()
        CARD_1_SENORS(3) = AnalogSensorsCodes.Temperature3.ToString()
        CARD_1_SENORS(4) = AnalogSensorsCodes.Temperature4.ToString()
        CARD_1_SENORS(5) = AnalogSensorsCodes.Temperature5.ToString()
        CARD_1_SENORS(6) = AnalogSensorsCodes.Temperature6.ToString()
        CARD_1_SENORS(7) = AnalogSensorsCodes.Temperature7.ToString()
        CARD_1_SENORS(8) = AnalogSensorsCodes.Temperature8.ToString()
        CARD_1_SENORS(9) = AnalogSensorsCodes.Temperature9.ToString()
        CARD_1_SENORS(10) = AnalogSensorsCodes.HumidityIn1.ToString()
        CARD_1_SENORS(11) = AnalogSensorsCodes.HumidityIn2.ToString()
        CARD_1_SENORS(12) = AnalogSensorsCodes.HumidityOut.ToString()
        CARD_1_SENORS(13) = AnalogSensorsCodes.CO2.ToString()
        CARD_1_SENORS(14) = AnalogSensorsCodes.Light.ToString()
        CARD_1_SENORS(15) = AnalogSensorsCodes.CircuitBreaker.ToString()
        CARD_1_SENORS(16) = AnalogSensorsCodes.VentPosition1.ToString()
        CARD_1_SENORS(17) = AnalogSensorsCodes.VentPosition2.ToString()
        CARD_1_SENORS(18) = AnalogSensorsCodes.Power.ToString()

        ReDim CARD_2_SENORS(18)


        CARD_2_SENORS(0) = AnalogSensorsCodes.None.ToString()
        CARD_2_SENORS(1) = AnalogSensorsCodes.Temperature10.ToString()
        CARD_2_SENORS(2) = AnalogSensorsCodes.Temperature11.ToString()
        CARD_2_SENORS(3) = AnalogSensorsCodes.Temperature12.ToString()
        CARD_2_SENORS(4) = AnalogSensorsCodes.Temperature13.ToString()
        CARD_2_SENORS(5) = AnalogSensorsCodes.Temperature14.ToString()
        CARD_2_SENORS(6) = AnalogSensorsCodes.Temperature15.ToString()
        CARD_2_SENORS(7) = AnalogSensorsCodes.Temperature16.ToString()
        CARD_2_SENORS(8) = AnalogSensorsCodes.Temperature17.ToString()
        CARD_2_SENORS(9) = AnalogSensorsCodes.Temperature18.ToString()
        CARD_2_SENORS(10) = AnalogSensorsCodes.HumidityIn1.ToString()
        CARD_2_SENORS(11) = AnalogSensorsCodes.HumidityIn2.ToString()
        CARD_2_SENORS(12) = AnalogSensorsCodes.HumidityOut.ToString()
        CARD_2_SENORS(13) = AnalogSensorsCodes.CO2.ToString()
        CARD_2_SENORS(14) = AnalogSensorsCodes.Light.ToString()
        CARD_2_SENORS(15) = AnalogSensorsCodes.CircuitBreaker.ToString()
        CARD_2_SENORS(16) = AnalogSensorsCodes.VentPosition1.ToString()
        CARD_2_SENORS(17) = AnalogSensorsCodes.VentPosition2.ToString()
        CARD_2_SENORS(18) = AnalogSensorsCodes.Power.ToString()


        ' Each code from None to Power gets its localized name, paired with the code's name so the
        ' convert step can look the text up by that name.
        For i As AnalogSensorsCodes = AnalogSensorsCodes.None To AnalogSensorsCodes.Power Step 1
            m_strListSensorsNames.Add(Language("New_AnalogSensor_" & i.ToString()), i.ToString())
        Next

    End Sub

 
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim i As Integer
        Dim l_code As AnalogSensorsCodes

        For i = 0 To m_intTableTotalRows - 1 Step 1

            dg_table.AddData(i + 1, i, 0)

            l_code = CType(analog_sensors(i + 1), AnalogSensorsCodes)

            ' Enum.GetName gives the code's name, which selects the localized text written into
            ' the combo column.
            dg_table.AddData(m_strListSensorsNames(System.Enum.GetName(l_code.GetType, l_code)), i, 1)

        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim row As Integer

        For row = 0 To m_intTableTotalRows - 1 Step 1
            ' The combo position in column 1 is resolved per row, because the same position means
            ' different sensors on the two cards.
            analog_sensors(row + 1) = CType(GetSensorCode(row, CByte(dg_display(row, 1))), Byte)
        Next

    End Sub

    Private Function GetSensorCode(ByVal rowIndex As Integer, ByVal comboindex As Integer) As AnalogSensorsCodes
        Dim l_result As AnalogSensorsCodes
        Dim l_str As String

        ' Rows 0 to 10 use the card 1 array and later rows card 2: row 11 with position 3 gives
        ' CARD_2_SENORS(3), Temperature12. A position above 18 lies outside both arrays and
        ' throws.
        If (rowIndex <= 10) Then
            l_str = CARD_1_SENORS(comboindex)
        Else
            l_str = CARD_2_SENORS(comboindex)
        End If

        ' l_result still holds its default value here and only supplies the enum type for
        ' Enum.Parse.
        l_result = CType(System.Enum.Parse(l_result.GetType, l_str), AnalogSensorsCodes)
        Return l_result
    End Function


End Class
