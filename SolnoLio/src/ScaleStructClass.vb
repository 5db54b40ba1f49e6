''' <summary>
''' TotalScales comes last, so its value (5) is the number of scale entries before it.
''' </summary>
Public Enum ScalesTypes
    Sacel1Female1
    Sacel2Male1
    Female2
    Male2
    Common
    TotalScales
    ' Names of the Ralsator scale data classes (Scale2Male1Data, Female2ScaleData, Male2ScaleData, CommonScaleData).
    Combined = Sacel2Male1
    Female = Female2
    Male = Male2
    Uniformity = Common
End Enum
''' <summary>
''' The fields run in the same order as the ScaleStructMember names.
''' </summary>
Public Structure ScaleControllerData
    Dim CV As Byte
    Dim Uniformity As Byte
    Dim NumOfWeights As Short
    Dim StandardDev As Short
    Dim Weight As Single
End Structure
''' <summary>
''' Same names, same order as the ScaleControllerData fields, so a value here picks a field by
''' position: CV = 0 up to Weight = 4.
''' </summary>
Friend Enum ScaleStructMember
    CV
    Uniformity
    NumOfWeights
    StandardDev
    Weight
End Enum
