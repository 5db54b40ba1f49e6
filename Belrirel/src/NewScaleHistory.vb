' Scale history on table command ID 97, plus four scale data classes. Each passes one ScalesTypes
' value and the same 97 to ScaleBaseClass.
Imports DalnoMex
Public Class NewScaleHistory
    Inherits SolnoLio.PlatinumScaleHistory

    Public Sub New()
        MyBase.New(97)

    End Sub

End Class

''' <summary>
''' Uses the ScalesTypes member Sacel2Male1 exactly as spelled in the library.
''' </summary>
Public Class Scale2Male1Data
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(SolnoLio.ScalesTypes.Sacel2Male1, 97)
    End Sub
End Class

Public Class Female2ScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(SolnoLio.ScalesTypes.Female2, 97)
    End Sub
End Class

Public Class Male2ScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(SolnoLio.ScalesTypes.Male2, 97)
    End Sub
End Class


Public Class CommonScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(SolnoLio.ScalesTypes.Common, 97)
    End Sub
End Class
