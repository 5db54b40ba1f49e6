''' <summary>
''' Holds the controller's main-screen status, read under command 21, and turns its raw codes into
''' display values. For version 1 only, CopyData unpacks the buffer into one status structure,
''' starting with the alarm block and then the fixed-order fields. The read-only properties
''' translate that structure for display: code bytes become language entries, weights are rounded,
''' and three of the ten relays are exposed. The constructor allocates the alarm object and the
''' relay array before any unpack can use them.
''' </summary>
Public Class MainScreen
    Inherits SolnoLio.cEmptyTable

    Private main_screen As MainScreen_Struct

    Public Sub New()
        ' MainScreen_Struct is a value type whose Net_Alarm and Relays start as Nothing, and
        ' Initialize allocates both so that CopyData can fill them.
        main_screen.Initialize()

        m_intTableCommandID = 21
    End Sub


    Public Structure MainScreen_Struct
        Public Net_Alarm As SolnoLio.cNetAlarm
        Public Mode As Byte
        Public Stage As Byte
        Public Relays() As Byte
        Public Hopper_Sensor As Byte
        Public Yellow_Tank As Byte
        Public Silo_Qty As Single
        Public Feed_Supply As Single
        Public Target_Feed As UInt32
        Public Feed_Weight As UInt32

        Public Sub Initialize()
            Net_Alarm = New SolnoLio.cNetAlarm
            ' This gives ten relay slots, indices 0 to 9, matching the loop in CopyDataVer1.
            ReDim Relays(9)
        End Sub
    End Structure

    Public Enum StageCodes
        Initial = 0
        Valve_Off = 1
        Stability1 = 2
        Check_OV = 3
        Filling = 4
        Stability2 = 5
        SaveData = 6
        Digital_In = 7
        Emptying = 8
    End Enum

    Public ReadOnly Property Net_Alarm As SolnoLio.cNetAlarm
        Get
            Return main_screen.Net_Alarm
        End Get
    End Property
    Public ReadOnly Property Mode As String
        Get
            ' The code byte is appended to the key prefix, so a Mode of 2 looks up "RFS_Mode2".
            ' Stage follows the same scheme and uses the raw byte rather than StageCodes.
            Return (Language("RFS_Mode" & main_screen.Mode))
        End Get
    End Property
    Public ReadOnly Property Stage As String
        Get
            Return (Language("RFS_ENUM_Stage" & main_screen.Stage))
        End Get
    End Property
    Public ReadOnly Property Hopper_Sensor As String
        Get
            Return (Language("RFS_OP_CL" & main_screen.Hopper_Sensor))
        End Get
    End Property

    Public ReadOnly Property Yellow_Tank As String
        Get
            Return (Language("RFS_OP_CL" & main_screen.Yellow_Tank))
        End Get
    End Property

    Public ReadOnly Property Silo_Qty As Single
        Get
            Return (main_screen.Silo_Qty)
        End Get
    End Property

    Public ReadOnly Property Feed_Supply As Single
        Get
            ' The supply is converted to the view weight and rounded to zero decimals, then Fix
            ' drops any remaining fraction.
            Return (Fix(RoundNumber(WeightToViewNoFormat(main_screen.Feed_Supply), 0)))
        End Get
    End Property
    Public ReadOnly Property Target_Feed As UInt32
        Get
            Return (CUInt(RoundNumber(main_screen.Target_Feed, 0)))
        End Get
    End Property

    Public ReadOnly Property Feed_Weight As UInt32
        Get
            ' Feed_Weight is a whole number, so formatting gives a string such as "1234.0", which
            ' CUInt turns back into 1234.
            Return (CUInt(String.Format("{0:0.0}", main_screen.Feed_Weight)))
        End Get
    End Property


    Public ReadOnly Property Relays1 As String
        Get
            ' Relays1 to Relays3 read relays 1, 3 and 5, the odd slots. The even slots are
            ' transferred but not exposed.
            Return (Language("RFS6_OFF_ON" & main_screen.Relays(1)))
        End Get
    End Property
    Public ReadOnly Property Relays2 As String
        Get
            Return (Language("RFS6_OFF_ON" & main_screen.Relays(3)))
        End Get
    End Property
    Public ReadOnly Property Relays3 As String
        Get
            Return (Language("RFS6_OFF_ON" & main_screen.Relays(5)))
        End Get
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim j As Integer
        j = 1
        ' The alarm block is converted first from the shared cursor j. It is followed by mode,
        ' stage, the ten relays, the two sensor bytes, two Singles and two UInt32 values, in that
        ' order.
        GetAlarmsPart(j, main_screen.Net_Alarm)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Mode, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Stage, data_direction, j, IsBigEndian)

        For i = 0 To 9
            DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Relays(i), data_direction, j, IsBigEndian)

        Next
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Hopper_Sensor, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Yellow_Tank, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Silo_Qty, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Feed_Supply, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Target_Feed, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.Feed_Weight, data_direction, j, IsBigEndian)

        Exit Sub

    End Sub


End Class
