Option Explicit On
Option Strict On

''' <summary>
''' The hex addresses give each field's place in the controller's parameter block. A Short takes two
''' bytes and a Single four, so x4Eh + 4 = x52h.
''' </summary>
Public Class Sys_StaticPressure_Struct

    Public SideVent As Byte            'x40h -F01 sideVent
    Public Motor As Byte               'x41h -F02 Motor
    Public TR_Start_Fan As Byte        'x42h -F03 Transition Tunnel opening fans
    Public STD_MinTunLevel As Byte     'x43h -F04 StandBy minimum level tunnel
    Public Wind_Gust As Byte           'x44h -F05 Wind gust compensation
    Public Tunnel_press As Byte        'x45h -F60 G04 Tunnel pressure level
    Public TransitionTunnel As Byte    'x46h -F07 Transition tunnel 
    Public EmergecyOpen As Byte        'x47h -F08 Emergency open inlets level
    Public Min_Level_Low_Press As Byte 'x48h -F09 Minimum levels while low pressure alarm
    Public Tunnel_Low_Press As Byte    'x49h -F10 tunnel's levels while low pressure
    Public Press_Produce_Time As Byte  'x4Ah -F11 Pressure produce time
    Public Dummy As Byte               'x4Bh -Dummy
    ''' <summary>
    ''' Two bytes, x4Ch and x4Dh. This is the only Short in the block.
    ''' </summary>
    Public PressEmergencyDelay As Short 'x4C0-4Dh-F15 Time until Low pressure alarm turn on emergency ventilation
    Public Pressure_Low_Temp As Single  'x4Eh -F12  Lower Temperature range
    Public Pressure_Hi_Temp As Single   'x52h -F13 Upper Temperature range 
End Class


''' <summary>
''' Version 3 keeps the same layout but uses byte x4Bh, a Dummy before, for AtticAdvanceOpen.
''' </summary>
Public Class Sys_StaticPressure_Struct_Ver3
    Public SideVent As Byte            'x40h -F01 sideVent
    Public Motor As Byte               'x41h -F02 Motor
    Public TR_Start_Fan As Byte        'x42h -F03 Transition Tunnel opening fans
    Public STD_MinTunLevel As Byte     'x43h -F04 StandBy minimum level tunnel
    Public Wind_Gust As Byte           'x44h -F05 Wind gust compensation
    Public Tunnel_press As Byte        'x45h -F60 G04 Tunnel pressure level
    Public TransitionTunnel As Byte    'x46h -F07 Transition tunnel 
    Public EmergecyOpen As Byte        'x47h -F08 Emergency open inlets level
    Public Min_Level_Low_Press As Byte 'x48h -F09 Minimum levels while low pressure alarm
    Public Tunnel_Low_Press As Byte    'x49h -F10 tunnel's levels while low pressure
    Public Press_Produce_Time As Byte  'x4Ah -F11 Pressure produce time
    Public AtticAdvanceOpen As Byte    'x4B-F19
    Public PressEmergencyDelay As Short 'x4C0-4Dh-F15 Time until Low pressure alarm turn on emergency ventilation
    Public Pressure_Low_Temp As Single  'x4Eh -F12  Lower Temperature range
    Public Pressure_Hi_Temp As Single   'x52h -F13 Upper Temperature range 
End Class

''' <summary>
''' Version 5 adds SecondPressureFan, coded 0 for none, 1 to 20 for a tunnel fan and 21 to 30 for an
''' exhaust fan.
''' </summary>
Public Class Sys_StaticPressure_Struct_Ver5
    Public SideVent As Byte            'x40h -F01 sideVent
    Public Motor As Byte               'x41h -F02 Motor
    Public TR_Start_Fan As Byte        'x42h -F03 Transition Tunnel opening fans
    Public STD_MinTunLevel As Byte     'x43h -F04 StandBy minimum level tunnel
    Public Wind_Gust As Byte           'x44h -F05 Wind gust compensation
    Public Tunnel_press As Byte        'x45h -F60 G04 Tunnel pressure level
    Public TransitionTunnel As Byte    'x46h -F07 Transition tunnel 
    Public EmergecyOpen As Byte        'x47h -F08 Emergency open inlets level
    Public Min_Level_Low_Press As Byte 'x48h -F09 Minimum levels while low pressure alarm
    Public Tunnel_Low_Press As Byte    'x49h -F10 tunnel's levels while low pressure
    Public Press_Produce_Time As Byte  'x4Ah -F11 Pressure produce time
    Public AtticAdvanceOpen As Byte    'x4B-F19
    Public SecondPressureFan As Byte   'x54h-F18
    Public PressEmergencyDelay As Short 'x4C0-4Dh-F15 Time until Low pressure alarm turn on emergency ventilation
    Public Pressure_Low_Temp As Single  'x4Eh -F12  Lower Temperature range
    Public Pressure_Hi_Temp As Single   'x52h -F13 Upper Temperature range 
End Class
