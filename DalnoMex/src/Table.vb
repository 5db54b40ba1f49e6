''' <summary>
''' the version that expexted in the controller class.
''' </summary>
''' <remarks>Notice that ther is a differnet between the family version to the version!</remarks>
Public Enum TableVersion
    ''' <summary>
    ''' Ver_0 to Ver_64 take implicit values, so each equals its number (Ver_37 = 37).
    ''' </summary>
    Ver_0
    Ver_1
    Ver_2
    Ver_3
    Ver_4
    Ver_5
    Ver_6
    Ver_7
    Ver_8
    Ver_9

    Ver_10
    Ver_11
    Ver_12
    Ver_13
    Ver_14
    Ver_15
    Ver_16
    Ver_17
    Ver_18
    Ver_19

    Ver_20
    Ver_21
    Ver_22
    Ver_23
    Ver_24
    Ver_25
    Ver_26
    Ver_27
    Ver_28
    Ver_29

    Ver_30
    Ver_31
    Ver_32
    Ver_33
    Ver_34
    Ver_35
    Ver_36
    Ver_37
    Ver_38
    Ver_39

    Ver_40
    Ver_41
    Ver_42
    Ver_43
    Ver_44
    Ver_45
    Ver_46
    Ver_47
    Ver_48
    Ver_49

    Ver_50
    Ver_51
    Ver_52
    Ver_53
    Ver_54
    Ver_55
    Ver_56
    Ver_57
    Ver_58
    Ver_59

    Ver_60
    Ver_61
    Ver_62
    Ver_63
    Ver_64

    ''' <summary>
    ''' Explicit values leave gaps: 65 to 69, 72 to 79 and 81 to 191 have no member, yet casting
    ''' those numbers to TableVersion still succeeds.
    ''' </summary>
    Ver_70 = 70
    Ver_71 = 71

    Ver_80 = 80

    Ver_192 = 192 'DEBUG VERSION

    ' Names of the SolnoLio tables. VersionOld, Version20 and VersionEntity are the layouts that
    ' VersionOld.CopyDataVer0/Ver1 and Version.CopyDataVer2 read.
    Ver0 = Ver_0
    _1 = Ver_1
    LAYERS_VER1 = Ver_1
    VersionOld = Ver_0
    Version20 = Ver_1
    VersionEntity = Ver_2
    ' Names of the AC2000 tables (AC2000Broiler).
    Version0 = Ver_0
    Version1 = Ver_1
    Version2 = Ver_2
    Version3 = Ver_3
    first = Ver_1
    third = Ver_3
    ' Names the Ralsator tables use.
    Ver1 = Ver_1
    Ver10 = Ver_10
    Ver2 = Ver_2
    VERSION_1 = Ver_1
    VERSION_2 = Ver_2
    VERSION_3 = Ver_3
    ' Names the Ralsator tables use.
    Release = Ver_10
    V67 = 67
    ' Name the Smart tables (Smart) use.
    Enum_Smart_Vers1 = Ver_1
    ' Names the PlatinumPro tables use.
    number1 = Ver_1
    number2 = Ver_2
    number3 = Ver_3
    _02 = Ver_2
    _03 = Ver_3
    TABLE_VERSION_2 = Ver_2
    ' Names of the Platinum Pro tables (PlatinumPro).
    Table_V1 = Ver_1
    Table_V2 = Ver_2
    Table_V3 = Ver_3
    Table_V4 = Ver_4
    Table_V5 = Ver_5
    Version3_65 = Ver_4
    Version4 = Ver_5
    version5 = Ver_6
    version6 = Ver_7
    version7 = Ver_8
    version8 = Ver_9
    version9 = Ver_10
    ' Name the Belrirel tables use.
    INITIAL_VERSION = Ver_1
End Enum

''' <summary>
''' Check the STD table structue revision
''' </summary>
''' <remarks></remarks>
Public Enum TableInterfaceVersion
    ''' <summary>
    ''' The values are 0x40, 0x80 and 0xC0; Rev_4 equals TableVersion.Ver_192 numerically.
    ''' </summary>
    Rev_2 = 64
    Rev_3 = 128
    Rev_4 = 192
End Enum
