''' <summary>
''' Two-valued outcome; FAILED is 0, so an unset result reads as failure.
''' </summary>
Public Enum Status_Result
    FAILED
    SECCESS
End Enum
