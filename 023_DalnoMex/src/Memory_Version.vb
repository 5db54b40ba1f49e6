''' <summary>
''' Each member's value equals its number, so an integer version casts straight to VERn.
''' </summary>
Public Enum Memory_Version As Integer
    VER1 = 1
    VER2 = 2
    VER3 = 3
    VER4 = 4
    VER5 = 5
    VER6 = 6
    VER7 = 7
    VER8 = 8
    VER9 = 9
    VER10 = 10
    VER11 = 11
    VER12 = 12
    VER13 = 13
    VER14 = 14
    VER15 = 15
    VER16 = 16
    VER17 = 17
    VER18 = 18
    VER19 = 19
    VER20 = 20
    VER21 = 21
    VER22 = 22
    VER23 = 23
    VER24 = 24
    VER25 = 25
    VER26 = 26
    VER27 = 27
    VER28 = 28
    VER29 = 29
    VER30 = 30
    VER0 = 0
    ' Names the PlatinumPro (017) tables use.
    v6_50 = VER6
    ' Release names the PlatinumPro (017) hot keys use.
    PRE_R20 = VER0
    R22B = VER22
    R23 = VER23
    R25 = VER25
    PRE_R31 = VER22
    Ver_22 = VER22
    Ver_18 = VER18
End Enum
