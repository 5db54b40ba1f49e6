''' <summary>
''' PRIMERY is 0, so an unset Layer is the primary one.
''' </summary>
Public Enum Layer
    PRIMERY
    SECONDERY1
    SECONDERY2
    SECONDERY3
    Roof = PRIMERY
End Enum

''' <summary>
''' SMART_CURVE ==> Means that the Temperature CURVE setting have 3 pages! (Important for the total Global and Translate and Preferneces)!
''' </summary>
''' <remarks></remarks>
Public Enum SMART_CURVE
    ''' <summary>
    ''' Curve_1 to Curve_3 are 0 to 2.
    ''' </summary>
    Curve_1
    Curve_2
    Curve_3
    ' Names the Smart target temperature table (Smart) uses: 1, 4 and 8 rows.
    AllCycle = Curve_1
    CoolCycle = Curve_2
    HeatCycle = Curve_3
End Enum
