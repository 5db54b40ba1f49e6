''' <summary>
''' Integer-backed, with Vent = 0 and Tunnel_Curtain = 1 implicitly.
''' </summary>
Public Enum SIDE_VENT
    Vent
    Tunnel_Curtain
    ' Names the PlatinumPro (017) tables use.
    TUNNEL = Tunnel_Curtain
    ' Names the Platinum controller class (025 cControl_PlatinumPro) uses.
    NOT_SELECTED = 2
    YES_ZONE_DEVICE = 3
End Enum
