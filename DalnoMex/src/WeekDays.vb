''' <summary>
''' Byte day codes: 0 is Daily, then Sunday 1 through Saturday 7.
''' </summary>
Public Enum WeekDays As Byte
    Daily = 0
    Sunday = 1
    Monday = 2
    Tuesday = 3
    Wednesday = 4
    Thursday = 5
    Friday = 6
    Saturday = 7
End Enum
