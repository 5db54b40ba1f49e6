''' <summary>
''' Broiler curve codes as bytes: Auto is 0, and four named curves follow as 1 to 4.
''' </summary>
Public Enum eBroilerCurveTypes As Byte
    eBroilerCurveTypes_Auto = 0
    eBroilerCurveTypes_Cobb500
    eBroilerCurveTypes_Ross308
    eBroilerCurveTypes_Ross708
    eBroilerCurveTypes_Cobb700
End Enum
