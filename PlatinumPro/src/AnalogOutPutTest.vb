''' <summary>
''' Test menu: analog output test. No file of the repository gives its buffer layout, so the table
''' keeps the empty grid of cPlatinumTable.
''' </summary>
Public Class AnalogOutPutTest
    Inherits cPlatinumProTable
End Class
