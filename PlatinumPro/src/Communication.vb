''' <summary>
''' Test menu: communication test. No file of the repository gives its buffer layout, so the table
''' keeps the empty grid of cPlatinumTable.
''' </summary>
Public Class Communication
    Inherits cPlatinumProTable
End Class
