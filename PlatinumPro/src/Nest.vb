''' <summary>
''' Nests of memory versions up to 23, as NestsVer24.
''' </summary>
Public Class Nest
    Inherits NestsVer24
End Class
