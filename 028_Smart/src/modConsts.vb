Module modConsts
    Public Const TOTAL_RELAYS As Short = 8
    Public Const TOTAL_TEMP_SENSOR As Short = 3
    Public Const TOTAL_ANALOG_OUT As Short = 4

    Public Const SM_CUR_POS As Short = 2
    ''' <summary>
    ''' History shows raw 10000 and 10100 temperatures and -10 humidity as not defined.
    ''' </summary>
    Public Const SM_NONE As Short = 10000
    Public Const SM_FAIL As Short = 10100
    Public Const SM_HUM_FAIL As Short = -10

    Public Const SM_TOTAL_CURTAIN As Byte = 2
    Public Const SM_NUM_FANS As Short = 8
    Public Const SM_HIS_SIZE As Short = 75

End Module
