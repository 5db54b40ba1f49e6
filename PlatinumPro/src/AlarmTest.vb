''' <summary>
''' Test menu: alarm test. No file of the repository gives its buffer layout, so the table
''' keeps the empty grid of cPlatinumTable.
''' </summary>
Public Class AlarmTest
    Inherits cPlatinumProTable
End Class
