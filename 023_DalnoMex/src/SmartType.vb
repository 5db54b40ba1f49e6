Public Enum SmartType As Byte
    [Controller_Smart_4C] = 2
    [Controller_Smart_4CV] = 3
    [Controller_Smart_6C] = 4
    [Controller_Smart_6CV] = 5
    [Controller_Smart_8C] = 6
    [Controller_Smart_8CV] = 7
    [Controller_Smart_10D] = 8
    [Controller_Smart_10DV] = 9
    ''' <summary>
    ''' NONE takes 255, the highest Byte, well clear of the model values 2 to 9.
    ''' </summary>
    NONE = 255
End Enum
