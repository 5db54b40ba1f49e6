''' <summary>
''' Daily and total integer counters; Initialize sizes each array to two elements.
''' </summary>
Structure HistoryDigitalCounters_Struct
    Dim daily() As Integer
    Dim total() As Integer

    Sub Initialize()
        ReDim daily(1)
        ReDim total(1)
    End Sub

End Structure
