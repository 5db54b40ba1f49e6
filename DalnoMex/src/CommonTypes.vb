Namespace Global.CommonTypes
    ''' <summary>Error kinds passed in the table field of WriteErrorToFile.</summary>
    Public Enum ERRORS_TYPES_TO_ERROR_TABLE
        VB_Common_APPS_ERROR = 1
    End Enum
End Namespace
