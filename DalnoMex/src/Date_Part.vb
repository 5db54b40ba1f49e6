' Date_Part selects which parts of a date and time to use, with base members numbered 0 to 10.
' Every member after Day is an alias that shares a base number, for example FromDayToMinutes
' equals Day_Time_Without_Seconds (6).
Imports System.Data.DataTableReader
Imports ADODB
Imports System.Runtime.Serialization.Formatters.Binary
Imports DalnoMex.Utilities

#Region "Types"

Public Enum Date_Part
    All = 0
    Time_Only = 1
    Time_Without_Seconds = 2
    Date_only = 3
    Day_Only = 4
    Day_Time = 5
    Day_Time_Without_Seconds = 6
    Year = 7
    Year_Month = 8
    Month = 9
    Day = 10
    Date_and_Time = All
    DateAndTime = All
    Only_date = Date_only
    Only_day = Day_Only
    Only_Day_Of_Month = Day
    FromDayToSeconds = Day_Time
    FromDayToMinutes = Day_Time_Without_Seconds
    FromHourToSeconds = Time_Only
    FromHourToMinutes = Time_Without_Seconds
    Time = Time_Only
    Only_Year = Year
    Only_Month = Month
    MonthYear = Year_Month
End Enum


#End Region
