''' <summary>
''' The password levels the login checks: the owner's password, and the visitor's (level 6).
''' </summary>
Public Enum GenericAccess_GFM
    ACCESS_LEVEL_USER = PasswordLevel.OWNER
    ACCESS_LEVEL_FACTORY = PasswordLevel.VISITOR
End Enum
