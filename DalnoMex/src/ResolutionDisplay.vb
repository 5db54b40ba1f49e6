''' <summary>
''' Integer display resolution, where Low is 0 and High is 1.
''' </summary>
Public Enum ResolutionDisplay As Integer
    Low = 0
    High = 1
End Enum
