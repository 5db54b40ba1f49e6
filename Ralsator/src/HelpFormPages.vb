Namespace Forms
    ''' <summary>
    ''' The chart pages the sensor test tables open (the chart's table index; Belrirel's sensor tests
    ''' pass the same numbers).
    ''' </summary>
    Public Class HelpForm
        Public Enum PAGES
            ANALOG_SENSOR = 19
            DIGITAL_SENSOR = 20
        End Enum
    End Class
End Namespace
