''' <summary>
''' House size measures numbered 0 to 3 in declared order.
''' </summary>
Public Enum HouseDimention
    CenterHigh
    SecondHigh
    BaseLength
    TotalArea
End Enum
