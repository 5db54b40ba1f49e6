''' <summary>
''' Passwords Level Const
''' Caution: this order will set the users levels when open a new data base.
''' </summary>
''' <remarks></remarks>
Public Enum PasswordLevel
    ''' <summary>
    ''' OWNER is 0 and VISITOR is 6. Since this order sets levels in a new database, reordering
    ''' changes the number each level gets.
    ''' </summary>
    OWNER
    USER1
    USER2
    USER3
    USER4
    USER5
    VISITOR
    ' Names the Ralsator tables use.
    Master = OWNER
    ' Names the Belrirel tables use.
    none = VISITOR
    User_1 = USER1
    User_2 = USER2
    User_3 = USER3
    User_4 = USER4
    User_5 = USER5
End Enum

''' <summary>
''' This const use for the parts functions in global 
''' </summary>
''' <remarks></remarks>
Public Enum Preferences_Parts
    ''' <summary>
    ''' All is -1, outside the 0 to 11 range the parts use.
    ''' </summary>
    All = -1
    COMM_ALL = 0
    COMM_COMMON
    COMM_LOCAL
    COMM_MODEM
    COMM_INTERNET
    GENERAL_ALL
    GENERAL_ALL_SYSTEM
    GENERAL_MAINSCREEN
    GENERAL_HISTORY
    GENERAL_COMMUNICATOR
    GENERAL_SEARCH
    GENERAL_DEBUG
End Enum

''' <summary>
''' Use for the Translate ini Files
''' </summary>
''' <remarks></remarks>
Public Enum SkinFolders
    ''' <summary>
    ''' Starts at 1, so 0 names no folder; CommonCursors is 6.
    ''' </summary>
    Velvono = 1
    Jalbera
    CommonIcons
    CommonImages
    CommonAudio
    CommonCursors
End Enum

Public Enum Re_Search_Unfound_Controller_Time
    ''' <summary>
    ''' Each value equals the multiplier in its name, e.g. X6 = 6; there is no X1 and no odd
    ''' step.
    ''' </summary>
    MainScreenRefreashTime_X2 = 2
    MainScreenRefreashTime_X4 = 4
    MainScreenRefreashTime_X6 = 6
    MainScreenRefreashTime_X8 = 8
    MainScreenRefreashTime_X10 = 10
    MainScreenRefreashTime_X12 = 12
    MainScreenRefreashTime_X14 = 14
    MainScreenRefreashTime_X16 = 16
    MainScreenRefreashTime_X18 = 18
    MainScreenRefreashTime_X20 = 20

End Enum
