Public Enum LengthUnits
    METERIC
    NON_METRIC
    Feet = NON_METRIC
    meter = METERIC
    foot = NON_METRIC
    ' Names the Ralsator tables use.
    M = METERIC
    mm = METERIC
    Ft_In = NON_METRIC
    ' Names of the pig setup (PlatinumPigs).
    meter_Pig = METERIC
    feet_pig = NON_METRIC
    ' Names the PlatinumPro alarm tables use: a non-metric length unit shows pressure in psi.
    PSI = NON_METRIC
    English = NON_METRIC
    US_Adapted = NON_METRIC
    Inch = NON_METRIC
    ' Names the PlatinumPro tables use.
    units_Feet = NON_METRIC
End Enum

Public Enum PressureUnits
    MILIBAR ' 1 mill bar ==> 0.400147452 inwc
    INWC    ' 1 inwc ==> 2.49089 mill bar
    PASCAL
    CMWC
    MMWC
    ''' <summary>
    ''' NONE is last (5), not 0, so an unset PressureUnits is MILIBAR.
    ''' </summary>
    NONE
    ' Names the Ralsator tables use.
    PSI
    BAR
    KPA
    KG_CM2
    INCH_HG
    MM_BA
    mm_Hg
    MBAR = MILIBAR
    CM_H2O = CMWC
    in_wg = INWC
    NO_UNITS = NONE
    Pascal10 = PASCAL
    ' Name the 4.06 tables (Controller406Tables) use.
    NotAvailable = NONE
    ' Names of the AC2000 setup (AC2000Broiler).
    MilliBar = MILIBAR
    inch_WG = INWC
    mmH2O = MMWC
    ' Names of the pig setup (PlatinumPigs).
    Pasckal = PASCAL
    in_Hg = INCH_HG
    mm_wg = MMWC
    ' Names the PlatinumPro tables use.
    NODATA = NONE
    W_KG_M2 = KG_CM2
    ATTECHNICALATMOSPHERE = KG_CM2
    mm_H2O = MMWC
    inches_WC = INWC
    Inches_H2O_hun = INWC
    inches_HG = INCH_HG
    hPa = MILIBAR
    Pascal_Pa = PASCAL
    Pa = PASCAL
    KPa_hun = KPA
    ' Names of the Platinum Pro tables (PlatinumPro).
    Bit = 13
    ' Names the Belrirel tables use; metre of water has no conversion.
    Kg = KG_CM2
    Meter_wtr = 14
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    Disabled = NONE
End Enum

Public Enum RainUnits
    MM
    INCH
    Metric = MM
End Enum

Public Enum SpeedUnits
    KM_H
    MILE_H
    M_SEC
    ' Names the PlatinumPro tables use.
    RPM = 3
    ReptoStirHigh = RPM
    km_hr = KM_H
    miles_hr = MILE_H
End Enum

Public Enum TempUnits
    C
    F
    Fahrenheit = F
    ' Names the Ralsator tables use.
    Celsius = C
    Farenheit = F
    Farenhit = F
    ' Name the Smart tables (Smart) use.
    Celcius = C
End Enum

Public Enum WeightUnits
    KG
    LB
    Kilogram = KG
    Pounds = LB
    POUND = LB
    LBS = LB
    KILOGRAMS = KG
    ' Names the Ralsator tables use.
    ENUM_KG = KG
    KGS = KG
    Metric = KG
    Grams = KG
    ' Names of the pig setup (PlatinumPigs).
    kg_Pig = KG
    lb_Pig = LB
    ' Name the PlatinumPro feed conversion uses.
    LB_OZ = LB
    ' Names the Belrirel tables use.
    UNITS_LB = LB
    WT_UT_METRIC = KG
    Kg_ = KG
    g = KG
    GR = KG
End Enum
