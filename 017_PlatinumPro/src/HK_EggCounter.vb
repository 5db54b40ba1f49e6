''' <summary>
''' Hot key: egg counters. No file of the repository gives its buffer layout, so the table
''' keeps the empty grid of cPlatinumTable.
''' </summary>
Public Class HK_EggCounter
    Inherits cPlatinumProTable
End Class
