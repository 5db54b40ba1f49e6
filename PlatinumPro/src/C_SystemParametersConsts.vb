''' <summary>
''' Grid columns, combo sizes and treatment codes the SystemParameters partial files use.
''' </summary>
Partial Public Class SystemParameters
    Private Const COL_VARIABLE As Integer = 0
    Private Const COL_VALUE As Integer = 1

    Protected Enum eCol
        variable = COL_VARIABLE
        value = COL_VALUE
    End Enum

    ' Numbers of combo items given to define_grid_cell_combo (the other partial files pass the same
    ' numbers as literals).
    Private Const PP_Yes_No As Integer = 1
    Private Const PP_NUM_OF_FeedCycle As Integer = 7
    Private Const PP_WaterAndFeed_QUANTITY As Integer = 1

    ''' <summary>
    ''' Humidity treatment codes: 0 shows the PP_TreatmentBy0 text and 1 the PP_Level text, higher codes name the fan
    ''' group whose text the selected entry contains.
    ''' </summary>
    Protected Enum TreatmentBy As Byte
        None = 0
        Level = 1
        Exh = 2
        Tunnel = 3
    End Enum
End Class
