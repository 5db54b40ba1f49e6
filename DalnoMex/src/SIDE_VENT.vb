''' <summary>
''' Integer-backed, with Vent = 0 and Tunnel_Curtain = 1 implicitly.
''' </summary>
Public Enum SIDE_VENT
    Vent
    Tunnel_Curtain
    ' Names the PlatinumPro tables use.
    TUNNEL = Tunnel_Curtain
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    ' No side vent chosen is the controller's 0 (a choice: no file fixes it).
    NOT_SELECTED = Vent
    YES_ZONE_DEVICE = 3
End Enum
