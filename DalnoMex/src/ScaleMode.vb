Public Enum ScaleMode
    ''' <summary>
    ''' SEXED is 0, so an unset ScaleMode is SEXED, not UN_KNOWN.
    ''' </summary>
    SEXED
    MIXED
    UN_KNOWN
    ' Names of SolnoLio PlatinumScaleHistory, whose column counts are indexed 0 (three scale groups)
    ' and 1 (five scale groups).
    SEXED_THREE_SCALES = SEXED
    SEXED_ONE_SCALE = MIXED
    MIXED_ALL_SCALES = MIXED
    ' Names the Ralsator tables use.
    ENUM_DUAL_SCALE = SEXED
    ENUM_DEFINED_IN_SETTINGS = UN_KNOWN
    ' Single-sex flocks of the Platinum Pro scale settings (PlatinumPro BirdScaleSetting).
    Males = 3
    Females = 4
    ' More names of the Platinum Pro tables (PlatinumPro): the bird curve, inventory and scale hot key views.
    FemaleMale = SEXED
    OneSex = MIXED
    FemaleOnly = Females
    MaleOnly = Males
    Male_Female = SEXED
    Total_Weight = MIXED
    Male = Males
    Female = Females
    Kg = SEXED
    Lbs = MIXED
    LbsGr = Females
    KgGr = Males
    ' Names the Belrirel scale tables use.
    BYCONTROLLER = UN_KNOWN
    Unsorted = SEXED
    [Single] = SEXED
    MODE_LEGACY = SEXED
    MODE_M = MIXED
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    None = 5
End Enum
