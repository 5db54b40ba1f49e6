' Keeps the chosen unit for temperature, weight, pressure, capacity, length, speed and rain. It
' converts controller-side numbers to display values or strings, and back, according to those
' choices. Every conversion reads the matching unit field at call time, so setting a unit property
' changes all later results. Most quantities come as a pair: a View or read_from_plc direction and
' a Transmit or write_to_plc direction whose formulas invert each other. Pressure has several
' separate families, each with its own raw scale and per-unit factors.
Imports DalnoMex

Public Class cUnits
    Protected temp_unit As TempUnits
    Protected weight_unit As WeightUnits
    Protected _PressureUnit As PressureUnits
    Protected capacity_unit As CapcityUnits
    Protected length_unit As LengthUnits
    Protected speed_unit As SpeedUnits
    Protected rain_unit As RainUnits
    Public Property TemperatureUnit() As TempUnits
        Get
            Return temp_unit
        End Get
        Set(ByVal value As TempUnits)
            temp_unit = value
        End Set
    End Property
    Public Property WeightUnit() As WeightUnits
        Get
            Return weight_unit
        End Get
        Set(ByVal value As WeightUnits)
            weight_unit = value
        End Set
    End Property
    Public Property PressureUnit() As PressureUnits
        Get
            Return _PressureUnit
        End Get
        Set(ByVal value As PressureUnits)
            _PressureUnit = value
        End Set
    End Property
    Public Property CapacityUnit() As CapcityUnits
        Get
            Return capacity_unit
        End Get
        Set(ByVal value As CapcityUnits)
            capacity_unit = value
        End Set
    End Property
    ''' <summary>
    ''' LengthUnit is the only Overridable unit property, so a subclass may change how length_unit
    ''' is read or set.
    ''' </summary>
    Public Overridable Property LengthUnit() As LengthUnits
        Get
            Return length_unit
        End Get
        Set(ByVal value As LengthUnits)
            length_unit = value
        End Set
    End Property
    Public Property SpeedUnit() As SpeedUnits
        Get
            Return speed_unit
        End Get
        Set(ByVal value As SpeedUnits)
            speed_unit = value
        End Set
    End Property
    Public Property RainUnit() As RainUnits
        Get
            Return rain_unit
        End Get
        Set(ByVal value As RainUnits)
            rain_unit = value
        End Set
    End Property
    Public Function TempToView(ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
        Dim converted_temp As Single
        ' A zero reading in Fahrenheit skips the conversion. It shows 0.0, or the fixed text 32.9
        ' when ShowFZero is set, instead of 32.0.
        If temp_unit = TempUnits.Fahrenheit And temp = 0 Then
            If ShowFZero Then
                Return "32.9"
            Else
                Return String.Format("{0:0.0}", 0)
            End If
        Else
            ' The numeric value of the unit enum enters the formula directly. A value of 0 leaves
            ' temp unchanged, and 1 gives 1.8 * temp + 32, so 20 shows as 68.0.
            converted_temp = (1 + 0.8 * temp_unit) * temp + 32 * temp_unit
            Return String.Format("{0:0.0}", converted_temp)
        End If
    End Function
    Public Function ACTempToView(ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
        Dim converted_temp As Single
        ' Same formula without the zero special case, so an input of 0 with unit value 1 shows
        ' 32.0.
        converted_temp = (1 + 0.8 * temp_unit) * temp + 32 * temp_unit
        Return String.Format("{0:0.0}", converted_temp)
    End Function
    Public Function TempToTransmit(ByVal temp As Single) As Single
        Dim converted_temp As Single
        ' This mirrors TempToView: 0 in Fahrenheit transmits as 0 rather than -17.8.
        If temp_unit = TempUnits.Fahrenheit And temp = 0 Then
            converted_temp = 0
        Else
            ' Inverse of the view formula: with unit value 1, 68 becomes (68 - 32) / 1.8 = 20.
            converted_temp = (temp - (32 * temp_unit)) / (1 + 0.8 * temp_unit)
        End If
        Return converted_temp
    End Function
    Public Function DiffToTransmit(ByVal temp As Single) As Single
        ' Differences scale without the 32 offset. A difference of 10 with unit value 1 shows as
        ' 18.0 and transmits back as 10.
        Dim converted_temp As Single = (temp / (1 + 0.8 * temp_unit))
        Return converted_temp
    End Function
    Public Function DiffToView(ByVal Diff As Single) As String
        Dim converted_temp As Single = (Diff * (1 + 0.8 * temp_unit))
        Return String.Format("{0:0.0}", converted_temp)
    End Function
    Public Function RainConvert(ByVal rain As Short, ByVal data_direction As DataDirection) As Single
        ' Metric multiplies by 2.54 on write and divides by 2.54 on read. Any other direction
        ' value matches no Case and returns 0.
        Select Case data_direction
            Case DataDirection.write_to_plc
                If rain_unit = RainUnits.Metric Then
                    RainConvert = rain * 2.54
                Else 'In/Hour
                    RainConvert = rain
                End If
            Case DataDirection.read_from_plc
                If rain_unit = RainUnits.Metric Then
                    RainConvert = rain / 2.54
                Else 'In/Hour
                    RainConvert = rain
                End If
        End Select
    End Function
    Public Function PressureConvertHP(ByVal Pressure As Single, ByVal convert_direction As Byte) As String
        Dim modifier As Double
        Dim Digit As Integer
        Dim f_max As String = "#0.00"
        ' modifier stays 0 for a unit not listed here. Digit is the number of leading characters
        ' of the value text to keep, and -1 means round down to a whole number instead.
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                modifier = 1.245
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.INWC
                modifier = 0.5
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.PASCAL
                modifier = 124.5
                f_max = "0"
                Digit = -1
            Case PressureUnits.CMWC
                modifier = 1.27
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.MMWC
                modifier = 12.7
                f_max = "0.0"
                Digit = 3
        End Select
        Dim convrted_pressure As Single
        Dim pressure_str As String
        If convert_direction = 0 Then
            ' Direction 0 gives raw = 912 * P / modifier + 0.99. The Single result becomes the
            ' returned string without formatting.
            convrted_pressure = (912 * Pressure) / modifier + 0.99
            PressureConvertHP = convrted_pressure
        Else ''plc adc
            convrted_pressure = (modifier * Pressure) / 912
            ' Str puts a leading space before positives and omits the leading zero of a fraction,
            ' hence the Trim and the 0 prefix below.
            pressure_str = Str(convrted_pressure).Trim
            If Digit = -1 Then
                PressureConvertHP = Math.Floor(convrted_pressure)
                Exit Function
            End If
            If pressure_str.StartsWith(".") Then pressure_str = "0" & pressure_str
            Try
                ' Remove keeps the first Digit characters, which truncates rather than rounds: in
                ' millibar, 500 raw gives 0.6825658 and shows as 0.68. A text shorter than Digit
                ' makes Remove throw, and the Catch then formats with f_max, so exactly 1 becomes
                ' 1.00.
                PressureConvertHP = pressure_str.Remove(Digit, pressure_str.Length - Digit)
            Catch ex As Exception
                PressureConvertHP = Format(convrted_pressure, f_max)
            End Try
        End If
    End Function
    Public Function Pressure_Convert_AC2000(ByVal Pressure As Integer) As String
        Dim modifier As Single
        Dim Digit As Integer
        Dim f_max As String = "0.00"
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                modifier = 1.245
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.INWC
                modifier = 0.5
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.PASCAL
                modifier = 124.5
                f_max = "0"
                Digit = -1
            Case PressureUnits.CMWC
                modifier = 1.27
                f_max = "0.00"
                Digit = 4
            Case PressureUnits.MMWC
                modifier = 12.7
                f_max = "0.0"
                Digit = 3
        End Select
        Dim convrted_pressure As Single
        ' Raw counts are divided by 228 per modifier unit. The Fix on the value times 100 then
        ' truncates to two decimals; in millibar, 100 gives 54.605..., which is kept as 0.54.
        convrted_pressure = Pressure * modifier / 228 * 100
        convrted_pressure = Fix(convrted_pressure) / 100
        If Digit = -1 Then
            Pressure_Convert_AC2000 = Math.Floor(convrted_pressure)
            Exit Function
        End If
        Dim pressure_str As String = Str(convrted_pressure).Trim()
        If pressure_str.StartsWith(".") Then pressure_str = "0" & pressure_str
        Try
            ' Same truncation to Digit characters as PressureConvertHP, with f_max as the fallback
            ' when the text is shorter.
            Pressure_Convert_AC2000 = pressure_str.Remove(Digit, pressure_str.Length - Digit)
        Catch ex As Exception
            Pressure_Convert_AC2000 = Format(convrted_pressure, f_max)
        End Try
    End Function
    ''' <summary>
    ''' There is no declared return type, so this returns Object, and the final String.Format makes
    ''' it a string in every branch. convert 1 maps ADC counts to pressure, 2 passes the value
    ''' through, and any other value maps pressure to counts.
    ''' </summary>
    Overridable Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single)
        Dim modifier As Single
        Dim stga As String = "0"
        'convert = 1 adctable to pressue
        'convert = 0 pressue to adctable
        Dim FormatStr As String = "{0:0}"
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                modifier = 2.49
                FormatStr = "{0:0.000}"
            Case PressureUnits.INWC
                modifier = 1.0
                FormatStr = "{0:0.000}"
            Case PressureUnits.PASCAL
                modifier = 249.08
                FormatStr = "{0:0}"
            Case PressureUnits.CMWC
                modifier = 2.54
                FormatStr = "{0:0.000}"
            Case PressureUnits.MMWC
                modifier = 25.4
                FormatStr = "{0:0.00}"
        End Select
        If convert = 1 Then
            If (Pressure < 0) Then
                Pressure = 0
            Else
                ' Counts are clamped to 0..1023 - Zero_Press, then scaled by 0.41 / 890 times the
                ' unit factor. For example, 890 counts in INWC with Zero_Press 0 gives 0.410.
                If Pressure > 1023 - Zero_Press Then
                    Pressure = 1023 - Zero_Press
                End If
            End If
            Pressure_Convert = ((Pressure * 0.41 / 890) * modifier)
        ElseIf convert = 2 Then
            Pressure_Convert = Pressure
        Else
            If Pressure < 0 Then
                Pressure = 0
            Else
                ' Pressure is capped at 0.41 times the factor, so the count produced never exceeds
                ' 890.
                If (Pressure / modifier) > (0.41) Then
                    Pressure = 0.41 * modifier
                End If
            End If
            Pressure_Convert = (Pressure / modifier * 890 / 0.41)
        End If
        ' The unit's format applies in every direction, so counts are formatted too; 890 counts in
        ' millibar becomes 890.000.
        Pressure_Convert = String.Format(FormatStr, Pressure_Convert)
    End Function
    Function PressureConvert_AC2000PLUS_SE(ByVal pressure As Single, ByVal data_direction As DataDirection) As Single
        Dim modifier As Single
        Dim Digit As Integer
        Dim f_max As String = "0.00"
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                modifier = 2.49
                Digit = 4
                f_max = "0.00"
            Case PressureUnits.INWC
                modifier = 1
                Digit = 4
                f_max = "0.00"
            Case PressureUnits.PASCAL
                modifier = 249.08
                Digit = -1
                f_max = "0"
            Case PressureUnits.CMWC
                modifier = 2.54
                Digit = 4
                f_max = "0.00"
            Case PressureUnits.MMWC
                modifier = 25.4
                Digit = 3
                f_max = "0.0"
        End Select
        Dim ret As Single = 0
        Dim pressure_str As String
        If data_direction = DataDirection.read_from_plc Then
            ' Read: 548 raw equals 0.5 times the factor, so 548 in INWC gives 0.5.
            ret = pressure * 0.5 / 548 * modifier
        Else
            ' Write is the inverse plus 0.95, capped at 613 and returned directly without
            ' formatting; 0.5 in INWC gives 548.95.
            ret = 0.95 + pressure * 548 * 2 / modifier
            If ret > 613 Then ret = 613
            Return ret
        End If
        If Digit = -1 Then
            PressureConvert_AC2000PLUS_SE = Math.Floor(ret)
            Exit Function
        End If
        pressure_str = Str(ret).Trim()
        If pressure_str.StartsWith(".") Then pressure_str = "0" & pressure_str
        Try
            ' The read value is formatted to the decimals of f_max, and the text is converted back
            ' to Single, which rounds the result to those decimals.
            pressure_str = Format(ret, f_max)
        Catch ex As Exception
            pressure_str = Format(ret, f_max)
        End Try
        PressureConvert_AC2000PLUS_SE = pressure_str
    End Function
    Function PressureConvertArm(ByVal pressure As Single, ByVal data_direction As DataDirection) As Single
        ' Factors are picked by the unit enum's numeric value, so a value outside 0..4 throws. The
        ' factors line up with Pressure_Convert's MILIBAR, INWC, PASCAL, CMWC and MMWC factors
        ' only if those members are 0..4 in that order.
        Dim _values() As Single = {2.49, 1, 249.08, 2.54, 25.4}
        PressureConvertArm = 0
        If data_direction = DataDirection.read_from_plc Then
            If pressure < 0 Then
                pressure = 0
            ElseIf pressure > (830) Then
                pressure = (830)
            End If
            ' Raw is clamped to 0..830, and 830 maps to 0.5 times the factor, so 415 in INWC gives
            ' 0.25.
            PressureConvertArm = (pressure * 0.5 / 830 * _values(_PressureUnit))
        Else
            If pressure < 0 Then
                pressure = 0
            ElseIf (pressure / _values(_PressureUnit)) > (0.5) Then
                pressure = (0.5 * _values(_PressureUnit))
            End If
            ' This is the inverse, applied after capping at 0.5 times the factor, so the result
            ' stays within 0..830.
            PressureConvertArm = (pressure / _values(_PressureUnit) * 830 / 0.5)
        End If
    End Function
    Function Pressure_Convert_Transmit_AC2000(ByVal Pressure As Single) As String
        Dim modifier As Single
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                modifier = 1.245
            Case PressureUnits.INWC
                modifier = 0.5
            Case PressureUnits.PASCAL
                modifier = 124.5
            Case PressureUnits.CMWC
                modifier = 1.27
            Case PressureUnits.MMWC
                modifier = 12.7
        End Select

        ' Inverse of Pressure_Convert_AC2000's 228 scale. The Single result, with its added 0.5,
        ' is converted to the return string as is; 1 in INWC gives 456.5.
        Pressure_Convert_Transmit_AC2000 = (228 * Pressure / modifier + 0.5)
    End Function
    Function LengthConvert(ByVal length As Single, ByVal data_direction As DataDirection, Optional ByVal IsAC2000 As Boolean = False) As Single
        Select Case data_direction
            Case DataDirection.read_from_plc
                ' Feet passes through, and any other unit multiplies by 3.281 on read and divides
                ' by 3.281 on write. Directions other than these two return 0.
                If (length_unit = LengthUnits.Feet) Then
                    LengthConvert = length
                Else
                    LengthConvert = (length * 3.281)
                End If
            Case DataDirection.write_to_plc
                If (length_unit = LengthUnits.Feet) Then
                    LengthConvert = length
                Else
                    LengthConvert = (length / 3.281)
                End If
        End Select
    End Function
    Public Function WeightToView(ByVal weight As Single, Optional ByVal CompleteNumber As Boolean = False) As String
        Dim telat As String
        telat = "{0:0.000}"
        If (weight_unit = WeightUnits.Pounds) Then telat = "{0:0.00}"
        ' CompleteNumber overrides both decimal formats. For example, 10 kg shown in pounds is
        ' 22.05, or 22 with CompleteNumber.
        If (CompleteNumber) Then telat = "{0:0}"
        ' Every unit other than Kilogram is treated as pounds at 2.2046 per kilogram.
        If weight_unit = WeightUnits.Kilogram Then
            Return String.Format(telat, weight)
        Else
            Return String.Format(telat, weight * 2.2046)

        End If
    End Function
    Function WeightToViewNoFormat(ByVal weight As Single) As Single
        If (weight_unit = WeightUnits.Kilogram) Then
            Return weight
        Else
            Return weight * 2.2046
        End If
    End Function
    Public Function WeightToTransmit(ByVal weight As Single) As Single
        If (weight_unit = WeightUnits.Kilogram) Then
            Return weight
        Else
            ' Inverse of WeightToView's factor, so a displayed 22.046 transmits as 10.
            Return weight / 2.2046
        End If
    End Function
    ''' <summary>
    ''' The direction follows the current unit: in Kilogram the value is divided by 2.2046,
    ''' otherwise it is multiplied. Unit is ByRef but never written. The result is a formatted
    ''' string.
    ''' </summary>
    Function Convert_KG_LB(ByRef Unit As Single)
        Dim const1 As Single = 2.2046
        If (weight_unit = WeightUnits.Kilogram) Then
            Convert_KG_LB = String.Format("{0:0.000}", Unit / const1)
        Else
            Convert_KG_LB = String.Format("{0:0.00}", Unit * const1)
        End If
    End Function
    Public Function TempToView_Int(ByRef temp As Short) As String
        ' The input is in hundredths. 10000 is handled before scaling and shows as 0.0.
        If temp = 10000 Then Return "0.0"
        Dim tem As Object
        Dim converted_temp As Single
        tem = temp / 100
        If temp_unit = TempUnits.Fahrenheit Then
            ' In Fahrenheit, 2550 gives 25.5 and then 77.9. A result of exactly 32 (an input of 0)
            ' or below zero shows as 0.0.
            converted_temp = 1.8 * tem + 32
            If converted_temp = 32 Or converted_temp < 0 Then
                converted_temp = 0
            End If
        Else
            converted_temp = tem
        End If
        TempToView_Int = String.Format("{0:0.0}", converted_temp)
    End Function
    Function CapacityToView(ByVal Cap As Single) As Single
        If (capacity_unit = CapcityUnits.Amp) Then
            Return Cap
        Else
            ' The non-Amp display divides by 1.699 and CapacityToTransmit multiplies by 1.699, so
            ' the two invert each other.
            Return Cap / 1.699
        End If
    End Function
    Function CapacityToTransmit(ByVal Cap As Single) As Single
        If (capacity_unit = CapcityUnits.Amp) Then
            Return Cap
        Else
            Return Cap * 1.699
        End If
    End Function
    Function WindSpeedView(ByVal Wind As Single) As String
        Select Case speed_unit
            Case SpeedUnits.KM_H
                Return String.Format("{0:0.0}", Wind)
            Case SpeedUnits.MILE_H
                ' With the raw value 36, MILE_H shows 21.2 and M_SEC shows 10.0. Unlisted units
                ' show the raw value.
                Return String.Format("{0:0.0}", Wind / 1.6965)
            Case SpeedUnits.M_SEC
                Return String.Format("{0:0.0}", Wind / 3.6)
            Case Else
                WindSpeedView = String.Format("{0:0.0}", Wind)
        End Select
    End Function
    Function WindSpeedTransmit(ByVal Wind As Single) As Single
        Select Case speed_unit
            Case SpeedUnits.KM_H
                WindSpeedTransmit = Wind
            Case SpeedUnits.MILE_H
                WindSpeedTransmit = Wind * 1.6965
            Case SpeedUnits.M_SEC
                WindSpeedTransmit = Wind * 3.6
            Case Else
                WindSpeedTransmit = Wind
        End Select
    End Function
    Function A_D_Temp(ByVal atd As Single) As Single
        On Error Resume Next
        Dim Voltage, temp As Single
        ' Scales a count over 1024 to 0..5 volts, then evaluates a fifth-degree polynomial in
        ' Horner form; a count of 0 gives 114.76.
        Voltage = 5 * atd / 1024
        temp = ((((-0.2248721909 * Voltage + 2.9909486759) * Voltage - 16.6217229506) _
                * Voltage + 48.5398038616) * Voltage - 92.1811366151) * Voltage + 114.761218991
        A_D_Temp = temp
        ' Assigning the formatted text back to the Single return value rounds the result to one
        ' decimal, so 114.76 returns 114.8.
        A_D_Temp = String.Format("{0:0.0}", A_D_Temp)
    End Function
    Function A_D_Temp_AC2000HP(ByVal atd As Single) As Single
        On Error Resume Next
        ' Linear scaling: a count of 0 gives -20 and 1024 gives 50.
        A_D_Temp_AC2000HP = atd * 0.068359375 - 20
    End Function
    Function A_D_Convert_Thai(ByVal Temp As Single, ByVal A_D_multiplier As Single) As Single
        On Error Resume Next
        ' Divides by the multiplier, then applies the TempToView unit formula. A zero input in
        ' Fahrenheit is forced back to 0, matching TempToView.
        A_D_Convert_Thai = Temp / A_D_multiplier * (1 + 0.8 * temp_unit) + 32 * temp_unit

        If Temp = 0 And (temp_unit = TempUnits.Fahrenheit) Then
            A_D_Convert_Thai = 0
        End If
    End Function
    Function A_D_Convert(ByVal Temp As Single, ByVal A_D_multiplier As Single) As Single
        On Error Resume Next
        ' A -10 offset is applied after scaling, so 250 with multiplier 5 gives 40.
        A_D_Convert = Temp / A_D_multiplier - 10
    End Function

    ''' <summary>
    ''' Reinterprets a 16-bit unsigned value as signed: 65535 gives -1 and 32767 stays as it is.
    ''' Zero and negative inputs leave the result at its default of 0.
    ''' </summary>
    Public Function UnSign_to_Unsign_Int(ByVal sign As Long) As Integer
        'Check whether input is negative
        'if so convert it from 2's complement Of int32[-32,767<>32,768] To Unsigned int16 [0<>65536]
        On Error Resume Next
        Dim Magnitude As Long
        If sign = 0 Then Exit Function
        Magnitude = 65536
        If sign > 0 Then
            If (sign > 32767) Then 'this 1 is negative number
                UnSign_to_Unsign_Int = sign - Magnitude
            Else
                UnSign_to_Unsign_Int = sign
            End If
        End If
    End Function
    Protected Function RoundNumber(ByVal InputNumber As Double, ByVal Fraction As Integer) As Double
        Dim MulNumber As Long = 1

        ' The magnitude is taken only for the near-zero test below.
        Dim abs_number As Double = InputNumber
        If abs_number < 0 Then
            abs_number *= -1
        End If
        Dim num_Sign As Integer = sgn(InputNumber)
        ' MulNumber becomes 10 to the power Fraction; a Fraction of 0 or less leaves it at 1.
        While Fraction > 0
            MulNumber *= 10
            Fraction -= 1
        End While
        ' Values below 0.99 of the last kept digit become 0. num_Sign was taken from the original
        ' value, though, so 0.005 with Fraction 2 returns 0.005.
        If abs_number < (0.99 / MulNumber) Then
            InputNumber = 0

        End If
        ' The value is shifted by half a unit of the last digit, not rounded. For example, 1.234
        ' with Fraction 2 gives 1.239, which truncates to 1.23, while 1.236 gives 1.241, which
        ' truncates to 1.24.
        RoundNumber = (InputNumber + num_Sign * 0.5 / MulNumber)

    End Function
    ''' <summary>
    ''' The parameter is a Single, so the Double passed from RoundNumber is narrowed before its sign
    ''' is tested.
    ''' </summary>
    Private Function sgn(ByVal number As Single) As Integer
        If number < 0 Then
            sgn = -1
        ElseIf number > 0 Then
            sgn = 1
        Else
            sgn = 0
        End If
    End Function
End Class
