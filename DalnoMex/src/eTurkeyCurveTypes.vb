''' <summary>
''' Turkey curve codes as bytes: the two Auto curves are 0 and 1, then Female is 2 and Male is 3.
''' </summary>
Public Enum eTurkeyCurveTypes As Byte
    eTurkeyCurveTypes_AutoF = 0
    eTurkeyCurveTypes_AutoM
    eTurkeyCurveTypes_Female
    eTurkeyCurveTypes_Male
End Enum
