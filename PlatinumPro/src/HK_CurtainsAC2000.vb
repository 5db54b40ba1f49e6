''' <summary>
''' Hot key curtain positions of the AC2000 models from memory version 24, as HK_CurtainsNew.
''' </summary>
Public Class HK_CurtainsAC2000
    Inherits HK_CurtainsNew
End Class
