''' <summary>
''' Integer-backed, with Vent = 0 and Tunnel_Curtain = 1 implicitly.
''' </summary>
Public Enum SIDE_VENT
    Vent
    Tunnel_Curtain
End Enum
