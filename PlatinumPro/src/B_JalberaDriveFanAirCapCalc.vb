Imports DalnoMex

''' <summary>
''' Air capacity of a fan run by a Jalbera (variable speed) drive, for LevelsOfVentilationNew.
''' The fan type indexes JalberaDrive's model list (0 to 2 are 51" VX51 models, 3 to 5 are 55"
''' VX55 models). The full-speed figures are nominal values, not measured fan curves: 22000 cfm
''' for a 51" fan and 26000 cfm for a 55" fan at 0.05 in. w.c., less 8% for every further 0.05.
''' Air flow follows the speed (fan law), so the result scales with the drive percentage.
''' </summary>
Public Class JalberaDriveFanAirCapCalc
    Private Const CFM_51_INCH As Single = 22000
    Private Const CFM_55_INCH As Single = 26000
    Private Const LOSS_PER_PRESSURE_STEP As Single = 0.08F
    Private Const CFM_TO_M3H As Single = 1.699F

    Public Function GetFanProfile_CFM(ByVal FanType As Short, ByVal Pressure As FAN_PRESSURE, ByVal Percentage As Integer, ByVal Unit As CapcityUnits) As Integer
        Dim full_speed As Single = If(FanType >= 3, CFM_55_INCH, CFM_51_INCH) * (1 - LOSS_PER_PRESSURE_STEP * CInt(Pressure))
        Dim capacity As Single = full_speed * Math.Max(0, Math.Min(100, Percentage)) / 100
        If Unit = CapcityUnits.M3H Then capacity *= CFM_TO_M3H
        Return CInt(capacity)
    End Function
End Class
