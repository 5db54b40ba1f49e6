''' <summary>
''' Chooses between a total figure (TOTAL, 0) and a daily one (DAILY, 1).
''' </summary>
Public Enum DailyOrTotal
    TOTAL
    DAILY
End Enum
