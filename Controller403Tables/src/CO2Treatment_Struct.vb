''' <summary>
''' Pairs a day number with CO2 start and stop levels, delay and duration.
''' </summary>
Friend Structure CO2Treatment_Struct
    Dim Day As Short
    Dim StartCo2 As Short
    Dim StopCo2 As Short

    Dim Delay As Short
    Dim Duration As Short
End Structure
