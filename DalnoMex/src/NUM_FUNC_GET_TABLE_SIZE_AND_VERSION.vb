''' <summary>
''' Callback that returns a command's table version and size through its ByRef arguments.
''' </summary>
Public Delegate Sub FuncGetTableSizeAndVersion(ByVal CommandId As Short, ByRef Version As Integer, ByRef Size As Integer)
