''' <summary>
''' Lists the numbered commands of a CO2 calibration device and declares calibration members that
''' hide the same-named members of CAbstractCO2Calibration with Shadows. Because they shadow rather
''' than override, which members run depends on the declared type of the reference. A call made
''' through a CAbstractCO2Calibration variable reaches the base members, and only a
''' CCO277ACO2Calibration variable reaches these.
''' </summary>
Public Class CCO277ACO2Calibration
    Inherits CAbstractCO2Calibration

    ''' <summary>
    ''' Members count up from 1 to RESET, which is 17. GET_CO2_OFFSET restarts the numbering at 246,
    ''' so the members after it are 247 to 251. NUM_OF_ELEM is therefore 252, not the number of
    ''' members.
    ''' </summary>
    Public Enum eCO277ACommands
        GET_SET_CO2_OFFSET__RESET = 1
        CO2_REFERENCE_SET_LOWEREND
        CO2_REFERENCE_SET_HIGHEREND
        CO2_REFERENCE_CALIBRATE
        CO2_REFERENCE_SET__GET
        GET_DEVICE_ID
        GET_OUTPUT_RATE___VERSION
        CO2_REFERENCE_CLEAR
        PRESSURE_ALTITUDE_COMPENSATION
        ABC_CALIBRATION
        SET__GET_OPERATION_MODE
        SELECT_OUTPUT_FIELDS
        FILTER_SELECT
        SPAN_POINT_FLAGS
        SPAN_POINT_1
        SPAN_POINT_2
        RESET
        GET_CO2_OFFSET = 246
        CO2_REFERENCE_GET_LOWEREND 'NO_ACTION
        CO2_REFERENCE_GET_HIGHEREND ' NO_ACTION
        GET_PRESSURE_ALTITUDE_COMPENSATION  ' NO_ACTION
        ''' <summary>
        ''' Counting on from 246 gives GET_CO2_REFERENCE the value 250 and GET_ZERO_POINT the value
        ''' 251.
        ''' </summary>
        GET_CO2_REFERENCE
        GET_ZERO_POINT
        NUM_OF_ELEM
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Shadows hides every base member with this name, whatever its parameters, whenever it is
    ''' called through this class.
    ''' </summary>
    Public Shadows Function EnterCalibrationMode() As Boolean

    End Function

    Public Shadows Function GetCO2ZeroPoint() As Integer

    End Function

    Public Shadows Function GetCO2OffsetPoint() As Integer

    End Function

    Public Shadows Function GetCO2Reference() As Integer

    End Function

    Public Shadows Sub SetCO2Offset(ByVal intCO2Offset As Integer)

    End Sub


    Public Shadows Function SetCO2ZeroPoint() As Boolean

    End Function

    Public Shadows Function SetCO2ReferenceLowerEnd() As Boolean

    End Function

    Public Shadows Function SetCO2ReferenceHigherEnd() As Boolean

    End Function

    Public Shadows Function GetCO2OffsetAndReset() As Integer

    End Function

    Public Shadows Function GetCO2ReferenceAndSetLowerEnd() As Integer

    End Function

    Public Shadows Function GetCO2ReferenceAndSetHigherEnd() As Integer

    End Function

End Class
