Imports DalnoMex

''' <summary>
''' Display conversions the Platinum Pro tables share (this part of cPlatinumProTable holds the
''' ones the alarm, hot key and sensor tables call).
''' </summary>
Partial Public Class cPlatinumProTable

    Private Const BAR_TO_PSI As Single = 14.5038F

    ''' <summary>
    ''' The controller keeps these pressures in bar; a non-metric length unit shows them in psi.
    ''' </summary>
    Public Function PsiToView(ByVal pressure As Single) As Single
        If length_unit = LengthUnits.NON_METRIC Then Return pressure * BAR_TO_PSI
        Return pressure
    End Function

    Public Function PsiToTransmit(ByVal pressure As Single) As Single
        If length_unit = LengthUnits.NON_METRIC Then Return pressure / BAR_TO_PSI
        Return pressure
    End Function

    ''' <summary>
    ''' Relative humidity (and the other percent readings of the hot keys) as a whole number.
    ''' </summary>
    Public Function HumToView(ByVal value As Single) As String
        Return String.Format("{0:0}", value)
    End Function

    ''' <summary>
    ''' The rain sensor reports 0 for dry and anything else for rain.
    ''' </summary>
    Public Function RainToView(ByVal is_rain As Single) As String
        Return CStr(Language("PP_Yes_No" & If(is_rain <> 0, "1", "0")))
    End Function

    ''' <summary>
    ''' As PressureToView, but with no pressure unit chosen the value is shown as the controller
    ''' sends it instead of as 0.
    ''' </summary>
    Public Function PressureToViewWithoutNone(ByVal pressure As Single) As Single
        If _PressureUnit < 0 OrElse _PressureUnit >= PressureUnits.NONE Then Return pressure
        Return pressure * m_arraySngPressureFactor(_PressureUnit)
    End Function

    ''' <summary>
    ''' The checks every numeric cell takes before its own range: an empty, non-numeric or
    ''' trailing-minus entry gets the last accepted value back and fails.
    ''' </summary>
    Protected Function GeneralValidationOK(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable) As Boolean
        Dim value As Object = dg_table(row_num, col_num)
        If IsDBNull(value) OrElse CStr(value) = "" OrElse Not IsNumeric(value) OrElse Not Utilities.CheckMinus(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return False
        End If
        Return True
    End Function
End Class
