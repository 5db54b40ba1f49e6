''' <summary>
''' Test menu: static pressure test. No file of the repository gives its buffer layout, so the table
''' keeps the empty grid of cPlatinumTable.
''' </summary>
Public Class PressureTest
    Inherits cPlatinumProTable
End Class
