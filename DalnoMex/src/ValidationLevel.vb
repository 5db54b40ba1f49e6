''' <summary>
''' Two validation levels, numbered 0 and 1: at least one table, or a specific table.
''' </summary>
Public Enum ValidationLevel
    ContainsAtLeastOneTable
    ContainsSepecificTable
End Enum
