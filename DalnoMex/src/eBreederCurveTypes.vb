''' <summary>
''' Breeder curve codes as bytes: the two Auto curves take 0 and 1, and eight named curves follow as
''' 2 to 9 in this order.
''' </summary>
Public Enum eBreederCurveTypes As Byte
    eBreederCurveTypes_AutoBreF = 0
    eBreederCurveTypes_AutoBreM
    eBreederCurveTypes_Cobb500FFDO
    eBreederCurveTypes_Cob500FFOS
    eBreederCurveTypes_Cobb500SD
    eBreederCurveTypes_Cobb500SO
    eBreederCurveTypes_Cobb700
    eBreederCurveTypes_Ross708F
    eBreederCurveTypes_CobbMVB
    eBreederCurveTypes_Ross708M
End Enum
